''' <summary>
''' Checks how print calls become Console output. This covers % formatting, randint and f-strings.
''' </summary>
Public Class PrintTests

    <Fact>
    Sub PercentFormattingSplicesEachArgumentIntoTheText()
        Dim vb As String = Translate("print('Hello %s, you are %s' % (name, age))
print('%s is here' % (name))
print('%s items' % (n), end='')
print('%s letters' % (len(name)))
")
        ' Each %s becomes a string piece joined with the argument's ToString, with empty pieces at
        ' the ends. The end='' argument switches the call to Console.Write.
        Assert.Contains("Console.WriteLine(""Hello "" + name.ToString + "", you are "" + age.ToString + """")
Console.WriteLine("""" + name.ToString + "" is here"")
Console.Write("""" + n.ToString + "" items"")
Console.WriteLine("""" + len(name).ToString + "" letters"")
", vb)
    End Sub

    <Fact>
    Sub RandintAndFStringsKeepPrintWhole()
        Dim vb As String = Translate("print(random.randint(1, 6))
print(f'Hello {name}')
")
        Assert.Contains("Console.WriteLine(Int(Rnd() * 6) + 1)
Console.WriteLine($""Hello {name}"")
", vb)
    End Sub

End Class
