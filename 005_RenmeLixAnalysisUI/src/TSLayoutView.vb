' Shows an analysis as a flowchart diagram in a window built around a graph editor control, and
' lets the user navigate it. Right-clicking a node stores it as the current selection. The context
' menu handlers then re-centre the graph on that selection by distance or link direction, or open
' editors and value windows for it. Window position, zoom, legend and graph state go into a
' dictionary keyed by the form's Name, either one the forms manager passes in or one kept with the
' analysis. Saved diagram views reuse that layout with a "GraphOnly" marker. Closing the form
' saves state, disposes the editor and detaches its analysis and forms manager handlers.
Imports RenmeLix.Analysis
Imports RenmeLix.Utility
Imports System.ComponentModel
Imports RenmeLix.ExcelUtil
Imports TomSawyer
Imports RenmeLix.BasicUI
Imports System.IO
Imports System.Collections.Specialized

Namespace RenmeLix.AnalysisUI
Public Class TSLayoutView
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Taken from the forms manager in the constructor and set to Nothing in OnClosing once its
    ''' handler is detached.
    ''' </summary>
    Private _Analysis As ICVAnalysis
    Private _FormsMgr As ICVFormsManager
    ''' <summary>
    ''' Becomes True only at the end of OnLoad. Until then the zoom combo and legend checkbox
    ''' handlers ignore their events, so designer defaults and restored values can be set without
    ''' side effects.
    ''' </summary>
    Private _bLoaded As Boolean
    ''' <summary>
    ''' Re-entry guard. It is raised while the editor's zoom is pushed to the combo or the combo's
    ''' value to the editor, so each change does not echo back through the other handler.
    ''' </summary>
    Private _bIgnoreZoom As Boolean

    Private _Layers As ArrayList = New ArrayList
    ''' <summary>
    ''' Link direction reused by the In and Out menu items. Zoom To sets it to All, and Precedents
    ''' and Dependents set their own direction, so later In/Out steps keep following the last chosen
    ''' direction.
    ''' </summary>
    Private _SelectionRelation As ecv_LinkType
    ''' <summary>
    ''' Component under the last right-click on a node. It is cleared by LayoutAnalysis, Collapse,
    ''' Expand, and by Out when it resets to the whole analysis.
    ''' </summary>
    Private _Selection As ICVAnalysisComponent
    Private _SelectedNode As TomSawyer.TSNode
    ''' <summary>
    ''' Nothing while no magnifier is open. A closed or disposed instance is dropped lazily the next
    ''' time SetupMagnifier or the mouse-move handler sees it.
    ''' </summary>
    Private _Magnifier As TSMagnifier
    ''' <summary>
    ''' Only one find dialog exists at a time. Its Closed handler sets this back to Nothing so the
    ''' Find button can create a new one.
    ''' </summary>
    Private _FindDlg As TSFindObject
    ''' <summary>
    ''' Decides whether the Properties item appears in the right-click menu.
    ''' </summary>
    Private _bAllowSetup As Boolean = True

    ''' <summary>
    ''' The forms manager must not be Nothing, because its Analysis is read before anything else.
    ''' Initialize runs after InitializeComponent because it configures designer-created controls.
    ''' </summary>
    Public Sub New(ByVal formsmgr As ICVFormsManager)
        MyBase.New()

        _Analysis = formsmgr.Analysis
        _FormsMgr = formsmgr

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Initialize()
    End Sub

    Public Property AllowSetup() As Boolean
        Get
            Return _bAllowSetup
        End Get
        Set(ByVal Value As Boolean)
            _bAllowSetup = Value
        End Set
    End Property

    Private ReadOnly Property Analysis() As ICVAnalysis
        Get
            Return _Analysis
        End Get
    End Property

    ''' <summary>
    ''' Applies fixed editor settings and subscribes to editor, analysis and forms manager events.
    ''' It then sets the window's owner, icon, colour and title inside a suspended layout.
    ''' </summary>
    Private Sub Initialize()

        If Not (TSEditor Is Nothing) Then
            TSEditor.catchAllKeys = False
            TSEditor.disableWarningOnDelete = False
            TSEditor.enableKeyEventsDuringDrag = False
            TSEditor.FilterCategories = Nothing
            TSEditor.licenseErrorText = ""
            AddHandler TSEditor.MouseDownOnObject, AddressOf TSEditor_MouseDownOnObject
            AddHandler TSEditor.MouseMove, AddressOf TSEditor_MouseMove
            AddHandler TSEditor.ZoomChanged, AddressOf TSEditor_ZoomChanged
            AddHandler TSEditor.SizeChanged, AddressOf TSEditor_SizeChanged
        End If

        If Not (_FindDlg Is Nothing) Then
            AddHandler _FindDlg.Closed, AddressOf _FindDlg_Closed
        End If

        'monitor appman for close events
        AddHandler _Analysis.AnalysisClosing, AddressOf _AppMan_AnalysisClosing

        If (Not _FormsMgr Is Nothing) Then
            AddHandler _FormsMgr.SaveState, AddressOf _FormsMgr_SaveState
            AddHandler _FormsMgr.LoadState, AddressOf _FormsMgr_LoadState

            AddHandler _FormsMgr.AnalysisClosed, AddressOf _FormsMgr_AnalysisClosed
        End If

        'set common properties like icon, background etc...
        Me.SuspendLayout()

        ' The editor needs the analysis before any layout or state load can build the graph.
        TSEditor.Analysis = _Analysis

        GUIHelper.SetOwnerWindow(Me, _FormsMgr.AppWindowHandle)

        Me.Icon = CVResourceLoader.LoadIcon("CV.ico")
        Me.BackColor = CVResourceLoader.GetColor("formbg")
        ' The title is the analysis name plus " Diagram", so an analysis named "Budget" gives
        ' "Budget Diagram".
        Me.Text = CType(Analysis, ICVAnalysisComponent).Name & " Diagram"
        pctLogo.Image = CVResourceLoader.LoadBitmap("45x45.gif")

        Me.ResumeLayout()

    End Sub

#Region "help support"
    Private Sub OnHelp(ByVal iTopic As Integer)
        CVHtmlHelper.DisplayTopic(iTopic)
    End Sub

    Private Sub OnClose()
        Close()
    End Sub
#End Region

    ''' <summary>
    ''' Rebuilds the full diagram. It features the whole analysis with distance -1, which is the
    ''' same call the Out item uses to reset to the whole model. It then lays the graph out as a
    ''' flowchart and zooms to fit before redrawing.
    ''' </summary>
    Public Sub LayoutAnalysis()
        _Selection = Nothing
        TSEditor.Analysis = Analysis
        TSEditor.FeatureObject(CType(Analysis, ICVAnalysisComponent), -1)
        TSEditor.DoLayout(TSLayoutStyle.GS_FLOWCHART)
        TSEditor.ZoomToCurrentGraph()
        TSEditor.RedrawWindow()

    End Sub

    ''' <summary>
    ''' Resynchronises the magnifier with the editor. It copies the editor's pixel size and visible
    ''' graph extent, then hands over the editor's graph manager so the magnifier draws the same
    ''' graph.
    ''' </summary>
    Private Sub SetupMagnifier()
        If (_Magnifier Is Nothing) Then Return

        If (_Magnifier.IsDisposed) Then
            _Magnifier = Nothing
            Return
        End If

        Dim rectDrawing As TomSawyer.TSRect = Nothing

        _Magnifier.SourceGraphSize = TSEditor.Size
        rectDrawing = TSEditor.VisibleExtent
        _Magnifier.SourceGraphExtent = New Drawing.SizeF(CSng(rectDrawing.width), CSng(rectDrawing.height))

        ' The graph manager is transferred last, after the size and extent the magnifier needs
        ' have been set.
        _Magnifier.TransferGraphManager(TSEditor.graphManager)
    End Sub

    ''' <summary>
    ''' The magnifier is resynced after the editor refresh so it shows the rebuilt graph rather than
    ''' the old one.
    ''' </summary>
    Private Sub RefreshGraph()
        TSEditor.RefreshGraph()

        SetupMagnifier()
        TSEditor.RedrawWindow()
    End Sub

    ''' <summary>
    ''' Forms-manager save hook. Each form stores its state in its own sub-dictionary under its
    ''' Name, which is created on first save, so several forms can share one state dictionary.
    ''' </summary>
    Private Sub _FormsMgr_SaveState(ByVal state As IDictionary)
        If (state(Me.Name) Is Nothing) Then
            state(Me.Name) = New ListDictionary
        End If
        SaveState(CType(state(Me.Name), IDictionary))
    End Sub

    ''' <summary>
    ''' Forms-manager load hook. Nothing happens unless this form has an entry. Any non-Nothing
    ''' top-level "GraphOnly" value, as written by btnSave_Click, restores only the graph and keeps
    ''' the current window position.
    ''' </summary>
    Private Sub _FormsMgr_LoadState(ByVal state As IDictionary)
        If (Not (state(Me.Name) Is Nothing)) Then
            If (state("GraphOnly") Is Nothing) Then
                LoadState(CType(state(Me.Name), IDictionary))
            Else
                LoadState(CType(state(Me.Name), IDictionary), True)
            End If

        End If
    End Sub

    ''' <summary>
    ''' The parameterless form saves persistently with the analysis rather than into a caller's
    ''' dictionary.
    ''' </summary>
    Private Sub SaveState()
        SaveState(Nothing)
    End Sub
    ''' <summary>
    ''' With a Nothing state, this loads the analysis-stored window state, updates it and writes it
    ''' back. Otherwise it only fills the dictionary it was given, and the caller decides where that
    ''' goes.
    ''' </summary>
    Private Sub SaveState(ByVal state As IDictionary)
        Dim bSavingPersistently As Boolean = False

        If (state Is Nothing) Then
            bSavingPersistently = True
            state = GUIHelper.LoadWindowState(Me.Name, Analysis)
        End If

        GUIHelper.SaveWindowPos(Me, state)

        'Add any code that needs to be called before the form is hidden/deactivated, without affecting the analysis
        'ex. Saving options in listbox, context menu, etc
        Try
            ' Editor failures are swallowed so the window position already written and the
            ' persistent write below still happen.
            If Not (TSEditor Is Nothing) AndAlso Not (TSEditor.IsDisposed) Then
                TSEditor.SaveState(state)
            End If
        Catch
        End Try

        If (bSavingPersistently) Then
            GUIHelper.SaveWindowState(Me.Name, Analysis, state)
        End If

        If (Not Analysis Is Nothing) Then
            ' Every save marks the analysis dirty, so presentation changes are offered for saving
            ' along with the analysis.
            Analysis.Dirty = True
        End If
    End Sub

    Private Sub LoadState(ByVal state As IDictionary)
        LoadState(state, False)
    End Sub

    Private Sub LoadState()
        LoadState(Nothing, False)
    End Sub

    ''' <summary>
    ''' bGraphOnly skips the window position, so loading a saved diagram view changes the graph and
    ''' zoom but not where the window sits.
    ''' </summary>
    Private Sub LoadState(ByVal state As IDictionary, ByVal bGraphOnly As Boolean)
        If (state Is Nothing) Then
            state = GUIHelper.LoadWindowState(Me.Name, Analysis)
        End If

        If (Not bGraphOnly) Then
            GUIHelper.LoadWindowPos(Me, state)
        End If

        'Add any code that needs to be called before the form is shown/activated, without affecting the analysis
        'ex. Loading options in listbox, context menu, etc
        Try
            TSEditor.LoadState(state)

            ' A state without a "Nodes" entry, such as on first open, gets a fresh full layout
            ' instead of the restored one.
            If (state("Nodes") Is Nothing) Then
                LayoutAnalysis()
            End If

            ' A zoom of -1 means fit to window and maps to the combo's last item. Otherwise the
            ' value is rounded, so 149.6 shows as "150%".
            If (TSEditor.ZoomPct = -1) Then
                cboZoom.SelectedIndex = (cboZoom.Items.Count - 1)
            Else
                cboZoom.Text = System.Math.Round(TSEditor.ZoomPct).ToString & "%"
            End If
        Catch ex As Exception
            ' A load failure is reported, but the legend settings below are still applied.
            RenmeLix.BasicUI.MessageBox.Show(Me, ex.Message, "Error Loading Diagram", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, ex.StackTrace, 400, True)
        End Try

        ' The legend is restored only when the key exists. Before loading completes, the checkbox
        ' handler ignores changes, so the panel visibility is set directly here. After that, the
        ' handler keeps the panel in step.
        If state("Legend") IsNot Nothing Then
            If Convert.ToBoolean(state("Legend")) Then
                chkLegend.Checked = True

            Else
                chkLegend.Checked = False

            End If

            If Not _bLoaded Then
                pnlLegend.Visible = chkLegend.Checked
            End If
        End If

    End Sub

    ''' <summary>
    ''' Order matters. Display flags and the fit-to-window default are set first, then saved state
    ''' overrides them, and _bLoaded is raised last. That way, the combo and legend events raised
    ''' during setup are ignored.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        'To prevent the analysis from appearing clean, we force our window into a dirty state a
        'a window is only open while the analysis is dirty anyway is 
        'so we aren't breaking any closed(saved) analysis scenarios
        '(e.g. otherwise, a user opening this window on an analysis could close that analysis
        'without making any changes and (assuming the user declined a save) the changes to the
        'window presentation (ex. zoom changes, etc) would not be saved.)
        Analysis.Dirty = True

        ' The trailing note records that the display flags have to be non-zero.
        TSEditor.DisplayFlags = ecv_GraphDisplayFlags.AllComponents 'must be non zero 

        ' This is ignored by cboZoom_SelectedValueChanged because _bLoaded is still False, so it
        ' only sets the displayed default.
        cboZoom.SelectedIndex = (cboZoom.Items.Count - 1)

        LoadState()

        ' Syncs the checkbox from the editor's legend setting. The handler skips it because
        ' loading has not yet been marked done.
        chkLegend.Checked = TSEditor.ShowLegend
        _bLoaded = True 'state has been loaded and UI is up

    End Sub

    ''' <summary>
    ''' Closes the magnifier, saves state while the editor still exists, then disposes the editor.
    ''' It detaches the analysis and forms manager handlers so their later events no longer reach
    ''' this form.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        If (Not _Magnifier Is Nothing) AndAlso (Not _Magnifier.Closed) Then
            _Magnifier.Close()
        End If

        'To prevent the analysis from appearing clean, we force our window into a dirty state a
        'a window is only open while the analysis is dirty anyway is 
        'so we aren't breaking any closed(saved) analysis scenarios
        'ex. otherwise, a user opening this window on an analysis could close that analysis
        'without making any changes and (assuming the user declined a save) the changes to the
        'window presentation (ex. zoom changes, etc) would not be saved.)
        If (Not Analysis Is Nothing) Then
            Analysis.Dirty = True
        End If

        ' This must run before TSEditor.Dispose below, because saving reads the editor's state.
        SaveState()

        GUIHelper.ClearOwner(Me)

        TSEditor.Dispose()

        Me.Controls.Remove(Me.TSEditor)

        'copy from unassigned event handler.
        If Not (_Analysis Is Nothing) Then
            ' The same handler passed to AddHandler in Initialize must be named so the
            ' subscription is actually removed.
            RemoveHandler _Analysis.AnalysisClosing, AddressOf _AppMan_AnalysisClosing
            _Analysis = Nothing
        End If

        If (Not _FormsMgr Is Nothing) Then
            RemoveHandler _FormsMgr.SaveState, AddressOf _FormsMgr_SaveState
            RemoveHandler _FormsMgr.LoadState, AddressOf _FormsMgr_LoadState

            RemoveHandler _FormsMgr.AnalysisClosed, AddressOf _FormsMgr_AnalysisClosed

            _FormsMgr = Nothing
        End If

        MyBase.OnClosing(e)
    End Sub

    Private Sub btnLayout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLayout.Click
        Try
            LayoutAnalysis()
        Catch ex As Exception
            RenmeLix.BasicUI.MessageBox.Show(Me, "Error displaying analysis diagram: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, ex.StackTrace, 400, True)
        End Try
    End Sub

    Private Sub btnMarqueeZoom_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMarqueeZoom.CheckedChanged
        If (btnMarqueeZoom.Checked) Then
            TSEditor.SetCurrentTool(ecv_GraphTool.MarqueeZoom)
        End If
    End Sub

    Private Sub btnZoom_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnZoom.CheckedChanged
        If (btnZoom.Checked) Then
            TSEditor.SetCurrentTool(ecv_GraphTool.InteractiveZoom)
        End If
    End Sub

    Private Sub btnHand_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHand.CheckedChanged
        If (btnHand.Checked) Then
            TSEditor.SetCurrentTool(ecv_GraphTool.Hand)
        End If
    End Sub

    Private Sub btnSelect_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelect.CheckedChanged
        If (btnSelect.Checked) Then
            TSEditor.SetCurrentTool(ecv_GraphTool.Select)
        End If
    End Sub

    ''' <summary>
    ''' The form stays disabled while printing and is re-enabled in Finally, even if Print throws.
    ''' </summary>
    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click

        Me.Enabled = False
        Try
            Dim iWidth As Integer = TSEditor.Width
            Dim iHeight As Integer = TSEditor.Height
            TSEditor.Print()
        Finally
            Me.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Asks for snapshot options, then for a file name in a "Compare Images" folder under the
    ''' analysis path, creating that folder when missing. It then saves the editor's image in the
    ''' chosen format, scaled when a zoom is given. Both dialogs are disposed in Finally.
    ''' </summary>
    Private Sub btnSaveImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveImage.Click
        Dim dlg As DiagramSnapshot = New DiagramSnapshot
        Dim DlgImage As SaveFileDialog = Nothing

        Try
        If (dlg.ShowDialog(_FormsMgr.AppWindow) = Windows.Forms.DialogResult.OK) Then
            ' Displays a SaveFileDialog so the user can save the snapshot image.
            DlgImage = New SaveFileDialog()
            Dim strImageName As String = Nothing
            Dim strFolderPath As String = Nothing
            Dim strFileType As String = Nothing

            DlgImage.AddExtension = True
            DlgImage.OverwritePrompt = True
            DlgImage.Title = "Save Snapshot As..."
            Const strFilter As String = "Bitmap (*.bmp)|*.bmp|JPEG (*.jpg)|*.jpg|PNG (*.png)|*.png|TIFF (*.tif)|*.tif"
            DlgImage.Filter = strFilter
            ' FilterIndex is 1-based, so 3 selects the PNG entry of the filter string above.
            DlgImage.FilterIndex = 3 'allways default to png

            'Put together the "compare images" folder to store snapshots.
            strFolderPath = Path.Combine(_Analysis.Path, "Compare Images")

            If Not System.IO.Directory.Exists(strFolderPath) Then
                System.IO.Directory.CreateDirectory(strFolderPath)
            End If

            'set default folder to "compare images" folder in analysis
            DlgImage.InitialDirectory = strFolderPath

            'make a unique default name for when next saved.
            strImageName = "Diagram"
            ' Starting from "Diagram", AppendNumber is applied until no file with that name plus
            ' ".png" exists in the folder. Only the PNG extension is checked. Any exception leaves
            ' the name reached so far as the default.
            Try
                If System.IO.Directory.Exists(strFolderPath) Then
                    Do Until Not System.IO.File.Exists(Path.Combine(strFolderPath, strImageName & ".png"))
                        strImageName = StringMod.AppendNumber(strImageName)
                    Loop 'check next number of file if our automatically generated name exists already
                End If
            Catch 'whatever it was, just don't default the file name
            End Try
            DlgImage.FileName = strImageName

            If DlgImage.ShowDialog(_FormsMgr.AppWindow) <> Windows.Forms.DialogResult.Cancel Then
                ' Determines what format the image will be saved as.
                Dim ImageFormatType As ecv_ImageFormat = ecv_ImageFormat.BMP

                ' The 1-based filter index maps to the format. An unexpected index keeps the BMP
                ' default.
                Select Case DlgImage.FilterIndex
                    Case 1
                        ImageFormatType = ecv_ImageFormat.BMP
                    Case 2
                        ImageFormatType = ecv_ImageFormat.JPG
                    Case 3
                        ImageFormatType = ecv_ImageFormat.PNG
                    Case 4
                        ImageFormatType = ecv_ImageFormat.TIFF
                End Select

                ' The zoom is a percentage. For example, 50 with a whole diagram of 1200x800 gives
                ' a 600x400 image, while with a visible editor area of 900x600 it gives 450x300.
                ' Zero or less saves unscaled.
                If dlg.Zoom > 0 Then
                    'save a resized image
                    Dim iWidth As Integer = 0
                    Dim iHeight As Integer = 0
                    Dim fNew As Double = dlg.Zoom / 100.0

                    If dlg.EntireGraph Then
                        'we want a resized image of the whole graph
                        Dim szSize As Size = TSEditor.GetDiagramSize()

                        iWidth = Convert.ToInt32(fNew * szSize.Width)
                        iHeight = Convert.ToInt32(fNew * szSize.Height)
                    Else
                        'we want a resized image of whats currently displayed
                        iWidth = Convert.ToInt32(fNew * TSEditor.Width)
                        iHeight = Convert.ToInt32(fNew * TSEditor.Height)
                    End If

                    TSEditor.SaveImage(DlgImage.FileName, ImageFormatType, dlg.EntireGraph, iWidth, iHeight)
                Else
                    'save a non-resized image
                    TSEditor.SaveImage(DlgImage.FileName, ImageFormatType, dlg.EntireGraph)
                End If
            End If
        End If
        Finally
            If Not (DlgImage Is Nothing) Then DlgImage.Dispose()
            dlg.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' The menu item is only enabled for layer nodes, so the selection is a layer here. Updates are
    ''' suspended around the change, and the selection is cleared afterwards.
    ''' </summary>
    Private Sub mnuCollapse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCollapse.Click
        TSEditor.SuspendUpdate = True
        TSEditor.CollapseLayer(CType(_Selection, ICVLayer))
        TSEditor.SuspendUpdate = False
        _Selection = Nothing
    End Sub

    Private Sub mnuExpand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExpand.Click
        TSEditor.SuspendUpdate = True
        TSEditor.ExpandLayer(CType(_Selection, ICVLayer))
        TSEditor.SuspendUpdate = False
        _Selection = Nothing
    End Sub

    ''' <summary>
    ''' Opens the editor that matches the selection's interface, checked in this order. A selection
    ''' matching none of these types opens nothing.
    ''' </summary>
    Private Sub mnuProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuProperties.Click

        If (TypeOf (_Selection) Is ICVAlert) Then
            AlertsGrid.EditAlert(CType(_Selection, ICVAlert), _FormsMgr)
        ElseIf (TypeOf (_Selection) Is ICVAssumption) Then
            AssumptionsGrid.EditAssumption(CType(_Selection, ICVAssumption), _FormsMgr)
        ElseIf (TypeOf (_Selection) Is ICVAttribute) Then
            AttributesGrid.EditAttribute(CType(_Selection, ICVAttribute), _FormsMgr)
        ElseIf (TypeOf (_Selection) Is ICVChart) Then
            ChartsGrid.EditChart(CType(_Selection, ICVChart), _FormsMgr)
        ElseIf (TypeOf (_Selection) Is ICVIndicator) Then
            IndicatorsGrid.EditIndicator(CType(_Selection, ICVIndicator), _FormsMgr)
        ElseIf (TypeOf (_Selection) Is ICVLayer) Then
            DataLayersGrid.EditLayer(CType(_Selection, ICVLayer), _FormsMgr)
        End If

    End Sub

    ''' <summary>
    ''' Resets the remembered direction to All and features the selection at distance 1. Exceptions
    ''' are swallowed, leaving the previous view.
    ''' </summary>
    Private Sub mnuZoomTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoomTo.Click
        Try
            _SelectionRelation = ecv_LinkType.All
            TSEditor.FeatureObject(_Selection, 1)
            TSEditor.DoLayout(TSLayoutStyle.GS_FLOWCHART)
            TSEditor.ZoomToCurrentGraph()
            SetupMagnifier()
        Catch
            'prevent exceptions in test/build version
        End Try
    End Sub

    ''' <summary>
    ''' Narrows the view by one step in the remembered direction. For example, a current MaxDistance
    ''' of 3 refeatures the selection at distance 2.
    ''' </summary>
    Private Sub mnuIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuIn.Click
        Try
            TSEditor.FeatureObject(_Selection, TSEditor.MaxDistance - 1, _SelectionRelation)
            TSEditor.DoLayout(TSLayoutStyle.GS_FLOWCHART)
            TSEditor.ZoomToCurrentGraph()
            SetupMagnifier()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' When MaxZoom is reported, this resets to the whole analysis and forgets the selection.
    ''' Otherwise it widens the view around the selection to MaxDistance + 1.
    ''' </summary>
    Private Sub mnuOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOut.Click
        Try
            If (TSEditor.MaxZoom) Then
                _Selection = Nothing 'reset centre to whole model
                TSEditor.FeatureObject(CType(Analysis, ICVAnalysisComponent), -1)
            Else
                TSEditor.FeatureObject(_Selection, TSEditor.MaxDistance + 1, _SelectionRelation)
            End If
            TSEditor.DoLayout(TSLayoutStyle.GS_FLOWCHART)
            TSEditor.ZoomToCurrentGraph()
            SetupMagnifier()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Shows the selection's precedents at distance -1 and remembers that direction for later
    ''' In/Out steps. The Dependents handler below does the same for dependents.
    ''' </summary>
    Private Sub mnuPrecedents_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPrecedents.Click
        Try
            _SelectionRelation = ecv_LinkType.Precedents
            TSEditor.FeatureObject(_Selection, -1, ecv_LinkType.Precedents)
            TSEditor.DoLayout(TSLayoutStyle.GS_FLOWCHART)
            TSEditor.ZoomToCurrentGraph()
            SetupMagnifier()
        Catch
        End Try
    End Sub

    Private Sub mnuDependents_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDependents.Click
        Try
            _SelectionRelation = ecv_LinkType.Dependents
            TSEditor.FeatureObject(_Selection, -1, ecv_LinkType.Dependents)
            TSEditor.DoLayout(TSLayoutStyle.GS_FLOWCHART)
            TSEditor.ZoomToCurrentGraph()
            SetupMagnifier()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Indicators and assumptions open a values window. Charts open a chart window showing all
    ''' scenarios. Any other type opens nothing. The window is modal and disposed afterwards.
    ''' </summary>
    Private Sub mnuValues_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuValues.Click
        If (_Selection Is Nothing) Then Exit Sub

        Dim fd As Form = Nothing

        If ((_Selection.ComponentType = ecv_ComponentType.Indicator) OrElse (_Selection.ComponentType = ecv_ComponentType.Assumption)) Then
            fd = New ShowValues(_Selection)
        ElseIf (_Selection.ComponentType = ecv_ComponentType.Chart) Then
            Dim ctlChart As CVChartControl = New CVChartControl(CType(_Selection, ICVChart), _FormsMgr)

            fd = New CVChartWindow(_FormsMgr)

            ctlChart.ChartMode = ecv_ChartMode.AllByScenario

            CType(fd, CVChartWindow).ChartControl = ctlChart
        End If

        If Not (fd Is Nothing) Then
            fd.StartPosition = FormStartPosition.CenterScreen
            Try
                fd.ShowDialog(_FormsMgr.AppWindow)
            Finally
                fd.Dispose()
            End Try
        End If
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click

        RefreshGraph()

    End Sub

    ''' <summary>
    ''' A second click while the dialog is open does nothing. The dialog is tied to this editor and
    ''' form before it is shown.
    ''' </summary>
    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click

        If (_FindDlg Is Nothing) Then
            _FindDlg = New TSFindObject(Analysis)
            _FindDlg.GraphEditor = TSEditor
            _FindDlg.OwnerWindow = Me
            _FindDlg.Show()

            AddHandler _FindDlg.Closed, AddressOf _FindDlg_Closed
        End If
    End Sub

    Private Sub btnMagnifier_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMagnifier.Click

        ' A new magnifier is made only when none exists or the old one was closed. It is synced
        ' only after Show, so it draws immediately.
        If (_Magnifier Is Nothing) OrElse (_Magnifier.Closed) Then
            Try
                _Magnifier = New TSMagnifier(_FormsMgr)
                _Magnifier.Show()

                SetupMagnifier()
            Catch ex As Exception
                RenmeLix.BasicUI.MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, ex.StackTrace, 300)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Unserializes the chosen saved view and loads it graph-only. The entry is looked up under the
    ''' literal key "TSLayoutView", while btnSave_Click stores it under Me.Name.
    ''' </summary>
    Private Sub btnLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoad.Click
        Try
            Dim DiagramView As DiagramViews = New DiagramViews(_Analysis)

            If (DiagramView.ShowDialog(_FormsMgr.AppWindow) = Windows.Forms.DialogResult.OK) Then
                Dim dicState As ListDictionary = Nothing
                Dim lst As ListDictionarySerializer = New ListDictionarySerializer

                dicState = lst.UnSerialize(DiagramView.ViewState.StateText)

                LoadState(CType(dicState("TSLayoutView"), IDictionary), True)
            End If
        Catch ex As Exception
            RenmeLix.BasicUI.MessageBox.Show(Me, ex.Message, "Error Loading Diagram View", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, ex.StackTrace, 400, True)
        End Try
    End Sub

    ''' <summary>
    ''' Stores only the editor's graph state, not the window position, under this form's Name. A
    ''' top-level "GraphOnly" marker is added so forms-manager loads skip the position. The default
    ''' name comes from GetValidName and can be edited in the dialog.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim strName As String = Nothing
        Dim dicState As ListDictionary = Nothing
        Dim dlgNewSavedView As NewSavedView = New NewSavedView(_Analysis)

        strName = _Analysis.ViewStates.GetValidName("Diagram Layout")

        dlgNewSavedView.ViewName = strName

        dlgNewSavedView.IsDiagramView = True

        If (dlgNewSavedView.ShowDialog(_FormsMgr.AppWindow) = Windows.Forms.DialogResult.OK) Then
            strName = dlgNewSavedView.ViewName

            dicState = New ListDictionary
            dicState("GraphOnly") = "True"

            dicState(Me.Name) = New ListDictionary
            TSEditor.SaveState(CType(dicState(Me.Name), IDictionary))

            _Analysis.ViewStates.NewViewState(strName, "", ListDictionarySerializer.Serialize(dicState))

        End If
    End Sub

    ''' <summary>
    ''' The last item means fit to window (-1). Typed text loses a trailing "%" only when it is not
    ''' already numeric, so "150%" becomes 150.0. Text such as "abc" is reported and leaves the zoom
    ''' unchanged.
    ''' </summary>
    Private Sub cboZoom_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboZoom.SelectedValueChanged
        If (Not _bLoaded) OrElse (_bIgnoreZoom) Then Exit Sub

        Dim fPct As Double = 0.0

        If (cboZoom.SelectedIndex = (cboZoom.Items.Count - 1)) Then
            fPct = -1 'zoom to window.
        Else
            Dim str As String = cboZoom.Text

            If (Not IsNumeric(str)) AndAlso (str.EndsWith("%")) Then
                str = str.Substring(0, str.Length - 1)
            End If

            If Not (IsNumeric(str)) Then
                Dim strMessage As String = "'" & str & "' is not a valid measurement"
                RenmeLix.BasicUI.MessageBox.Show(Me, strMessage, "Zoom Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            fPct = Double.Parse(str)
        End If

        ' The guard keeps the editor's ZoomChanged event from writing back into the combo while
        ' this change is applied.
        _bIgnoreZoom = True
        TSEditor.ZoomPct = fPct
        _bIgnoreZoom = False
    End Sub

    ''' <summary>
    ''' Pressing Enter applies typed zoom text, which does not change the selected value by itself.
    ''' </summary>
    Private Sub cboZoom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboZoom.KeyDown
        If (e.KeyCode = Keys.Enter) Then
            cboZoom_SelectedValueChanged(sender, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Seeds the dialog with the current display flags and a copy of the category filter. An empty
    ''' filter is passed as Nothing. Changes are applied and the graph rebuilt only on OK.
    ''' </summary>
    Private Sub btnOrganize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOrganize.Click
        Dim dlg As OrganizeGraph = New OrganizeGraph(_Analysis)

        dlg.Flags = TSEditor.DisplayFlags

        If (Not TSEditor.FilterCategories Is Nothing) AndAlso (TSEditor.FilterCategories.Count > 0) Then
            dlg.CategoryNames = New ArrayList(TSEditor.FilterCategories)
        Else
            dlg.CategoryNames = Nothing
        End If

        If (dlg.ShowDialog(_FormsMgr.AppWindow) = Windows.Forms.DialogResult.OK) Then
            TSEditor.DisplayFlags = dlg.Flags
            TSEditor.FilterCategories = dlg.CategoryNames

            RefreshGraph()
        End If

    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        OnHelp(583)
    End Sub

    ''' <summary>
    ''' Panel visibility and the editor's legend flag change together, but only after loading.
    ''' Before that, LoadState sets the panel directly.
    ''' </summary>
    Private Sub chkLegend_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkLegend.CheckedChanged
        Try
            If chkLegend.Checked Then
                'show the graphs legend
                If _bLoaded Then
                    pnlLegend.Visible = True
                    TSEditor.ShowLegend = True
                End If

            Else
                'hide the graphs legend
                If _bLoaded Then
                    pnlLegend.Visible = False
                    TSEditor.ShowLegend = False
                End If

            End If

        Catch
        End Try
    End Sub

#Region "graph editor events"

    ''' <summary>
    ''' Builds the right-click menu state. On empty space, only In and Out can be enabled, and only
    ''' when something is featured. On a node, the node becomes the selection and items are enabled
    ''' by component type. The menu is then shown at the mouse position in editor coordinates.
    ''' </summary>
    Private Sub TSEditor_MouseDownOnObject(ByVal sender As Object, ByVal e As CVGraphMouseEventArgs)
        If (e.Buttons = Windows.Forms.MouseButtons.Right) Then
            Dim iLinks As ICVAnalysisComponent = Nothing

            If (e.Node Is Nothing) Then
                mnuZoomTo.Enabled = False 'Cannot change focus, so disable menu item 
                mnuExpand.Enabled = False
                mnuCollapse.Enabled = False
                mnuIn.Enabled = False
                mnuOut.Enabled = False
                mnuPrecedents.Enabled = False
                mnuDependents.Enabled = False
                mnuValues.Enabled = False
                mnuProperties.Enabled = False
                mnuProperties.Visible = _bAllowSetup

                If (Not TSEditor.FeaturedObject Is Nothing) Then
                    If (TSEditor.MaxDistance > 0) Then mnuIn.Enabled = True
                    ' Out stays available unless the view is already fully widened on the analysis
                    ' itself.
                    If ((Not TSEditor.MaxZoom) OrElse (Not TypeOf (TSEditor.FeaturedObject) Is ICVAnalysis)) Then mnuOut.Enabled = True
                End If
            Else
                _Selection = CType(e.Object, ICVAnalysisComponent)
                _SelectedNode = e.Node
                mnuZoomTo.Enabled = True 'Always can change focus to current mode
                mnuExpand.Enabled = False
                mnuCollapse.Enabled = False
                mnuValues.Enabled = False
                mnuIn.Enabled = True
                If (_bAllowSetup) Then
                    mnuProperties.Enabled = True
                    mnuProperties.Visible = True
                Else
                    mnuProperties.Enabled = False
                    mnuProperties.Visible = False
                End If
                mnuPrecedents.Enabled = True
                mnuDependents.Enabled = True


                If ((TSEditor.MaxZoom) AndAlso (TypeOf (TSEditor.FeaturedObject) Is ICVAnalysis)) Then
                    mnuOut.Enabled = False
                Else
                    mnuOut.Enabled = True
                End If

                If (TypeOf (e.Object) Is ICVLayer) Then
                    ' A layer that is expanded, or that has no fold graph, can be collapsed.
                    ' Otherwise it can be expanded.
                    If (e.Node.expanded) OrElse (e.Node.foldGraph Is Nothing) Then
                        mnuCollapse.Enabled = True
                    Else
                        mnuExpand.Enabled = True
                    End If

                    ' In is unavailable for a layer when the editor's ZoomDepth is 0.
                    If (TSEditor.ZoomDepth = 0) Then
                        mnuIn.Enabled = False
                    End If

                ElseIf (TypeOf (e.Object) Is ICVElement) Then
                    iLinks = CType(e.Object, ICVAnalysisComponent)

                    ' Precedents and Dependents are disabled for elements with no links in that
                    ' direction, so those menu handlers never run on an empty set.
                    If (iLinks.Dependents.Count = 0) Then
                        mnuDependents.Enabled = False
                    End If

                    If (iLinks.Precedents.Count = 0) Then
                        mnuPrecedents.Enabled = False
                    End If

                    If (TypeOf (e.Object) Is ICVAssumption) OrElse (TypeOf (e.Object) Is ICVIndicator) Then
                        mnuValues.Enabled = True
                    End If

                ElseIf (TypeOf (e.Object) Is ICVAlert) Then
                    mnuDependents.Enabled = False
                ElseIf (TypeOf (e.Object) Is ICVChart) Then
                    mnuValues.Enabled = True
                    mnuDependents.Enabled = False
                End If
            End If

            Dim edit As CVGraphEditorControl = CType(sender, CVGraphEditorControl)

            GraphMenu.Show(edit, edit.PointToClient(MousePosition))
        End If
    End Sub

    ''' <summary>
    ''' Converts the mouse's pixel position into graph coordinates through the inverse of the
    ''' editor's transform. The magnifier is centred on that point, and its reference is dropped
    ''' once it is found closed.
    ''' </summary>
    Private Sub TSEditor_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If (Not _Magnifier Is Nothing) Then
            If (_Magnifier.Closed) Then
                _Magnifier = Nothing
            Else
                Dim dX As Double = 0.0
                Dim dY As Double = 0.0
                Dim txNow As TSTransform = Nothing

                txNow = TSEditor.transform
                dX = txNow.inverseTransformPosition(e.X, True)
                dY = txNow.inverseTransformPosition(e.Y, False)
                _Magnifier.ZoomCenter(dX, dY)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps the magnifier's source extent in step with the editor's transform. It then mirrors the
    ''' zoom into the combo, using the fit item for negative values, so 72.4 shows as "72%".
    ''' </summary>
    Private Sub TSEditor_ZoomChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If (Not _Magnifier Is Nothing) AndAlso (Not _Magnifier.Closed) Then
            Dim transOld As TSTransform = Nothing

            transOld = TSEditor.transform
            _Magnifier.SourceGraphExtent = New Drawing.SizeF(Convert.ToSingle(transOld.sourceExtentX), Convert.ToSingle(transOld.sourceExtentY))
        End If

        _bIgnoreZoom = True 'prevent reentrant behavior
        If (TSEditor.ZoomPct < 0) Then
            cboZoom.SelectedIndex = (cboZoom.Items.Count - 1)
        Else
            cboZoom.Text = System.Math.Round(TSEditor.ZoomPct).ToString & "%"
        End If
        _bIgnoreZoom = False

    End Sub

    Private Sub TSEditor_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The legend panel is capped at 400. For example, an editor 300 high (below 418) gives a
        ' panel of 284, while a height of 700 restores 400, but only when the panel is not already
        ' at that height.
        If (TSEditor.Height < (400 + 18)) Then
            pnlLegend.Height = (TSEditor.Height - 16)
        ElseIf (pnlLegend.Height <> 400) Then
            pnlLegend.Height = 400
        End If
    End Sub
#End Region

    Private Sub _FindDlg_Closed(ByVal sender As Object, ByVal e As System.EventArgs)
        _FindDlg = Nothing
    End Sub

    'Note: This means we don't get any OnCleanUp validation for this form, only Onactivate.
    'If you prevent closing events here or assume the analysis is in a ready-to-run state in the activate event, the user
    'will be able to break out of this requirement by using any form that can start an
    'analysis in a not ready-to-run state and then closing the intial form, leaving
    'the latter form in a not-ready-to-run state. In other words, I CV user doesnt
    'force validation checks on the ANALYSIS, only specific forms that they happen to 
    'ask CV to open. Tool windows are a secondary list accessed via the toolbar,
    'but initial forms still need to be opened via reports/add-ins/etc...
    Private Sub _AppMan_AnalysisClosing(ByVal sender As Object)
        ' Closing the form runs OnClosing, so state is saved and handlers are detached before the
        ' analysis goes away.
        OnClose()
    End Sub

    Private Sub _FormsMgr_AnalysisClosed(ByVal sender As Object)
        ' Uses the same close path as the analysis-closing notification.
        OnClose()
    End Sub

End Class
End Namespace
