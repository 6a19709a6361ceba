' Shows up to four scenario views side by side in one window, lets the user switch among eight
' split layouts, and shares one map tool and, optionally, one linked 2D extent across them. The
' four ScenarioViewControl instances are built once in Initialize and only move between host
' panels. DoLayout detaches them, rebuilds the CVSplitterArea tree through one of the Layout
' methods, and re-hosts them through SetupScenarioViewerControls. Window position, layout,
' splitter sizes and each view's content are written to a dictionary by SaveState and replayed by
' LoadState. This happens on load and close, and again whenever the forms manager raises its own
' LoadState or SaveState events.
Imports RenmeLix.Analysis
Imports RenmeLix.Utility
Imports RenmeLix.BasicUI
Imports RenmeLix.AnalysisUI
Imports RenmeLix.AnalysisUI.GUIHelper
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
''' <summary>
''' Form that owns the four view controls and the splitter structure hosting them; the toolbar
''' drives tools and layout, while the mnu handlers are a second path to the same layouts.
''' </summary>
Public Class ScenarioComparison


#Region "PRIVATE"

  ''' <summary>
  ''' Root of the current splitter tree; Nothing for the Single layout, where ScenarioViewCtl1 sits
  ''' directly in pnlView.
  ''' </summary>
  Private _BaseArea As CVSplitterArea
  ''' <summary>
  ''' Layout now shown; DoLayout compares against it to skip rebuilding when the layout is
  ''' unchanged.
  ''' </summary>
  Private _LayoutType As ecv_ScenarioViewLayout
  ''' <summary>
  ''' Highest layout value reached so far, compared by the enum's integer value in DoLayout.
  ''' </summary>
  Private _MaxLayoutType As ecv_ScenarioViewLayout
#End Region

#Region "LAYOUT"
  ''' <summary>
  ''' The four views exist for the form's whole life and are moved between panels by layout changes
  ''' rather than recreated.
  ''' </summary>
  Friend ScenarioViewCtl1 As ScenarioViewControl
  Friend ScenarioViewCtl2 As ScenarioViewControl
  Friend ScenarioViewCtl3 As ScenarioViewControl
  Friend ScenarioViewCtl4 As ScenarioViewControl

#End Region

#Region "STATE"
  ''' <summary>
  ''' Splitter positions restored from saved state; they are non-zero only while LoadState calls
  ''' DoLayout, so a Layout method sees 0 and keeps its default sizes on user-driven layout changes.
  ''' </summary>
  Private _iSize1 As Integer
  Private _iSize2 As Integer
  Private _iSize3 As Integer

  ''' <summary>
  ''' Toolbar button of the active map tool; Link2DExtents re-pushes it, so it must be set before
  ''' any call that reaches Link2DExtents.
  ''' </summary>
  Private _CurrentMapTool As ToolBarButton
  ''' <summary>
  ''' One recent-images list and one recent-charts list are shared by all four views, so an item
  ''' opened in one view shows in the others' recent lists.
  ''' </summary>
  Private _RecentImages As RecentItems
  Private _RecentCharts As RecentItems
  ''' <summary>
  ''' Both tips load the same string; only the button tip is applied to btnZoomFullTool.
  ''' </summary>
  Private _sZoomFullTool_Tip As String
  Private _sZoomFullBtn_Tip As String
#End Region

  ''' <summary>
  ''' Subscribes to the forms manager's state and close events so this window takes part in the
  ''' analysis-wide save and restore.
  ''' </summary>
  Public Sub New(ByVal formsmgr As ICVFormsManager)
    MyBase.New()
    ' The analysis is read from formsmgr before the Nothing check that guards the handler
    ' subscriptions below.
    _Analysis = formsmgr.Analysis
    _FormsMgr = formsmgr
    If Not (_FormsMgr Is Nothing) Then
      AddHandler _FormsMgr.LoadState, AddressOf _FormsMgr_LoadState
      AddHandler _FormsMgr.SaveState, AddressOf _FormsMgr_SaveState
      AddHandler _FormsMgr.AnalysisClosed, AddressOf _FormsMgr_AnalysisClosed
    End If
    'This call is required by the Windows Form Designer.
    InitializeComponent()
    ' Toolbar handlers are attached after InitializeComponent because the toolbar is created
    ' there.
    AddHandler ToolBar.ButtonClick, AddressOf ToolBar_ButtonClick
    AddHandler ToolBar.ButtonDropDown, AddressOf ToolBar_ButtonDropDown
    Initialize()

  End Sub

  Private _FormsMgr As ICVFormsManager
  Private _Analysis As ICVAnalysis
  Private ReadOnly Property Analysis() As ICVAnalysis
    Get
      Return _Analysis
    End Get
  End Property

#Region " FUNCTIONS "

  ''' <summary>
  ''' Loads icons, strings and toolbar images, then builds the four views; any failure is shown as a
  ''' fatal error rather than thrown to the constructor.
  ''' </summary>
  Private Sub Initialize()
    Try
      GUIHelper.SetOwnerWindow(Me, _FormsMgr.AppWindowHandle)
      Me.Icon = CVResourceLoader.LoadIcon("CV.ico")
      pctLogo.Image = CVResourceLoader.LoadBitmap("CV-Logo-2-Tone-32.gif")
      Me.Text = CVResourceLoader.LoadString("title_scenarioview")

      ' Load Toolbar Images!
      TBImages.Images.Add(CVResourceLoader.LoadBitmap("Layout1.gif"))
      TBImages.Images.Add(CVResourceLoader.LoadBitmap("Layout11H.gif"))
      TBImages.Images.Add(CVResourceLoader.LoadBitmap("Layout11V.gif"))
      TBImages.Images.Add(CVResourceLoader.LoadBitmap("Layout12H.gif"))
      TBImages.Images.Add(CVResourceLoader.LoadBitmap("Layout12V.gif"))
      TBImages.Images.Add(CVResourceLoader.LoadBitmap("Layout13H.gif"))
      TBImages.Images.Add(CVResourceLoader.LoadBitmap("Layout13V.gif"))
      TBImages.Images.Add(CVResourceLoader.LoadBitmap("Layout22.gif"))

      TBImages.Images.Add(CVResourceLoader.LoadBitmap("cvtoolbar_pointer.bmp", New Point(0, 0)))
      TBImages.Images.Add(CVResourceLoader.LoadBitmap("cvtoolbar_information.bmp", New Point(0, 0)))
      TBImages.Images.Add(CVResourceLoader.LoadBitmap("cvtoolbar_pan.bmp", New Point(0, 0)))
      TBImages.Images.Add(CVResourceLoader.LoadBitmap("cvtoolbar_zoomintool.bmp", New Point(0, 0)))
      TBImages.Images.Add(CVResourceLoader.LoadBitmap("cvtoolbar_zoomouttool.bmp", New Point(0, 0)))
      TBImages.Images.Add(CVResourceLoader.LoadBitmap("cvtoolbar_zoomfulltool.bmp", New Point(0, 0)))
      TBImages.Images.Add(CVResourceLoader.LoadBitmap("cvtoolbar_fullextent.bmp", New Point(0, 0)))
      TBImages.Images.Add(CVResourceLoader.LoadBitmap("cvtoolbar_coordinated.bmp", New Point(0, 0)))
      TBImages.Images.Add(CVResourceLoader.LoadBitmap("cvtoolbar_help.bmp", New Point(0, 0)))

      btnSelectTool.ImageIndex = 8
      btnIdTool.ImageIndex = 9
      btnPanTool.ImageIndex = 10
      btnZoomInTool.ImageIndex = 11
      btnZoomOutTool.ImageIndex = 12
      ' Index 14 is the push-button picture used while extents are linked; Link2DExtents switches
      ' between 14 and 13.
      btnZoomFullTool.ImageIndex = 14
      btnLink2DExtents.ImageIndex = 15
      btnSelectLayout.ImageIndex = 0
      btnHelp.ImageIndex = 16
      btnSelectTool.ToolTipText = CVResourceLoader.LoadString("tip_selecttool")
      btnIdTool.ToolTipText = CVResourceLoader.LoadString("tip_idtool")
      btnPanTool.ToolTipText = CVResourceLoader.LoadString("tip_pantool")
      btnZoomInTool.ToolTipText = CVResourceLoader.LoadString("tip_zoomintool")
      btnZoomOutTool.ToolTipText = CVResourceLoader.LoadString("tip_zoomouttool")
      _sZoomFullBtn_Tip = CVResourceLoader.LoadString("tip_zoomfullextent")
      _sZoomFullTool_Tip = CVResourceLoader.LoadString("tip_zoomfullextent")
      btnZoomFullTool.ToolTipText = _sZoomFullBtn_Tip
      btnLink2DExtents.ToolTipText = CVResourceLoader.LoadString("tip_link2dextents")
      btnSelectLayout.ToolTipText = CVResourceLoader.LoadString("tip_selectlayout")
      btnHelp.ToolTipText = CVResourceLoader.LoadString("tip_help")

      _RecentCharts = New RecentItems()
      _RecentImages = New RecentItems()

      ' Each view fills whatever panel later hosts it, shares the recent lists, and starts
      ' inactive until a scenario is assigned.
      ScenarioViewCtl1 = New ScenarioViewControl(_FormsMgr)
      ScenarioViewCtl1.Dock = System.Windows.Forms.DockStyle.Fill
      ScenarioViewCtl1.RecentCharts = _RecentCharts
      ScenarioViewCtl1.RecentImages = _RecentImages
      ScenarioViewCtl1.Deactivate()
      ScenarioViewCtl2 = New ScenarioViewControl(_FormsMgr)
      ScenarioViewCtl2.Dock = System.Windows.Forms.DockStyle.Fill
      ScenarioViewCtl2.RecentCharts = _RecentCharts
      ScenarioViewCtl2.RecentImages = _RecentImages
      ScenarioViewCtl2.Deactivate()
      ScenarioViewCtl3 = New ScenarioViewControl(_FormsMgr)
      ScenarioViewCtl3.Dock = System.Windows.Forms.DockStyle.Fill
      ScenarioViewCtl3.RecentCharts = _RecentCharts
      ScenarioViewCtl3.RecentImages = _RecentImages
      ScenarioViewCtl3.Deactivate()
      ScenarioViewCtl4 = New ScenarioViewControl(_FormsMgr)
      ScenarioViewCtl4.Dock = System.Windows.Forms.DockStyle.Fill
      ScenarioViewCtl4.RecentCharts = _RecentCharts
      ScenarioViewCtl4.RecentImages = _RecentImages
      ScenarioViewCtl4.Deactivate()


    Catch ex As Exception
      CVError.ShowError(Nothing, New GuiException("", ex, ecv_ErrorLevel.Fatal))
    End Try
  End Sub

#End Region

#Region " EVENT HOOKS AND HANDLERS "

  ''' <summary>
  ''' Sets the select tool as current before LoadState, because LoadState ends in Link2DExtents,
  ''' which pushes _CurrentMapTool.
  ''' </summary>
  Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
    MyBase.OnLoad(e)
    Try
      _CurrentMapTool = btnSelectTool
      _CurrentMapTool.Pushed = True

      ' LoadState either applies the saved layout or falls back to DefualtViewConfiguration, so
      ' the splitters exist only after this call.
      LoadState() 'LoadState then DoLayout...

    Catch ex As Exception
      CVError.ShowError(Me, New GuiException("Error: ScenarioView loading...", ex, ecv_ErrorLevel.Fatal))
    End Try
  End Sub

  ''' <summary>
  ''' Returns the foreground to the application window that owns this form; _FormsMgr must still be
  ''' set here, which is why the analysis-closed handler clears it only after Close.
  ''' </summary>
  Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
    Try
      MyBase.OnClosed(e)
      ' record the app that had been interacting with a window; this gives it modality
      GUIHelper.SetForegroundWindow(_FormsMgr.AppWindowHandle)
    Catch ex As TypeLoadException
      ' user32 is a Windows DLL; where it is missing (mono) the focus stays where it is.
    Catch ex As Exception
      CVError.ShowError(Me, New GuiException("", ex, ecv_ErrorLevel.Fatal))
    End Try
  End Sub

  ''' <summary>
  ''' Saves state while the current layout is still in place, then switches to Cross so all four
  ''' views are hosted in panels when the form closes.
  ''' </summary>
  Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
    Try

      MyBase.OnClosing(e)

      ' Cleared first so no toolbar state is re-pushed during the save and relayout that follow.
      _CurrentMapTool = Nothing
      SaveState()
      ' Cross is the one layout that places all four views in panels, as
      ' SetupScenarioViewerControls shows.
      Me.DoLayout(ecv_ScenarioViewLayout.Cross)

      e.Cancel = False

      System.Runtime.InteropServices.Marshal.GetComInterfaceForObject(New ESRI.ArcGIS.Framework.StyleGallery, GetType(ESRI.ArcGIS.Display.IStyleGallery))
    Catch ex As Exception
      CVError.ShowError(Nothing, New GuiException("", ex, ecv_ErrorLevel.Fatal))
    End Try
  End Sub

  ''' <summary>
  ''' Tells the splitter tree when the window is minimized, then keeps the logo at the right edge of
  ''' the client area.
  ''' </summary>
  Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
    Try
      If Not _BaseArea Is Nothing Then
        If Me.WindowState = FormWindowState.Minimized Then
          _BaseArea.Minimized = True
        Else
          _BaseArea.Minimized = False
        End If
      End If
    Catch ex As Exception
      CVError.ShowError(Nothing, New GuiException("", ex, ecv_ErrorLevel.Fatal))
    End Try

    MyBase.OnSizeChanged(e)

    Try
      ' Right-aligns the logo; with a client width of 800 and a logo 32 wide, Left becomes 768.
      pctLogo.Left = Me.ClientSize.Width - pctLogo.Width
    Catch ex As Exception
      CVError.ShowError(Nothing, New GuiException("", ex, ecv_ErrorLevel.Fatal))
    End Try
  End Sub

  'Form State:  We track the Window Position, the Chart Layout, and what's in each chart
  Private Sub LoadState()
    ' With no dictionary supplied, the state comes from this form's own stored window state.
    LoadState(Nothing)
  End Sub
  ''' <summary>
  ''' Restores window position, layout, splitter sizes, the link flag and each view's content from a
  ''' dictionary filled by SaveState; keys that are missing fall back to defaults.
  ''' </summary>
  Private Sub LoadState(ByVal state As System.Collections.IDictionary)
    Try
      If state Is Nothing Then
        state = LoadWindowState(Me.Name, Analysis)
      End If
      LoadWindowPos(Me, state)
      ' Without a saved layout, the scenario count picks the layout and content instead.
      If state.Item("LayoutType") Is Nothing Then
        DefualtViewConfiguration()
      Else
        Dim eLayoutType As ecv_ScenarioViewLayout = DirectCast(state.Item("LayoutType"), ecv_ScenarioViewLayout)
        ' Syncs the layout button picture with the restored layout, using the image order added in
        ' Initialize.
        Select Case eLayoutType
          Case ecv_ScenarioViewLayout.Single
            btnSelectLayout.ImageIndex = 0
          Case ecv_ScenarioViewLayout.Cross
            btnSelectLayout.ImageIndex = 7
          Case ecv_ScenarioViewLayout.H11
            btnSelectLayout.ImageIndex = 1
          Case ecv_ScenarioViewLayout.V11
            btnSelectLayout.ImageIndex = 2
          Case ecv_ScenarioViewLayout.H12
            btnSelectLayout.ImageIndex = 3
          Case ecv_ScenarioViewLayout.V12
            btnSelectLayout.ImageIndex = 4
          Case ecv_ScenarioViewLayout.H13
            btnSelectLayout.ImageIndex = 5
          Case ecv_ScenarioViewLayout.V13
            btnSelectLayout.ImageIndex = 6
        End Select
        ' Size2 and Size3 are read whenever Size1 exists; a key that is missing gives Nothing,
        ' which Convert.ToInt32 turns into 0.
        If Not state.Item("Size1") Is Nothing Then
          _iSize1 = Convert.ToInt32(state.Item("Size1"))
          _iSize2 = Convert.ToInt32(state.Item("Size2"))
          _iSize3 = Convert.ToInt32(state.Item("Size3"))
        End If
        ' The sizes are consumed inside DoLayout's Layout method and then zeroed, so later user
        ' layout changes use default sizes.
        DoLayout(eLayoutType)
        _iSize1 = 0
        _iSize2 = 0
        _iSize3 = 0

        Dim bLinked As Boolean = False
        ' Extents count as linked when the flag was never saved.
        If state.Item("2DExtents_Linked") Is Nothing Then
          bLinked = True
        Else
          bLinked = Convert.ToBoolean(state.Item("2DExtents_Linked"))
        End If

        Dim SVCtl As ScenarioViewControl = Nothing
        Dim eViewMode As ecv_ScenarioViewMode = ecv_ScenarioViewMode.Inactive
        Dim sScenario As String = Nothing
        Try
          ' Maps the index 1 to 4 onto the matching view so per-view keys such as ViewMode_3 apply
          ' to ScenarioViewCtl3.
          For iCount As Integer = 1 To 4
            Select Case iCount
              Case 1
                SVCtl = Me.ScenarioViewCtl1
              Case 2
                SVCtl = Me.ScenarioViewCtl2
              Case 3
                SVCtl = Me.ScenarioViewCtl3
              Case 4
                SVCtl = Me.ScenarioViewCtl4
            End Select
            ' With no saved mode, a visible view opens in 2D and a hidden one stays inactive.
            If state.Item("ViewMode_" & iCount.ToString()) Is Nothing Then
              If SVCtl.Visible Then
                eViewMode = ecv_ScenarioViewMode.D2
              Else
                eViewMode = ecv_ScenarioViewMode.Inactive
              End If
            Else
              eViewMode = DirectCast(state.Item("ViewMode_" & iCount.ToString()), ecv_ScenarioViewMode)
            End If
            ' A view with no saved scenario shows the analysis's active map.
            If state.Item("Scenario_" & iCount.ToString()) Is Nothing Then
              sScenario = Me.Analysis.ActiveMapName
            Else
              sScenario = Convert.ToString(state.Item("Scenario_" & iCount.ToString()))
            End If
            Select Case eViewMode
              Case ecv_ScenarioViewMode.Inactive

              Case ecv_ScenarioViewMode.D2
                ' Linked views share extents, so no per-view envelope is restored; an unlinked
                ' view uses its own saved envelope only when all four bounds are present.
                If bLinked Then
                  SVCtl.ViewScenario(sScenario, eViewMode)
                Else
                  If state.Item("XMin_" & iCount.ToString()) Is Nothing OrElse state.Item("YMin_" & iCount.ToString()) Is Nothing OrElse state.Item("XMax_" & iCount.ToString()) Is Nothing OrElse state.Item("YMax_" & iCount.ToString()) Is Nothing Then
                    SVCtl.ViewScenario(sScenario, eViewMode)
                  Else
                    Dim env As IEnvelope = New Envelope
                    env.PutCoords(Convert.ToDouble(state.Item("XMin_" & iCount.ToString())), Convert.ToDouble(state.Item("YMin_" & iCount.ToString())), Convert.ToDouble(state.Item("XMax_" & iCount.ToString())), Convert.ToDouble(state.Item("YMax_" & iCount.ToString())))
                    SVCtl.ViewScenario(sScenario, env)
                  End If
                End If
              Case ecv_ScenarioViewMode.Image
                ' An image or chart view whose file or chart name is missing opens in 2D instead.
                If state.Item("Image_" & iCount.ToString()) Is Nothing Then
                  SVCtl.ViewScenario(sScenario, ecv_ScenarioViewMode.D2)
                Else
                  SVCtl.ViewScenario(sScenario, ecv_ScenarioViewMode.Image, Convert.ToString(state.Item("Image_" & iCount.ToString())))
                End If
              Case ecv_ScenarioViewMode.Chart
                If state.Item("Chart_" & iCount.ToString()) Is Nothing Then
                  SVCtl.ViewScenario(sScenario, ecv_ScenarioViewMode.D2)
                Else
                  SVCtl.ViewScenario(sScenario, ecv_ScenarioViewMode.Chart, Convert.ToString(state.Item("Chart_" & iCount.ToString())))
                End If
            End Select
          Next
        Catch ex As Exception
          CVError.ShowError(Me, New GuiException("", ex, ecv_ErrorLevel.Fatal))
        End Try
        btnLink2DExtents.Pushed = bLinked
        Link2DExtents(bLinked)
      End If
    Catch ex As Exception
      Throw New GuiException("", ex, ecv_ErrorLevel.Fatal)
    End Try

  End Sub
  ''' <summary>
  ''' With no dictionary supplied, the form's own stored window state is updated and written back.
  ''' </summary>
  Private Sub SaveState()
    SaveState(Nothing)
  End Sub
  ''' <summary>
  ''' Writes the current window, layout and per-view state; when a caller passes a dictionary, that
  ''' dictionary is filled in place and not persisted here.
  ''' </summary>
  Private Sub SaveState(ByVal state As System.Collections.IDictionary)
    Try
      Dim bPrivateState As Boolean = False
      If state Is Nothing Then
        state = LoadWindowState(Me.Name, Analysis)
        ' Marks that this call loaded the dictionary itself, so it must also save it at the end.
        bPrivateState = True
      End If
      ' Cleared so keys from an earlier save, such as extents saved while unlinked, cannot survive
      ' into a save made while linked.
      state.Clear()
      SaveWindowPos(Me, state)
      state.Item("LayoutType") = Convert.ToInt32(_LayoutType)
      state.Item("2DExtents_Linked") = btnLink2DExtents.Pushed
      ' Single has no splitter, so Size1 is stored as 0 and LoadState then keeps default sizes.
      If (_BaseArea Is Nothing) Then
        state.Item("Size1") = 0
      Else
        state.Item("Size1") = _BaseArea.GetSplitPosition(1)
        ' Only one nested area is read: area 1 when it exists (Cross), otherwise area 2 (the 12
        ' and 13 layouts); a two-panel area stores only Size2, a three-panel area also stores
        ' Size3.
        If Not (_BaseArea.GetArea(1) Is Nothing) Then
          If _BaseArea.GetArea(1).Areas = 2 Then
            state.Item("Size2") = _BaseArea.GetArea(1).GetSplitPosition(1)
          Else
            state.Item("Size2") = _BaseArea.GetArea(1).GetSplitPosition(1)
            state.Item("Size3") = _BaseArea.GetArea(1).GetSplitPosition(2)
          End If
        ElseIf Not (_BaseArea.GetArea(2) Is Nothing) Then
          If _BaseArea.GetArea(2).Areas = 2 Then
            state.Item("Size2") = _BaseArea.GetArea(2).GetSplitPosition(1)
          Else
            state.Item("Size2") = _BaseArea.GetArea(2).GetSplitPosition(1)
            state.Item("Size3") = _BaseArea.GetArea(2).GetSplitPosition(2)
          End If
        End If
      End If
      Dim SVCtl As ScenarioViewControl = Nothing
      Dim eViewMode As ecv_ScenarioViewMode = ecv_ScenarioViewMode.Inactive
      Dim sScenario As String = Nothing
      Try
        For iCount As Integer = 1 To 4
          Select Case iCount
            Case 1
              SVCtl = Me.ScenarioViewCtl1
            Case 2
              SVCtl = Me.ScenarioViewCtl2
            Case 3
              SVCtl = Me.ScenarioViewCtl3
            Case 4
              SVCtl = Me.ScenarioViewCtl4
          End Select
          ' Every view's mode and scenario is saved, inactive ones included, so LoadState restores
          ' the full set of four.
          eViewMode = SVCtl.CurrentViewMode
          state.Item("ViewMode_" & iCount.ToString()) = Convert.ToInt32(eViewMode)
          sScenario = SVCtl.CurrentScenario
          state.Item("Scenario_" & iCount.ToString()) = sScenario
          Select Case eViewMode
            Case ecv_ScenarioViewMode.Inactive

            Case ecv_ScenarioViewMode.D2
              ' Extents are stored only while unlinked, which matches LoadState reading them only
              ' in that case.
              If Not btnLink2DExtents.Pushed Then
                Dim env As IEnvelope = SVCtl.CurrentExtent
                state.Item("XMax_" & iCount.ToString()) = env.XMax
                state.Item("XMin_" & iCount.ToString()) = env.XMin
                state.Item("YMax_" & iCount.ToString()) = env.YMax
                state.Item("YMin_" & iCount.ToString()) = env.YMin
              End If
            Case ecv_ScenarioViewMode.Image
              state.Item("Image_" & iCount.ToString()) = SVCtl.CurrentImageFile
            Case ecv_ScenarioViewMode.Chart
              state.Item("Chart_" & iCount.ToString()) = SVCtl.CurrentChart
          End Select
        Next

        ' Written back only for the form's own state; the forms manager persists the dictionaries
        ' it passes in.
        If bPrivateState Then
          SaveWindowState(Me.Name, Analysis, state)
        End If
      Catch ex As Exception
        CVError.ShowError(Me, New GuiException("", ex, ecv_ErrorLevel.Fatal))
      End Try
    Catch ex As Exception
      Throw New GuiException("", ex, ecv_ErrorLevel.Fatal)
    End Try
    ' Reached after a normal save or when the per-view part failed and was reported; an exception
    ' from the outer part is rethrown first and skips this line.
    Analysis.Dirty = True
  End Sub
  ''' <summary>
  ''' The forms manager keeps this form's state as a sub-dictionary stored under the form's name;
  ''' nothing is restored when that entry is absent.
  ''' </summary>
  Private Sub _FormsMgr_LoadState(ByVal state As System.Collections.IDictionary)
    Try
      If Not state.Item(Me.Name) Is Nothing Then
        LoadState(state.Item(Me.Name))
      End If
    Catch ex As Exception
      CVError.ShowError(Me, New GuiException("", ex, ecv_ErrorLevel.Fatal))
    End Try
  End Sub
  ''' <summary>
  ''' Creates this form's sub-dictionary on first save, then fills it through SaveState.
  ''' </summary>
  Private Sub _FormsMgr_SaveState(ByVal state As System.Collections.IDictionary)
    Try
      If state.Item(Me.Name) Is Nothing Then
        state.Item(Me.Name) = New System.Collections.Specialized.ListDictionary
      End If

      SaveState(state.Item(Me.Name))
    Catch ex As Exception
      CVError.ShowError(Me, New GuiException("", ex, ecv_ErrorLevel.Fatal))
    End Try
  End Sub


  'Layout for the Scenario View
  Private Sub DefualtViewConfiguration()
    ' Picks a layout from the scenario count: 1 gives Single, 2 gives V11, 3 gives V12, and more
    ' than 3 give Cross; with none, no layout is applied and only view 1 is filled.
    Try
      Dim iChartsToLoad As Integer = 0
      If Analysis.Scenarios.Count = 1 Then
        DoLayout(ecv_ScenarioViewLayout.Single)
        btnSelectLayout.ImageIndex = 0
        iChartsToLoad = 1
      ElseIf Analysis.Scenarios.Count = 2 Then
        DoLayout(ecv_ScenarioViewLayout.V11)
        btnSelectLayout.ImageIndex = 2
        iChartsToLoad = 2
      ElseIf Analysis.Scenarios.Count = 3 Then
        DoLayout(ecv_ScenarioViewLayout.V12)
        btnSelectLayout.ImageIndex = 4
        iChartsToLoad = 3
      ElseIf Analysis.Scenarios.Count > 3 Then
        DoLayout(ecv_ScenarioViewLayout.Cross)
        btnSelectLayout.ImageIndex = 7
        iChartsToLoad = 4
      End If

      ' View 1 always shows the active scenario; the other views take the remaining scenarios in
      ' enumeration order.
      Dim sActiveScenario As String = Analysis.ActiveMapName

      ScenarioViewCtl1.ViewScenario(sActiveScenario, ecv_ScenarioViewMode.D2)

      Dim iCount As Integer = 1
      For Each oScenario As ICVScenario In Analysis.Scenarios
        ' Names are compared ignoring case. With scenarios A (active), B and C, iChartsToLoad is
        ' 3: B goes to view 2, C to view 3, and iCount then reaches 3 and stops the loop.
        If oScenario.Name.ToLower <> sActiveScenario.ToLower And iCount < iChartsToLoad Then
          Select Case iCount
            Case 1
              ScenarioViewCtl2.ViewScenario(oScenario.Name, ecv_ScenarioViewMode.D2)
            Case 2
              ScenarioViewCtl3.ViewScenario(oScenario.Name, ecv_ScenarioViewMode.D2)
            Case 3
              ScenarioViewCtl4.ViewScenario(oScenario.Name, ecv_ScenarioViewMode.D2)
          End Select
          iCount += 1
        End If
      Next

      ' Only the button state is set here; the views' SyncExtents flags are not changed on this
      ' path.
      btnLink2DExtents.Pushed = True 'LinkExtents so Charts with 2DViews share them
    Catch ex As Exception
      Throw New GuiException("Can't set default view configuration", ex, ecv_ErrorLevel.Fatal)
    End Try
  End Sub

  ''' <summary>
  ''' Puts each view that the current layout uses into its panel; views left out stay detached from
  ''' the form.
  ''' </summary>
  Private Sub SetupScenarioViewerControls()
    Try
      Select Case _LayoutType
        Case ecv_ScenarioViewLayout.Single
          pnlView.Controls.Add(ScenarioViewCtl1)
        Case ecv_ScenarioViewLayout.V11, ecv_ScenarioViewLayout.H11
          _BaseArea.GetPanel(1).Controls.Add(ScenarioViewCtl1)
          _BaseArea.GetPanel(2).Controls.Add(ScenarioViewCtl2)
        Case ecv_ScenarioViewLayout.V12, ecv_ScenarioViewLayout.H12
          _BaseArea.GetPanel(1).Controls.Add(ScenarioViewCtl1)
          _BaseArea.GetArea(2).GetPanel(1).Controls.Add(ScenarioViewCtl2)
          _BaseArea.GetArea(2).GetPanel(2).Controls.Add(ScenarioViewCtl3)
        Case ecv_ScenarioViewLayout.V13, ecv_ScenarioViewLayout.H13
          _BaseArea.GetPanel(1).Controls.Add(ScenarioViewCtl1)
          _BaseArea.GetArea(2).GetPanel(1).Controls.Add(ScenarioViewCtl2)
          _BaseArea.GetArea(2).GetPanel(2).Controls.Add(ScenarioViewCtl3)
          _BaseArea.GetArea(2).GetPanel(3).Controls.Add(ScenarioViewCtl4)
        Case ecv_ScenarioViewLayout.Cross
          ' In Cross, area 1 holds views 1 and 2 and area 2 holds views 3 and 4.
          _BaseArea.GetArea(1).GetPanel(1).Controls.Add(ScenarioViewCtl1)
          _BaseArea.GetArea(1).GetPanel(2).Controls.Add(ScenarioViewCtl2)
          _BaseArea.GetArea(2).GetPanel(1).Controls.Add(ScenarioViewCtl3)
          _BaseArea.GetArea(2).GetPanel(2).Controls.Add(ScenarioViewCtl4)
      End Select
      ' Gives focus to view 1, which is present in every layout.
      ScenarioViewCtl1.Focus()
    Catch ex As Exception
      Throw New GuiException("", ex, ecv_ErrorLevel.Fatal)
    End Try
  End Sub

  'Make sure we have the number of active scenario controls based on layout
  Private Sub ActivateScenarioControls(ByVal iActiveCount As Integer)
    ' Views that need a scenario are given the base scenario in 2D, not the active map.
    Dim sActiveScenario As String = Analysis.Scenarios.BaseScenario.Name
    Dim SVCtl As ScenarioViewControl = Nothing
    ' View 1 is never touched here; only views 2 to 4 are activated or deactivated against the
    ' count.
    For iCount As Integer = 2 To 4
      Select Case iCount
        Case 2
          SVCtl = Me.ScenarioViewCtl2
        Case 3
          SVCtl = Me.ScenarioViewCtl3
        Case 4
          SVCtl = Me.ScenarioViewCtl4
      End Select
      ' A view already showing something keeps it. Going from Cross to V11 (count 2) leaves view 2
      ' alone and deactivates views 3 and 4.
      If iCount <= iActiveCount Then
        If SVCtl.CurrentViewMode = ecv_ScenarioViewMode.Inactive Then
          SVCtl.ViewScenario(sActiveScenario, ecv_ScenarioViewMode.D2)
        End If
      Else
        If SVCtl.CurrentViewMode <> ecv_ScenarioViewMode.Inactive Then
          SVCtl.Deactivate()
        End If
      End If
    Next

  End Sub
  ''' <summary>
  ''' Detaches the views from the panels of the current layout so the splitter tree can be disposed
  ''' without taking them with it; it must run while _LayoutType still names the old layout.
  ''' </summary>
  Private Sub ClearScenarioControls()
    Select Case _LayoutType
      Case ecv_ScenarioViewLayout.Single
        pnlView.Controls.Remove(ScenarioViewCtl1)
      Case ecv_ScenarioViewLayout.V11, ecv_ScenarioViewLayout.H11
        _BaseArea.GetPanel(1).Controls.Remove(ScenarioViewCtl1)
        _BaseArea.GetPanel(2).Controls.Remove(ScenarioViewCtl2)
      Case ecv_ScenarioViewLayout.V12, ecv_ScenarioViewLayout.H12
        _BaseArea.GetPanel(1).Controls.Remove(ScenarioViewCtl1)
        _BaseArea.GetArea(2).GetPanel(1).Controls.Remove(ScenarioViewCtl2)
        _BaseArea.GetArea(2).GetPanel(2).Controls.Remove(ScenarioViewCtl3)
      Case ecv_ScenarioViewLayout.V13, ecv_ScenarioViewLayout.H13
        _BaseArea.GetPanel(1).Controls.Remove(ScenarioViewCtl1)
        _BaseArea.GetArea(2).GetPanel(1).Controls.Remove(ScenarioViewCtl2)
        _BaseArea.GetArea(2).GetPanel(2).Controls.Remove(ScenarioViewCtl3)
        _BaseArea.GetArea(2).GetPanel(3).Controls.Remove(ScenarioViewCtl4)
      Case ecv_ScenarioViewLayout.Cross
        _BaseArea.GetArea(1).GetPanel(1).Controls.Remove(ScenarioViewCtl1)
        _BaseArea.GetArea(1).GetPanel(2).Controls.Remove(ScenarioViewCtl2)
        _BaseArea.GetArea(2).GetPanel(1).Controls.Remove(ScenarioViewCtl3)
        _BaseArea.GetArea(2).GetPanel(2).Controls.Remove(ScenarioViewCtl4)
    End Select
  End Sub

  ''' <summary>
  ''' Rebuilds the panel structure for a new layout and re-hosts the views; it does nothing when the
  ''' layout is unchanged.
  ''' </summary>
  Public Sub DoLayout(ByVal LayoutType As ecv_ScenarioViewLayout)
    Try
      If _LayoutType = LayoutType Then Return
      ' Must precede the _LayoutType update, because ClearScenarioControls picks the panels from
      ' the old layout.
      ClearScenarioControls()
      _LayoutType = LayoutType
      If Convert.ToInt32(_MaxLayoutType) < Convert.ToInt32(_LayoutType) Then
        _MaxLayoutType = _LayoutType
      End If
      ' The old splitter tree is disposed and pnlView emptied before the Layout method below
      ' builds a new tree inside pnlView.
      If Not _BaseArea Is Nothing Then _BaseArea.Dispose()
      pnlView.Controls.Clear()
      Select Case _LayoutType
        Case ecv_ScenarioViewLayout.Single
          Layout1()
        Case ecv_ScenarioViewLayout.Cross
          Layout22()
        Case ecv_ScenarioViewLayout.H11
          Layout11H()
        Case ecv_ScenarioViewLayout.V11
          Layout11V()
        Case ecv_ScenarioViewLayout.H12
          Layout12H()
        Case ecv_ScenarioViewLayout.V12
          Layout12V()
        Case ecv_ScenarioViewLayout.H13
          Layout13H()
        Case ecv_ScenarioViewLayout.V13
          Layout13V()
      End Select
      SetupScenarioViewerControls()
    Catch ex As Exception
      Throw New GuiException("", ex, ecv_ErrorLevel.Fatal)
    End Try
  End Sub
  ''' <summary>
  ''' Shows a two-column palette of the eight layout pictures and applies the one picked, then
  ''' activates as many views as that layout shows.
  ''' </summary>
  Private Sub SelectLayout()
    Try
      Dim pal As New Palette
      pal.ButtonImages = TBImages
      pal.ButtonCount = 8
      pal.Columns = 2
      ' Lists image indices so Single and Cross form the first row, followed by the H and V
      ' variants.
      pal.ButtonOrder = New Integer() {0, 7, 1, 2, 3, 4, 5, 6}
      pal.Selected = 0
      pal.Location = Me.PointToScreen(New Point(btnSelectLayout.Rectangle.Left, ToolBar.Height))
      pal.ShowPalette()
      ' A negative SelectedImage means nothing was picked, so the layout is left unchanged.
      If pal.SelectedImage >= 0 Then
        btnSelectLayout.ImageIndex = pal.SelectedImage
        Dim iChartsToLoad As Integer = 0
        ' The picked image index doubles as the layout code, following the image order added in
        ' Initialize.
        Select Case btnSelectLayout.ImageIndex
          Case 0 'Single
            DoLayout(ecv_ScenarioViewLayout.Single)
            iChartsToLoad = 1
          Case 1 'H11
            DoLayout(ecv_ScenarioViewLayout.H11)
            iChartsToLoad = 2
          Case 2 'V11
            DoLayout(ecv_ScenarioViewLayout.V11)
            iChartsToLoad = 2
          Case 3 'H12
            DoLayout(ecv_ScenarioViewLayout.H12)
            iChartsToLoad = 3
          Case 4 'V12
            DoLayout(ecv_ScenarioViewLayout.V12)
            iChartsToLoad = 3
          Case 5 'H13
            DoLayout(ecv_ScenarioViewLayout.H13)
            iChartsToLoad = 4
          Case 6 'V13
            DoLayout(ecv_ScenarioViewLayout.V13)
            iChartsToLoad = 4
          Case 7 'Cross
            DoLayout(ecv_ScenarioViewLayout.Cross)
            iChartsToLoad = 4
        End Select
        ActivateScenarioControls(iChartsToLoad)
      End If
    Catch ex As Exception
      Throw New GuiException("", ex, ecv_ErrorLevel.Fatal)
    End Try
  End Sub
  ''' <summary>
  ''' Single needs no splitter; DoLayout has already disposed any old one.
  ''' </summary>
  Private Sub Layout1()
    Try
      _BaseArea = Nothing
    Catch ex As Exception
      Throw New GuiException("", ex, ecv_ErrorLevel.Fatal)
    End Try
  End Sub
  Private Sub Layout11V()
    Try
      ' Two panels split side by side; a saved position is applied only when one was restored.
      _BaseArea = New CVSplitterArea(pnlView, ecv_SplitterType.Vertical)
      If _iSize1 > 0 Then _BaseArea.SetSplitPosition(_iSize1)
    Catch ex As Exception
      Throw New GuiException("", ex, ecv_ErrorLevel.Fatal)
    End Try
  End Sub
  Private Sub Layout11H()
    Try
      _BaseArea = New CVSplitterArea(pnlView, ecv_SplitterType.Horizontal)
      If _iSize1 > 0 Then _BaseArea.SetSplitPosition(_iSize1)
    Catch ex As Exception
      Throw New GuiException("", ex, ecv_ErrorLevel.Fatal)
    End Try
  End Sub
  ''' <summary>
  ''' A left panel plus a right area split into three; with no saved sizes, the first split is
  ''' pnlView's width minus the height of the right area's first panel minus 6, e.g. 900 − 200 − 6 =
  ''' 694.
  ''' </summary>
  Private Sub Layout13V()
    Try
      _BaseArea = New CVSplitterArea(pnlView, ecv_SplitterType.Vertical)
      _BaseArea.SplitArea(2, ecv_SplitterType.Horizontal)
      _BaseArea.GetArea(2).Areas = 3
      If _iSize1 > 0 Then
        _BaseArea.SetSplitPosition(_iSize1)
        _BaseArea.GetArea(2).SetSplitPosition(_iSize2, _iSize3)
      Else
        _BaseArea.SetSplitPosition(pnlView.Width - _BaseArea.GetArea(2).GetPanel(1).Height - 6)
      End If
    Catch ex As Exception
      Throw New GuiException("", ex, ecv_ErrorLevel.Fatal)
    End Try
  End Sub
  ''' <summary>
  ''' The horizontal counterpart of Layout13V: a top panel plus a bottom area split into three, with
  ''' the default first split taken from pnlView's height and the first bottom panel's width.
  ''' </summary>
  Private Sub Layout13H()
    Try
      _BaseArea = New CVSplitterArea(pnlView, ecv_SplitterType.Horizontal)
      _BaseArea.SplitArea(2, ecv_SplitterType.Vertical)
      _BaseArea.GetArea(2).Areas = 3
      If _iSize1 > 0 Then
        _BaseArea.SetSplitPosition(_iSize1)
        _BaseArea.GetArea(2).SetSplitPosition(_iSize2, _iSize3)
      Else
        _BaseArea.SetSplitPosition(pnlView.Height - _BaseArea.GetArea(2).GetPanel(1).Width - 6)
      End If
    Catch ex As Exception
      Throw New GuiException("", ex, ecv_ErrorLevel.Fatal)
    End Try
  End Sub
  ''' <summary>
  ''' Both halves are split horizontally and joined, so only area 1's position is saved as Size2 and
  ''' restored here.
  ''' </summary>
  Private Sub Layout22()
    Try
      _BaseArea = New CVSplitterArea(pnlView, ecv_SplitterType.Vertical)
      _BaseArea.SplitArea(1, ecv_SplitterType.Horizontal)
      _BaseArea.SplitArea(2, ecv_SplitterType.Horizontal)
      _BaseArea.GetArea(1).Joined = _BaseArea.GetArea(2)
      If _iSize1 > 0 Then
        _BaseArea.SetSplitPosition(_iSize1)
        _BaseArea.GetArea(1).SetSplitPosition(_iSize2)
      End If
    Catch ex As Exception
      Throw New GuiException("", ex, ecv_ErrorLevel.Fatal)
    End Try
  End Sub

  ''' <summary>
  ''' A left panel plus a right area split into two; restores both positions only when saved sizes
  ''' exist.
  ''' </summary>
  Private Sub Layout12V()
    Try
      _BaseArea = New CVSplitterArea(pnlView, ecv_SplitterType.Vertical)
      _BaseArea.SplitArea(2, ecv_SplitterType.Horizontal)
      If _iSize1 > 0 Then
        _BaseArea.SetSplitPosition(_iSize1)
        _BaseArea.GetArea(2).SetSplitPosition(_iSize2)
      End If
    Catch ex As Exception
      Throw New GuiException("", ex, ecv_ErrorLevel.Fatal)
    End Try
  End Sub
  Private Sub Layout12H()
    Try
      _BaseArea = New CVSplitterArea(pnlView, ecv_SplitterType.Horizontal)
      _BaseArea.SplitArea(2, ecv_SplitterType.Vertical)
      If _iSize1 > 0 Then
        _BaseArea.SetSplitPosition(_iSize1)
        _BaseArea.GetArea(2).SetSplitPosition(_iSize2)
      End If
    Catch ex As Exception
      Throw New GuiException("", ex, ecv_ErrorLevel.Fatal)
    End Try
  End Sub

  ''' <summary>
  ''' Each menu entry repeats the palette path: set the layout, sync the layout button picture, and
  ''' activate the matching number of views.
  ''' </summary>
  Private Sub mnu11V_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu11V.Click
    Try
      DoLayout(ecv_ScenarioViewLayout.V11)
      btnSelectLayout.ImageIndex = 2
      ActivateScenarioControls(2)
    Catch ex As Exception
      CVError.ShowError(Me, New GuiException("", ex, ecv_ErrorLevel.Fatal))
    End Try
  End Sub

  Private Sub mnu11H_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu11H.Click
    Try
      DoLayout(ecv_ScenarioViewLayout.H11)
      btnSelectLayout.ImageIndex = 1
      ActivateScenarioControls(2)
    Catch ex As Exception
      CVError.ShowError(Me, New GuiException("", ex, ecv_ErrorLevel.Fatal))
    End Try
  End Sub

  Private Sub mnu12V_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu12V.Click
    Try
      DoLayout(ecv_ScenarioViewLayout.V12)
      btnSelectLayout.ImageIndex = 4
      ActivateScenarioControls(3)
    Catch ex As Exception
      CVError.ShowError(Me, New GuiException("", ex, ecv_ErrorLevel.Fatal))
    End Try
  End Sub

  Private Sub mnu12H_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu12H.Click
    Try
      DoLayout(ecv_ScenarioViewLayout.H12)
      btnSelectLayout.ImageIndex = 3
      ActivateScenarioControls(3)
    Catch ex As Exception
      CVError.ShowError(Me, New GuiException("", ex, ecv_ErrorLevel.Fatal))
    End Try
  End Sub

  Private Sub mnu13V_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu13V.Click
    Try
      DoLayout(ecv_ScenarioViewLayout.V13)
      btnSelectLayout.ImageIndex = 6
      ActivateScenarioControls(4)
    Catch ex As Exception
      CVError.ShowError(Me, New GuiException("", ex, ecv_ErrorLevel.Fatal))
    End Try
  End Sub

  Private Sub mnu13H_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu13H.Click
    Try
      DoLayout(ecv_ScenarioViewLayout.H13)
      btnSelectLayout.ImageIndex = 5
      ActivateScenarioControls(4)
    Catch ex As Exception
      CVError.ShowError(Me, New GuiException("", ex, ecv_ErrorLevel.Fatal))
    End Try
  End Sub

  Private Sub mnu22_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu22.Click
    Try
      DoLayout(ecv_ScenarioViewLayout.Cross)
      btnSelectLayout.ImageIndex = 7
      ActivateScenarioControls(4)
    Catch ex As Exception
      CVError.ShowError(Me, New GuiException("", ex, ecv_ErrorLevel.Fatal))
    End Try
  End Sub

  Private Sub mnu1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu1.Click
    Try
      DoLayout(ecv_ScenarioViewLayout.Single)
      btnSelectLayout.ImageIndex = 0
      ActivateScenarioControls(1)
    Catch ex As Exception
      CVError.ShowError(Me, New GuiException("", ex, ecv_ErrorLevel.Fatal))
    End Try
  End Sub

  ''' <summary>
  ''' Routes toolbar clicks; clicking the button that is already the current map tool does nothing
  ''' more.
  ''' </summary>
  Private Sub ToolBar_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
    Try
      If e.Button Is _CurrentMapTool Then Return
      If e.Button Is btnSelectLayout Then
        SelectLayout()
      ElseIf e.Button Is btnLink2DExtents Then
        Link2DExtents(e.Button.Pushed)
      ElseIf e.Button Is btnHelp Then
        CVHtmlHelper.DisplayTopic(CVHtmlHelper.Comparing_scenarios)
      ElseIf e.Button Is btnZoomFullTool Then
        ' While linked, Zoom Full is a push button that zooms every view at once; while unlinked,
        ' it is a toggle tool handled like the other map tools.
        If btnLink2DExtents.Pushed Then
          'do what ALL the Scenarios tell you to do
          ScenarioViewCtl1.ZoomMap()
          ScenarioViewCtl2.ZoomMap()
          ScenarioViewCtl3.ZoomMap()
          ScenarioViewCtl4.ZoomMap()
        Else
          OnToolClick(e.Button)
        End If
      Else
        OnToolClick(e.Button)
      End If
    Catch ex As Exception
      CVError.ShowError(Me, New GuiException("", ex, ecv_ErrorLevel.Fatal))
    End Try
  End Sub
  Private Sub ToolBar_ButtonDropDown(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
    Try
      If e.Button Is btnSelectLayout Then
        SelectLayout()
      End If
    Catch ex As Exception
      CVError.ShowError(Me, New GuiException("", ex, ecv_ErrorLevel.Fatal))
    End Try
  End Sub

  ''' <summary>
  ''' Turns extent syncing on or off in all four views and switches the Zoom Full button between its
  ''' two roles.
  ''' </summary>
  Private Sub Link2DExtents(ByVal bLink As Boolean)
    Try
      ScenarioViewCtl1.SyncExtents = bLink
      ScenarioViewCtl2.SyncExtents = bLink
      ScenarioViewCtl3.SyncExtents = bLink
      ScenarioViewCtl4.SyncExtents = bLink
      If bLink Then
        btnZoomFullTool.ImageIndex = 14
        btnZoomFullTool.Style = ToolBarButtonStyle.PushButton
        ' A linked Zoom Full is no longer a selectable tool, so if it was current, the select tool
        ' takes over.
        If _CurrentMapTool Is btnZoomFullTool Then
          OnToolClick(btnSelectTool)
        End If
      Else
        btnZoomFullTool.ImageIndex = 13
        btnZoomFullTool.Style = ToolBarButtonStyle.ToggleButton
      End If
      ' Re-pushes the current tool button after the style changes above; _CurrentMapTool must not
      ' be Nothing here.
      _CurrentMapTool.Pushed = True
    Catch ex As Exception
      CVError.ShowError(Me, New GuiException("", ex, ecv_ErrorLevel.Fatal))
    End Try
  End Sub

  ''' <summary>
  ''' Makes btnTool the current tool: unpushes the previous button, maps the button to a map tool
  ''' (defaulting to SelectTool for any other button), and applies that tool to all four views.
  ''' </summary>
  Private Sub OnToolClick(ByVal btnTool As ToolBarButton)
    'MapTools
    If Not (_CurrentMapTool Is Nothing) Then
      _CurrentMapTool.Pushed = False
    End If
    _CurrentMapTool = btnTool
    Dim eMapTool As ecv_MapTool = ecv_MapTool.SelectTool
    If btnTool Is btnSelectTool Then
      eMapTool = ecv_MapTool.SelectTool
    ElseIf btnTool Is btnPanTool Then
      eMapTool = ecv_MapTool.PanTool
    ElseIf btnTool Is btnIdTool Then
      eMapTool = ecv_MapTool.InformationTool
    ElseIf btnTool Is btnZoomInTool Then
      eMapTool = ecv_MapTool.ZoomInTool
    ElseIf btnTool Is btnZoomOutTool Then
      eMapTool = ecv_MapTool.ZoomOutTool
    ElseIf btnTool Is btnZoomFullTool Then
      eMapTool = ecv_MapTool.ZoomFullTool
    End If
    ScenarioViewCtl1.CurrentMapTool = eMapTool
    ScenarioViewCtl2.CurrentMapTool = eMapTool
    ScenarioViewCtl3.CurrentMapTool = eMapTool
    ScenarioViewCtl4.CurrentMapTool = eMapTool

  End Sub

  ''' <summary>
  ''' Close runs OnClosing and OnClosed first, which still need _FormsMgr, so the reference is
  ''' dropped only afterward.
  ''' </summary>
  Private Sub _FormsMgr_AnalysisClosed(ByVal sender As Object)
    Try
      Close()
      _FormsMgr = Nothing
    Catch ex As Exception
      CVError.ShowError(Nothing, New GuiException("", ex, ecv_ErrorLevel.Fatal))
    End Try
  End Sub
#End Region

  Private Sub ScenarioComparison_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

  End Sub
End Class 'ScenarioComparison
