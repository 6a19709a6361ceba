Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework

''' <summary>
''' The wiring half of CVArcMapDocument: ArcMap's document events, the page layout's focus map
''' change and the focus map's display transformation are forwarded to the Doc_* handlers.
''' </summary>
Partial Public Class CVArcMapDocument

    Private Sub WireDocEvents(ByVal doc As IMxDocument)
        If doc Is Nothing Then Exit Sub
        Dim ev As IDocumentEvents_Event = TryCast(doc, IDocumentEvents_Event)
        If ev IsNot Nothing Then
            AddHandler ev.ActiveViewChanged, AddressOf Doc_ActiveViewChanged
            AddHandler ev.MapsChanged, AddressOf Doc_MapsChanged
            AddHandler ev.BeforeCloseDocument, AddressOf Doc_BeforeClose
            AddHandler ev.CloseDocument, AddressOf Doc_Close
        End If
        _PageLayout = TryCast(doc.PageLayout, PageLayout)
        If _PageLayout IsNot Nothing Then AddHandler _PageLayout.FocusMapChanged, AddressOf _PageLayout_FocusMapChanged

        Dim av As IActiveView = TryCast(doc.FocusMap, IActiveView)
        If av IsNot Nothing Then _DisplayTransform = TryCast(av.ScreenDisplay.DisplayTransformation, ESRI.ArcGIS.Display.DisplayTransformation)
        AddDisplayTransformEventHandlers()

        ' Non-scenario data frames are followed for renames and removals.
        _NSEMgr = New NonScenarioEventsManager(Me)
        AddNseMgrEventHandlers()
        _MapCount = doc.Maps.Count
    End Sub

    Private Sub UnwireDocEvents(ByVal doc As IMxDocument)
        If doc Is Nothing Then Exit Sub
        Dim ev As IDocumentEvents_Event = TryCast(doc, IDocumentEvents_Event)
        If ev IsNot Nothing Then
            RemoveHandler ev.ActiveViewChanged, AddressOf Doc_ActiveViewChanged
            RemoveHandler ev.MapsChanged, AddressOf Doc_MapsChanged
            RemoveHandler ev.BeforeCloseDocument, AddressOf Doc_BeforeClose
            RemoveHandler ev.CloseDocument, AddressOf Doc_Close
        End If
        If _PageLayout IsNot Nothing Then RemoveHandler _PageLayout.FocusMapChanged, AddressOf _PageLayout_FocusMapChanged
        RemoveDisplayTransformEventHandlers()
        RemoveNseMgrEventHandlers()
    End Sub

    Private Sub AddDisplayTransformEventHandlers()
        Dim ev As ESRI.ArcGIS.Display.ITransformEvents_Event = TryCast(_DisplayTransform, ESRI.ArcGIS.Display.ITransformEvents_Event)
        If ev IsNot Nothing Then AddHandler ev.VisibleBoundsUpdated, AddressOf _DisplayTransform_VisibleBoundsUpdated
    End Sub

    Private Sub RemoveDisplayTransformEventHandlers()
        Dim ev As ESRI.ArcGIS.Display.ITransformEvents_Event = TryCast(_DisplayTransform, ESRI.ArcGIS.Display.ITransformEvents_Event)
        If ev IsNot Nothing Then RemoveHandler ev.VisibleBoundsUpdated, AddressOf _DisplayTransform_VisibleBoundsUpdated
    End Sub

    ''' <summary>
    ''' Stops following ArcMap's document without touching its maps: the extension calls this
    ''' when the analysis closes while ArcMap keeps the document.
    ''' </summary>
    Friend Sub Detach()
        UnwireDocEvents(_Doc)
        If _NSEMgr IsNot Nothing Then _NSEMgr.Dispose()
        _NSEMgr = Nothing
        _Doc = Nothing
    End Sub

End Class
