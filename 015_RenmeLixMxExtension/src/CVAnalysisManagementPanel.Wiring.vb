Imports RenmeLix.Analysis

''' <summary>
''' The wiring piece of CVAnalysisManagementPanel: the events of the panel's analysis that the
''' other pieces handle (renamed components and analysis, the analysis closing).
''' </summary>
Partial Public Class CVAnalysisManagementPanel

    Private Sub AddAnalysisEventHandlers()
        If _Analysis Is Nothing Then Exit Sub
        AddHandler _Analysis.ComponentRenamed, AddressOf _Analysis_ComponentRenamed
        AddHandler _Analysis.AnalysisRenamed, AddressOf _AnalysisEvents_AnalysisRenamed
        AddHandler _Analysis.AnalysisClosed, AddressOf _AppMan_AnalysisClosed
    End Sub

    Private Sub RemoveAnalysisEventHandlers()
        If _Analysis Is Nothing Then Exit Sub
        RemoveHandler _Analysis.ComponentRenamed, AddressOf _Analysis_ComponentRenamed
        RemoveHandler _Analysis.AnalysisRenamed, AddressOf _AnalysisEvents_AnalysisRenamed
        RemoveHandler _Analysis.AnalysisClosed, AddressOf _AppMan_AnalysisClosed
    End Sub

End Class
