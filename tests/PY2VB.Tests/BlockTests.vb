''' <summary>
''' Checks where the translator closes VB blocks, since Python marks them only by indentation. A
''' dedent, else, elif or except must emit the closing keyword of every deeper block first. It also
''' checks how top-level statements are split around defs into Main, Start and ProgramEnd, and that
''' docstrings never open blocks.
''' </summary>
Public Class BlockTests

    <Fact>
    Sub TryClosesOneBlock()
        ' Catch replaces the except line, and the dedent back to print(x) emits End Try.
        Assert.Contains("Catch
    Console.WriteLine(""e"")
End Try
Console.WriteLine(x)
End Sub", Translate("x = 0
try:
    x = 10
except:
    print('e')
print(x)
"))
        ' A try nested in a while closes with End Try. print(x) stays inside the loop until the
        ' dedent to print('done') closes End While.
        Assert.Contains("    End Try
    Console.WriteLine(x)
End While
Console.WriteLine(""done"")", Translate("x = 0
while x < 3:
    try:
        x = x + 1
    except:
        print('e')
    print(x)
print('done')
"))
    End Sub

    <Fact>
    Sub ElseAndElifCloseEveryDeeperBlock()
        ' Before Else, the inner For Each is closed with Next.
        Assert.Contains("    For Each i in items
        Console.WriteLine(i)
    Next
Else
    Console.WriteLine(""no"")
End If", Translate("if x:
    for i in items:
        print(i)
else:
    print('no')
"))
        ' Two-space indentation nests the same way as four-space indentation.
        Assert.Contains("    If x > 2 Then
        Console.WriteLine(x)
    End If
Else
", Translate("if x:
  if x > 2:
    print(x)
else:
  print('no')
"))
        ' The nested If is closed before ElseIf, even though it follows an elif rather than an if.
        Assert.Contains("    If n = ""x"" Then
        Console.WriteLine(""x"")
    End If
ElseIf a > 10 Then
    Console.WriteLine(""young"")
End If", Translate("if a > 60:
    print('old')
elif a > 30:
    if n == 'x':
        print('x')
elif a > 10:
    print('young')
"))
    End Sub

    <Fact>
    Sub ScriptWithoutDefRunsInMainAlone()
        ' With no def, the whole script goes into Public Sub Main.
        Assert.Equal("Private x As Integer

Public Sub Main
x = 1
Console.WriteLine(x)
End Sub", Translate("x = 1
print(x)
"))
        ' Empty input still produces an empty Main.
        Assert.Equal("Public Sub Main
End Sub", Translate(""))
    End Sub

    <Fact>
    Sub StatementsAfterTheLastDefGoIntoProgramEnd()
        ' Statements before the first def go into Start, and statements after the last def go into
        ' ProgramEnd. A def that returns a value becomes a Function.
        Assert.Equal("Private x As Integer

Public Sub Start()
x = 1
End Sub
Private Function add(a, b)
    return a + b
End Function
Private Sub ProgramEnd
Console.WriteLine(add(1, 2))

End Sub", Translate("x = 1
def add(a, b):
    return a + b
print(add(1, 2))
"))
        Assert.EndsWith("    End Sub
End Class
Private Sub ProgramEnd
Console.WriteLine(""after"")

End Sub", Translate("class Dog:
    def bark(self):
        print('woof')
print('after')
"))
    End Sub

    <Fact>
    Sub BlocksOpenAtTheEndOfTheFileCloseThere()
        ' A def without return becomes a Sub. Blocks still open at the end of the input are closed
        ' there.
        Assert.Equal("Private Sub add(a, b)
    Console.WriteLine(a)
End Sub
Private Function mul(a, b)
    return a * b
End Function
", Translate("def add(a, b):
    print(a)
def mul(a, b):
    return a * b
"))
        Assert.EndsWith("    Private Sub m(self)
        Console.WriteLine(""m"")
    End Sub
End Class
", Translate("class C:
    def m(self):
        print('m')
"))
    End Sub

    <Fact>
    Sub OneLineDocstringLeavesTheFollowingLinesAsCode()
        Assert.Contains("""""""
    return a + b
End Function", Translate("def add(a, b):
    """"""Add two numbers.""""""
    return a + b
"))
        ' The lines of a multi-line docstring become apostrophe comments, so the print inside it
        ' is not run.
        Assert.Contains("    'Console.WriteLine(a)
    '""
    return a", Translate("def add(a):
    """"""Add
    print(a)
    """"""
    return a
"))
        ' Keywords such as for, while, class and try inside a docstring open no blocks.
        Assert.Equal("Private Sub f(a)
    '""
    '    for each item, while the class is set, try it
    '""
    Console.WriteLine(a)
End Sub
", Translate("def f(a):
    """"""
    for each item, while the class is set, try it
    """"""
    print(a)
"))
    End Sub

End Class
