''' <summary>
''' Runs Main on a real temporary file with the console captured, then with no arguments to get the
''' usage message. Also checks that PythonRead declares members first and translates if, elif and
''' while, including trailing spaces and the in operator.
''' </summary>
Public Class StartTests

    <Fact>
    Sub MainWritesTheTranslationOfTheFileAndUsageWithoutOne()
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName() + ".py")
        IO.File.WriteAllText(file, "x = 5" + vbLf + "print(x)" + vbLf)
        ' Main writes to Console.Out, so the test captures it here. The Finally block restores it,
        ' so later tests print normally.
        Dim saved As IO.TextWriter = Console.Out
        Dim output As New IO.StringWriter()
        Console.SetOut(output)
        Try
            Assert.Equal(0, PY2VB.Module1.Main({file}))
            Assert.Contains("Private x As Integer", output.ToString())
            Assert.Contains("Console.WriteLine(x)", output.ToString())

            ' The buffer is cleared so that the usage check sees only the second call's output.
            output.GetStringBuilder().Clear()
            ' With no file argument, Main returns 1.
            Assert.Equal(1, PY2VB.Module1.Main({}))
            Assert.Equal("Usage: PY2VB file.py", output.ToString().Trim())
        Finally
            Console.SetOut(saved)
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Sub PythonReadDeclaresMembersAndTranslatesStatements()
        Dim vb As String = Translate("name = 'Bob'
x = 5
if x > 3:
    print(name)
")
        Assert.StartsWith("Private name As String
Private x As Integer
", vb)
        Assert.Contains("If x > 3 Then
    Console.WriteLine(name)
End If
", vb)
        ' Trailing spaces do not count as indentation.
        Assert.Contains("If x > 0 Then
    If x > 2 Then
        Console.WriteLine(1)
    End If
    Console.WriteLine(2)
End If
Console.WriteLine(3)", Translate("if x > 0:~
    if x > 2:
        print(1)
    print(2)~
print(3)
".Replace("~", "   ")))
        ' The in operator becomes Contains in both elif and while conditions.
        Assert.Contains("ElseIf items.Contains(x) Then
    Console.WriteLine(2)
End If
while items.Contains(x)
    x = x + 1
End While", Translate("if x == 5:
    print(1)
elif x in items:
    print(2)
while x in items:
    x = x + 1
"))
    End Sub

End Class
