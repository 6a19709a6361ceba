' Shows one scenario of the current analysis in a single pane, either as a 2D map, a still image
' or a chart. A combo box picks the scenario, and a context menu switches the view, zooms, starts
' editing and reopens recent images or charts. CopyAndOverwriteDataframe copies scenario layers
' from the analysis document into the embedded map control, and analysis events (components added,
' removed or renamed, map contents or extent changed) trigger a recopy or a combo box update.
' Extents flow both ways: SendExtentChange pushes navigation here to the document extent, and
' document extent changes come back through SetExtent, with _bMyExtentChange and _bSyncExtents
' gating each direction. Event handlers catch exceptions and report them with CVError.ShowError,
' while many private helpers wrap failures in a GuiException and rethrow, so one user action shows
' one message.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.CartoUI
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports RenmeLix.Analysis
Imports RenmeLix.AnalysisUI
Imports RenmeLix.BasicUI
Imports RenmeLix.Utility

Public Class ScenarioViewControl

    ' VARIABLES
    Private _Mode As ecv_ScenarioViewMode
    ''' <summary>
    ''' Source of the analysis, of the editor events reached through Extension, and of the
    ''' application window that owns the chart selection dialog.
    ''' </summary>
    Private _FormsMgr As RenmeLix.Analysis.ICVFormsManager
    Private _LastMode As ecv_ScenarioViewMode
    ''' <summary>
    ''' Chooses what a non-right mouse click on the map control does in mpcScenario_OnMouseDown. It
    ''' is set through CurrentMapTool, which also changes the cursor.
    ''' </summary>
    Private _CurrentTool As ecv_MapTool
    ''' <summary>
    ''' Set by ShowImage only after the bitmap loads and is added to the recent list, so it holds
    ''' the last image that got that far.
    ''' </summary>
    Private _CurrentImageFile As String
    ''' <summary>
    ''' Name of the last chart passed to ShowChart. CurrentChart reports it only while the mode is
    ''' Chart.
    ''' </summary>
    Private _CurrentChartName As String
    Private _bIgnoreDimChange As Boolean
    ''' <summary>
    ''' True only while SendExtentChange assigns the document extent. If that assignment raises
    ''' MapExtentChanged back into ActiveExtentChanged, the flag stops this view from reapplying its
    ''' own extent.
    ''' </summary>
    Private _bMyExtentChange As Boolean
    Private ReadOnly Property Analysis() As RenmeLix.Analysis.ICVAnalysis
        Get
            Return _Analysis
        End Get
    End Property
    Private _Analysis As RenmeLix.Analysis.ICVAnalysis
    ''' <summary>
    ''' When False, this view neither pushes its navigation to the document nor follows document
    ''' extent changes. It starts on.
    ''' </summary>
    Private _bSyncExtents As Boolean = True
    Private _sDragging As String = ""
    ''' <summary>
    ''' Chart control created by ShowChart and docked into pnlControl. It is Nothing while no chart
    ''' is shown, and RemoveChart disposes it.
    ''' </summary>
    Private _Chart As CVChartControl
    ''' <summary>
    ''' Shared state object whose editing events refresh the 2D map. It is subscribed in
    ''' AddEventHandlers.
    ''' </summary>
    Private _CVStateEvts As CVState = CVState.Instance()

    'MENU ITEMS
    Friend mnu2D As RenmeLix.BasicUI.MenuItemWithIcon
    Friend mnu3D As RenmeLix.BasicUI.MenuItemWithIcon
    Friend mnuChart As RenmeLix.BasicUI.MenuItemWithIcon
    Friend mnuEdit As RenmeLix.BasicUI.MenuItemWithIcon
    Friend mnuZoomIn As RenmeLix.BasicUI.MenuItemWithIcon
    Friend mnuZoomOut As RenmeLix.BasicUI.MenuItemWithIcon
    Friend mnuZoomFull As RenmeLix.BasicUI.MenuItemWithIcon
    Friend mnuSelectImage As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' Recent image slots. UpdateImageMenus rewrites their text each time the menu opens, and that
    ''' text is the key mnuRecentImages_Click looks up.
    ''' </summary>
    Friend mnuImage1 As System.Windows.Forms.MenuItem
    Friend mnuImage2 As System.Windows.Forms.MenuItem
    Friend mnuImage3 As System.Windows.Forms.MenuItem
    Friend mnuImage4 As System.Windows.Forms.MenuItem
    Friend mnuImageSep As System.Windows.Forms.MenuItem
    Friend mnuSelectChart As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' Recent chart slots. Their text is the chart name itself, which mnuRecentCharts_Click passes
    ''' straight to ShowChart.
    ''' </summary>
    Friend mnuChart1 As System.Windows.Forms.MenuItem
    Friend mnuChart2 As System.Windows.Forms.MenuItem
    Friend mnuChart3 As System.Windows.Forms.MenuItem
    Friend mnuChart4 As System.Windows.Forms.MenuItem
    Friend mnuChartSep As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' The recent lists are supplied by the host through RecentImages and RecentCharts. While they
    ''' are Nothing, the recent slots stay disabled and ShowChart records nothing.
    ''' </summary>
    Private _RecentImages As RenmeLix.Utility.RecentItems
    Private _RecentCharts As RenmeLix.Utility.RecentItems

#Region "Constructor"
    ''' <summary>
    ''' The order matters. The analysis is read from the forms manager before Initialize fills the
    ''' combo box from it, and Initialize creates the menu items that AddEventHandlers then
    ''' subscribes to.
    ''' </summary>
    Public Sub New(ByVal formsmgr As RenmeLix.Analysis.ICVFormsManager)
        _FormsMgr = formsmgr
        _Analysis = formsmgr.Analysis
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Initialize()
        AddEventHandlers()
    End Sub
#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' Wires UI, analysis and state events. Drag handlers go on the control, its panel and the
    ''' picture box so a drop is accepted whichever surface is under the cursor. The ArcObjects map
    ''' control reports drops through its own OnOleDrop event instead.
    ''' </summary>
    Private Sub AddEventHandlers()
        AddHandler Me.DragEnter, AddressOf ScenarioViewControl_DragEnter
        AddHandler Me.DragDrop, AddressOf ScenarioViewControl_DragDrop
        AddHandler Me.pnlControl.DragDrop, AddressOf ScenarioViewControl_DragDrop
        AddHandler Me.pbxScenario.DragDrop, AddressOf ScenarioViewControl_DragDrop
        AddHandler mpcScenario.OnOleDrop, AddressOf mpcScenario_OnOleDrop
        AddHandler ScenarioComboBox1.SelectedIndexChanged, AddressOf ScenarioChanged
        AddHandler mnu2D.Click, AddressOf mnu2D_Click
        AddHandler mnuZoomIn.Click, AddressOf mnuZoomIn_Click
        AddHandler mnuZoomOut.Click, AddressOf mnuZoomOut_Click
        AddHandler mnuZoomFull.Click, AddressOf mnuZoomFull_Click
        AddHandler mnuEdit.Click, AddressOf mnuEdit_Click
        AddHandler mnuSelectImage.Click, AddressOf mnuSelectImage_Click
        AddHandler mnuSelectChart.Click, AddressOf mnuSelectChart_Click
        ' All four recent image slots share one handler, and the clicked item arrives as sender.
        ' The recent chart slots below work the same way.
        AddHandler mnuImage1.Click, AddressOf mnuRecentImages_Click
        AddHandler mnuImage2.Click, AddressOf mnuRecentImages_Click
        AddHandler mnuImage3.Click, AddressOf mnuRecentImages_Click
        AddHandler mnuImage4.Click, AddressOf mnuRecentImages_Click
        AddHandler mnuChart1.Click, AddressOf mnuRecentCharts_Click
        AddHandler mnuChart2.Click, AddressOf mnuRecentCharts_Click
        AddHandler mnuChart3.Click, AddressOf mnuRecentCharts_Click
        AddHandler mnuChart4.Click, AddressOf mnuRecentCharts_Click
        AddHandler mpcScenario.OnMouseDown, AddressOf mpcScenario_OnMouseDown
        AddHandler pbxScenario.MouseDown, AddressOf ChartPbx_MouseDown
        AddHandler btnTools.Click, AddressOf btnTools_Click
        ' Analysis subscriptions are skipped when the forms manager supplied no analysis.
        If _Analysis IsNot Nothing Then
            AddHandler _Analysis.ComponentAdded, AddressOf _Analysis_ComponentAdded
            AddHandler _Analysis.ComponentRemoved, AddressOf _Analysis_ComponentRemoved
            AddHandler _Analysis.ComponentRenamed, AddressOf _Analysis_ComponentRenamed
            AddHandler _Analysis.ActiveMapChanged, AddressOf ActiveMapChanged
            AddHandler _Analysis.MapContentsChanged, AddressOf MapContentsChanged
            AddHandler _Analysis.MapExtentChanged, AddressOf ActiveExtentChanged
        End If
        If _CVStateEvts IsNot Nothing Then
            AddHandler _CVStateEvts.ArcEditingEnabledChanged, AddressOf ArcEditingEnabledChanged
            AddHandler _CVStateEvts.SpatialEditCompleted, AddressOf SpatialEditCompleted
        End If
    End Sub
    ''' <summary>
    ''' Detaches the analysis and state subscriptions made in AddEventHandlers. While attached,
    ''' those publishers keep a reference to this control and keep calling it.
    ''' </summary>
    Private Sub RemoveEventHandlers()
        If _Analysis IsNot Nothing Then
            RemoveHandler _Analysis.ComponentAdded, AddressOf _Analysis_ComponentAdded
            RemoveHandler _Analysis.ComponentRemoved, AddressOf _Analysis_ComponentRemoved
            RemoveHandler _Analysis.ComponentRenamed, AddressOf _Analysis_ComponentRenamed
            RemoveHandler _Analysis.ActiveMapChanged, AddressOf ActiveMapChanged
            RemoveHandler _Analysis.MapContentsChanged, AddressOf MapContentsChanged
            RemoveHandler _Analysis.MapExtentChanged, AddressOf ActiveExtentChanged
        End If
        If _CVStateEvts IsNot Nothing Then
            RemoveHandler _CVStateEvts.ArcEditingEnabledChanged, AddressOf ArcEditingEnabledChanged
            RemoveHandler _CVStateEvts.SpatialEditCompleted, AddressOf SpatialEditCompleted
        End If
    End Sub
    ''' <summary>
    ''' The chart docks Fill over the panel and covers it, so drag and right-click events on the
    ''' chart must be forwarded to the same handlers. ShowChart calls this after creating the chart.
    ''' </summary>
    Private Sub AddChartEventHandlers()
        If _Chart IsNot Nothing Then
            AddHandler _Chart.DragEnter, AddressOf ScenarioViewControl_DragEnter
            AddHandler _Chart.DragDrop, AddressOf ScenarioViewControl_DragDrop
            AddHandler _Chart.MouseDown, AddressOf ChartPbx_MouseDown
        End If
    End Sub
    ''' <summary>
    ''' RemoveChart calls this before disposing the chart, so no handler stays attached to a
    ''' disposed control.
    ''' </summary>
    Private Sub RemoveChartEventHandlers()
        If _Chart IsNot Nothing Then
            RemoveHandler _Chart.DragEnter, AddressOf ScenarioViewControl_DragEnter
            RemoveHandler _Chart.DragDrop, AddressOf ScenarioViewControl_DragDrop
            RemoveHandler _Chart.MouseDown, AddressOf ChartPbx_MouseDown
        End If
    End Sub
    ''' <summary>
    ''' Copy tells the drag source the payload is accepted. None makes the cursor show a refused
    ''' drop.
    ''' </summary>
    Private Sub ScenarioViewControl_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Try
            If MyDragEnter(e.Data) Then
                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.None
            End If
        Catch ex As System.Exception
            CVError.ShowError(Me, New GuiException("", ex, ecv_ErrorLevel.Critical))
        End Try
    End Sub
    Private Sub ScenarioViewControl_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Try
            MyDragDrop(e.Data)
        Catch ex As System.Exception
            CVError.ShowError(Me, New GuiException("", ex, ecv_ErrorLevel.Critical))
        End Try
    End Sub
    ''' <summary>
    ''' The map control wraps the drag data in an ArcObjects data object helper. Its InternalObject
    ''' is cast back to the WinForms IDataObject so MyDragEnter and MyDragDrop serve both paths.
    ''' Drop actions other than enter and dropped are ignored.
    ''' </summary>
    Private Sub mpcScenario_OnOleDrop(ByVal sender As Object, ByVal e As ESRI.ArcGIS.Controls.IMapControlEvents2_OnOleDropEvent)
        Try
            Dim oData As System.Windows.Forms.IDataObject = Nothing
            oData = CType(CType(e.dataObjectHelper, ESRI.ArcGIS.SystemUI.IDataObjectHelper).InternalObject, System.Windows.Forms.IDataObject)
            Select Case e.dropAction
                Case esriControlsDropAction.esriDropEnter
                    If MyDragEnter(oData) Then
                        e.effect = esriControlsDropEffect.esriDropEffectCopy
                    Else
                        e.effect = esriControlsDropEffect.esriDropEffectNone
                    End If
                Case esriControlsDropAction.esriDropped
                    MyDragDrop(oData)
            End Select
        Catch ex As System.Exception
            CVError.ShowError(Me, New GuiException("", ex, ecv_ErrorLevel.Critical))
        End Try
    End Sub
    ''' <summary>
    ''' Accepts only a CVDragObject whose type is Scenario or Chart. Data without a CVDragObject, or
    ''' of any other object type, gives False.
    ''' </summary>
    Private Function MyDragEnter(ByVal data As System.Windows.Forms.IDataObject) As Boolean
        Try
            If data.GetDataPresent(GetType(CVDragObject)) Then
                Dim oCVDragObject As CVDragObject = CType(data.GetData(GetType(CVDragObject)), CVDragObject)
                If oCVDragObject.ObjectType = ecv_DragObjectType.Scenario OrElse oCVDragObject.ObjectType = ecv_DragObjectType.Chart Then
                    Return True
                End If
            End If
            Return False
        Catch ex As System.Exception
            Throw New GuiException("", ex, ecv_ErrorLevel.Critical)
        End Try
    End Function
    ''' <summary>
    ''' A scenario drop writes the name into the combo box, which can select the matching entry and
    ''' raise ScenarioChanged, and then shows the map. A chart drop shows the chart by name. Other
    ''' payloads change nothing.
    ''' </summary>
    Private Sub MyDragDrop(ByVal data As System.Windows.Forms.IDataObject)
        Try
            If data.GetDataPresent(GetType(CVDragObject)) Then
                Dim oCVDragObject As CVDragObject = CType(data.GetData(GetType(CVDragObject)), CVDragObject)
                _bIgnoreDimChange = True
                If oCVDragObject.ObjectType = ecv_DragObjectType.Scenario Then
                    ScenarioComboBox1.Text = oCVDragObject.ObjectName
                    _Mode = ecv_ScenarioViewMode.D2
                    ShowMap()
                Else
                    If oCVDragObject.ObjectType = ecv_DragObjectType.Chart Then
                        _Mode = ecv_ScenarioViewMode.Chart
                        ShowChart(oCVDragObject.ObjectName)
                    End If
                End If
                _bIgnoreDimChange = False
            End If
        Catch ex As System.Exception
            Throw New GuiException("", ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Loads the tools button icon and tooltip, fills the scenario combo box and builds the context
    ''' menu. Errors are shown here rather than thrown because the constructor calls this.
    ''' </summary>
    Private Sub Initialize()
        Try
            btnTools.Image = CVResourceLoader.LoadBitmap("cvtoolbar_tools.bmp", New System.Drawing.Point(0, 0))
            ToolTip1.SetToolTip(btnTools, CVResourceLoader.LoadString("tip_scenariotools"))
            ' Adds one combo entry per scenario, in the analysis's order. ActiveScenario then
            ' points the combo at the document's active map.
            For Each oScen As ICVScenario In Analysis.Scenarios
                ScenarioComboBox1.Items.Add(oScen.Name)
            Next
            ScenarioComboBox1.ActiveScenario = Analysis.ActiveMapName

            'CONTEXT MENU
            Me.mnu2D = New RenmeLix.BasicUI.MenuItemWithIcon(RenmeLix.Utility.CVResourceLoader.LoadString("mnu_2d"))
            Me.mnu2D.RadioCheck = True
            Me.ContextMenu1.MenuItems.Add(Me.mnu2D)
            Me.mnu3D = New RenmeLix.BasicUI.MenuItemWithIcon(RenmeLix.Utility.CVResourceLoader.LoadString("mnu_3d"))
            Me.mnu3D.RadioCheck = True
            Me.ContextMenu1.MenuItems.Add(Me.mnu3D)
            ' The 3D entry hosts image selection: Select Image, a separator, then four recent
            ' slots. UpdateViewMode flags it when the mode is Image.
            Me.mnuSelectImage = New MenuItem("Select Image...")
            Me.mnu3D.MenuItems.Add(Me.mnuSelectImage)
            Me.mnuImageSep = New MenuItem("-")
            Me.mnu3D.MenuItems.Add(Me.mnuImageSep)
            Me.mnuImage1 = New MenuItem("<Recent Image1>")
            Me.mnu3D.MenuItems.Add(Me.mnuImage1)
            Me.mnuImage2 = New MenuItem("<Recent Image2>")
            Me.mnu3D.MenuItems.Add(Me.mnuImage2)
            Me.mnuImage3 = New MenuItem("<Recent Image3>")
            Me.mnu3D.MenuItems.Add(Me.mnuImage3)
            Me.mnuImage4 = New MenuItem("<Recent Image4>")
            Me.mnu3D.MenuItems.Add(Me.mnuImage4)
            Me.mnuChart = New RenmeLix.BasicUI.MenuItemWithIcon(RenmeLix.Utility.CVResourceLoader.LoadString("mnu_chart"))
            Me.mnuChart.RadioCheck = True
            Me.ContextMenu1.MenuItems.Add(Me.mnuChart)
            ' The chart submenu uses the same layout as the image submenu: Select Chart, a
            ' separator, four recent slots.
            Me.mnuSelectChart = New MenuItem("Select Chart...")
            Me.mnuChart.MenuItems.Add(Me.mnuSelectChart)
            Me.mnuChartSep = New MenuItem("-")
            Me.mnuChart.MenuItems.Add(Me.mnuChartSep)
            Me.mnuChart1 = New MenuItem("<Recent Chart1>")
            Me.mnuChart.MenuItems.Add(Me.mnuChart1)
            Me.mnuChart2 = New MenuItem("<Recent Chart2>")
            Me.mnuChart.MenuItems.Add(Me.mnuChart2)
            Me.mnuChart3 = New MenuItem("<Recent Chart3>")
            Me.mnuChart.MenuItems.Add(Me.mnuChart3)
            Me.mnuChart4 = New MenuItem("<Recent Chart4>")
            Me.mnuChart.MenuItems.Add(Me.mnuChart4)
            ' Separators split the menu into view modes, editing, and zoom commands.
            Dim mnuSep As New System.Windows.Forms.MenuItem("-")
            Me.ContextMenu1.MenuItems.Add(mnuSep)
            Dim ptBitmap As System.Drawing.Point = New System.Drawing.Point(0, 0)
            Dim bmp As Bitmap = RenmeLix.Utility.CVResourceLoader.LoadBitmap("cvtoolbar_starteditingmap.bmp")
            Dim strText As String = RenmeLix.Utility.CVResourceLoader.LoadString("mnu_edit")
            Me.mnuEdit = New RenmeLix.BasicUI.MenuItemWithIcon(strText, bmp, ptBitmap)
            Me.ContextMenu1.MenuItems.Add(Me.mnuEdit)
            mnuSep = New System.Windows.Forms.MenuItem("-")
            Me.ContextMenu1.MenuItems.Add(mnuSep)
            bmp = RenmeLix.Utility.CVResourceLoader.LoadBitmap("cvtoolbar_zoomin.bmp")
            strText = RenmeLix.Utility.CVResourceLoader.LoadString("mnu_zoomin")
            Me.mnuZoomIn = New RenmeLix.BasicUI.MenuItemWithIcon(strText, bmp, ptBitmap)
            Me.ContextMenu1.MenuItems.Add(Me.mnuZoomIn)
            bmp = RenmeLix.Utility.CVResourceLoader.LoadBitmap("cvtoolbar_zoomout.bmp")
            strText = RenmeLix.Utility.CVResourceLoader.LoadString("mnu_zoomout")
            Me.mnuZoomOut = New RenmeLix.BasicUI.MenuItemWithIcon(strText, bmp, ptBitmap)
            Me.ContextMenu1.MenuItems.Add(Me.mnuZoomOut)
            bmp = RenmeLix.Utility.CVResourceLoader.LoadBitmap("cvtoolbar_fullextent.bmp")
            strText = CVResourceLoader.LoadString("mnu_zoomfull")
            Me.mnuZoomFull = New RenmeLix.BasicUI.MenuItemWithIcon(strText, bmp, ptBitmap)
            Me.ContextMenu1.MenuItems.Add(Me.mnuZoomFull)

        Catch x As System.Exception
            CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
        End Try
    End Sub
#End Region

#Region "User Triggered"
    ''' <summary>
    ''' Lays out the children by hand. The panel sits under the combo box and fills the rest, the
    ''' tools button hugs the right edge, and the combo box fills the space before it. For example,
    ''' at width 300 with a 24-pixel button, btnTools.Left is 275 and the combo width is 274.
    ''' </summary>
    Protected Overrides Overloads Sub OnSizeChanged(ByVal e As System.EventArgs)
        Try
            ' The base call runs first so normal size handling and SizeChanged subscribers still
            ' see the event.
            MyBase.OnSizeChanged(e)
            pnlControl.Top = ScenarioComboBox1.Height
            pnlControl.Left = 0
            pnlControl.Height = Me.ClientSize.Height - pnlControl.Top
            pnlControl.Width = Me.ClientSize.Width
            btnTools.Left = Me.ClientSize.Width - btnTools.Width - 1
            ScenarioComboBox1.Width = btnTools.Left - 1
        Catch x As System.Exception
            CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
        End Try
    End Sub
    ''' <summary>
    ''' Runs when the selected scenario changes, and is also called directly by ViewScenario. In 2D
    ''' mode it recopies the scenario's layers and applies the shared extent. In Chart mode it
    ''' rebinds the existing chart. Image and Inactive modes ignore the change.
    ''' </summary>
    Private Sub ScenarioChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim sScenario As String = Nothing
            sScenario = ScenarioComboBox1.Text
            If sScenario <> "" Then
                Select Case _Mode
                    Case ecv_ScenarioViewMode.D2
                        CopyAndOverwriteDataframe(sScenario)
                        ' ActiveExtentChanged applies the document extent only when sync is on and
                        ' no push of our own is in progress. In that case the new scenario opens
                        ' at the shared extent instead of the one CopyAndOverwriteDataframe chose.
                        ActiveExtentChanged(Analysis.Document.Extent)
                    Case ecv_ScenarioViewMode.Chart
                        _Chart.Scenario = Analysis.Scenarios.Item(sScenario)
                End Select
            Else
                ' With no scenario named, the map control is emptied whatever the mode.
                mpcScenario.ClearLayers()
            End If
        Catch x As System.Exception
            CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
        End Try
    End Sub
    ''' <summary>
    ''' A layer added to the analysis triggers a full recopy of the shown scenario, but only in 2D
    ''' mode. A new scenario only gains a combo entry. Other component types are ignored.
    ''' </summary>
    Private Sub _Analysis_ComponentAdded(ByVal sender As Object, ByVal e As RenmeLix.Analysis.ComponentEventArgs)
        If e.ComponentType = ecv_ComponentType.Layer Then
            Try
                If _Mode = ecv_ScenarioViewMode.D2 Then
                    CopyAndOverwriteDataframe(ScenarioComboBox1.Text)
                End If
            Catch x As System.Exception
                CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
            End Try
        Else
            If e.ComponentType = ecv_ComponentType.Scenario Then
                Try
                    ScenarioComboBox1.Items.Add(e.Component.Name)
                Catch x As System.Exception
                    CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' A layer removal recopies in 2D mode, as an addition does. A scenario removal drops its combo
    ''' entry if one is found.
    ''' </summary>
    Private Sub _Analysis_ComponentRemoved(ByVal sender As Object, ByVal e As RenmeLix.Analysis.ComponentEventArgs)
        If e.ComponentType = ecv_ComponentType.Layer Then
            Try
                If _Mode = ecv_ScenarioViewMode.D2 Then
                    CopyAndOverwriteDataframe(ScenarioComboBox1.Text)
                End If
            Catch x As System.Exception
                CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
            End Try
        ElseIf e.ComponentType = ecv_ComponentType.Scenario Then
            Try
                Dim x As Integer = ScenarioComboBox1.Items.IndexOf(e.Component.Name)
                If x <> -1 Then
                    ' When the removed scenario is the one selected, selection first moves to the
                    ' first entry so the view switches to a scenario that still exists before the
                    ' entry disappears.
                    If ScenarioComboBox1.SelectedIndex = x Then
                        ScenarioComboBox1.SelectedIndex = 0
                    End If
                    ScenarioComboBox1.Items.RemoveAt(x)
                End If
            Catch x As System.Exception
                CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Only scenario renames matter. The combo entry under the old name is overwritten in place,
    ''' keeping its index and selection.
    ''' </summary>
    Private Sub _Analysis_ComponentRenamed(ByVal sender As Object, ByVal e As RenmeLix.Analysis.ComponentRenamedEventArgs)
        Select Case e.ComponentType
            Case ecv_ComponentType.Scenario
                Try
                    Dim iIndex As Integer = 0
                    If ScenarioComboBox1.Items.Contains(e.OldName) Then
                        iIndex = ScenarioComboBox1.Items.IndexOf(e.OldName)
                        ScenarioComboBox1.Items.Item(iIndex) = e.Component.Name
                        If ScenarioComboBox1.SelectedIndex = iIndex Then
                            ' Renaming the map control's map keeps it matching the combo text. The
                            ' next CopyAndOverwriteDataframe then compares equal, treats the
                            ' scenario as unchanged and keeps the user's extent.
                            mpcScenario.Map.Name = e.Component.Name
                        End If
                    End If
                Catch x As System.Exception
                    CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
                End Try
        End Select
    End Sub
    ''' <summary>
    ''' Only the new map name is used. The combo box's ActiveScenario is pointed at it.
    ''' </summary>
    Private Sub ActiveMapChanged(ByVal sCurrentMapName As String, ByVal sLastMapName As String)
        Try
            ScenarioComboBox1.ActiveScenario = sCurrentMapName
        Catch x As System.Exception
            CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
        End Try
    End Sub
    ''' <summary>
    ''' Receives document extent changes and also the call from ScenarioChanged. It is skipped while
    ''' this view is pushing its own extent, or when syncing is off.
    ''' </summary>
    Private Sub ActiveExtentChanged(ByVal aCVExtent As RenmeLix.Analysis.ICVExtent)
        Try
            If Not _bMyExtentChange AndAlso _bSyncExtents Then
                SetExtent(aCVExtent)
            End If
        Catch x As System.Exception
            CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
        End Try
    End Sub
    ''' <summary>
    ''' When editing is switched off, only the geography phase of the 2D map is redrawn. Other modes
    ''' have no map to refresh.
    ''' </summary>
    Private Sub ArcEditingEnabledChanged(ByVal bEnabled As Boolean)
        Try
            If _Mode = ecv_ScenarioViewMode.D2 AndAlso Not bEnabled Then
                mpcScenario.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeography, Nothing, Nothing)
            End If
        Catch x As System.Exception
            CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
        End Try
    End Sub
    ''' <summary>
    ''' Redraws the geography only when the edited map is the scenario shown here, comparing names
    ''' case-insensitively.
    ''' </summary>
    Private Sub SpatialEditCompleted()
        Try
            If _Mode = ecv_ScenarioViewMode.D2 AndAlso _FormsMgr.Extension.EditorEvents.EditMapName.ToLower = ScenarioComboBox1.Text.ToLower Then
                mpcScenario.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeography, Nothing, Nothing)
            End If
        Catch x As System.Exception
            CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
        End Try
    End Sub

    Private Sub MapContentsChanged()
        Try
            If _Mode = ecv_ScenarioViewMode.D2 Then
                ' Recopies the scenario named in the combo box, as the layer events do.
                CopyAndOverwriteDataframe(ScenarioComboBox1.Text)
            End If
        Catch x As System.Exception
            CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
        End Try
    End Sub
    ''' <summary>
    ''' Enables menu entries for the current mode. Start Editing needs 2D mode and dynamic layers in
    ''' the analysis, and the zoom commands need 2D mode. The recent slots are refreshed just before
    ''' the menu opens at pt, which is relative to this control.
    ''' </summary>
    Private Sub ShowContextMenu(ByVal pt As System.Drawing.Point)
        Try
            Dim bEnableCtrl As Boolean = False
            bEnableCtrl = True
            If bEnableCtrl Then
                bEnableCtrl = _Mode = ecv_ScenarioViewMode.D2
            End If
            If bEnableCtrl Then
                bEnableCtrl = Analysis.Layers.HasDynamicLayers
            End If
            mnuEdit.Enabled = bEnableCtrl

            bEnableCtrl = _Mode = ecv_ScenarioViewMode.D2
            mnuZoomFull.Enabled = bEnableCtrl
            mnuZoomIn.Enabled = bEnableCtrl
            mnuZoomOut.Enabled = bEnableCtrl

            UpdateImageMenus()
            UpdateChartMenus()
            Me.ContextMenu1.Show(Me, pt)
        Catch ex As System.Exception
            Throw New GuiException("", ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Fills the four recent image slots from the recent list, in order. A slot whose key comes
    ''' back empty, or every slot when no list was supplied, shows the placeholder "&lt;Recent
    ''' ImageN&gt;" and is disabled. For example, with two stored images, slots 1 and 2 show their
    ''' file names and are enabled, while slots 3 and 4 show placeholders, provided the keys past
    ''' the end come back empty.
    ''' </summary>
    Private Sub UpdateImageMenus()
        Try
            Dim i As Integer = 0
            Dim bEnable As Boolean = False
            Dim sImageName As String = Nothing
            For i = 1 To 4
                If _RecentImages IsNot Nothing Then
                    bEnable = True
                    sImageName = _RecentImages.GetKey(i - 1)
                Else
                    sImageName = ""
                End If
                If sImageName = "" Then
                    bEnable = False
                    sImageName = "<Recent Image" & i.ToString & ">"
                End If
                Select Case i
                    Case 1
                        ' Each slot is disabled before its text changes and re-enabled afterwards
                        ' only when it holds a real entry.
                        mnuImage1.Enabled = False
                        mnuImage1.Text = sImageName
                        mnuImage1.Enabled = bEnable
                    Case 2
                        mnuImage2.Enabled = False
                        mnuImage2.Text = sImageName
                        mnuImage2.Enabled = bEnable
                    Case 3
                        mnuImage3.Enabled = False
                        mnuImage3.Text = sImageName
                        mnuImage3.Enabled = bEnable
                    Case 4
                        mnuImage4.Enabled = False
                        mnuImage4.Text = sImageName
                        mnuImage4.Enabled = bEnable
                End Select
            Next
        Catch ex As System.Exception
            Throw New GuiException("", ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Same scheme as UpdateImageMenus, using chart names as the keys and "&lt;Recent ChartN&gt;"
    ''' as the placeholder.
    ''' </summary>
    Private Sub UpdateChartMenus()
        Try
            Dim i As Integer = 0
            Dim bEnable As Boolean = False
            Dim sChartName As String = Nothing
            For i = 1 To 4
                If _RecentCharts IsNot Nothing Then
                    sChartName = _RecentCharts.GetKey(i - 1)
                    bEnable = True
                Else
                    sChartName = ""
                End If
                If sChartName = "" Then
                    bEnable = False
                    sChartName = "<Recent Chart" & i.ToString & ">"
                End If
                Select Case i
                    Case 1
                        mnuChart1.Enabled = False
                        mnuChart1.Text = sChartName
                        mnuChart1.Enabled = bEnable
                    Case 2
                        mnuChart2.Enabled = False
                        mnuChart2.Text = sChartName
                        mnuChart2.Enabled = bEnable
                    Case 3
                        mnuChart3.Enabled = False
                        mnuChart3.Text = sChartName
                        mnuChart3.Enabled = bEnable
                    Case 4
                        mnuChart4.Enabled = False
                        mnuChart4.Text = sChartName
                        mnuChart4.Enabled = bEnable
                End Select
            Next
        Catch ex As System.Exception
            Throw New GuiException("", ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Switches to the map control as it stands. The scenario is not recopied here.
    ''' </summary>
    Private Sub mnu2D_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            UpdateViewMode(ecv_ScenarioViewMode.D2)
            ShowMap()
        Catch x As System.Exception
            CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
        End Try
    End Sub
    ''' <summary>
    ''' A ratio of 0.5 halves the width and height around the current centre. For example, a 1000 by
    ''' 800 extent becomes 500 by 400.
    ''' </summary>
    Private Sub mnuZoomIn_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            DoZoom(0.5, 0.5, True)
        Catch x As System.Exception
            CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
        End Try
    End Sub
    ''' <summary>
    ''' A ratio of 2 doubles the width and height around the centre, so 1000 by 800 becomes 2000 by
    ''' 1600.
    ''' </summary>
    Private Sub mnuZoomOut_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            DoZoom(2, 2, True)
        Catch x As System.Exception
            CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
        End Try
    End Sub
    Private Sub mnuZoomFull_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            DoZoomFull()
        Catch x As System.Exception
            CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
        End Try
    End Sub
    ''' <summary>
    ''' Starts an ArcGIS edit session on the scenario in the combo box. Nothing happens when no
    ''' scenario is named.
    ''' </summary>
    Private Sub mnuEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sScenarioName As String = Nothing
        sScenarioName = ScenarioComboBox1.Text
        If sScenarioName.ToLower <> "" Then
            Try
                ' The parent form is hidden, and DoEvents lets the hide take effect before the
                ' editing session is prepared.
                Me.ParentForm.Hide()
                System.Windows.Forms.Application.DoEvents()
                Dim editEvents As RenmeLix.Analysis.ICVEditorEvents = _FormsMgr.Extension.EditorEvents
                If editEvents.IsEditing Then
                    If editEvents.EditMapName.ToLower = sScenarioName.ToLower Then
                        RenmeLix.BasicUI.MessageBox.Show(Me, sScenarioName & " is already being edited.", "Edit Scenario", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                        ' Switching DrawMode away and back makes the owner-drawn combo box redraw
                        ' after the message box.
                        ScenarioComboBox1.DrawMode = DrawMode.Normal
                        ScenarioComboBox1.DrawMode = DrawMode.OwnerDrawFixed
                        Exit Sub
                    Else
                        ' Editing a different map is stopped first. If a session is still active
                        ' afterwards, the stop did not complete, so the new session is not
                        ' started.
                        Analysis.Document.StopEditing()
                        If editEvents.IsEditing Then
                            Exit Sub
                        End If
                    End If
                End If
                ArcHelper.StartEditingScenario(Analysis.Scenarios.Item(sScenarioName))
            Catch x As System.Exception
                CVError.ShowError(Me, New GuiException("Start Editing Error:", x, ecv_ErrorLevel.Critical))
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Opens a file dialog in the analysis's "Compare Images" folder. An empty file name, as after
    ''' a cancel, shows nothing. Otherwise ShowImage loads the file and switches to Image mode.
    ''' </summary>
    Private Sub mnuSelectImage_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim sImage As String = ""
            OpenFileDialog1.InitialDirectory = System.IO.Path.Combine(Analysis.Path, "Compare Images")
            OpenFileDialog1.Title = "Select an Image to Display..."
            OpenFileDialog1.Filter = "Image Files(*.BMP;*.JPG;*.GIF;*.PNG)|*.BMP;*.JPG;*.GIF;*.PNG|All Files (*.*)|*.*"
            OpenFileDialog1.FilterIndex = 1
            OpenFileDialog1.ShowDialog(Me.ParentForm)
            sImage = OpenFileDialog1.FileName
            ScenarioComboBox1.DrawMode = DrawMode.Normal
            ScenarioComboBox1.DrawMode = DrawMode.OwnerDrawFixed
            OpenFileDialog1.Dispose()

            If sImage <> "" Then
                ShowImage(sImage)
            End If
        Catch x As System.Exception
            CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
        End Try
    End Sub
    ''' <summary>
    ''' The dialog is owned by the application window, and a chart is shown only when it returns OK.
    ''' </summary>
    Private Sub mnuSelectChart_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim dlg As New SelectChart(_FormsMgr)
            If dlg.ShowDialog(_FormsMgr.AppWindow) = DialogResult.OK Then
                ShowChart(dlg.ChartName)
            End If
        Catch x As System.Exception
            CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
        End Try
    End Sub
    ''' <summary>
    ''' The slot text is the file name stored as the recent-list key. GetItem maps it back to the
    ''' full path saved by ShowImage. For example, a slot "b.png" resolves to the full path recorded
    ''' for b.png.
    ''' </summary>
    Private Sub mnuRecentImages_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim mnu As MenuItem = CType(sender, MenuItem)
            Dim sImage As String = _RecentImages.GetItem(mnu.Text)
            If sImage <> "" Then
                ShowImage(sImage)
            End If
        Catch x As System.Exception
            CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
        End Try
    End Sub
    ''' <summary>
    ''' Chart slots store the name as both key and value, so the slot text is already the chart
    ''' name.
    ''' </summary>
    Private Sub mnuRecentCharts_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim mnu As MenuItem = CType(sender, MenuItem)
            ShowChart(mnu.Text)
        Catch x As System.Exception
            CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
        End Try
    End Sub
    ''' <summary>
    ''' Right-clicks open the context menu. Other buttons run the current tool.
    ''' </summary>
    Private Sub mpcScenario_OnMouseDown(ByVal sender As Object, ByVal e As ESRI.ArcGIS.Controls.IMapControlEvents2_OnMouseDownEvent)
        Try
            ' In the ArcObjects map control events, button 2 is the right mouse button.
            If e.button = 2 Then
                ' The click point is shifted by the map control's location so the menu is placed
                ' relative to this control.
                ShowContextMenu(New System.Drawing.Point(e.x + mpcScenario.Location.X, e.y + mpcScenario.Location.Y))
            Else
                Select Case _CurrentTool
                    ' The select tool does nothing on click.
                    Case ecv_MapTool.SelectTool
                    Case ecv_MapTool.InformationTool
                        ' Identify works in screen pixels, while the zoom tools use the map
                        ' coordinates of the click.
                        DoIdentify(e.x, e.y)
                    Case ecv_MapTool.PanTool
                        DoPan()
                    Case ecv_MapTool.ZoomInTool
                        DoZoomIn(e.mapX, e.mapY)
                    Case ecv_MapTool.ZoomOutTool
                        DoZoomOut(e.mapX, e.mapY)
                    Case ecv_MapTool.ZoomFullTool
                        DoZoomFull()
                End Select
            End If
        Catch x As System.Exception
            CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
        End Try
    End Sub
    ''' <summary>
    ''' Right-clicks on the picture box or chart open the same context menu at the click point.
    ''' </summary>
    Private Sub ChartPbx_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            If e.Button = MouseButtons.Right Then
                ShowContextMenu(New System.Drawing.Point(e.X, e.Y))
            End If
        Catch x As System.Exception
            CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
        End Try
    End Sub
    ''' <summary>
    ''' Pan tracks the drag until the mouse is released. The cursor shows panning only during the
    ''' drag, and the new extent is pushed to the document afterwards.
    ''' </summary>
    Private Sub DoPan()
        Try
            mpcScenario.MousePointer = esriControlsMousePointer.esriPointerPanning
            mpcScenario.Pan()
            mpcScenario.MousePointer = esriControlsMousePointer.esriPointerPan
            SendExtentChange()
        Catch ex As System.Exception
            Throw New GuiException("", ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' A dragged rectangle becomes the new extent directly. A plain click, which gives no rectangle
    ''' or an empty one, halves the current extent and centres it on the clicked map point. For
    ''' example, a 1000 by 800 view clicked at (50, 60) becomes 500 by 400 centred there.
    ''' </summary>
    Private Sub DoZoomIn(ByVal dX As Double, ByVal dY As Double)
        Try
            Dim oEnv As IEnvelope = Nothing
            oEnv = mpcScenario.TrackRectangle
            If oEnv Is Nothing OrElse oEnv.IsEmpty Then
                oEnv = mpcScenario.Extent.Envelope
                oEnv.Expand(0.5, 0.5, True)
                Dim oPnt As IPoint = New PointClass
                oPnt.PutCoords(dX, dY)
                oEnv.CenterAt(oPnt)
            End If
            mpcScenario.Extent = oEnv
            SendExtentChange()
        Catch ex As System.Exception
            Throw New GuiException("", ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Doubles the current extent and centres it on the dragged rectangle's centroid, or on the
    ''' clicked map point if nothing was dragged. For example, 1000 by 800 becomes 2000 by 1600.
    ''' </summary>
    Private Sub DoZoomOut(ByVal dX As Double, ByVal dY As Double)
        Try
            Dim oPnt As IPoint = Nothing
            Dim oEnv As IEnvelope = mpcScenario.TrackRectangle
            If oEnv IsNot Nothing AndAlso Not oEnv.IsEmpty Then
                oPnt = DirectCast(oEnv, IArea).Centroid
            Else
                oPnt = New PointClass
                oPnt.PutCoords(dX, dY)
            End If
            oEnv = mpcScenario.Extent.Envelope
            oEnv.Expand(2, 2, True)
            oEnv.CenterAt(oPnt)
            mpcScenario.Extent = oEnv
            SendExtentChange()
        Catch ex As System.Exception
            Throw New GuiException("", ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Builds an identify dialog over this map and display. It clears any preset results, then asks
    ''' each layer the dialog lists to identify at the clicked pixel.
    ''' </summary>
    Private Sub DoIdentify(ByVal iX As Integer, ByVal iY As Integer)
        Try
            Dim oIdent As IIdentifyDialog = New IdentifyDialogClass
            oIdent.Map = mpcScenario.Map
            oIdent.Display = CType(mpcScenario.ActiveView.ScreenDisplay, IDisplay)
            oIdent.ClearLayers()
            Dim layers As IEnumLayer = CType(oIdent, IIdentifyDialogProps).Layers
            layers.Reset()
            Dim lyr As ILayer = Nothing
            lyr = layers.Next
            While Not lyr Is Nothing
                oIdent.AddLayerIdentifyPoint(lyr, iX, iY)
                lyr = layers.Next
            End While
            oIdent.Show()
        Catch ex As System.Exception
            Throw New GuiException("", ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Scales the current extent by dX and dY, as ratios when bRatio is set, then pushes the result
    ''' to the document.
    ''' </summary>
    Private Sub DoZoom(ByVal dX As Double, ByVal dY As Double, ByVal bRatio As Boolean)
        Try
            Dim pEnv As IEnvelope = mpcScenario.Extent.Envelope
            pEnv.Expand(dX, dY, bRatio)
            mpcScenario.Extent = pEnv
            SendExtentChange()
        Catch x As System.Exception
            Throw New GuiException("", x, ecv_ErrorLevel.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the map's full extent and pushes it to the document.
    ''' </summary>
    Private Sub DoZoomFull()
        Try
            mpcScenario.Extent = mpcScenario.FullExtent
            SendExtentChange()
        Catch ex As System.Exception
            Throw New GuiException("", ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Publishes this view's visible bounds as the document extent so other views can follow. It
    ''' does nothing when syncing is off.
    ''' </summary>
    Private Sub SendExtentChange()
        Try
            If _bSyncExtents Then
                _bMyExtentChange = True
                Dim aCVExtent As RenmeLix.Analysis.ICVExtent = Nothing
                ' VisibleBounds is what the display actually shows, which can be larger than the
                ' envelope just assigned when the window's aspect differs from it.
                aCVExtent = New RenmeLix.Analysis.CVExtent(mpcScenario.ActiveView.ScreenDisplay.DisplayTransformation.VisibleBounds.XMin,
                    mpcScenario.ActiveView.ScreenDisplay.DisplayTransformation.VisibleBounds.YMin,
                    mpcScenario.ActiveView.ScreenDisplay.DisplayTransformation.VisibleBounds.XMax,
                    mpcScenario.ActiveView.ScreenDisplay.DisplayTransformation.VisibleBounds.YMax)
                Analysis.Document.Extent = aCVExtent
                _bMyExtentChange = False
            End If
        Catch x As System.Exception
            Throw New GuiException("", x, ecv_ErrorLevel.Critical)
        End Try
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Setting this True snaps the view to the document extent at once. False stops both pushing
    ''' and following.
    ''' </summary>
    Public WriteOnly Property SyncExtents() As Boolean
        Set(ByVal Value As Boolean)
            Try
                _bSyncExtents = Value
                If _bSyncExtents Then SetExtent(Analysis.Document.Extent)
            Catch x As System.Exception
                CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Supplied by the host. Nothing leaves every recent image slot disabled.
    ''' </summary>
    Public WriteOnly Property RecentImages() As RenmeLix.Utility.RecentItems
        Set(ByVal Value As RenmeLix.Utility.RecentItems)
            _RecentImages = Value
        End Set
    End Property
    ''' <summary>
    ''' Supplied by the host. Nothing leaves every recent chart slot disabled and ShowChart records
    ''' nothing.
    ''' </summary>
    Public WriteOnly Property RecentCharts() As RenmeLix.Utility.RecentItems
        Set(ByVal Value As RenmeLix.Utility.RecentItems)
            _RecentCharts = Value
        End Set
    End Property

    ''' <summary>
    ''' Only 2D mode has a map extent. The other modes, and any error, give Nothing.
    ''' </summary>
    Public ReadOnly Property CurrentExtent() As ESRI.ArcGIS.Geometry.IEnvelope
        Get
            Try
                Select Case _Mode
                    Case ecv_ScenarioViewMode.D2
                        Return mpcScenario.Extent
                    Case ecv_ScenarioViewMode.Image
                        Return Nothing
                    Case ecv_ScenarioViewMode.Chart
                        Return Nothing
                    Case ecv_ScenarioViewMode.Inactive
                        Return Nothing
                End Select
            Catch x As System.Exception
                CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
            End Try
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Besides storing the tool, the setter gives the map control a matching cursor. Tools without
    ''' a case here keep the previous cursor.
    ''' </summary>
    Public Property CurrentMapTool() As ecv_MapTool
        Get
            Return _CurrentTool
        End Get
        Set(ByVal Value As ecv_MapTool)
            Try
                _CurrentTool = Value
                Select Case _CurrentTool
                    Case ecv_MapTool.InformationTool
                        mpcScenario.MousePointer = esriControlsMousePointer.esriPointerIdentify
                    Case ecv_MapTool.PanTool
                        mpcScenario.MousePointer = esriControlsMousePointer.esriPointerPan
                    Case ecv_MapTool.SelectTool
                        mpcScenario.MousePointer = esriControlsMousePointer.esriPointerArrow
                    Case ecv_MapTool.ZoomInTool
                        mpcScenario.MousePointer = esriControlsMousePointer.esriPointerZoomIn
                    Case ecv_MapTool.ZoomOutTool
                        mpcScenario.MousePointer = esriControlsMousePointer.esriPointerZoomOut
                    Case ecv_MapTool.ZoomFullTool
                        mpcScenario.MousePointer = esriControlsMousePointer.esriPointerCustom
                End Select
            Catch x As System.Exception
                CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
            End Try
        End Set
    End Property
    ''' <summary>
    ''' The scenario named in the combo box, which can be empty.
    ''' </summary>
    Public ReadOnly Property CurrentScenario() As String
        Get
            Try
                Return ScenarioComboBox1.Text
            Catch x As System.Exception
                CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
            End Try
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property CurrentViewMode() As ecv_ScenarioViewMode
        Get
            Return _Mode
        End Get
    End Property
    ''' <summary>
    ''' Gives an empty string unless a chart is currently shown.
    ''' </summary>
    Public ReadOnly Property CurrentChart() As String
        Get
            If _Mode = ecv_ScenarioViewMode.Chart Then
                Return _CurrentChartName
            End If
            Return ""
        End Get
    End Property
    ''' <summary>
    ''' Reports the last image loaded even after the mode has left Image.
    ''' </summary>
    Public ReadOnly Property CurrentImageFile() As String
        Get
            Return _CurrentImageFile
        End Get
    End Property
#End Region

#Region "Exposure Points"
    ''' <summary>
    ''' Shows a scenario in the given mode. If the name already matches the combo box, ignoring
    ''' case, ScenarioChanged is called directly, because re-selecting the same entry would raise no
    ''' event. Otherwise selecting the entry raises ScenarioChanged.
    ''' </summary>
    Public Sub ViewScenario(ByVal sScenarioName As String, ByVal eViewMode As ecv_ScenarioViewMode)
        Try
            UpdateViewMode(eViewMode)
            If ScenarioComboBox1.Text.ToLower = sScenarioName.ToLower Then
                ScenarioChanged(ScenarioComboBox1, New EventArgs)
            Else
                ScenarioComboBox1.SelectedItem = sScenarioName
            End If
        Catch x As System.Exception
            CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
        End Try
    End Sub
    ''' <summary>
    ''' Shows a scenario in 2D at a given extent. The extent is applied after the scenario loads, so
    ''' it overrides the document extent that ScenarioChanged applies.
    ''' </summary>
    Public Sub ViewScenario(ByVal sScenarioName As String, ByVal aExtent As IEnvelope)
        Try
            UpdateViewMode(ecv_ScenarioViewMode.D2)
            If ScenarioComboBox1.Text.ToLower = sScenarioName.ToLower Then
                ScenarioChanged(ScenarioComboBox1, New EventArgs)
            Else
                ScenarioComboBox1.SelectedItem = sScenarioName
            End If
            SetExtent(aExtent)
        Catch x As System.Exception
            CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
        End Try
    End Sub
    ''' <summary>
    ''' Shows a scenario with a named image or chart. The image or chart is set up before the
    ''' scenario is selected, so ScenarioChanged can bind the new chart to that scenario.
    ''' </summary>
    Public Sub ViewScenario(ByVal sScenarioName As String, ByVal eViewMode As ecv_ScenarioViewMode, ByVal sName As String)
        Try
            UpdateViewMode(eViewMode)
            If eViewMode = ecv_ScenarioViewMode.Image Then
                ShowImage(sName)
            ElseIf eViewMode = ecv_ScenarioViewMode.Chart Then
                ShowChart(sName)
            End If
            If ScenarioComboBox1.Text.ToLower = sScenarioName.ToLower Then
                ScenarioChanged(ScenarioComboBox1, New EventArgs)
            Else
                ScenarioComboBox1.SelectedItem = sScenarioName
            End If
        Catch x As System.Exception
            CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
        End Try
    End Sub
    ''' <summary>
    ''' Empties the 2D map, remembers the mode and switches to Inactive, which clears all three view
    ''' flags. The visible control is not changed.
    ''' </summary>
    Public Sub Deactivate()
        Try
            Select Case _Mode
                Case ecv_ScenarioViewMode.D2
                    If mpcScenario.LayerCount > 0 Then
                        mpcScenario.ClearLayers()
                    End If
            End Select
            _LastMode = _Mode
            UpdateViewMode(ecv_ScenarioViewMode.Inactive)
        Catch x As System.Exception
            CVError.ShowError(Me, New GuiException("", x, ecv_ErrorLevel.Critical))
        End Try
    End Sub
    ''' <summary>
    ''' A full-extent zoom that is ignored outside 2D mode.
    ''' </summary>
    Public Sub ZoomMap()
        If _Mode = ecv_ScenarioViewMode.D2 Then
            DoZoomFull()
        End If
    End Sub
#End Region

#Region "Private Utilities"
    ''' <summary>
    ''' Copies the analysis extent's corners into an ArcObjects envelope and shows it through the
    ''' envelope overload.
    ''' </summary>
    Private Sub SetExtent(ByVal aCVExtent As RenmeLix.Analysis.ICVExtent)
        Try
            Dim aEnvelope As ESRI.ArcGIS.Geometry.IEnvelope = New ESRI.ArcGIS.Geometry.EnvelopeClass
            aEnvelope.XMax = aCVExtent.XMax
            aEnvelope.XMin = aCVExtent.XMin
            aEnvelope.YMax = aCVExtent.YMax
            aEnvelope.YMin = aCVExtent.YMin
            SetExtent(aEnvelope)
        Catch ex As System.Exception
            Throw New GuiException("", ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Sets the map extent and redraws. The extent is not pushed back to the document here.
    ''' </summary>
    Private Sub SetExtent(ByVal aEnvelope As ESRI.ArcGIS.Geometry.IEnvelope)
        Try
            mpcScenario.Extent = aEnvelope
            mpcScenario.Refresh()
        Catch ex As System.Exception
            Throw New GuiException("", ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Disposes any chart and hides the picture box, leaving the map control showing at the panel's
    ''' width.
    ''' </summary>
    Private Sub ShowMap()
        Try
            RemoveChart()
            pbxScenario.Visible = False
            mpcScenario.Visible = True
            mpcScenario.Width = pnlControl.Width
        Catch ex As System.Exception
            Throw New GuiException("", ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces any existing chart with a new chart control for the named chart, so the panel holds
    ''' at most one chart. The chart is bound to the selected scenario when there is one, then
    ''' docked, made non-interactive and recorded in the recent list.
    ''' </summary>
    Private Sub ShowChart(ByVal sName As String)
        Try
            If _Mode <> ecv_ScenarioViewMode.Chart Then
                UpdateViewMode(ecv_ScenarioViewMode.Chart)
            End If
            RemoveChart()
            mpcScenario.Visible = False
            pbxScenario.Visible = False
            _Chart = New CVChartControl(Analysis.Charts.Item(sName), CVFormsManager.Instance)
            AddChartEventHandlers()
            _Chart.AllowDrop = True
            ' The chart is bound only when the combo box has a real selection. Otherwise it is
            ' left without a scenario until ScenarioChanged sets one.
            If ScenarioComboBox1.SelectedIndex > -1 AndAlso ScenarioComboBox1.Text <> "" Then
                _Chart.Scenario = Analysis.Scenarios.Item(ScenarioComboBox1.Text)
            End If
            _Chart.Dock = System.Windows.Forms.DockStyle.Fill
            _Chart.AllowInteraction = False
            _Chart.ChartMode = ecv_ChartMode.Scenario
            pnlControl.Controls.Add(_Chart)
            If _RecentCharts IsNot Nothing Then
                _RecentCharts.Add(sName, sName)
            End If
            _CurrentChartName = sName
        Catch ex As System.Exception
            Throw New GuiException("", ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' The mode switch and control swap run before the try, so failures there reach the caller. A
    ''' bitmap that fails to load shows a message naming the file.
    ''' </summary>
    Private Sub ShowImage(ByVal sImageFile As String)
        If _Mode <> ecv_ScenarioViewMode.Image Then
            UpdateViewMode(ecv_ScenarioViewMode.Image)
        End If
        RemoveChart()
        pbxScenario.Visible = True
        mpcScenario.Visible = False
        Try
            pbxScenario.Image = Bitmap.FromFile(sImageFile)
            Try
                ' The key is the bare file name and the value is the full path. For example, a
                ' path ending in b.png is stored under "b.png". A failure here is ignored, leaving
                ' the image shown but _CurrentImageFile unchanged.
                _RecentImages.Add(IO.Path.GetFileName(sImageFile), sImageFile)
                _CurrentImageFile = sImageFile
            Catch
            End Try
        Catch
            CVError.ShowError(Me, "Unable to open image, please try to reload it: " & System.Environment.NewLine & System.Environment.NewLine & sImageFile, sImageFile)
        End Try
    End Sub
    ''' <summary>
    ''' Detaches, removes and disposes the current chart, then clears the field so later calls see
    ''' no chart. When no chart exists it does nothing.
    ''' </summary>
    Private Sub RemoveChart()
        Try
            If _Chart IsNot Nothing Then
                pnlControl.Controls.Remove(_Chart)
                RemoveChartEventHandlers()
                _Chart.Dispose()
                _Chart = Nothing
            End If
        Catch ex As System.Exception
            Throw New GuiException("", ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Records the mode and flags the matching view item on the menu. Only 2D also changes what is
    ''' visible, through ShowMap. Chart and image visibility are handled by ShowChart and ShowImage.
    ''' </summary>
    Private Sub UpdateViewMode(ByVal eViewMode As ecv_ScenarioViewMode)
        Try
            _Mode = eViewMode
            Select Case _Mode
                Case ecv_ScenarioViewMode.Chart
                    mnu2D.ModeEnabled = False
                    mnu3D.ModeEnabled = False
                    mnuChart.ModeEnabled = True
                Case ecv_ScenarioViewMode.D2
                    ShowMap()
                    mnu2D.ModeEnabled = True
                    mnu3D.ModeEnabled = False
                    mnuChart.ModeEnabled = False
                Case ecv_ScenarioViewMode.Image
                    mnu2D.ModeEnabled = False
                    mnu3D.ModeEnabled = True
                    mnuChart.ModeEnabled = False
                Case ecv_ScenarioViewMode.Inactive
                    mnu2D.ModeEnabled = False
                    mnu3D.ModeEnabled = False
                    mnuChart.ModeEnabled = False
            End Select
        Catch ex As System.Exception
            Throw New GuiException("", ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the map control's map from a source map, copying each layer in order, and draws
    ''' alerts on the result. The extent is kept when the same scenario is reloaded, and taken from
    ''' the source map when the scenario changes. Errors are shown with the scenario name rather
    ''' than rethrown.
    ''' </summary>
    Public Sub CopyAndOverwriteDataframe(ByVal sToCopyDataFrame As String)
        Try
            ' The document's active scenario map is preferred as the source. The named scenario's
            ' own map is used only when there is no active one.
            Dim fromMap As IMap = Analysis.Document.ActiveScenarioMap
            If fromMap Is Nothing Then fromMap = Analysis.Scenarios(sToCopyDataFrame).Map
            ' An empty dfToCopy means the source already is the requested scenario. Otherwise the
            ' name tells CopyLayer, and the group sublayer conforming below, which scenario to
            ' copy for. For example, copying "B" from an active map named "A" passes "B".
            Dim dfToCopy As String = If(fromMap.Name = sToCopyDataFrame, "", sToCopyDataFrame)
            Dim layerCopy, layer As ILayer
            Dim compositeLayer As ICompositeLayer
            ' The names are compared case-insensitively, so "base" and "Base" count as the same
            ' scenario and keep the extent.
            Dim bNewExtent As Boolean = String.Compare(mpcScenario.Map.Name, sToCopyDataFrame, True) <> 0
            ' The extent is saved before the map is replaced, so a reload of the same scenario can
            ' restore it.
            Dim env As IEnvelope = mpcScenario.Extent

            ' A fresh Map replaces the old one, so no earlier layers survive. It is renamed to the
            ' scenario so later calls can compare names.
            mpcScenario.Map = New Map
            mpcScenario.Map.Name = sToCopyDataFrame
            ' Each copy is appended at the current LayerCount, keeping the source's drawing order.
            ' Copies that come back Nothing are skipped.
            For idx As Integer = 0 To fromMap.LayerCount - 1
                layer = fromMap.get_Layer(idx)
                layerCopy = RenmeLix.Analysis.ArcHelper.CopyLayer(layer, dfToCopy)
                If dfToCopy <> "" Then
                    compositeLayer = TryCast(layerCopy, ICompositeLayer)
                    If compositeLayer IsNot Nothing Then RenmeLix.Analysis.ArcHelper.ConformGroupSubLayers(_Analysis, DirectCast(layer, ICompositeLayer), compositeLayer, dfToCopy)
                End If
                If layerCopy IsNot Nothing Then
                    mpcScenario.AddLayer(layerCopy, mpcScenario.LayerCount)
                End If
            Next

            Analysis.Document.AlertsDrawingManager.DrawAlerts(mpcScenario.Map)

            ' The reference scale is always taken from the source. The spatial reference and
            ' extent are taken from the source only when the scenario changed.
            mpcScenario.ReferenceScale = fromMap.ReferenceScale
            If bNewExtent Then
                mpcScenario.SpatialReference = fromMap.SpatialReference
                ' The source Map is used through its IActiveView interface to read the extent it
                ' currently displays.
                Dim actView As IActiveView = fromMap
                SetExtent(actView.Extent)
            Else
                SetExtent(env)
            End If
        Catch ex As Exception
            Dim x As New GuiException("Can't copy dataframe to mapcontrol [" & sToCopyDataFrame & "]", ex)
            CVError.ShowError(Me, x)
        End Try
    End Sub
    ''' <summary>
    ''' Drops the context menu just below the tools button, at the button's bottom-left corner in
    ''' this control's coordinates.
    ''' </summary>
    Private Sub btnTools_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim pt As System.Drawing.Point
            pt = Nothing
            pt.X = btnTools.Location.X
            pt.Y = btnTools.Location.Y + btnTools.Size.Height
            ShowContextMenu(pt)
        Catch ex As System.Exception
            CVError.ShowError(Me, New GuiException("", ex, ecv_ErrorLevel.Critical))
        End Try
    End Sub
#End Region
End Class
