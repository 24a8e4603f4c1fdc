''' <summary>
''' Checks how Python assignments and for loops come out in VB. Each assigned name shown here gets a
''' Private declaration ahead of the code, typed from the value it is first given. Each test passes
''' Python text through Translate and looks for fragments of the result.
''' </summary>
Public Class AssignmentTests

    <Fact>
    Sub RangeLoopsCountAndOtherLoopsUseEach()
        Dim vb As String = Translate("for i in range(10):
    print(i)
for i in range(n):
    print(i)
for i in range(1, n + 1):
    print(i)
for x in items:
    print(x)
")
        ' range(10) gives the bound 9, one below the stop.
        Assert.Contains("For i = 0 To 9
", vb)
        Assert.Contains("For i = 0 To n - 1
", vb)
        ' The stop is copied as text with "- 1" added, so range(1, n + 1) gives n + 1 - 1 rather
        ' than n.
        Assert.Contains("For i = 1 To n + 1 - 1
", vb)
        Assert.Contains("For Each x in items
", vb)
    End Sub

    <Fact>
    Sub OnlyACommaOutsideCallsAndStringsSplitsAnAssignment()
        Dim vb As String = Translate("n = random.randint(1, 6)
c = max(min(a, b), 3)
msg = name + ', ' + name
a, b = 1, 2
")
        Assert.StartsWith("Private n As Integer
Private c As Object
Private msg As String
Private a As Integer
Private b As Integer
", vb)
        ' randint(1, 6) becomes a Rnd expression. Commas inside a call or a string stay where they
        ' are, and only the tuple assignment is split into separate lines.
        Assert.Contains("n = Int(Rnd() * 6) + 1
c = max(min(a, b), 3)
msg = name + "", "" + name
a = 1
", vb)
    End Sub

    <Fact>
    Sub ListsStartEmptyAndGrowWithAdd()
        Dim vb As String = Translate("items = []
items = items + [7]
items = items + [42]
")
        Assert.StartsWith("Private items As List (Of Object)
", vb)
        ' An empty list literal becomes a new List(Of Object), and adding a one-item list becomes
        ' Add with that item.
        Assert.Contains("items = New List(Of Object)
items.Add(7)
items.Add(42)
", vb)
    End Sub

End Class
