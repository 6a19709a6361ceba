' Hosts the map reader control (`Reader`) as a desktop viewer for published analyses.
' `LoadAnalysis` first tears down any open analysis through `ClearAnalysis`. A .psc archive is
' then unzipped into a fresh temp folder and the .pmf inside it is loaded. Next, a
' `CVAnalysisInfo.xml` beside that file, or one folder up, is opened through the viewer extension.
' `_Analysis`, `_State`, `_TOCDrawer` and `_TempFolder` hold the open analysis. `ClearAnalysis`
' disposes them before a load, on Close, on window close and when the reader unloads its document.
' Toolbar and menu clicks share one set of helpers, and `EnableButtons` and `ActivateTool` keep
' button states in line with the reader's current view.
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Imports ESRI.ArcGIS.PublisherControls
Imports ICSharpCode.SharpZipLib.Zip

Public Class AnalysisViewer

  Private _State As CVState                   ' This is where all the analysis state is stored
  Private _Ext As ViewerExtension
  Private _TOCDrawer As CVTOCDrawer
  ''' <summary>
  ''' Declared `WithEvents` so the `ActiveMapChanged` and `AnalysisClosing` handlers below fire. It
  ''' is set only by `LoadAnalysis` and cleared by `ClearAnalysis`, and Nothing here is what
  ''' `EnableButtons` treats as "no analysis open".
  ''' </summary>
  Private WithEvents _Analysis As ICVAnalysis
  ''' <summary>
  ''' Taken from the extension in `Initialize`. Its `WindowClosed` event is what unchecks the
  ''' Assumptions, Charts, Indicators and Reports buttons and menus.
  ''' </summary>
  Private WithEvents _FormsMgr As ViewerFormsManager
  ''' <summary>
  ''' Set from the command line by the constructor and possibly again by `Main`. `LoadTimer_Tick`
  ''' blanks it before loading, so later activations of the form do not load the file again.
  ''' </summary>
  Private _sInitialFileName As String

  Private _ActiveScenario As ICVScenario
  ''' <summary>
  ''' Unique extraction folder for the last .psc opened. `ClearAnalysis` deletes it, or queues it in
  ''' `_OldTempFldrs` when the delete fails.
  ''' </summary>
  Private _TempFolder As String = ""

  ''' <summary>
  ''' Folders whose deletion failed. `ClearAnalysis` adds each path at most once, and `DelOldTemp`
  ''' retries them without removing entries.
  ''' </summary>
  Private _OldTempFldrs As New List(Of String)
  ''' <summary>
  ''' True only while `ClearAnalysis` itself calls `Reader.UnloadDocument`, so
  ''' `Reader_OnDocumentUnloaded` does not run `ClearAnalysis` a second time inside the first.
  ''' </summary>
  Private _IgnoreUnload As Boolean = False
  ''' <summary>
  ''' True while code, not the user, changes the scenario combo. This stops
  ''' `cboActiveScenario_SelectedIndexChanged` from calling `SetFocusMap` back into the document.
  ''' </summary>
  Private _IgnoreScenarioCombo As Boolean = False

  ''' <summary>
  ''' Working directory captured at the start of `ClearAnalysis`. It is restored before each
  ''' temp-folder delete, so the folder being removed is not the process's current directory.
  ''' </summary>
  Private _CurrentDirectory As String = ""

  Private _notInitialized As Boolean = False

#Region "Public Properties"
  ''' <summary>
  ''' Fallback assembly versions that `ResolveEventHandler` tries in this order; the first that
  ''' loads is used.
  ''' </summary>
  Private _higherVersions As String() = New String(2) {"10.5.0.0", "10.6.0.0", "10.7.0.0"}

  ''' <summary>
  ''' Set by the constructor only after the runtime bind succeeds.
  ''' </summary>
  Shared _Instance As AnalysisViewer

  Public Shared ReadOnly Property Instance() As AnalysisViewer
    Get
      Return _Instance
    End Get
  End Property

  ''' <summary>
  ''' The resolve handler is attached before anything else. `ArcReaderCheck` is a separate method,
  ''' so the ESRI assembly it uses is resolved only when it is called, after the handler exists.
  ''' </summary>
  Public Sub New()
    AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveEventHandler
    If Not ArcReaderCheck() Then
      MessageBox.Show("Unable to bind to ArcReader Runtime.  Verify that the correct version of ArcReader is installed.", "Error Starting Application", MessageBoxButtons.OK, MessageBoxIcon.Error)
      _notInitialized = True
      ' `Environment.Exit` ends the process, so nothing below runs when the bind fails.
      Environment.Exit(1)
    End If

    _Instance = Me

    ' Index 0 of `GetCommandLineArgs` is the program itself, so index 1 is the first user
    ' argument.
    If Environment.GetCommandLineArgs.Length > 1 Then
      _sInitialFileName = Environment.GetCommandLineArgs(1)
    End If

    InitializeComponent()
    ' `Initialize` needs the `Reader` control, so it must run after `InitializeComponent` has
    ' created it.
    Initialize()
  End Sub

  Private Function ArcReaderCheck() As Boolean
    Return ESRI.ArcGIS.RuntimeManager.Bind(ESRI.ArcGIS.ProductCode.ArcReader)
  End Function
#End Region

#Region "Private Declarations for TOC label editing support"

  Declare Auto Function ChildWindowFromPoint Lib "user32.dll" Alias "ChildWindowFromPoint" (ByVal hWndParent As IntPtr, ByVal pt As tagPOINT) As IntPtr

  Public Declare Auto Function FindWindowEx Lib "user32.dll" (ByVal hWndParent As IntPtr, ByVal hWndChildAfter As IntPtr, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpszClass As String, ByVal lpszWindow As IntPtr) As IntPtr
  Declare Auto Sub InitCommonControls Lib "comctl32.dll" ()

#End Region

#Region "Temp Project Creation and Functionality"

  Friend Sub ViewInfo(ByVal obj As ICVAnalysisComponent)
    GUIHelper.ShowInfo(_Ext.FormsManager, obj)
  End Sub

  ''' <summary>
  ''' By this point the constructor has already taken the first argument. It is replaced here by
  ''' `args(0)` only when that path exists. The load itself is deferred to `OnActivated` and
  ''' `LoadTimer`.
  ''' </summary>
  <STAThread()> Public Shared Sub Main(ByVal args() As String)
    Dim viewer As AnalysisViewer = New AnalysisViewer
    If args.Length > 0 Then
      Dim file As String = args(0)
      If System.IO.File.Exists(file) Then
        viewer._sInitialFileName = file
      End If
    End If
    Application.EnableVisualStyles()
    Application.Run(viewer)
  End Sub

  ''' <summary>
  ''' Only names containing "esri" in any case are handled. An assembly already in the domain with
  ''' exactly the requested full name is returned first. Otherwise the same simple name, public key
  ''' token and culture are retried with each version in `_higherVersions`. Any other name, or no
  ''' successful load, returns Nothing, and the load fails as usual.
  ''' </summary>
  Private Function ResolveEventHandler(ByVal sender As Object, ByVal args As ResolveEventArgs) As System.Reflection.Assembly

    Dim asm As System.Reflection.Assembly = Nothing

    ' Bind to any esri asm
    If args.Name.ToLower.Contains("esri") Then
      For Each asm In AppDomain.CurrentDomain.GetAssemblies
        If asm.FullName = args.Name Then
          Return asm
        End If
      Next asm
      asm = Nothing
      ' A full display name such as "Name, Version=…, Culture=…, PublicKeyToken=…" splits into
      ' several parts. A bare simple name gives one part and skips the retry.
      Dim nameArray As String() = Split(args.Name, ",")
      If nameArray.Length > 1 Then
        Dim asmName As New System.Reflection.AssemblyName
        Dim decomposedName As New System.Reflection.AssemblyName(args.Name)
        asmName.Name = nameArray(0)
        asmName.SetPublicKeyToken(decomposedName.GetPublicKeyToken)
        asmName.CultureInfo = decomposedName.CultureInfo
        For Each verString As String In _higherVersions
          asmName.Version = New Version(verString)
          Try
            ' The handler is detached during `Assembly.Load` so a failed load cannot re-enter it
            ' recursively. It is re-attached after every attempt, successful or not.
            RemoveHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveEventHandler
            asm = System.Reflection.Assembly.Load(asmName)
          Catch exc As Exception
            asm = Nothing
          End Try
          AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveEventHandler
          If Not (asm Is Nothing) Then
            Exit For
          End If
        Next verString
      End If
    End If

    Return asm

  End Function

#End Region

#Region "Private utility methods"
  Private Property Analysis() As ICVAnalysis
    Get
      Return _Analysis
    End Get
    Set(ByVal value As ICVAnalysis)
      _Analysis = value
    End Set
  End Property

  Private ReadOnly Property Scenario() As ICVScenario
    Get
      ' Scenarios are keyed by the name of the reader's current focus map.
      Return Analysis.Scenarios(DirectCast(Reader.ARPageLayout, IARPageLayout).FocusARMap.Name)
    End Get
  End Property

  Private Sub Initialize()
    ' comctl32 and user32 are Windows DLLs; where they are missing (mono) the viewer goes on
    ' without them.
    Try
      ' A `TypeLoadException` from this call is swallowed, and initialisation continues.
      InitCommonControls()
    Catch ex As TypeLoadException
    End Try

    ' Create out Viewer Extension
    _Ext = New ViewerExtension
    ' The forms manager exists only after the extension has been initialised with this form and
    ' the reader.
    _Ext.Initialize(Me, Reader)
    _FormsMgr = _Ext.FormsManager

    LoadSettings()
  End Sub

  ''' <summary>
  ''' Finds the table-of-contents tree window. Starting from the reader's window, it repeatedly asks
  ''' for the child under client point (10,10) and descends. It returns `IntPtr.Zero` if the user32
  ''' call cannot be loaded.
  ''' </summary>
  Private Function GetTOChWnd() As IntPtr
    Dim point As tagPOINT
    point.x = 10
    point.y = 10
    Dim hWndView As New IntPtr(Reader.hWnd)

    Dim hWndTOC As IntPtr
    Try
      ' Used only as a probe that the user32 entry points are callable; its result is overwritten
      ' below.
      hWndTOC = FindWindowEx(Me.Handle, IntPtr.Zero, "STATIC", IntPtr.Zero)
    Catch ex As TypeLoadException
      Return IntPtr.Zero
    End Try

    ' in AV 3.1, TOC is presented as nested list boxes at the upper left corner of the page layout view      
    hWndTOC = ChildWindowFromPoint(hWndView, point)
    ' `ChildWindowFromPoint` returns the parent itself when no child lies at the point. For
    ' example, reader → panel → tree → tree stops the loop and returns the tree.
    While Not hWndTOC.Equals(hWndView)
      hWndView = hWndTOC
      hWndTOC = ChildWindowFromPoint(hWndView, point)
    End While

    Return hWndTOC
  End Function

  Private Sub ZoomFullExtent()
    DirectCast(Reader.ARPageLayout, IARPageLayout).FocusARMap.ZoomToFullExtent()
  End Sub
  Private Sub ZoomIn()
    ' Scales the focus map by 1.5, then redraws it so the new extent shows at once. `ZoomOut`
    ' below does the same in reverse.
    DirectCast(Reader.ARPageLayout, IARPageLayout).FocusARMap.ZoomIn(1.5)
    DirectCast(Reader.ARPageLayout, IARPageLayout).FocusARMap.Refresh(False)
  End Sub
  Private Sub ZoomOut()
    DirectCast(Reader.ARPageLayout, IARPageLayout).FocusARMap.ZoomOut(1.5)
    DirectCast(Reader.ARPageLayout, IARPageLayout).FocusARMap.Refresh(False)
  End Sub
  ''' <summary>
  ''' Runs after every screen draw, so the extent buttons follow the focus map's undo/redo history.
  ''' </summary>
  Private Sub EnableUndoRedo()
    btnPrevExtent.Enabled = DirectCast(Reader.ARPageLayout, IARPageLayout).FocusARMap.CanUndoExtent
    btnNextExtent.Enabled = DirectCast(Reader.ARPageLayout, IARPageLayout).FocusARMap.CanRedoExtent
  End Sub

  Private Sub PrevExtent()
    If DirectCast(Reader.ARPageLayout, IARPageLayout).FocusARMap.CanUndoExtent Then DirectCast(Reader.ARPageLayout, IARPageLayout).FocusARMap.UndoExtent()
  End Sub

  Private Sub NextExtent()
    If DirectCast(Reader.ARPageLayout, IARPageLayout).FocusARMap.CanRedoExtent Then DirectCast(Reader.ARPageLayout, IARPageLayout).FocusARMap.RedoExtent()
  End Sub

  ''' <summary>
  ''' The button and the menu item are both set from the reader's actual TOC state, so they cannot
  ''' drift apart.
  ''' </summary>
  Private Sub ToggleTOC()
    Reader.TOCVisible = Not Reader.TOCVisible
    btnTOC.Checked = Reader.TOCVisible
    mnuTOC.Checked = Reader.TOCVisible

  End Sub

  Private Sub OpenAnalysis()
    Dim dlg As New OpenFileDialog()
    dlg.Title = "Open Published Analysis"
    ' Filter index 1 makes .psc archives the default choice; both kinds go through `LoadAnalysis`.
    dlg.Filter = "Published Analyses (*.psc)|*.psc|Published Map Documents (*.pmf)|*.pmf"
    dlg.FilterIndex = 1
    If dlg.ShowDialog() = DialogResult.OK Then
      Me.LoadAnalysis(dlg.FileName)
    End If
  End Sub

  Private Sub PrintAnalysis()
    Try
      ' Errors from the reader's print window are swallowed; `PageSetup` below does the same.
      Reader.ShowARWindow(esriARWindows.esriARWindowsPrint)
    Catch ex As Exception
    End Try
  End Sub

  Private Sub PageSetup()
    Try
      Reader.ShowARWindow(esriARWindows.esriARWindowsPageSetup)
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Acts as a toggle: a visible form is closed, otherwise it is filled and shown. Only the
  ''' checked-on state is set here; unchecking happens in `_FormsMgr_WindowClosed` when the form
  ''' closes. Does nothing without an open analysis. `ViewIndicators`, `ViewCharts` and
  ''' `ViewReports` follow the same pattern.
  ''' </summary>
  Private Sub ViewAssumptions()
    If Not Me.Analysis Is Nothing Then
      Try
        If _FormsMgr.IsFormVisible(ecv_Form.AssumptionControl) Then
          _FormsMgr.GetForm(ecv_Form.AssumptionControl).Close()
        Else
          Dim frm As ViewAssumptions
          frm = _FormsMgr.GetForm(ecv_Form.AssumptionControl)
          frm.ShowAssumptions(Analysis.Assumptions, True, Nothing)
          frm.Show(_FormsMgr.AppWindow)
          btnAssumptions.Checked = True
          mnuAssumptions.Checked = True
        End If
      Catch ex As Exception
        MessageBox.Show(Me, ex.Message & vbNewLine & vbNewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      End Try
    End If
  End Sub

  Private Sub ViewIndicators()
    If Not Me.Analysis Is Nothing Then
      Try
        If _FormsMgr.IsFormVisible(ecv_Form.Indicators) Then
          _FormsMgr.GetForm(ecv_Form.Indicators).Close()
        Else
          Dim frm As ViewIndicators
          frm = _FormsMgr.GetForm(ecv_Form.Indicators)
          frm.ShowIndicators(Analysis.Indicators, True, Nothing)
          frm.Show(_FormsMgr.AppWindow)

          btnIndicators.Checked = True
          mnuIndicators.Checked = True
        End If
      Catch ex As Exception
        MessageBox.Show(Me, ex.Message & vbNewLine & vbNewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      End Try
    End If
  End Sub

  Private Sub ViewCharts()
    If Not Me.Analysis Is Nothing Then
      Try
        If _FormsMgr.IsFormVisible(ecv_Form.Charts) Then
          _FormsMgr.GetForm(ecv_Form.Charts).Close()
        Else
          ' Building charts can take a while, so the wait cursor is shown and then reset on both
          ' the success and the error path.
          Cursor.Current = Cursors.WaitCursor
          Dim frm As ViewCharts
          frm = _FormsMgr.GetForm(ecv_Form.Charts)
          frm.ShowCharts(Analysis.Charts, ecv_ChartMode.ActiveScenario, Nothing)
          frm.Show(_FormsMgr.AppWindow)
          Cursor.Current = Cursors.Default
          btnCharts.Checked = True
          mnuCharts.Checked = True
        End If
      Catch ex As Exception
        Cursor.Current = Cursors.Default
        MessageBox.Show(Me, ex.Message & vbNewLine & vbNewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      End Try
    End If
  End Sub

  Private Sub ViewReports()
    If Not Me.Analysis Is Nothing Then
      Try
        If _FormsMgr.IsFormVisible(ecv_Form.Reports) Then
          _FormsMgr.GetForm(ecv_Form.Reports).Close()
        Else
          Dim frm As ReportsGrid
          frm = _FormsMgr.GetForm(ecv_Form.Reports)
          frm.Show(_FormsMgr.AppWindow)

          btnReports.Checked = True
          mnuReports.Checked = True
        End If
      Catch ex As Exception
        MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      End Try
    End If
  End Sub

  ''' <summary>
  ''' All controls are first enabled by whether an analysis is open. With one open, they are refined
  ''' by view type. For example, in page layout view zoom stays on, but Identify and Measure are
  ''' turned off because they are map-only tools.
  ''' </summary>
  Private Sub EnableButtons()
    Dim b As Boolean = Not Me.Analysis Is Nothing

    mnuClose.Enabled = b
    btnPrint.Enabled = b
    btnAssumptions.Enabled = b
    btnCharts.Enabled = b
    btnIndicators.Enabled = b
    btnReports.Enabled = b

    btnZoomIn.Enabled = b
    btnZoomOut.Enabled = b
    btnFixedZoomIn.Enabled = b
    btnFixedZoomOut.Enabled = b
    btnPan.Enabled = b
    btnZoomFull.Enabled = b
    ' The undo/redo state here comes from the page layout itself, and the layout is checked for
    ' Nothing before the cast.
    btnPrevExtent.Enabled = b AndAlso Reader.ARPageLayout IsNot Nothing AndAlso DirectCast(Reader.ARPageLayout, IARPageLayout).CanUndoExtent
    btnNextExtent.Enabled = b AndAlso Reader.ARPageLayout IsNot Nothing AndAlso DirectCast(Reader.ARPageLayout, IARPageLayout).CanRedoExtent
    btnIdentify.Enabled = b
    btnMeasure.Enabled = b

    cboActiveScenario.Enabled = b

    If b Then
      Dim isMapView As Boolean = Reader.CurrentViewType = esriARViewType.esriARViewTypeMap
      Dim isLayoutView As Boolean = Reader.CurrentViewType = esriARViewType.esriARViewTypePageLayout

      btnZoomIn.Enabled = If(isMapView, True, isLayoutView)
      btnZoomOut.Enabled = If(isMapView, True, isLayoutView)

      btnIdentify.Enabled = isMapView
      btnMeasure.Enabled = isMapView
    End If
  End Sub

  ''' <summary>
  ''' Applies a tool request to the reader and checks the matching button. In layout view, Identify
  ''' and Measure become layout pan. The pan and zoom cases pick the map or layout variant by
  ''' current view. Any other tool, including `esriARToolNoneSelected`, falls back to pan.
  ''' </summary>
  Private Sub ActivateTool(ByVal tool As esriARTool)
    Dim isLayoutView As Boolean = Reader.CurrentViewType = esriARViewType.esriARViewTypePageLayout
    Dim isMapView As Boolean = Reader.CurrentViewType = esriARViewType.esriARViewTypeMap

    If isLayoutView Then
      If tool = esriARTool.esriARToolMapIdentify OrElse tool = esriARTool.esriARToolMapMeasure Then
        tool = esriARTool.esriARToolLayoutPan
      End If
    End If

    ' All five tool buttons are cleared first so that exactly one is checked afterwards.
    btnZoomIn.Checked = False
    btnZoomOut.Checked = False
    btnPan.Checked = False
    btnIdentify.Checked = False
    btnMeasure.Checked = False

    Select Case tool
      Case esriARTool.esriARToolMapIdentify
        Reader.CurrentARTool = esriARTool.esriARToolMapIdentify
        btnIdentify.Checked = True

      Case esriARTool.esriARToolMapMeasure
        Reader.CurrentARTool = esriARTool.esriARToolMapMeasure
        btnMeasure.Checked = True

      Case esriARTool.esriARToolMapPan, esriARTool.esriARToolLayoutPan
        ' When the view is neither layout nor map, the reader's tool is left unchanged but the Pan
        ' button is still checked.
        If isLayoutView Then
          Reader.CurrentARTool = esriARTool.esriARToolLayoutPan
        ElseIf isMapView Then
          Reader.CurrentARTool = esriARTool.esriARToolMapPan
        End If
        btnPan.Checked = True

      Case esriARTool.esriARToolMapZoomIn, esriARTool.esriARToolLayoutZoomIn
        If isLayoutView Then
          Reader.CurrentARTool = esriARTool.esriARToolLayoutZoomIn
        Else
          Reader.CurrentARTool = esriARTool.esriARToolMapZoomIn
        End If
        btnZoomIn.Checked = True

      Case esriARTool.esriARToolMapZoomOut, esriARTool.esriARToolLayoutZoomOut
        If isLayoutView Then
          Reader.CurrentARTool = esriARTool.esriARToolLayoutZoomOut
        Else
          Reader.CurrentARTool = esriARTool.esriARToolMapZoomOut
        End If
        btnZoomOut.Checked = True

      Case Else
        If isLayoutView Then
          Reader.CurrentARTool = esriARTool.esriARToolLayoutPan
        Else
          Reader.CurrentARTool = esriARTool.esriARToolMapPan
        End If
        btnPan.Checked = True
    End Select
  End Sub

  ''' <summary>
  ''' Makes the named map active in the document and shows it in the reader. The current tool is
  ''' reapplied so it matches the new view.
  ''' </summary>
  Private Sub SetFocusMap(ByVal mapName As String)
    _Analysis.Document.ActivateMap(mapName)
    Reader.CurrentView = DirectCast(Reader.ARPageLayout, IARPageLayout).FocusARMap
    Reader.Refresh(True)
    Cursor.Current = Cursors.Default
    ActivateTool(Reader.CurrentARTool)
  End Sub

  ''' <summary>
  ''' Recursive: a layer with children returns a fresh `CVExtent` merged from every child's extent.
  ''' A layer with no children, including an empty group, reports its own extent.
  ''' </summary>
  Private Function GetLayerExtent(ByVal layer As ARLayer) As ICVExtent
    If DirectCast(layer, IARLayer).ARLayerCount > 0 Then
      Dim totalExtent As ICVExtent = New CVExtent
      Dim layerExtent As ICVExtent

      For idx As Integer = 0 To DirectCast(layer, IARLayer).ARLayerCount - 1
        layerExtent = GetLayerExtent(DirectCast(layer, IARLayer).ChildARLayer(idx))
        totalExtent.Merge(layerExtent)
      Next
      Return totalExtent
    Else
      Dim dMinX, dMaxX, dMinY, dMaxY As Double

      DirectCast(layer, IARLayer).GetExtent(dMinX, dMaxX, dMinY, dMaxY)
      Return New CVExtent(dMinX, dMaxX, dMinY, dMaxY)
    End If
  End Function

  ''' <summary>
  ''' Any open analysis and its windows are closed first. `docloaded` then gates each step:
  ''' extracting a .psc, the reader's `CheckDocument`, `LoadDocument`, then opening the analysis
  ''' XML. On any failure `ClearAnalysis` runs again and the viewer is left empty.
  ''' </summary>
  Private Sub LoadAnalysis(ByVal filename As String)
    Dim docloaded As Boolean = True
    Cursor.Current = Cursors.WaitCursor
    ClearAnalysis(True)
    _FormsMgr.CloseAllWindows()

    Try
      ProgressBarWindow.ShowProgressBar(Me, "Open Analysis", String.Format("Loading {0}", filename), "Extracting files...", 0, 2)
      ' The comparison ignores case, so a name ending in ".PSC" is also extracted.
      If String.Equals(System.IO.Path.GetExtension(filename), ".psc", StringComparison.OrdinalIgnoreCase) Then
        Try
          ' `GetTempFileName` creates a unique empty file; deleting it and creating a directory
          ' under the same path yields a unique folder.
          _TempFolder = System.IO.Path.GetTempFileName
          System.IO.File.Delete(_TempFolder)
          System.IO.Directory.CreateDirectory(_TempFolder)
          Dim fz As New FastZip
          fz.ExtractZip(filename, _TempFolder, "")
          ' The archive must hold a "pmf" folder with at least one .pmf, and the first match is
          ' taken. A missing folder or file throws and is reported as an invalid analysis.
          Dim directorypath As String = System.IO.Path.Combine(_TempFolder, "pmf")
          Dim dirinfo As New DirectoryInfo(directorypath)
          filename = dirinfo.GetFiles("*.pmf")(0).FullName
        Catch ex As Exception
          ProgressBarWindow.HideProgressBar()
          Cursor.Current = Cursors.Default
          ' `filename` still holds the .psc path here, because it is reassigned only after a
          ' successful extraction.
          MessageBox.Show(String.Format("{0} is not a valid Published Analysis.", filename), "Error Loading Analysis", MessageBoxButtons.OK, MessageBoxIcon.Error)
          docloaded = False
        End Try
      End If
      If docloaded Then
        docloaded = Reader.CheckDocument(filename)

      End If
      If docloaded Then
        Dim CVfilename As String
        Try
          ProgressBarWindow.IncrementProgressBar(1, "Loading analysis...")
          Reader.TOCVisible = True
          ' Keeps the TOC at least 200 pixels wide; a wider width is kept.
          Reader.TOCWidth = Math.Max(200, Reader.TOCWidth)

          Reader.LoadDocument(filename)
          ' For example, `temp\pmf\x.pmf` looks for `temp\pmf\CVAnalysisInfo.xml`, then
          ' `temp\CVAnalysisInfo.xml`. If neither exists, the map document stays loaded with no
          ' analysis, and `EnableButtons` then disables the analysis tools.
          CVfilename = Path.Combine(Path.GetDirectoryName(filename), "CVAnalysisInfo.xml")

          If Not File.Exists(CVfilename) Then

            CVfilename = Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(filename)), "CVAnalysisInfo.xml")
          End If

          If File.Exists(CVfilename) Then
            ' A new state object is created for each load; `ClearAnalysis` disposes the previous
            ' one.
            _State = New CVState
            _Analysis = _Ext.OpenAnalysis(CVfilename, False)
            Text = _Analysis.Name & " - RenmeLix Analysis Viewer"

            ' Create the TOC Drawing Helper Object
            _TOCDrawer = New CVTOCDrawer(Analysis)
            ' The drawer needs the native tree window, which exists only once the document is
            ' loaded and the TOC is visible.
            _TOCDrawer.TreehWnd = GetTOChWnd()
            _TOCDrawer.ARPageLayout = Reader.ARPageLayout
            ProgressBarWindow.IncrementProgressBar(1, "Finished loading")
          End If
        Catch ex As Exception
          ProgressBarWindow.HideProgressBar()
          Cursor.Current = Cursors.Default
          MessageBox.Show(ex.Message, "Error Loading Analysis", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
          docloaded = False
        End Try
      End If

      ' Clears every toolbar button's checked state; the calls below re-check Pan and TOC as
      ' appropriate.
      For Each button As ToolStripItem In Toolbar.Items
        If TypeOf button Is ToolStripButton Then DirectCast(button, ToolStripButton).Checked = False
      Next

      If docloaded Then
        btnTOC.Checked = True
        Reader.TOCVisible = True
      Else
        ' Unloads any document left by a partial load and deletes the temp folder.
        ClearAnalysis(True)
      End If
    Finally
      ' Runs even when an error path has already hidden the progress bar.
      ProgressBarWindow.HideProgressBar()
    End Try

    ' Requesting map pan becomes layout pan when the reader is in page layout view.
    ActivateTool(esriARTool.esriARToolMapPan)

    btnTOC.Checked = Reader.TOCVisible
    mnuTOC.Checked = Reader.TOCVisible

    ListScenarios()
    Cursor.Current = Cursors.Default

    EnableButtons()
  End Sub

  ''' <summary>
  ''' Retries each queued temp folder; failures are ignored and the path stays in the list.
  ''' </summary>
  Private Sub DelOldTemp()
    For Each DirPath As String In _OldTempFldrs
      If (System.IO.Directory.Exists(DirPath)) Then
        Try
          IO.Directory.SetCurrentDirectory(_CurrentDirectory)
          IO.Directory.Delete(DirPath, True)
        Catch
        End Try

      End If
    Next
  End Sub

  ''' <summary>
  ''' Order matters. The working directory is recorded, the TOC timer and drawer are dropped, and
  ''' the document is unloaded if asked (with `_IgnoreUnload` set). Forms, state and analysis are
  ''' then disposed before the temp folder is deleted. The reader's unload event calls this with
  ''' False, because the document is already gone then.
  ''' </summary>
  Private Sub ClearAnalysis(ByVal unloadDocument As Boolean)
    _CurrentDirectory = Directory.GetCurrentDirectory
    TOCTimer.Stop()
    If Not _TOCDrawer Is Nothing Then
      _TOCDrawer = Nothing
    End If
    If (unloadDocument) Then
      _IgnoreUnload = True
      Try
        Reader.UnloadDocument()

      Catch
      End Try
      _IgnoreUnload = False
    End If

    If Not _FormsMgr Is Nothing Then
      _FormsMgr.OnCloseAnalysis()
    End If

    If Not _State Is Nothing Then
      _State.Dispose()
      _State = Nothing
    End If

    If Not Analysis Is Nothing Then
      Dim dc As ViewerDocument = Analysis.Document
      dc.Close()
      Analysis.Dispose()
      Analysis = Nothing
    End If

    ' If deletion still fails, the folder is queued in `_OldTempFldrs` for `DelOldTemp`.
    If (Directory.Exists(_TempFolder)) Then
      Try
        'Wait to delete (give time for analysis to dipose, then delete directory)
        Application.DoEvents()
        System.Threading.Thread.Sleep(0)
        Directory.SetCurrentDirectory(_CurrentDirectory)
        Directory.Delete(_TempFolder, True)

      Catch
        If Not _OldTempFldrs.Contains(_TempFolder) Then
          _OldTempFldrs.Add(_TempFolder)
        End If
      End Try
    End If

    ListScenarios()

    EnableButtons()

  End Sub

  ''' <summary>
  ''' Adds one combo entry per map in the analysis document. The active map is then selected with
  ''' `_IgnoreScenarioCombo` raised, so the change does not call `SetFocusMap`.
  ''' </summary>
  Private Sub ListScenarios()
    cboActiveScenario.Items.Clear()
    If Not Analysis Is Nothing Then
      If Not Analysis.Document Is Nothing Then
        For i As Integer = 0 To Analysis.Document.MapCount - 1
          Dim map As ARMap = Analysis.Document.Map(i)
          cboActiveScenario.Items.Add(map.Name)
        Next
      End If
    End If
    _IgnoreScenarioCombo = True
    If cboActiveScenario.Items.Count > 0 Then
      cboActiveScenario.Enabled = True
      cboActiveScenario.Text = Analysis.Document.ActiveMap.Name
    Else
      cboActiveScenario.Enabled = False
    End If
    _IgnoreScenarioCombo = False
  End Sub
#End Region

#Region "Load/Save application settings"
  ''' <summary>
  ''' Load the application settings (window size, position, etc.) that have previously
  ''' been saved to the registry.
  ''' </summary>
  Private Sub LoadSettings()
    Try
      Dim Key As RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\RenmeLix\Analysis Viewer")
      If Not Key Is Nothing Then
        ' Stored as "width,height". For example, "800,600" gives an 800×600 window, while a value
        ' without exactly two parts is ignored. A missing key, or any parse error caught below,
        ' leaves the designer size.
        Dim arrSize As String() = Convert.ToString(Key.GetValue("WindowSize", Me.Size.Width & "," & Me.Size.Height)).Split(","c)
        If arrSize.Length = 2 Then
          Me.Size = New System.Drawing.Size(Integer.Parse(arrSize(0)), Integer.Parse(arrSize(1)))
        End If
      End If
    Catch ex As Exception
      ' do nothing
    End Try
  End Sub

  ''' <summary>
  ''' Save the application settings (window size, position, etc.) to the registry.
  ''' </summary>
  Private Sub SaveSettings()
    Try
      ' `CreateSubKey` opens the key, or creates it on first save.
      Dim Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\RenmeLix\Analysis Viewer")
      If Not Key Is Nothing Then
        Key.SetValue("WindowSize", Me.Size.Width & "," & Me.Size.Height)
      End If
    Catch ex As Exception
      ' do nothing
    End Try
  End Sub
#End Region

#Region "Base class overrides"
  Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
    ' With no analysis yet, this disables every analysis and navigation control.
    EnableButtons()
    GetTOChWnd()
    MyBase.OnLoad(e)
  End Sub

  Protected Overrides Sub OnActivated(ByVal e As System.EventArgs)
    MyBase.OnActivated(e)
    ' Loading is deferred to a timer tick so the form is fully shown first. The tick blanks the
    ' file name, so later activations do nothing.
    If _sInitialFileName <> "" Then
      LoadTimer.Start()
    End If
  End Sub

  Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
    TOCTimer.Stop()
    SaveSettings()
    MyBase.OnClosing(e)
  End Sub

  Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
    ' Unloads the document and removes the temp folder when the window closes.
    ClearAnalysis(True)
  End Sub

#End Region

#Region "Clock tick events"
  Private Sub LoadTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LoadTimer.Tick
    LoadTimer.Stop()
    If _sInitialFileName <> "" Then
      Dim filename As String = _sInitialFileName
      _sInitialFileName = ""
      LoadAnalysis(filename)
    End If
  End Sub

  Private Sub Reader_OnAfterScreenDraw(ByVal sender As Object, ByVal e As System.EventArgs) Handles Reader.OnAfterScreenDraw
    EnableUndoRedo()
  End Sub

  Private Sub TOCTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TOCTimer.Tick
    TOCTimer.Stop()
    ' The timer is stopped while icons are refreshed and restarted afterwards, so ticks cannot
    ' overlap.
    _TOCDrawer.SetDynamicLayerIcons()
    TOCTimer.Start()
  End Sub
#End Region

#Region "ARControl and Analysis events"
  Private Sub _Analysis_ActiveMapChanged(ByVal CurrentMapName As String, ByVal OldMapName As String) Handles _Analysis.ActiveMapChanged
    _IgnoreScenarioCombo = True
    ' Keeps the combo in step with the analysis without feeding the change back into
    ' `SetFocusMap`.
    cboActiveScenario.Text = CurrentMapName
    _IgnoreScenarioCombo = False
  End Sub

  Private Sub _AnalysisEvents_AnalysisClosing(ByVal sender As Object) Handles _Analysis.AnalysisClosing
    TOCTimer.Stop()
  End Sub
  Private Sub Reader_OnFocusARMapChanged(ByVal sender As Object, ByVal e As IARControlEvents_OnFocusARMapChangedEvent) Handles Reader.OnFocusARMapChanged
    If Not Analysis Is Nothing Then
      ' Mirrors a focus change made inside the reader into the analysis, then reapplies the tool
      ' for the new map.
      Analysis.ActiveMapName = e.pNewFocusMap.Name
    End If
    ActivateTool(Reader.CurrentARTool)
  End Sub
  Private Sub Reader_OnCurrentViewChanged(ByVal sender As Object, ByVal e As IARControlEvents_OnCurrentViewChangedEvent) Handles Reader.OnCurrentViewChanged
    EnableButtons()
    ActivateTool(Reader.CurrentARTool)
  End Sub

  Private Sub Reader_OnDocumentUnloaded(ByVal sender As Object, ByVal e As System.EventArgs) Handles Reader.OnDocumentUnloaded
    ' An unload started by the reader itself clears the analysis but must not unload again.
    If Not _IgnoreUnload Then
      ClearAnalysis(False)
    End If
  End Sub

#End Region

#Region "CV Output Windows Forms events"
  Private Sub _FormsMgr_WindowClosed(ByVal sender As Object, ByVal e As WindowEventArgs) Handles _FormsMgr.WindowClosed
    Dim frm As Windows.Forms.Form = e.Window
    ' Only forms tagged with an `ecv_Form` value affect the checked states; any other form is
    ' ignored.
    If Not TypeOf (frm.Tag) Is ecv_Form Then Exit Sub

    Select Case CType(frm.Tag, ecv_Form)
      Case ecv_Form.AssumptionControl
        btnAssumptions.Checked = False
        mnuAssumptions.Checked = False

      Case ecv_Form.Charts
        btnCharts.Checked = False
        mnuCharts.Checked = False

      Case ecv_Form.Indicators
        btnIndicators.Checked = False
        mnuIndicators.Checked = False

      Case ecv_Form.Reports
        btnReports.Checked = False
        mnuReports.Checked = False

    End Select
  End Sub
#End Region

#Region "Toolbar and menu events"

  ''' <summary>
  ''' Checks only the given button and unchecks the other nine tool buttons.
  ''' </summary>
  Private Sub CheckToolButton(ByVal button As ToolStripButton)
    btnZoomIn.Checked = (button Is btnZoomIn)
    btnZoomOut.Checked = (button Is btnZoomOut)
    btnFixedZoomIn.Checked = (button Is btnFixedZoomIn)
    btnFixedZoomOut.Checked = (button Is btnFixedZoomOut)
    btnPan.Checked = (button Is btnPan)
    btnZoomFull.Checked = (button Is btnZoomFull)
    btnPrevExtent.Checked = (button Is btnPrevExtent)
    btnNextExtent.Checked = (button Is btnNextExtent)
    btnIdentify.Checked = (button Is btnIdentify)
    btnMeasure.Checked = (button Is btnMeasure)

  End Sub

  Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click
    OpenAnalysis()
  End Sub
  Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
    PrintAnalysis()
  End Sub
  Private Sub btnTOC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTOC.Click
    ToggleTOC()
  End Sub
  Private Sub btnAssumptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAssumptions.Click
    ViewAssumptions()
  End Sub
  Private Sub btnIndicators_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIndicators.Click
    ViewIndicators()
  End Sub
  Private Sub btnCharts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCharts.Click
    ViewCharts()
  End Sub
  Private Sub btnReports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReports.Click
    ViewReports()
  End Sub
  Private Sub btnZoomIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZoomIn.Click
    ' Clicking an already checked tool sets the reader to no tool. Otherwise the map tool is set
    ' and made the only checked button. Pan, Identify and Measure behave the same way.
    If btnZoomIn.Checked Then
      Reader.CurrentARTool = esriARTool.esriARToolNoneSelected
    Else
      Reader.CurrentARTool = esriARTool.esriARToolMapZoomIn
      CheckToolButton(btnZoomIn)
    End If
  End Sub
  Private Sub btnZoomOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZoomOut.Click
    If btnZoomOut.Checked Then
      Reader.CurrentARTool = esriARTool.esriARToolNoneSelected
    Else
      Reader.CurrentARTool = esriARTool.esriARToolMapZoomOut
      CheckToolButton(btnZoomOut)
    End If
  End Sub

  Private Sub btnFixedZoomIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFixedZoomIn.Click
    ZoomIn()
  End Sub
  Private Sub btnFixedZoomOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFixedZoomOut.Click
    ZoomOut()
  End Sub
  Private Sub btnPan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPan.Click
    If btnPan.Checked Then
      Reader.CurrentARTool = esriARTool.esriARToolNoneSelected
    Else
      Reader.CurrentARTool = esriARTool.esriARToolMapPan
      CheckToolButton(btnPan)
    End If
  End Sub

  Private Sub btnZoomFull_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZoomFull.Click
    ZoomFullExtent()
  End Sub
  Private Sub btnPrevExtent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevExtent.Click
    PrevExtent()
  End Sub
  Private Sub btnNextExtent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNextExtent.Click
    NextExtent()
  End Sub

  Private Sub btnIdentify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIdentify.Click
    If btnIdentify.Checked Then
      Reader.CurrentARTool = esriARTool.esriARToolNoneSelected
    Else
      Reader.CurrentARTool = esriARTool.esriARToolMapIdentify
      CheckToolButton(btnIdentify)
    End If
  End Sub
  Private Sub btnMeasure_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMeasure.Click
    If btnMeasure.Checked Then
      Reader.CurrentARTool = esriARTool.esriARToolNoneSelected
    Else
      Reader.CurrentARTool = esriARTool.esriARToolMapMeasure
      CheckToolButton(btnMeasure)
    End If
  End Sub

  Private Sub cboActiveScenario_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboActiveScenario.SelectedIndexChanged
    ' Ignores changes made by code while `_IgnoreScenarioCombo` is raised.
    If _IgnoreScenarioCombo Then Exit Sub
    If Not _Analysis Is Nothing Then
      SetFocusMap(cboActiveScenario.Text)
    End If
  End Sub

  Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
    ' The help page is opened through the shell from the executable's folder.
    System.Diagnostics.Process.Start(Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "Analysis Viewer Help.htm"))
  End Sub

  Private Sub mnuOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpen.Click
    OpenAnalysis()
  End Sub

  Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClose.Click
    ClearAnalysis(True)
  End Sub

  Private Sub mnuPageSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPageSetup.Click
    PageSetup()
  End Sub

  Private Sub mnuPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPrint.Click
    PrintAnalysis()
  End Sub

  Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
    Me.Close()
  End Sub

  Private Sub mnuAssumptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAssumptions.Click
    ViewAssumptions()
  End Sub

  Private Sub mnuIndicators_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuIndicators.Click
    ViewIndicators()
  End Sub

  Private Sub mnuCharts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCharts.Click
    ViewCharts()
  End Sub

  Private Sub mnuReports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuReports.Click
    ViewReports()
  End Sub

  Private Sub mnuTOC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTOC.Click
    ToggleTOC()
  End Sub
#End Region
End Class
