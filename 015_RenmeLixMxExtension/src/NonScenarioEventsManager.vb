Imports ESRI.ArcGIS.Carto
Imports RenmeLix.Analysis

''' <summary>
''' Follows the data frames of the analysis document that are not scenarios, by name, so that
''' CVArcMapDocument can tell which one was removed and report renames (MapNameChanged).
''' </summary>
Friend Class NonScenarioEventsManager
    Implements IDisposable

    Private _Doc As CVArcMapDocument
    ''' <summary>Each followed map with the name it had when last seen.</summary>
    Private _Maps As New Dictionary(Of IMap, String)

    Public Event MapNameChanged(ByVal sender As Object, ByVal e As DataFrameRenamedEventArgs)

    Public Sub New(ByVal doc As CVArcMapDocument)
        _Doc = doc
        ' The frames already in the document that are not scenarios are followed from the start.
        For i As Integer = 0 To doc.MapCount - 1
            Dim map As IMap = TryCast(doc.GetMap(i), IMap)
            If map IsNot Nothing AndAlso (doc.Analysis Is Nothing OrElse Not doc.Analysis.Scenarios.Contains(map.Name)) Then AddNonScenarioEvents(map)
        Next
    End Sub

    Public Sub AddNonScenarioEvents(ByVal map As IMap)
        If map Is Nothing OrElse _Maps.ContainsKey(map) Then Exit Sub
        _Maps.Add(map, map.Name)
    End Sub

    Public Sub DeleteNonScenarioEvents(ByVal sName As String)
        For Each map As IMap In New List(Of IMap)(_Maps.Keys)
            If String.Compare(_Maps(map), sName, True) = 0 Then _Maps.Remove(map)
        Next
    End Sub

    ''' <summary>
    ''' The name of the followed frame that is no longer among the document's frame names, or ""
    ''' when none is missing.
    ''' </summary>
    Public Function NonScenarioDeleted(ByVal lstMaps As ArrayList) As String
        For Each sName As String In _Maps.Values
            If Not lstMaps.Contains(sName) Then Return sName
        Next
        Return ""
    End Function

    ''' <summary>Raises MapNameChanged for each followed frame renamed since it was last seen.</summary>
    Public Sub UpdateMapName()
        For Each map As IMap In New List(Of IMap)(_Maps.Keys)
            Dim sOld As String = _Maps(map)
            If map.Name <> sOld Then
                _Maps(map) = map.Name
                RaiseEvent MapNameChanged(Me, New DataFrameRenamedEventArgs(False, sOld, map.Name))
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Maps.Clear()
        _Doc = Nothing
    End Sub
End Class
