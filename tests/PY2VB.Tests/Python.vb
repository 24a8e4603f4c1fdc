' PythonRead keeps its scan state at module level, so no two tests may run at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Python

    ''' <summary>
    ''' Writes the Python source to a temporary .py file and returns its translation, with line
    ''' feeds alone between the lines.
    ''' </summary>
    Function Translate(ByVal source As String) As String
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName() + ".py")
        IO.File.WriteAllText(file, source)
        Try
            Return PY2VB.Module1.PythonRead(file).Replace(vbCr, "")
        Finally
            IO.File.Delete(file)
        End Try
    End Function

End Module
