Imports RenmeLix.Analysis

''' <summary>
''' Custom scripts are geoprocessing tools of a toolbox (toolbox.tbx\ToolName). Reading a toolbox
''' and running its tools needs the ArcGIS geoprocessing engine; without it both fail, and the
''' document's callers report the script as not usable.
''' </summary>
Friend Class CVCustomScripts

    Public Shared Function ReadCustomToolBox(ByVal ScriptName As String) As ICVCustomScriptDefinition
        If String.IsNullOrEmpty(ScriptName) Then Return Nothing
        Throw New NotSupportedException("The toolbox " & IO.Path.GetDirectoryName(ScriptName) & " cannot be read: the geoprocessing engine is not available.")
    End Function

    Public Shared Function ExecuteCustomTool(ByVal script As ICVCustomScriptDefinition, ByVal Analysis As ICVAnalysis) As Object
        If script Is Nothing Then Return Nothing
        Throw New NotSupportedException("The tool " & script.ToolName & " cannot be run: the geoprocessing engine is not available.")
    End Function

End Class
