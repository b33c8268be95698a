' The program keeps its state in module variables, so no two tests may run at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module TestState

    ''' <summary>
    ''' Points strPath at a new empty folder, ending in "\" as the program's own does.
    ''' </summary>
    Function NewStrPath() As String
        Dim dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        strPath = dir & "\"
        Return dir
    End Function

    Function SampleLogbook() As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "hamlog.hdb")
    End Function

    Sub SetVariable(ByVal name As String, ByVal value As Object)
        GetType(Module1).GetField(name).SetValue(Nothing, value)
    End Sub

    Function GetVariable(ByVal name As String) As Object
        Return GetType(Module1).GetField(name).GetValue(Nothing)
    End Function

End Module
