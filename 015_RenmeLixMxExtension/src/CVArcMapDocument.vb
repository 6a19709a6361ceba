' Adapts an ArcMap document to the ICVDocument interface so the analysis layer can drive it, and
' keeps every scenario's data frame in step with the others. Document events arrive in the handler
' methods: view switches, frames added or removed, focus changes and visible-bounds changes. Each
' handler checks the analysis's ActiveDocumentEvents flags, then conforms frames, raises this
' class's own events or rewires handlers. Methods that change the document themselves save those
' flags, set them to None and restore them afterwards, so their own changes are not handled as
' user actions. Shared state includes the last active scenario ID, the shared extent with its
' re-entry guard, and a map count that tells added frames from removed ones. Start must run after
' construction to wire events and pick the initial scenario, and Dispose unwires events and tears
' the layers down.
Imports System.Windows.Forms
Imports System.Environment
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.SystemUI

Imports RenmeLix.Analysis
Imports RenmeLix.Utility
Imports RenmeLix.BasicUI
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.ComponentModel

Partial Public Class CVArcMapDocument
    Implements ICVDocument

#Region "Variables"
    ''' <summary>
    ''' The analysis whose scenarios own the data frames; most methods use it without a Nothing
    ''' check, so it must be set before Start runs or any document event arrives.
    ''' </summary>
    Private _Analysis As ICVAnalysis
    ''' <summary>
    ''' Looked up once in the constructor through the document's parent application; stays Nothing
    ''' when the constructor was given a Nothing document.
    ''' </summary>
    Private _AlertsDrawingMgr As ICVAlertsDrawingManager
    Private _Doc As IMxDocument
    ''' <summary>
    ''' Re-entry guard for extent changes. It is true while this class itself sets the focus map's
    ''' extent or stores bounds reported by the display, so the Extent setter and the
    ''' VisibleBoundsUpdated handler do not feed each other in a loop.
    ''' </summary>
    Private _bMyExtentChange As Boolean
    ''' <summary>
    ''' Extent shared by all scenario frames; it is pushed onto the focus map, and copied into other
    ''' frames when they are conformed or activated.
    ''' </summary>
    Private _Extent As ICVExtent
    ''' <summary>
    ''' ID of the scenario whose frame was focused last; Guid.Empty until Start or a focus or view
    ''' change records one. That scenario's map is the template when other frames are conformed.
    ''' </summary>
    Private _lastActiveScenario As Guid

    Private _myMapChange As Boolean

    ''' <summary>
    ''' Display transformation of the current focus map, whose VisibleBoundsUpdated event is
    ''' handled; it is replaced on every focus map change.
    ''' </summary>
    Private _DisplayTransform As ESRI.ArcGIS.Display.DisplayTransformation
    Private _PageLayout As PageLayout

    ''' <summary>
    ''' Tracks data frames that are not scenarios; its MapNameChanged event is forwarded as
    ''' DataFrameRenamed.
    ''' </summary>
    Private _NSEMgr As NonScenarioEventsManager
    ''' <summary>
    ''' Scenario whose frame removal was cancelled, held until the undo timer restores it.
    ''' </summary>
    Private _UndoScenario As ICVScenario
    ''' <summary>
    ''' Set by the first failure in UpdateMapNames, so the periodic name check stops and its error
    ''' message appears only once.
    ''' </summary>
    Private _bMapError As Boolean
    ''' <summary>
    ''' Map count seen at the last MapsChanged handling; a higher or lower current count tells an
    ''' added frame from a removed one.
    ''' </summary>
    Private _MapCount As Integer
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Runs the document-only constructor first, then attaches the analysis.
    ''' </summary>
    Public Sub New(ByVal analysis As ICVAnalysis, ByVal doc As ESRI.ArcGIS.ArcMapUI.IMxDocument)
        Me.New(doc)
        _Analysis = analysis
    End Sub

    ''' <summary>
    ''' Field initializers, including the undo timer's, run before this body, so the timer already
    ''' exists when its Tick handler is attached here.
    ''' </summary>
    Public Sub New(ByVal doc As ESRI.ArcGIS.ArcMapUI.IMxDocument)
        _Doc = doc
        If Not doc Is Nothing Then
            _AlertsDrawingMgr = ArcHelper.GetS360Extension(CType(_Doc, ESRI.ArcGIS.Framework.IDocument).Parent)
        End If

        AddHandler _UndoTimer.Tick, AddressOf UndoTimer_Tick

        _myMapChange = False
        _lastActiveScenario = Guid.Empty

    End Sub

    ''' <summary>
    ''' Each add subscribes the handler once more, so every add should be paired with a removal.
    ''' Both helpers do nothing while no non-scenario manager exists.
    ''' </summary>
    Private Sub AddNseMgrEventHandlers()
        If _NSEMgr Is Nothing Then Exit Sub
        AddHandler _NSEMgr.MapNameChanged, AddressOf Me._NSEMgr_MapNameChanged
    End Sub

    Private Sub RemoveNseMgrEventHandlers()
        If _NSEMgr Is Nothing Then Exit Sub
        RemoveHandler _NSEMgr.MapNameChanged, AddressOf Me._NSEMgr_MapNameChanged
    End Sub
#End Region

#Region "Public Function Start"

    ''' <summary>
    ''' Wires the document events first. Only on the first start with an analysis present does it
    ''' pick the last active scenario: the scenario named like the focus map if one exists,
    ''' otherwise the base scenario. That scenario's map is then the template for conforming the
    ''' others.
    ''' </summary>
    Public Sub Start() Implements ICVDocument.Start
        WireDocEvents(_Doc)

        If _lastActiveScenario = Guid.Empty AndAlso Not Analysis Is Nothing Then
            If Analysis.Scenarios.Contains(_Doc.FocusMap.Name) Then
                _lastActiveScenario = Analysis.Scenarios(_Doc.FocusMap.Name).ID
            Else
                _lastActiveScenario = Analysis.Scenarios.BaseScenario.ID
            End If
        End If

        ' Every scenario whose ID differs from the last active one is conformed to its map, and
        ' every scenario, including the active one, gets the dynamic layer update.
        For Each scenario As ICVScenario In Analysis.Scenarios
            If Not scenario.ID.Equals(_lastActiveScenario) Then
                ArcHelper.ConformDataFrame(Analysis, scenario.Map, Analysis.Scenarios(_lastActiveScenario).Map)
            End If

            RenmeLix.Analysis.ArcHelper.UpdateDynamicLayerDefinitions(Analysis, scenario.Map)
        Next
    End Sub
#End Region

#Region "Public Sub Dispose"

    ''' <summary>
    ''' Document events are unwired first so the teardown below does not reach the handlers. A
    ''' failure on one layer is ignored and the loop moves on, while a failure anywhere else
    ''' silently skips the remaining maps.
    ''' </summary>
    Public Sub Dispose() Implements ICVDocument.Dispose
        UnwireDocEvents(_Doc)
        _Analysis = Nothing

        Try
            ' Layers are enumerated by this UID with recursion into group layers (the True
            ' argument), so nested layers are disconnected as well before each map is cleared.
            Dim uidMapLayer As New UID
            uidMapLayer.Value = "{6CA416B1-E160-11D2-9F4E-00C04F6BC78E}"

            Dim map As ESRI.ArcGIS.Carto.IMap
            Dim layers As ESRI.ArcGIS.Carto.IEnumLayer
            Dim layer As ESRI.ArcGIS.Carto.IDataLayer2

            For i As Integer = 0 To _Doc.Maps.Count - 1
                map = _Doc.Maps.Item(i)
                layers = map.get_Layers(uidMapLayer, True)
                layers.Reset()
                layer = layers.Next
                While Not layer Is Nothing
                    Try
                        layer.Disconnect()
                    Catch
                    End Try
                    layer = layers.Next
                End While
                map.ClearLayers()

                map = Nothing
                layers = Nothing
                layer = Nothing

            Next
            _Doc.Maps.Reset()
        Catch
        End Try

        _Doc = Nothing

        ' References are dropped before a collection is forced, so the COM objects they held are
        ' released now rather than at some later collection.
        If Not _NSEMgr Is Nothing Then _NSEMgr.Dispose()
        _NSEMgr = Nothing

        _PageLayout = Nothing
        _DisplayTransform = Nothing
        GC.Collect()
    End Sub
#End Region

#Region "Public Properties"
    Public Property Analysis() As ICVAnalysis Implements ICVDocument.Analysis
        Get
            Return _Analysis
        End Get
        Set(ByVal Value As ICVAnalysis)
            _Analysis = Value
        End Set
    End Property
#End Region

#Region "Public Script Functions"
    ''' <summary>
    ''' Any failure from the script runner, whatever its cause, is reported as a warning-level
    ''' ArcException that names the script; the original exception is not attached.
    ''' </summary>
    Public Function ExecuteCustomScript(ByVal Script As ICVCustomScriptDefinition) As Object Implements ICVDocument.ExecuteCustomScript
        Try
            Return CVCustomScripts.ExecuteCustomTool(Script, Analysis)
        Catch
            Throw New ArcException("There was an error executing custom script " & Script.Name & ".  Check that this is a valid script.", ecv_ErrorLevel.Warning)
        End Try

    End Function

#End Region

#Region "Public Properties and Methods to access the ESRI.ArcGIS.ArcMapUI.MxDocument and ArcGIS System Windows Application"

    ''' <summary>
    ''' The setter accepts only an object that also implements IMxDocument, because the rest of the
    ''' class uses the stored value as an IMxDocument.
    ''' </summary>
    Public Property Document() As ESRI.ArcGIS.Framework.IDocument Implements ICVDocument.Document
        Get
            Return _Doc
        End Get
        Set(ByVal Value As ESRI.ArcGIS.Framework.IDocument)
            If Not TypeOf Value Is IMxDocument Then Throw New ArgumentException("Argument must be of type ArcMapUI.IMxDocument")
            _Doc = Value
        End Set
    End Property

    ''' <summary>
    ''' IPersistFile.IsDirty returns S_OK (0) when the document has unsaved changes and S_FALSE
    ''' otherwise, so 0 maps to True. Setting True or False marks the document dirty or clean
    ''' through the framework interfaces, and either failure is rethrown as a critical
    ''' AnalysisException.
    ''' </summary>
    Public Property Dirty() As Boolean Implements ICVDocument.Dirty
        Get
            If CType(_Doc, UCOMIPersistFile).IsDirty = 0 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Try
                    CType(_Doc, ESRI.ArcGIS.Framework.IDocumentDirty).SetDirty()

                Catch ex As Exception
                    Throw New AnalysisException("SetMxDocmentDirty error...", ex, ecv_ErrorLevel.Critical)
                End Try

            Else
                Try
                    CType(_Doc, ESRI.ArcGIS.Framework.IDocumentDirty2).SetClean()
                Catch ex As Exception
                    Throw New AnalysisException("SetMxDocmentClean error...", ex, ecv_ErrorLevel.Critical)
                End Try
            End If

        End Set
    End Property

    ''' <summary>
    ''' True when the page layout is the active view rather than a single data frame. Several
    ''' methods use this to choose between setting the layout's focus map and replacing the active
    ''' view.
    ''' </summary>
    Public ReadOnly Property InLayoutView() As Boolean Implements ICVDocument.InLayoutView
        Get
            Return (TypeOf (_Doc.ActiveView) Is IPageLayout)
        End Get
    End Property

#End Region

#Region "Public Methods for dealing with custom scripts..."

    Public Function GetCustomScript(ByVal ScriptName As String) As RenmeLix.Analysis.ICVCustomScriptDefinition Implements ICVDocument.GetCustomScript
        Return CVCustomScripts.ReadCustomToolBox(ScriptName)
    End Function

#End Region

#Region "Public Functions for Saving and Refreshing the ESRI.ArcGIS.ArcMapUI.MxDocument"

#Region "Public Save Methods"

    ''' <summary>
    ''' Passing Nothing selects the save-in-place branch of the overload below.
    ''' </summary>
    Public Sub Save() Implements ICVDocument.Save
        Me.Save(Nothing)
    End Sub

    ''' <summary>
    ''' A Nothing or empty name saves to the document's current file; any other name is used for
    ''' Save As. CVState's IsAnalysis flag is set before either save call. Failures are rethrown as
    ''' critical ArcExceptions, and the Save As message includes the file name.
    ''' </summary>
    Public Sub Save(ByVal FileName As String) Implements ICVDocument.Save
        If String.IsNullOrEmpty(FileName) Then
            Try
                CVState.Instance().IsAnalysis = True
                IDocument.Parent.SaveDocument(Nothing)
            Catch ex As Exception
                Throw New ArcException("Cannot save document", ex, ecv_ErrorLevel.Critical)
            End Try
        Else
            Try
                CVState.Instance().IsAnalysis = True
                ' A name without an extension gets ".mxd": "Plan" becomes "Plan.mxd", while
                ' "Plan.v2" is kept as given because GetExtension returns ".v2".
                If IO.Path.GetExtension(FileName) = "" Then FileName += ".mxd"

                IDocument.Parent.SaveAsDocument(FileName, False)
            Catch ex As Exception
                Throw New ArcException("Can't save document: " & NewLine & FileName, ex, ecv_ErrorLevel.Critical)
            End Try
        End If
    End Sub

#End Region

#End Region

#Region "Public Method for ArcScan"
    ''' <summary>
    ''' Each tick checks again that scenario and non-scenario names still match their data frames.
    ''' </summary>
    Public Sub Tick() Implements ICVDocument.Tick
        UpdateMapNames()
    End Sub
#End Region

#Region "Public Methods for map environment (extents, datums, datum transformations, etc...)"

    ''' <summary>
    ''' Setting stores the value. Unless the guard is already up, it also copies the value into a
    ''' new envelope on the focus map and refreshes it with the guard raised, so the
    ''' VisibleBoundsUpdated event caused by that refresh is ignored. ExtentChanged is raised in
    ''' both cases.
    ''' </summary>
    Public Property Extent() As ICVExtent Implements ICVDocument.Extent
        Get
            Return _Extent
        End Get
        Set(ByVal Value As ICVExtent)
            _Extent = Value

            If (Not _bMyExtentChange) AndAlso (Not _Doc Is Nothing) Then
                _bMyExtentChange = True

                Try
                    Dim e As IEnvelope = New EnvelopeClass
                    e.XMax = _Extent.XMax
                    e.XMin = _Extent.XMin
                    e.YMax = _Extent.YMax
                    e.YMin = _Extent.YMin

                    Dim av As IActiveView = _Doc.FocusMap

                    av.Extent = e
                    av.Refresh()
                Finally
                    ' Resetting in Finally keeps the guard from staying on when assigning or
                    ' refreshing throws. A guard left on would make the setter stop moving the map
                    ' and the bounds handler stop reporting.
                    _bMyExtentChange = False
                End Try
            End If

            OnExtentChanged(EventArgs.Empty)
        End Set
    End Property

    ''' <summary>
    ''' Builds a new envelope from the shared extent on every call, and returns Nothing before any
    ''' extent has been stored; ActivateMap checks for that case.
    ''' </summary>
    Private Function GetExtentEnvelope() As IEnvelope
        If _Extent Is Nothing Then Return Nothing

        Dim e As New EnvelopeClass
        e.XMax = _Extent.XMax
        e.XMin = _Extent.XMin
        e.YMax = _Extent.YMax
        e.YMin = _Extent.YMin

        Return e
    End Function

#End Region


#Region "Public Methods for Finding & activating Maps/DataFrames"
    ''' <summary>
    ''' Compares names case-insensitively and returns the first match in document order, so with
    ''' frames "Base" and "BASE" only the first is ever found. Returns Nothing when no document is
    ''' attached or nothing matches.
    ''' </summary>
    Public Function FindMap(ByVal sName As String) As ESRI.ArcGIS.Carto.IBasicMap Implements ICVDocument.FindMap
        If Not _Doc Is Nothing Then
            Dim iCt As Integer = 0
            Dim sFindName As String = Nothing
            Dim map As ESRI.ArcGIS.Carto.IMap = Nothing

            sFindName = sName.ToLower
            For iCt = 0 To _Doc.Maps.Count - 1
                map = _Doc.Maps.Item(iCt)
                If map.Name.ToLower = sFindName Then
                    Return map
                End If
            Next
        End If

        Return Nothing
    End Function

#End Region

#Region "Public Methods for Adding, Deleting and Refreshing Maps and DataFrames"

#Region "Public Methods for Adding and Deleting Maps and DataFrames"
    ''' <summary>
    ''' Document events are off for the whole deletion and restored in Finally, so the MapsChanged
    ''' handling does not run and _MapCount is updated here instead. A document with a single frame
    ''' is left untouched, and the user is told why.
    ''' </summary>
    Public Sub DeleteMap(ByVal sName As String) Implements ICVDocument.DeleteMap
        Dim analysisDocumentEvents As RenmeLix.Analysis.ecv_DocumentEvents
        Dim currentAnalysis As ICVAnalysis = Me.Analysis

        analysisDocumentEvents = currentAnalysis.ActiveDocumentEvents
        currentAnalysis.ActiveDocumentEvents = ecv_DocumentEvents.None

        Try
            If _Doc.Maps.Count > 1 Then
                Dim delMap As IBasicMap = FindMap(sName)

                If Not delMap Is Nothing Then
                    Dim i As Integer = 0
                    For i = 0 To _Doc.Maps.Count - 1
                        If delMap Is _Doc.Maps.Item(i) Then
                            Exit For
                        End If
                    Next

                    Dim av As IActiveView = _Doc.ActiveView
                    Dim ActivateID As Integer = 0
                    ' The frame before the deleted one becomes active, or the next frame when the
                    ' first is deleted. With frames A, B and C, deleting B (index 1) activates A
                    ' (index 0), and deleting A activates B (index 1). Focus moves away before the
                    ' frame is removed.
                    If i = 0 Then
                        ActivateID = 1
                    Else
                        ActivateID = i - 1
                    End If

                    If (TypeOf (av) Is IPageLayout) Then
                        av.FocusMap = _Doc.Maps.Item(ActivateID)
                    Else
                        _Doc.ActiveView = _Doc.Maps.Item(ActivateID)
                    End If

                    'Remove the frame for the DataFrame
                    Dim gc As IGraphicsContainer = _Doc.PageLayout
                    ' The data frame is deleted by removing its frame element from the page
                    ' layout; when no frame element is found, nothing is removed.
                    Dim delFrame As IFrameElement = gc.FindFrame(delMap)

                    If Not delFrame Is Nothing Then
                        gc.DeleteElement(delFrame)
                    End If

                    _MapCount = _Doc.Maps.Count

                    _Doc.ActivatedView.Refresh()
                    _Doc.CurrentContentsView.Refresh(0)
                End If
            Else
                RenmeLix.BasicUI.MessageBox.Show(AppWindow, "Can't delete data frame.  ArcMap must have at least one data frame.", "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            Throw New ArcException("Error deleting dataframe", ex, ecv_ErrorLevel.Critical)
        Finally
            currentAnalysis.ActiveDocumentEvents = analysisDocumentEvents
        End Try
    End Sub

    ''' <summary>
    ''' Creates a map with the given name and wraps it in a map frame placed at page coordinates
    ''' (0,0) to (5,5), added to the layout at position 0. In layout view the new map becomes the
    ''' layout's focus map; in data view it replaces the active view. Any failure becomes a critical
    ''' ArcException.
    ''' </summary>
    Public Function NewMap(ByVal sName As String) As ESRI.ArcGIS.Carto.IBasicMap Implements ICVDocument.NewMap
        Try
            Dim createdMap As ESRI.ArcGIS.Carto.IMap = New ESRI.ArcGIS.Carto.Map
            createdMap.Name = sName

            'Add a Frame
            Dim newMapFrame As New ESRI.ArcGIS.Carto.MapFrame
            newMapFrame.Map = createdMap

            'Set the New Frames geometry
            Dim newFrameEnv As IEnvelope = New Envelope
            newFrameEnv.PutCoords(0, 0, 5, 5)

            Dim newElement As IElement = newMapFrame
            newElement.Geometry = newFrameEnv

            'Add the frame to the Graphics Conatiner for layout.
            CType(_Doc.PageLayout, ESRI.ArcGIS.Carto.IGraphicsContainer).AddElement(newElement, 0)

            Dim av As IActiveView = _Doc.ActiveView
            If (TypeOf (av) Is IPageLayout) Then
                av.FocusMap = createdMap
            Else

                ' The document-event flags are captured before the view switch and put back
                ' afterwards, so whatever handlers did to them during the switch is undone.
                Dim ecv_events As ecv_DocumentEvents = Me.Analysis.ActiveDocumentEvents

                Try
                    _Doc.ActiveView = createdMap
                Catch ex As Exception
                    Throw ex
                Finally
                    Me.Analysis.ActiveDocumentEvents = ecv_events
                End Try
            End If

            ' Refreshes the view captured before the switch, then the table of contents.
            av.Refresh()
            _Doc.CurrentContentsView.Refresh(0)
            Return createdMap

        Catch ex As Exception
            Throw New ArcException("Error adding dataframe", ex, ecv_ErrorLevel.Critical)
        End Try
    End Function

    ''' <summary>
    ''' The index is zero-based in document order, and no range check is made here.
    ''' </summary>
    Public Function GetMap(ByVal iIndex As Integer) As ESRI.ArcGIS.Carto.IBasicMap Implements ICVDocument.GetMap
        If Not _Doc Is Nothing Then
            Return _Doc.Maps.Item(iIndex)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Zero when no document is attached.
    ''' </summary>
    Public ReadOnly Property MapCount() As Integer Implements ICVDocument.MapCount
        Get
            If Not _Doc Is Nothing Then
                Return _Doc.Maps.Count
            End If

            Return 0
        End Get
    End Property

#End Region

#Region "Public Refresh View method"
    ''' <summary>
    ''' Redraws only the geography phase of the active view, limited to the given item.
    ''' </summary>
    Public Sub RefreshView(ByVal Item As Object) Implements ICVDocument.RefreshView
        _Doc.ActiveView.PartialRefresh(ESRI.ArcGIS.Carto.esriViewDrawPhase.esriViewGeography, Item, Nothing)
    End Sub
#End Region

#Region "Public CurrentTOC as IContentsView"
    ''' <summary>
    ''' Table of contents currently shown; this property is not part of ICVDocument.
    ''' </summary>
    Public ReadOnly Property CurrentTOC() As IContentsView
        Get
            Return _Doc.CurrentContentsView
        End Get
    End Property
#End Region

#End Region

#Region "Public Property AlertsDrawingManager as ICVAlertsDrawingManager"
    ''' <summary>
    ''' Nothing when the constructor was given a Nothing document.
    ''' </summary>
    Public ReadOnly Property AlertsDrawingManager() As ICVAlertsDrawingManager Implements ICVDocument.AlertsDrawingManager
        Get
            Return _AlertsDrawingMgr
        End Get
    End Property
#End Region

#Region "Change Data Frame Layers"

    ''' <summary>
    ''' Makes every scenario frame other than the template match it, gives each the shared extent
    ''' and refreshes it. Document events are suppressed meanwhile so these changes are not handled
    ''' again, and the previous flags come back even on failure.
    ''' </summary>
    Private Sub ConformAllDataFrames(ByVal templateMap As IMap)
        Dim analysisDocumentEvents As RenmeLix.Analysis.ecv_DocumentEvents = Me.Analysis.ActiveDocumentEvents

        Me.Analysis.ActiveDocumentEvents = ecv_DocumentEvents.None

        Try
            For Each scenario As ICVScenario In Me.Analysis.Scenarios
                If scenario.Map IsNot templateMap Then
                    ArcHelper.ConformDataFrame(Me.Analysis, scenario.Map, templateMap)
                    CType(scenario.Map, IActiveView).Extent = GetExtentEnvelope()
                    CType(scenario.Map, IActiveView).Refresh()
                End If
            Next
        Finally
            Me.Analysis.ActiveDocumentEvents = analysisDocumentEvents
        End Try
    End Sub

    ''' <summary>
    ''' For a scenario frame, this first copies layer names from the ArcGIS layers into the analysis
    ''' layers. Then, in layout view only, it spreads the change to the other scenario frames.
    ''' Errors are shown rather than thrown, and MapContentsChanged is raised on the analysis in
    ''' every case.
    ''' </summary>
    Public Sub MapContentsChanged(ByVal MapFrameName As String, ByVal conformAllLayers As Boolean) Implements ICVDocument.MapContentsChanged
        Try
            If Me.Analysis.Scenarios.Contains(MapFrameName) = True Then
                Dim nameDictionary As IDictionary = Nothing
                Dim layerName As String = Nothing
                Dim layer As ICVLayer = Nothing

                'check to see if all names in ambiguity resolution list for this layer, if layer is found and renamed
                nameDictionary = RenmeLix.Analysis.ArcHelper.GetDataLayerNames(Analysis.Scenarios(MapFrameName).Map)
                ' Keys are analysis layer indexes; negative keys have no analysis layer and are
                ' skipped.
                For Each index As Integer In nameDictionary.Keys
                    If index >= 0 Then
                        layer = Analysis.Layers(index)
                        layerName = Convert.ToString(nameDictionary(index))

                        If Not layer Is Nothing AndAlso layer.Name <> layerName Then
                            Analysis.Layers.RenameLayerWrapper(layer.Name, layerName)

                            ' If the analysis layer's name still differs after the rename, that
                            ' name is written back onto the ArcGIS layer in this frame so both
                            ' agree. For example, if the frame says "Roads" and the analysis layer
                            ' ends up as "Roads 2", the frame's layer becomes "Roads 2".
                            If (layer.Name <> layerName) Then
                                Dim arcLayer As ILayer
                                arcLayer = TryCast(layer.GetArcLayer(MapFrameName), ILayer)
                                If Not arcLayer Is Nothing Then
                                    arcLayer.Name = layer.Name
                                    RefreshTOC(arcLayer)
                                End If
                            End If
                        End If
                    End If
                Next

                If InLayoutView Then  'update the layout view with changes
                    Dim list As List(Of Integer) = Analysis.Scenarios(MapFrameName).GetLayers_DrawingDirty
                    ' With no drawing-dirty layers, or when everything must be conformed, all
                    ' frames are conformed to this one; a non-forced update is skipped while the
                    ' tool with that UID is current. With dirty layers, only those are conformed,
                    ' falling back to every frame when that returns False.
                    If list.Count = 0 Or conformAllLayers Then

                        If conformAllLayers OrElse Not ArcHelper.IsCurrentTool(Me.Document.Parent, "{867C6BDC-DB38-485C-B56C-BD912D0CAD74}") Then  'placement tool
                            ConformAllDataFrames(Analysis.Scenarios(MapFrameName).Map)
                        End If
                    Else  'update specific layers
                        If RenmeLix.Analysis.ArcHelper.ConformLayers(Analysis, MapFrameName, list, True) = False Then
                            ConformAllDataFrames(Me.Analysis.Scenarios.Item(MapFrameName).Map)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Try
                ' The throw and catch turn the error into a CVApplicationException shown to the
                ' user; it is caught here only as a CVException.
                Throw New CVApplicationException("Error on layer change", ex, ecv_ErrorLevel.Critical)
            Catch ex2 As CVException
                RenmeLix.BasicUI.CVError.ShowError(Me.AppWindow, ex2)
            End Try
        Finally
            Me.Analysis.RaiseMapContentsChanged()
        End Try

    End Sub

#End Region

#Region "AddLayer"
    ''' <summary>
    ''' Runs only for a scenario frame when there are at least two scenarios. An added layer or
    ''' standalone table is copied into every other scenario frame, and other objects are ignored. A
    ''' layer keeps its index within the frame and, when found inside a group layer, the parent
    ''' group's ID; otherwise the parent ID stays -1.
    ''' </summary>
    Public Sub MapLayerAdded(ByVal mapName As String, ByVal layer As Object, ByVal isDynamic As Boolean) Implements ICVDocument.MapLayerAdded
        If Me.Analysis.Scenarios.Contains(mapName) AndAlso Me.Analysis.Scenarios.Count > 1 Then  'work in multiscenario documents
            Dim analysisMap As IBasicMap = Me.Analysis.Scenarios(mapName).Map
            Dim arcgisLayer As ILayer = TryCast(layer, ILayer)

            If Not arcgisLayer Is Nothing Then  'layer is a featureclass,graphicslayer,rasterlayer...
                Dim layerIndex As Integer = -1
                Dim parentLayerId As Integer = -1
                Dim grplayer As IGroupLayer = Nothing

                RenmeLix.Analysis.ArcHelper.GetLayerPosition(analysisMap, arcgisLayer, layerIndex, grplayer)
                If layerIndex <> -1 AndAlso Not grplayer Is Nothing Then parentLayerId = RenmeLix.Analysis.ArcHelper.GetLayerId(grplayer)

                For Each scenario As ICVScenario In Me.Analysis.Scenarios
                    If Not scenario.Map Is analysisMap Then  'add the new layer to every other scenario
                        RenmeLix.Analysis.ArcHelper.CopyAndInsertLayer(_Analysis, arcgisLayer, layerIndex, parentLayerId, scenario.Map)
                    End If
                Next

            Else
                If TypeOf (layer) Is IStandaloneTable Then
                    For Each scenario As ICVScenario In Me.Analysis.Scenarios
                        If Not scenario.Map Is analysisMap Then  'add the new table to every other scenario
                            RenmeLix.Analysis.ArcHelper.CopyAndAddTable(_Analysis, layer, scenario.Map)
                        End If
                    Next
                End If
            End If

        End If
    End Sub
#End Region


#Region "Public Select Features Method."
    ''' <summary>
    ''' Copies each non-dynamic or linked layer's selection set from the named scenario frame into
    ''' the same layer in every other scenario, matching scenario names case-insensitively. Events
    ''' are suppressed while copying, and MapContentsChanged is raised before the previous flags are
    ''' restored.
    ''' </summary>
    Public Sub ConformSelectionSets(ByVal dataFrameName As String) Implements ICVDocument.ConformSelectionSets
        Dim dataFrameSelection As ITableSelection

        If Me.Analysis.Scenarios.Contains(dataFrameName) Then
            Dim analysisDocumentEvents As RenmeLix.Analysis.ecv_DocumentEvents = Me.Analysis.ActiveDocumentEvents
            Me.Analysis.ActiveDocumentEvents = ecv_DocumentEvents.None

            For Each layer As ICVLayer In Me.Analysis.Layers
                If Not layer.IsDynamic OrElse layer.IsLinked Then
                    dataFrameSelection = TryCast(layer.GetArcLayer(dataFrameName), ITableSelection)
                    If Not dataFrameSelection Is Nothing Then
                        For Each scenario As ICVScenario In Me.Analysis.Scenarios
                            If String.Compare(scenario.Name, dataFrameName, True) <> 0 Then
                                TryCast(layer.GetArcLayer(scenario.Name), ITableSelection).SelectionSet = dataFrameSelection.SelectionSet
                            End If
                        Next
                    End If
                End If
            Next

            Me.Analysis.RaiseMapContentsChanged()
            Me.Analysis.ActiveDocumentEvents = analysisDocumentEvents
        End If
    End Sub

#End Region

#Region "Public Method to Stop Editing"
    ''' <summary>
    ''' Runs the stop-editing command, found on the command bars by UID. If that fails, the user is
    ''' asked to stop editing from the editor toolbar instead.
    ''' </summary>
    Public Sub StopEditing() Implements ICVDocument.StopEditing
        Try
            ExecuteCommandItem("{59D2AFD1-9EA2-11D1-9165-0080C718DF97}")
        Catch CVEx As RenmeLix.Utility.CVException
            RenmeLix.BasicUI.CVError.ShowError(Me.AppWindow, "ERROR: Please try 'Stop Editing...' on the Editor Toolbar", CVEx.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Stops the session through the editor extension directly, saving or discarding edits as
    ''' requested, without prompting the user.
    ''' </summary>
    Public Sub StopEditing(ByVal SaveEdits As Boolean) Implements ICVDocument.StopEditing
        Try
            ArcHelper.GetEditorExt(IDocument.Parent).StopEditing(SaveEdits)

        Catch ex As Exception
            Throw New ArcException("Error Stopping edit session...", ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub
#End Region

#Region "Public method to Find A Program Command Bar Item"
    Private Function GetCommandItem(ByVal sUID As String) As ESRI.ArcGIS.Framework.ICommandItem
        Dim uid As New ESRI.ArcGIS.esriSystem.UID
        uid.Value = sUID

        ' Find with noRecurse and noCreate both False searches nested bars and may create the item
        ' when none exists.
        Return CType(_Doc, ESRI.ArcGIS.Framework.IDocument).CommandBars.Find(uid, False, False)
    End Function
#End Region

#Region "Public method to execute a UID command item"
    Private Sub ExecuteCommandItem(ByVal sUID As String)

        ' Any failure, a Nothing item included, is rethrown as a critical ArcException that names
        ' the UID.
        Try
            GetCommandItem(sUID).Execute()
        Catch ex As Exception
            Throw New ArcException("Error Executing ArcMap command: " & sUID, ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub
#End Region

#Region "Public method to refresh the TOC..."
    Public Sub RefreshTOC(ByVal Item As Object) Implements ICVDocument.RefreshTOC
        _Doc.CurrentContentsView.Refresh(Item)
    End Sub
#End Region

#Region "Select Features Method."
    ''' <summary>
    ''' Replaces the layer's selection in the given frame with the features matching the where
    ''' clause. The selection phase is redrawn before and after selecting, so both the old and the
    ''' new selections are repainted. The layer must be a feature layer in that frame; failures are
    ''' shown, not thrown.
    ''' </summary>
    Public Sub SelectFeatures(ByVal layer As RenmeLix.Analysis.ICVLayer, ByVal map As ESRI.ArcGIS.Carto.IBasicMap, ByVal sWhere As String) Implements ICVDocument.SelectFeatures
        Try
            Dim pFeatureLayer As IFeatureLayer = layer.GetArcLayer(map.Name)
            Dim activeView As IActiveView = map
            Dim QF As IQueryFilter = New QueryFilterClass
            QF.WhereClause = sWhere
            Dim featureSelect As IFeatureSelection = pFeatureLayer

            activeView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)
            featureSelect.SelectFeatures(QF, esriSelectionResultEnum.esriSelectionResultNew, False)

            activeView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)

        Catch ex As Exception
            CVError.ShowError(Me.AppWindow, New ArcException("Select Features error...", ex, ecv_ErrorLevel.Critical))
        End Try

    End Sub

#End Region

#Region "Public method to activate a Dataframe"
    ''' <summary>
    ''' Returns True when a frame with the name exists, even if it already has focus, and False
    ''' otherwise. In layout view only the layout's focus changes. In data view the frame first
    ''' receives the shared extent, if any, then becomes the active view. Failures become critical
    ''' ArcExceptions.
    ''' </summary>
    Public Function ActivateMap(ByVal sName As String) As Boolean Implements ICVDocument.ActivateMap
        Try
            Dim m As ESRI.ArcGIS.Carto.IMap = FindMap(sName)

            If Not m Is Nothing Then
                If Not m Is _Doc.FocusMap Then 'Change the Active Data Frame
                    Dim av As IActiveView = _Doc.ActiveView

                    If Me.InLayoutView Then
                        av.FocusMap = m
                    Else
                        Dim newEnv As IEnvelope = GetExtentEnvelope()
                        If Not newEnv Is Nothing Then CType(m, IActiveView).Extent = newEnv
                        _Doc.ActiveView = m
                    End If

                    _Doc.CurrentContentsView.Refresh(0)
                End If

                Return True
            End If

            Return False
        Catch ex As Exception
            Throw New ArcException("Error: ActivateDataFrame", ex, ecv_ErrorLevel.Critical)
        End Try
    End Function
#End Region

#Region "Public property for the ActiveMap and ActiveScenario"
    ''' <summary>
    ''' Focus map of the document, whether or not it belongs to a scenario.
    ''' </summary>
    Public ReadOnly Property ActiveMap() As ESRI.ArcGIS.Carto.IBasicMap Implements ICVDocument.ActiveMap
        Get
            Return _Doc.FocusMap
        End Get
    End Property
    ''' <summary>
    ''' Returns an IBasicMap representing the last active scenario, or it returns nothing
    ''' </summary>
    Public ReadOnly Property ActiveScenarioMap() As ESRI.ArcGIS.Carto.IBasicMap Implements ICVDocument.ActiveScenarioMap
        Get
            ' Also Nothing when the remembered scenario has since been removed from the analysis.
            If _lastActiveScenario <> Guid.Empty AndAlso Me.Analysis.Scenarios.Contains(_lastActiveScenario) Then
                Return Me.Analysis.Scenarios(_lastActiveScenario).Map
            End If
            Return Nothing

        End Get
    End Property

    ''' <summary>
    ''' Framework view of the same document object, used for its parent application and its command
    ''' bars.
    ''' </summary>
    Private ReadOnly Property IDocument() As ESRI.ArcGIS.Framework.IDocument
        Get
            Return _Doc
        End Get
    End Property

#End Region

#Region "Public Methods for Conforming Layers and Projections Between DataFrames"


    ''' <summary>
    ''' Copy the visibility of all layers from the visiblility template map to the destination map.
    ''' </summary>
    ''' <param name="sDestName">The name of the map to conform</param>
    ''' <param name="sTemplateName">The name of the map to serve as the template</param>
    ''' <remarks>Tables do not copy their visiblity if visiblity template map is missing a table.</remarks>
    Public Sub ConformMaps(ByVal sDestName As String, ByVal sTemplateName As String) Implements ICVDocument.ConformMaps
        Try 'to conform data frames
            ' Both names are looked up case-insensitively. A missing name leaves that map Nothing,
            ' and the resulting failure surfaces as a critical ArcException.
            Dim templateMap As IMap = FindMap(sTemplateName)
            Dim destMap As IMap = FindMap(sDestName)

            RenmeLix.Analysis.ArcHelper.ConformLayers(Me.Analysis, destMap, templateMap)
            RenmeLix.Analysis.ArcHelper.ConformTables(Me.Analysis, destMap, templateMap)

            ' The destination takes the template's spatial reference when it has none, when it has
            ' an unknown coordinate system, or when it differs from the template's.
            If destMap.SpatialReference Is Nothing Or TypeOf (destMap.SpatialReference) Is IUnknownCoordinateSystem Or Not RenmeLix.Analysis.ArcHelper.SpatialRefsEqual(CType(destMap.SpatialReference, ISpatialReferenceInfo), CType(templateMap.SpatialReference, ISpatialReferenceInfo)) Then
                destMap.SpatialReference = templateMap.SpatialReference
            End If

            'work-around ArcMap bug: Map.ReferenceScale resets ArcMap.Map.SpatialReference Horizontal/VerticalCSType to 0 when a angular unit map is loaded.
            If destMap.MapUnits <> templateMap.MapUnits Then destMap.MapUnits = templateMap.MapUnits
            If destMap.DistanceUnits <> templateMap.DistanceUnits Then destMap.DistanceUnits = templateMap.DistanceUnits
            If destMap.ReferenceScale <> templateMap.ReferenceScale Then destMap.ReferenceScale = templateMap.ReferenceScale

            _Doc.CurrentContentsView.Refresh(destMap)
        Catch ex As Exception
            Throw New ArcException("Error conforming dataframe", ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

#End Region

#Region "Public Methods for Undo using the Operation Stack"
    ''' <summary>
    ''' Undoes the top operation only when the stack is not empty and either no name is given or the
    ''' pending undo's menu text contains the name, case-sensitively. With "Delete Features"
    ''' pending, "Delete" undoes it and "Move" returns False. After the undo, the entry at the last
    ''' index is removed.
    ''' </summary>
    Public Function UndoLastOperation(ByVal operationName As String) As Boolean Implements ICVDocument.UndoLastOperation
        If _Doc.OperationStack.Count > 0 AndAlso (String.IsNullOrEmpty(operationName) OrElse _Doc.OperationStack.UndoOperation.MenuString.Contains(operationName)) Then
            'undo the last operation
            _Doc.OperationStack.Undo()
            'remove last event from the stack
            _Doc.OperationStack.Remove(_Doc.OperationStack.Count - 1)
            Return True
        End If
        Return False
    End Function

    Public ReadOnly Property OperationStackCount() As Integer Implements ICVDocument.OperationStackCount
        Get
            Return _Doc.OperationStack.Count
        End Get
    End Property
#End Region

#Region "Public Method to Find the ArcMap Application Window"


    ''' <summary>
    ''' A new wrapper is built on every call; with no document attached it wraps handle 0.
    ''' </summary>
    Private ReadOnly Property AppWindow() As System.Windows.Forms.IWin32Window
        Get
            If _Doc Is Nothing Then
                Return New RenmeLix.BasicUI.Win32Window(0)
            Else
                Return New RenmeLix.BasicUI.Win32Window(CType(IDocument.Parent, ESRI.ArcGIS.Framework.IApplication).hWnd)
            End If
        End Get
    End Property

#End Region

#Region "Doc Properties"

    ''' <summary>
    ''' Maps Author to Author, Description to Comments and Summary to Subject of IDocumentInfo2. Any
    ''' other value, and a document without that interface, gives an empty string.
    ''' </summary>
    Public Function GetDocumentProperty(ByVal [property] As RenmeLix.Analysis.ecv_DocumentProperty) As String Implements ICVDocument.GetDocumentProperty
        Dim docInfo As IDocumentInfo2
        Dim sRetValue As String = ""

        docInfo = TryCast(_Doc, IDocumentInfo2)

        If Not docInfo Is Nothing Then
            Select Case [property]
                Case ecv_DocumentProperty.Author
                    sRetValue = docInfo.Author
                Case ecv_DocumentProperty.Tags
                    'Not Implemented
                Case ecv_DocumentProperty.Description
                    sRetValue = docInfo.Comments
                Case ecv_DocumentProperty.Tags
                    sRetValue = docInfo.Keywords
                Case ecv_DocumentProperty.Summary
                    sRetValue = docInfo.Subject
            End Select
        End If

        Return sRetValue
    End Function

    ''' <summary>
    ''' Writes the same mapping as GetDocumentProperty; other values, and documents without
    ''' IDocumentInfo2, are ignored.
    ''' </summary>
    Public Sub SetDocumentProperty(ByVal [property] As RenmeLix.Analysis.ecv_DocumentProperty, ByVal value As String) Implements ICVDocument.SetDocumentProperty
        Dim docInfo As IDocumentInfo2
        docInfo = TryCast(_Doc, IDocumentInfo2)

        If Not docInfo Is Nothing Then
            Select Case [property]
                Case ecv_DocumentProperty.Author
                    docInfo.Author = value
                Case ecv_DocumentProperty.Tags
                    'Not Implemented
                Case ecv_DocumentProperty.Description
                    docInfo.Comments = value
                Case ecv_DocumentProperty.Tags
                    docInfo.Keywords = value
                Case ecv_DocumentProperty.Summary
                    docInfo.Subject = value
            End Select
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Raised by the Extent setter on every assignment, including those coming from the
    ''' visible-bounds handler.
    ''' </summary>
    Public Event ExtentChanged As RenmeLix.Analysis.ExtentChangedEventHandler Implements ICVDocument.ExtentChanged
    Protected Overridable Sub OnExtentChanged(ByVal e As System.EventArgs)
        RaiseEvent ExtentChanged(Me, e)
    End Sub


    ''' <summary>
    ''' Subscribers may set Cancel on the arguments, and Doc_BeforeClose returns that value.
    ''' </summary>
    Public Event BeforeClose As RenmeLix.Analysis.BeforeCloseEventHandler Implements ICVDocument.BeforeClose
    Protected Overridable Sub OnBeforeClose(ByVal e As System.ComponentModel.CancelEventArgs)
        RaiseEvent BeforeClose(Me, e)
    End Sub

    Public Event CloseDocument As RenmeLix.Analysis.CloseDocumentEventHandler Implements ICVDocument.CloseDocument
    Protected Overridable Sub OnCloseDocument(ByVal e As System.EventArgs)
        RaiseEvent CloseDocument(Me, e)
    End Sub

    ''' <summary>
    ''' Raised after every focus map change, even when FocusMapChanged handling is off in
    ''' ActiveDocumentEvents.
    ''' </summary>
    Public Event FocusMapChanged As RenmeLix.Analysis.FocusMapChangedEventHandler Implements ICVDocument.FocusMapChanged
    Protected Overridable Sub OnFocusMapChanged(ByVal e As System.EventArgs)
        RaiseEvent FocusMapChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Handlers set IsScenario on the arguments; when they leave it False, the new frame is handed
    ''' to the non-scenario manager.
    ''' </summary>
    Public Event DataFrameAdded As RenmeLix.Analysis.DataFrameAddedEventHandler Implements ICVDocument.DataFrameAdded
    Protected Overridable Sub OnDataFrameAdded(ByVal e As RenmeLix.Analysis.DataFrameAddedEventArgs)
        RaiseEvent DataFrameAdded(Me, e)
    End Sub

    Public Event DataFrameRenamed As RenmeLix.Analysis.DataFrameRenamedEventHandler Implements ICVDocument.DataFrameRenamed
    Protected Overridable Sub OnDataFrameRenamed(ByVal e As RenmeLix.Analysis.DataFrameRenamedEventArgs)
        RaiseEvent DataFrameRenamed(Me, e)
    End Sub

    ''' <summary>
    ''' Handlers may set Cancel; for a scenario frame, that schedules the frame's restoration
    ''' through the undo timer.
    ''' </summary>
    Public Event DataFrameRemoved As RenmeLix.Analysis.DataFrameRemovedEventHandler Implements ICVDocument.DataFrameRemoved
    Protected Overridable Sub OnDataFrameRemoved(ByVal e As RenmeLix.Analysis.DataFrameRemovedEventArgs)
        RaiseEvent DataFrameRemoved(Me, e)
    End Sub

#Region "Event Handlers"
    ''' <summary>
    ''' On entering data view, a visible editor toolbar whose window is hidden is undocked. A
    ''' scenario focus map is conformed to the last active scenario's map, then recorded as last
    ''' active. On entering layout view, every other scenario frame is conformed to that map
    ''' instead. The outer empty Catch stops even a failure while showing an error from leaving the
    ''' handler.
    ''' </summary>
    Private Sub Doc_ActiveViewChanged()
        Try
            Try

                If Not (TypeOf (_Doc.ActiveView) Is IPageLayout) Then
                    Dim uid As UID = Nothing

                    uid = New UID
                    uid.Value = "{5DEB1DB3-C2A9-11D1-B9A2-080009EE4E51}"  'cUIDEditor

                    ' Find with noCreate True returns Nothing rather than creating the bar, hence
                    ' the check.
                    Dim cmdItem As ICommandItem = CType(_Doc, ESRI.ArcGIS.Framework.IDocument).CommandBars.Find(uid, False, True)
                    If Not cmdItem Is Nothing Then
                        Dim cmdBar As ICommandBar = cmdItem
                        Dim pos As IWindowPosition = cmdItem

                        If cmdBar.IsVisible AndAlso pos.State = esriWindowState.esriWSHidden Then
                            ' Docking with esriDockNone leaves the toolbar floating.
                            cmdBar.Dock(esriDockFlags.esriDockNone, Nothing)
                        End If
                    End If

                    If Analysis.Scenarios.Contains(_Doc.FocusMap.Name) Then

                        ' Conforming before the ID is updated uses the previous scenario as the
                        ' template, so the frame now shown matches the one shown before.
                        If Analysis.Scenarios.Contains(_lastActiveScenario) AndAlso _Doc.FocusMap IsNot Analysis.Scenarios(_lastActiveScenario).Map Then
                            ArcHelper.ConformDataFrame(Analysis, _Doc.FocusMap, Analysis.Scenarios(_lastActiveScenario).Map)
                        End If

                        _lastActiveScenario = Me.Analysis.Scenarios(_Doc.FocusMap.Name).ID
                        Cleanup.Collect()

                    End If

                ElseIf _lastActiveScenario <> Guid.Empty Then

                    Dim innerMap As IMap = Analysis.Scenarios(_lastActiveScenario).Map

                    For Each scenario As ICVScenario In Analysis.Scenarios

                        If scenario.Map IsNot innerMap Then
                            ArcHelper.ConformDataFrame(Analysis, CType(scenario.Map, IMap), innerMap)
                        End If

                    Next

                End If

            Catch ex As Exception
                CVError.ShowError(Me.AppWindow, New ArcEventsException("ArcEventsManager error in MxDoc_ActiveViewChanged.", ex, ecv_ErrorLevel.Critical))
            End Try
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Runs only when MapsChanged handling is on. A higher count than _MapCount means a frame was
    ''' added, taken to be the last one. A lower count means one was removed, looked for first among
    ''' scenarios and then among non-scenario frames.
    ''' </summary>
    Private Sub Doc_MapsChanged()
        Try
            Dim doc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
            Try

                Dim addedMap As ESRI.ArcGIS.Carto.IMap
                If CBool(Me.Analysis.ActiveDocumentEvents And ecv_DocumentEvents.MapsChanged) Then

                    doc = _Doc
                    Try

                        If doc.Maps.Count > _MapCount Then
                            ' For example, with _MapCount at 3 and four maps now, the map at index
                            ' 3 is the new one and is reported with index 3.
                            addedMap = doc.Maps(doc.Maps.Count - 1)
                            Dim addArgs As New RenmeLix.Analysis.DataFrameAddedEventArgs(addedMap.Name, doc.Maps.Count - 1)
                            OnDataFrameAdded(addArgs)
                            If Not addArgs.IsScenario Then _NSEMgr.AddNonScenarioEvents(addedMap)

                        ElseIf doc.Maps.Count < _MapCount Then
                            Dim lstMaps As New ArrayList
                            Dim i As Integer = 0

                            For i = 0 To doc.Maps.Count - 1
                                lstMaps.Add(doc.Maps(i).Name)
                            Next
                            Dim delCVMap As String = GetDeletedScenario(lstMaps)

                            Dim bScenario As Boolean = False
                            ' Empty means no scenario is missing, so the non-scenario manager is
                            ' asked. If it finds none either, the handler stops without raising
                            ' any event.
                            If delCVMap = "" Then
                                delCVMap = _NSEMgr.NonScenarioDeleted(lstMaps)
                                If delCVMap = "" Then  'must have lost sync somehow
                                    Exit Sub
                                End If
                            Else
                                bScenario = True
                            End If

                            If Not delCVMap = "" Then
                                Dim args As New RenmeLix.Analysis.DataFrameRemovedEventArgs(delCVMap, bScenario)
                                OnDataFrameRemoved(args)

                                ' The undo is not run here: the scenario is stored and the timer
                                ' runs the undo after this handler returns. Cancelling a
                                ' non-scenario removal has no effect.
                                If args.Cancel Then
                                    If bScenario Then 'replace map in scenarios collection
                                        _UndoScenario = Me.Analysis.Scenarios.Item(args.Name)
                                        _UndoTimer.Start()
                                    End If
                                Else
                                    If Not bScenario Then
                                        _NSEMgr.DeleteNonScenarioEvents(delCVMap)
                                    End If
                                    ' After an accepted removal, the analysis's active map name
                                    ' follows the document's focus map.
                                    If Not Me.ActiveMap Is Nothing Then Me.Analysis.ActiveMapName = Me.ActiveMap.Name
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        CVError.ShowError(Me.AppWindow, New ArcEventsException("ArcEventsManager error in MxDoc_MapsChanged.", ex, ecv_ErrorLevel.Critical))
                    End Try
                End If

            Catch ex As Exception
                CVError.ShowError(Me.AppWindow, New ArcEventsException("ArcEventsManager error in MxDoc_MapsChanged.", ex, ecv_ErrorLevel.Critical))
            Finally
                ' doc is assigned only once the MapsChanged flag was found on, so suppressed
                ' events leave _MapCount alone; code that changes maps with events off sets it
                ' itself.
                If Not doc Is Nothing Then _MapCount = doc.Maps.Count
            End Try
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns True to cancel the close when a subscriber set Cancel. Subscriber exceptions are
    ''' ignored, and the Cancel value at that point is returned.
    ''' </summary>
    Private Function Doc_BeforeClose() As Boolean
        Dim args As New System.ComponentModel.CancelEventArgs(False)

        Try
            OnBeforeClose(args)
        Catch
        End Try

        Return args.Cancel
    End Function

    ''' <summary>
    ''' Subscriber exceptions are swallowed so closing continues.
    ''' </summary>
    Private Sub Doc_Close()
        Try
            OnCloseDocument(EventArgs.Empty)
        Catch
        End Try

    End Sub

    Private Sub _PageLayout_FocusMapChanged()
        Try

            Dim state As CVState = CVState.Instance

            ' With FocusMapChanged handling on, this records the new focus name on the analysis
            ' and offers to stop an edit session running on another frame. It then expands only
            ' the focus frame, pushes the shared extent onto it, moves the bounds handler onto it
            ' and records it as last active if it is a scenario.
            If Me.Analysis.ActiveDocumentEvents And ecv_DocumentEvents.FocusMapChanged Then
                Try
                    Dim doc As IMxDocument = _Doc
                    Dim sNewFocus As String = doc.FocusMap.Name  'get new focus map name
                    Me.Analysis.ActiveMapName = sNewFocus

                    Try
                        ' Frame names are compared case-insensitively. Yes saves the edits and No
                        ' discards them; Cancel leaves the session running on the old frame.
                        If Me.Analysis.IsEditing AndAlso Me.Analysis.Application.EditorEvents.EditMapName.ToLower() <> sNewFocus.ToLower Then
                            Dim msg1 As String = "Do you want to save the edits for Scenario: " & sNewFocus & "?" & Environment.NewLine & "YES = Save Edits   NO = Discard Edits  CANCEL = Don't Stop Editing"
                            Dim msg2 As String = "The ArcMap Editor Extension can only edit one dataframe at a time.  Changing the active dataframe during an edit session will freeze the ArcMap Editor Extension.  You will not be able to start a new edit session until you re-activate the orginal dataframe and close the edit session."
                            Dim result As DialogResult = RenmeLix.BasicUI.MessageBox.Show(Me.AppWindow, msg1, "Stop Editing Scenario", System.Windows.Forms.MessageBoxButtons.YesNoCancel, System.Windows.Forms.MessageBoxIcon.Question, MessageBoxDefaultButton.Button1, msg2)
                            If result = Windows.Forms.DialogResult.Yes Then
                                StopEditing(True)
                            ElseIf result = Windows.Forms.DialogResult.No Then
                                StopEditing(False)
                            End If
                        End If
                    Catch ex As Exception
                        CVError.ShowError(Me.AppWindow, "Error closing edit session...", ex, ecv_ErrorLevel.Warning)
                    End Try

                    'collapse all other maps
                    Dim map As ESRI.ArcGIS.Carto.IMap = Nothing
                    Dim iCt As Integer = 0
                    For iCt = 0 To doc.Maps.Count - 1
                        map = doc.Maps.Item(iCt)

                        If map Is doc.FocusMap Then
                            If Not map.Expanded Then
                                map.Expanded = True
                            End If
                        Else
                            If map.Expanded Then
                                map.Expanded = False
                            End If
                        End If
                    Next

                    'resync the toc, but don't expand this focus map
                    _Doc.CurrentContentsView.Refresh(Nothing)
                    ' Re-assigning the stored extent pushes the shared extent onto the new focus
                    ' map and raises ExtentChanged. Before any extent is known there is none to push.
                    If Not _Extent Is Nothing Then Me.Extent = _Extent

                    'Reset VisibleBoundsExtent Handler
                    Dim av As IActiveView = doc.FocusMap
                    ' The handler is detached from the old frame's transformation first; otherwise
                    ' bounds changes in a frame that no longer has focus would still overwrite the
                    ' shared extent.
                    RemoveDisplayTransformEventHandlers()
                    _DisplayTransform = Nothing
                    _DisplayTransform = av.ScreenDisplay.DisplayTransformation
                    AddDisplayTransformEventHandlers()

                    If Me.Analysis.Scenarios.Contains(_Doc.FocusMap.Name) Then
                        _lastActiveScenario = Me.Analysis.Scenarios(_Doc.FocusMap.Name).ID
                    End If

                Catch ex As Exception
                    CVError.ShowError(Me.AppWindow, New ArcEventsException("ArcEventsManager error in FocusMapChanged.", ex, ecv_ErrorLevel.Critical))
                End Try
            End If

            OnFocusMapChanged(EventArgs.Empty)

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Copies the focus map's new visible bounds into the shared extent, but only when
    ''' VisibleBoundsUpdated handling is on and this class did not make the change. With the guard
    ''' raised first, the Extent setter stores the bounds and raises ExtentChanged without writing
    ''' them back to the map.
    ''' </summary>
    Private Sub _DisplayTransform_VisibleBoundsUpdated(ByVal sender As ESRI.ArcGIS.Display.IDisplayTransformation, ByVal sizeChanged As Boolean)
        Try
            If Not _bMyExtentChange Then
                If CBool(Me.Analysis.ActiveDocumentEvents And ecv_DocumentEvents.VisibleBoundsUpdated) Then
                    Try
                        _bMyExtentChange = True
                        Me.Extent = New CVExtent(sender.VisibleBounds.XMin, sender.VisibleBounds.YMin, sender.VisibleBounds.XMax, sender.VisibleBounds.YMax)
                        _bMyExtentChange = False
                    Catch ex As Exception
                        CVError.ShowError(Me.AppWindow, New ArcEventsException("ArcEventsManager error in MapExtentChanged.", ex, ecv_ErrorLevel.Critical))
                    End Try
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the non-scenario manager's renames unchanged.
    ''' </summary>
    Private Sub _NSEMgr_MapNameChanged(ByVal sender As Object, ByVal e As DataFrameRenamedEventArgs)
        OnDataFrameRenamed(e)
    End Sub

#End Region

#Region "Undo Scenario After Scenario Deletion (or Disconnect in case of Data View files)"

    ''' <summary>
    ''' A Windows Forms timer, so Tick runs on the UI thread after the MapsChanged handler that
    ''' started it has returned.
    ''' </summary>
    Private _UndoTimer As New Windows.Forms.Timer

    ''' <summary>
    ''' Disables itself first so the undo runs once. Events are suppressed while the stack is
    ''' undone, pending messages are processed and the stack is reset. _MapCount is then read from
    ''' the restored document so the next MapsChanged comparison is correct.
    ''' </summary>
    Private Sub UndoTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        _UndoTimer.Enabled = False  'handles doc MapsChanged event when OperationStack.Undo changes maps
        Dim analysisDocumentEvents As RenmeLix.Analysis.ecv_DocumentEvents = Me.Analysis.ActiveDocumentEvents

        Try

            Dim opStack As ESRI.ArcGIS.SystemUI.IOperationStack = _Doc.OperationStack
            Me.Analysis.ActiveDocumentEvents = ecv_DocumentEvents.None
            opStack.Undo()
            Application.DoEvents()

            ' Reset clears the operation stack, so the restored deletion cannot be redone
            ' afterwards.
            opStack.Reset()

            _MapCount = _Doc.Maps.Count

            ' The scenario is reinitialised with the original flags in force, then events are
            ' cleared again until Finally restores the flags.
            If Not _UndoScenario Is Nothing Then
                Me.Analysis.ActiveDocumentEvents = analysisDocumentEvents
                _UndoScenario.Init()
                Me.Analysis.ActiveDocumentEvents = ecv_DocumentEvents.None
            End If
            _UndoScenario = Nothing

        Catch ex As Exception
            CVError.ShowError(Me.AppWindow, New ArcEventsException("Restore Scenario Error:", ex, ecv_ErrorLevel.Critical))
        Finally
            Me.Analysis.ActiveDocumentEvents = analysisDocumentEvents
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' Called on every Tick. Any exception is logged, a single error message is shown, and
    ''' _bMapError is set, which stops every later check for this instance.
    ''' </summary>
    Private Sub UpdateMapNames()
        'control recursion
        If _bMapError Then Exit Sub

        Try
            For Each scenario As ICVScenario In Me.Analysis.Scenarios
                UpdateScenarioName(scenario)
            Next

            _NSEMgr.UpdateMapName()

        Catch ex As Exception
            _bMapError = True
            RenmeLix.Utility.LogFile.Log(ex.ToString)

            RenmeLix.BasicUI.MessageBox.Show(Me.AppWindow, "Scenario360 encountered an error." _
                & Environment.NewLine & Environment.NewLine _
                & "To avoid losing your work, you should save your analysis and restart ArcMap and Scenario360 as soon as possible.", _
                "Scenario360 Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, Nothing, 400, True)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the scenario's name differed from its frame's and UpdateMapName handling
    ''' was on. Handlers may change NewName; if so, the frame is renamed and its dynamic layer
    ''' definitions are updated. For example, if a handler turns "Plan" into "Plan 1",
    ''' RenameDataFrame receives "Plan 1". The scenario then takes the frame's current name.
    ''' </summary>
    Public Function UpdateScenarioName(ByVal scenario As ICVScenario) As Boolean
        Dim renamed As Boolean = False

        If (Not scenario.Map Is Nothing) AndAlso (scenario.Map.Name <> scenario.Name) AndAlso CBool(Me.Analysis.ActiveDocumentEvents And ecv_DocumentEvents.UpdateMapName) Then
            Dim newName As String = scenario.Map.Name

            Dim args As New DataFrameRenamedEventArgs(True, scenario.Name, scenario.Map.Name)
            OnDataFrameRenamed(args)

            newName = args.NewName

            If newName <> scenario.Map.Name Then
                RenmeLix.Analysis.ArcHelper.RenameDataFrame(Me.Analysis, scenario.Map, newName, False)
                RenmeLix.Analysis.ArcHelper.UpdateDynamicLayerDefinitions(Me.Analysis, scenario.Map)
            End If

            Dim oldName As String = scenario.Name
            scenario.Name = scenario.Map.Name

            ' Listeners get the old name together with the scenario, which already carries the new
            ' one.
            Me.Analysis.RaiseComponentRenamed(New ComponentRenamedEventArgs(oldName, scenario))

            renamed = True
        End If

        Return renamed
    End Function

    ''' <summary>
    ''' Returns the name of the first scenario, in collection order, that is missing from the
    ''' current frame names. ArrayList.Contains uses Equals, so the match is case-sensitive: with
    ''' scenarios "Base" and "Plan" and frames ["Base"], it returns "Plan". An early Return also
    ''' releases the lock.
    ''' </summary>
    Private Function GetDeletedScenario(ByVal lstMaps As ArrayList) As String
        Try
            SyncLock Me.Analysis.Scenarios.SyncRoot
                For Each scenario As ICVScenario In Me.Analysis.Scenarios
                    If Not lstMaps.Contains(scenario.Name) Then
                        Return scenario.Name
                    End If
                Next
            End SyncLock
            'don't throw an error if it cannot find a deleted scenario.  If the Table Of Contents does not contain all of 
            'of the dataframes in the document, then it returns a false that a scenario has been deleted
            Return ""
        Catch ex As Exception
            Throw New ArcEventsException("Find Deleted Scenario Error...", ex, ecv_ErrorLevel.Critical)
        End Try
    End Function

End Class
