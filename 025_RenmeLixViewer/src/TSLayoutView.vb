' Defines a Windows Forms window that draws an analysis as a graph in the TSEditor control and
' lets the user lay it out, zoom, pan, print and refocus the graph on a right-clicked component. A
' right-click stores the component in _Selection, and the context menu handlers read it to feature
' that component's neighbourhood, precedents or dependents, to expand or collapse a layer, or to
' show values and properties. Window and graph state are stored in a per-form dictionary, either
' through the forms manager's SaveState and LoadState events or through GUIHelper when the form
' loads and closes. The optional magnifier and find windows live in fields and are re-synced after
' each relayout. The _bLoaded and _bIgnoreZoom flags keep the zoom combo and legend handlers from
' acting during loading or programmatic updates.
Option Strict On

Imports TomSawyer

Imports RenmeLix.Kernel
Imports RenmeLix.Kernel.Utilities

Partial Class TSLayoutView
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Both fields are set before InitializeComponent and Initialize because Initialize passes
    ''' _Analysis to the editor and uses its name for the title. formsmgr must not be Nothing, since
    ''' its Analysis property is read first. Assigning the WithEvents fields also connects the
    ''' closing and state handlers.
    ''' </summary>
    Public Sub New(ByVal formsmgr As ICVFormsManager)
        MyBase.New()

        _Analysis = formsmgr.Analysis
        _FormsMgr = formsmgr

        InitializeComponent()

        Initialize()
    End Sub
    ''' <summary>
    ''' Controls whether the Properties item in the right-click menu is shown and enabled. It
    ''' defaults to True.
    ''' </summary>
    Public Property AllowSetup() As Boolean
        Get
            Return _bAllowSetup
        End Get
        Set(ByVal Value As Boolean)
            _bAllowSetup = Value
        End Set
    End Property
    Private WithEvents _Analysis As ICVAnalysis
    Private WithEvents _FormsMgr As ICVFormsManager
    Private _Layers As New ArrayList
    ''' <summary>
    ''' Stays False until OnLoad has finished. While it is False, the zoom combo and legend handlers
    ''' do nothing, so the values set during loading are not pushed back into the editor.
    ''' </summary>
    Private _bLoaded As Boolean = False
    ''' <summary>
    ''' Set while the combo or the editor is being updated from code, so that the combo change
    ''' handler returns instead of re-applying the zoom it has just displayed.
    ''' </summary>
    Private _bIgnoreZoom As Boolean
    Private _bAllowSetup As Boolean = True
    ''' <summary>
    ''' Remembers the relation last chosen (All, Precedents or Dependents). In and Out reuse it when
    ''' they narrow or widen the featured distance.
    ''' </summary>
    Private _SelectionRelation As ecv_LinkType = ecv_LinkType.All
    ''' <summary>
    ''' The component under the last right-click, read by the context menu handlers. LayoutAnalysis,
    ''' Collapse, Expand, and Out at maximum zoom reset it to Nothing.
    ''' </summary>
    Private _Selection As ICVAnalysisComponent
    Private _SelectedNode As TSNode
    Private _Magnifier As TSMagnifier    'Zoom window
    Private WithEvents _FindDlg As TSFindObject  'Find dialog
    Private ReadOnly Property Analysis() As ICVAnalysis
        Get
            Return _Analysis
        End Get
    End Property
    ''' <summary>
    ''' Layout is suspended while the editor, icon, colours, title and logo are set, so the form
    ''' does not lay out again after each change.
    ''' </summary>
    Private Sub Initialize()
        SuspendLayout()
        'can't set up the TSEditor in designer, for some reason
        TSEditor.Analysis = _Analysis
        Me.Icon = ResourceLoader.LoadIcon("AnalysisViewer.ico")
        Me.BackColor = ResourceLoader.GetColor("formbg")
        Me.Text = Analysis.Name & " Diagram"
        Me.pctLogo.Image = CType(ResourceLoader.LoadBitmap("45x45.gif"), System.Drawing.Image)
        ResumeLayout()
    End Sub

    Private Sub OnHelp(ByVal iTopic As Integer)
        CVHtmlHelper.DisplayTopic(iTopic, 0)
    End Sub
    ''' <summary>
    ''' _FormsMgr is cleared before Close, which detaches its WithEvents handlers. _Analysis is
    ''' cleared only after Close, because SaveState runs during closing and needs Analysis to locate
    ''' this window's stored state.
    ''' </summary>
    Private Sub OnClose()
        _FormsMgr = Nothing
        Me.Close()
        _Analysis = Nothing
    End Sub
    ''' <summary>
    ''' Features the whole analysis with distance -1 and all link types, which is the same call Out
    ''' makes when it returns to the full view. It then lays out, zooms to fit and redraws, and it
    ''' clears _Selection because the old focus no longer applies.
    ''' </summary>
    Public Sub LayoutAnalysis()
        _Selection = Nothing
        TSEditor.Analysis = Analysis
        TSEditor.FeatureObject(Analysis, -1, ecv_LinkType.All)
        TSEditor.DoLayout(CType(1, TSLayoutStyle))
        TSEditor.ZoomToCurrentGraph()
        TSEditor.RedrawWindow()
    End Sub
    ''' <summary>
    ''' Does nothing if no magnifier exists, and drops a disposed one. Otherwise it copies the
    ''' editor's size, visible extent and graph manager into the magnifier so it mirrors the graph
    ''' now shown. It must run after every relayout or refresh.
    ''' </summary>
    Private Sub SetupMagnifier()
        If _Magnifier Is Nothing Then
            Return
        End If
        If _Magnifier.IsDisposed Then
            _Magnifier = Nothing
            Return
        End If
        _Magnifier.SourceGraphSize = TSEditor.Size
        Dim ext As TSRect
        ext = TSEditor.VisibleExtent
        _Magnifier.SourceGraphExtent = New SizeF(CType(ext.width, Single), CType(ext.height, Single))
        _Magnifier.TransferGraphManager(TSEditor.graphManager)
    End Sub
    Private Sub RefreshGraph()
        TSEditor.RefreshGraph()
        SetupMagnifier()
        TSEditor.RedrawWindow()
    End Sub
    ''' <summary>
    ''' Keeps this form's state in a sub-dictionary keyed by the form name, so several forms can
    ''' share the manager's dictionary. The sub-dictionary is created on the first save.
    ''' </summary>
    Private Sub _FormsMgr_SaveState(ByVal state As System.Collections.IDictionary) Handles _FormsMgr.SaveState
        If state.Item(Me.Name) Is Nothing Then
            state.Item(Me.Name) = New System.Collections.Specialized.ListDictionary
        End If
        SaveState(CType(state.Item(Me.Name), System.Collections.IDictionary))
    End Sub

    ''' <summary>
    ''' Restores only if an entry exists for this form. Any non-null "GraphOnly" key at the top
    ''' level restores the graph without moving the window.
    ''' </summary>
    Private Sub _FormsMgr_LoadState(ByVal state As System.Collections.IDictionary) Handles _FormsMgr.LoadState
        If Not state.Item(Me.Name) Is Nothing Then
            If state.Item("GraphOnly") Is Nothing Then
                LoadState(CType(state.Item(Me.Name), System.Collections.IDictionary), False)
            Else
                LoadState(CType(state.Item(Me.Name), System.Collections.IDictionary), True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' With no dictionary (the closing path), this loads the stored window state for this form and
    ''' analysis, fills it, and writes it back. With a dictionary from the forms manager, it only
    ''' fills that dictionary and the manager persists it.
    ''' </summary>
    Private Sub SaveState(Optional ByVal state As System.Collections.IDictionary = Nothing)
        Dim bClose As Boolean = False
        If state Is Nothing Then
            bClose = True
            state = GUIHelper.LoadWindowState(Me.Name, Analysis)
        End If

        GUIHelper.SaveWindowPos(Me, state)
        ' Errors from the editor are swallowed, so the window position is still saved when the
        ' editor cannot save. Skipping a disposed editor avoids calling into it after closing has
        ' started.
        Try
            If Not TSEditor.IsDisposed Then
                TSEditor.SaveState(state)
            End If
        Catch ex As Exception
        End Try
        If bClose Then
            GUIHelper.SaveWindowState(Me.Name, Analysis, state)
        End If
    End Sub

    ''' <summary>
    ''' With no dictionary, the stored state is read through GUIHelper. bGraphOnly skips restoring
    ''' the window position.
    ''' </summary>
    Private Sub LoadState(Optional ByVal state As System.Collections.IDictionary = Nothing, Optional ByVal bGraphOnly As Boolean = False)
        If state Is Nothing Then
            state = GUIHelper.LoadWindowState(Me.Name, Analysis)
        End If

        If Not bGraphOnly Then
            GUIHelper.LoadWindowPos(Me, state)
        End If

        Try

            TSEditor.LoadState(state)
            ' No "Nodes" entry means no saved graph, so a fresh layout of the whole analysis is
            ' built instead.
            If state.Item("Nodes") Is Nothing Then
                LayoutAnalysis()
            End If
            ' A zoom of -1 selects the last combo item, which stands for the fit view. Any other
            ' value is shown rounded, so 149.6 becomes "150%".
            If TSEditor.ZoomPct = -1 Then
                cboZoom.SelectedIndex = cboZoom.Items.Count - 1
            Else
                cboZoom.Text = Math.Round(TSEditor.ZoomPct).ToString & "%"
            End If
        Catch ex As Exception


        End Try
        ' After loading, setting chkLegend raises its handler, which updates both the panel and
        ' the editor. Before loading, that handler does nothing, so the panel visibility is set
        ' here directly.
        If Not state.Item("Legend") Is Nothing Then
            If CBool(state.Item("Legend")) = True Then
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
    ''' The last combo item is selected while _bLoaded is still False, so the combo handler ignores
    ''' it. LoadState can then override the zoom and legend, and _bLoaded is set last to enable the
    ''' handlers.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        TSEditor.DisplayFlags = ecv_GraphDisplayFlags.AllComponents

        cboZoom.SelectedIndex = cboZoom.Items.Count - 1

        LoadState()
        ' While _bLoaded is False, this only updates the checkbox and leaves the panel and editor
        ' untouched.
        chkLegend.Checked = TSEditor.ShowLegend
        _bLoaded = True
    End Sub
    ''' <summary>
    ''' The magnifier is closed first, and state is saved while the editor is still alive. The
    ''' editor is then disposed and removed, so nothing uses it after the form is gone.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)

        If Not _Magnifier Is Nothing Then
            If Not _Magnifier.Closed Then
                _Magnifier.Close()
            End If
        End If

        SaveState()
        TSEditor.Dispose()
        Me.Controls.Remove(TSEditor)

        MyBase.OnClosing(e)
    End Sub
    Private Sub btnLayout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLayout.Click
        Try
            LayoutAnalysis()
        Catch exp As Exception
            CVMessageBox.Show(Me, "Error displaying analysis diagram: " & exp.Message, "Error", _
                     MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, exp.StackTrace, 400, True)
        End Try
    End Sub
    ''' <summary>
    ''' Each tool button acts only when it becomes checked. The uncheck event raised for the button
    ''' losing its check is ignored.
    ''' </summary>
    Private Sub btnMarqueeZoom_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMarqueeZoom.CheckedChanged
        If btnMarqueeZoom.Checked Then
            TSEditor.SetCurrentTool(ecv_GraphTool.MarqueeZoom, Nothing)
        End If
    End Sub
    Private Sub btnZoom_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZoom.CheckedChanged
        If btnZoom.Checked Then
            TSEditor.SetCurrentTool(ecv_GraphTool.InteractiveZoom, Nothing)
        End If
    End Sub
    Private Sub btnHand_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHand.CheckedChanged
        If btnHand.Checked Then
            TSEditor.SetCurrentTool(ecv_GraphTool.Hand, Nothing)
        End If
    End Sub
    Private Sub btnSelect_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.CheckedChanged
        If btnSelect.Checked Then
            TSEditor.SetCurrentTool(ecv_GraphTool.Select, Nothing)
        End If
    End Sub
    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        ' The form is disabled while printing to block input. Finally re-enables it even if
        ' printing throws.
        Me.Enabled = False
        Try
            TSEditor.Print()
        Finally
            Me.Enabled = True
        End Try
    End Sub
    Private Sub mnuCollapse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCollapse.Click
        ' Updates are suspended around the collapse so the graph is not redrawn mid-change. The
        ' selection is then cleared, so the next menu action needs a new right-click.
        TSEditor.SuspendUpdate = True
        ' The cast relies on the menu enabling Collapse and Expand only when the clicked object is
        ' an ICVLayer.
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
    Private Sub mnuProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuProperties.Click
        AnalysisViewer.Instance.ViewInfo(_Selection)
    End Sub
    ''' <summary>
    ''' Features the selection and its direct neighbours (distance 1) over all link types, and
    ''' resets the remembered relation to All.
    ''' </summary>
    Private Sub mnuZoomTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoomTo.Click
        Try
            _SelectionRelation = ecv_LinkType.All

            TSEditor.FeatureObject(_Selection, 1, ecv_LinkType.All)
            TSEditor.DoLayout(CType(1, TSLayoutStyle))
            TSEditor.ZoomToCurrentGraph()
            SetupMagnifier()
        Catch exp As Exception
            CVMessageBox.Show(Me, "Error displaying analysis diagram: " & exp.Message, "Error", _
                     MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, exp.StackTrace, 400, True)
        End Try
    End Sub
    ''' <summary>
    ''' Narrows the view by one step while keeping the last relation. For example, a MaxDistance of
    ''' 3 refeatures the selection at 2. Errors are ignored here.
    ''' </summary>
    Private Sub mnuIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuIn.Click
        Try

            TSEditor.FeatureObject(_Selection, TSEditor.MaxDistance - 1, _SelectionRelation)
            TSEditor.DoLayout(CType(1, TSLayoutStyle))
            TSEditor.ZoomToCurrentGraph()
            SetupMagnifier()
        Catch exp As Exception

        End Try
    End Sub
    ''' <summary>
    ''' At maximum zoom-out, this returns to the whole analysis and drops the selection. Otherwise
    ''' it widens by one step, so a MaxDistance of 2 becomes 3.
    ''' </summary>
    Private Sub mnuOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOut.Click
        Try

            If TSEditor.MaxZoom Then
                _Selection = Nothing
                TSEditor.FeatureObject(Analysis, -1, ecv_LinkType.All)
            Else
                TSEditor.FeatureObject(_Selection, TSEditor.MaxDistance + 1, _SelectionRelation)
            End If
            TSEditor.DoLayout(CType(1, TSLayoutStyle))
            TSEditor.ZoomToCurrentGraph()
            SetupMagnifier()
        Catch exp As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Features the selection's precedents with distance -1 and remembers Precedents for later In
    ''' and Out clicks.
    ''' </summary>
    Private Sub mnuPrecedents_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPrecedents.Click
        Try
            _SelectionRelation = ecv_LinkType.Precedents

            TSEditor.FeatureObject(_Selection, -1, ecv_LinkType.Precedents)
            TSEditor.DoLayout(CType(1, TSLayoutStyle))
            TSEditor.ZoomToCurrentGraph()
            SetupMagnifier()
        Catch exp As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same as Precedents, but follows and remembers the Dependents relation.
    ''' </summary>
    Private Sub mnuDependents_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDependents.Click
        Try
            _SelectionRelation = ecv_LinkType.Dependents

            TSEditor.FeatureObject(_Selection, -1, ecv_LinkType.Dependents)
            TSEditor.DoLayout(CType(1, TSLayoutStyle))
            TSEditor.ZoomToCurrentGraph()
            SetupMagnifier()

        Catch exp As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Assumptions and indicators open a ShowValues form. Charts open a chart window in
    ''' all-by-scenario mode. Other component types leave form as Nothing and nothing is shown. The
    ''' form is modal to the application window and disposed after it closes.
    ''' </summary>
    Private Sub mnuValues_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuValues.Click
        Dim form As Form
        If Not _Selection Is Nothing Then
            Select Case _Selection.ComponentType
                Case ecv_ComponentType.Assumption, ecv_ComponentType.Indicator
                    form = New ShowValues(_Selection)

                Case ecv_ComponentType.Chart
                    Dim ChartControl As CVChartControl
                    ChartControl = New CVChartControl(CType(_Selection, ICVChart), _FormsMgr)
                    form = New CVChartWindow(_FormsMgr)
                    ChartControl.ChartMode = ecv_ChartMode.AllByScenario
                    CType(form, CVChartWindow).ChartControl = ChartControl

            End Select
            If Not form Is Nothing Then
                form.StartPosition = FormStartPosition.CenterScreen
                form.ShowDialog(_FormsMgr.AppWindow)
                form.Dispose()
            End If
        End If
    End Sub
    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        RefreshGraph()
    End Sub
    ''' <summary>
    ''' Only one find window exists at a time. Its Closed handler clears the field, so the next
    ''' click creates a new one.
    ''' </summary>
    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
        If _FindDlg Is Nothing Then
            _FindDlg = New TSFindObject(Analysis)
            _FindDlg.GraphEditor = TSEditor
            _FindDlg.OwnerWindow = Me
            _FindDlg.Show(Me)
        End If
    End Sub
    ''' <summary>
    ''' A new magnifier is created only if none exists or the last one was closed. It is synced
    ''' after Show.
    ''' </summary>
    Private Sub btnMagnifier_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMagnifier.Click
        If _Magnifier Is Nothing OrElse _Magnifier.Closed Then
            Try
                _Magnifier = New TSMagnifier(_FormsMgr)
                _Magnifier.Show(Me)
                SetupMagnifier()
            Catch exp As Exception
                CVMessageBox.Show(Me, exp.Message, "Error", _
                MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, exp.StackTrace, 300, False)
            End Try

        End If
    End Sub
    ''' <summary>
    ''' The last item means fit and becomes -1. Otherwise the text is parsed, and a trailing "%" is
    ''' stripped only if the text is not already numeric, so "125%" becomes 125. Invalid text such
    ''' as "abc" shows a message and leaves the zoom unchanged.
    ''' </summary>
    Private Sub cboZoom_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboZoom.SelectedValueChanged
        If _bLoaded = False Then
            Return
        End If
        If _bIgnoreZoom Then
            Return
        End If

        Dim fZoom As Double
        If cboZoom.SelectedIndex = cboZoom.Items.Count - 1 Then
            fZoom = -1
        Else
            Dim s As String
            s = cboZoom.Text
            If Not IsNumeric(s) Then
                If s.EndsWith("%") Then
                    s = s.Substring(0, s.Length - 1)
                End If
            End If
            If Not IsNumeric(s) Then
                CVMessageBox.Show(Me, "'" & s & "' is not a valid measurement", "Zoom Error", _
                        MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, Nothing, 400, False)
                Return
            Else
                fZoom = Double.Parse(s)
            End If
        End If

        ' The flag stays set while the zoom is applied, so if the editor's ZoomChanged rewrites
        ' the combo, this handler does not run again.
        _bIgnoreZoom = True
        TSEditor.ZoomPct = fZoom
        _bIgnoreZoom = False

    End Sub
    ''' <summary>
    ''' Enter applies a typed value through the same path as choosing a list item.
    ''' </summary>
    Private Sub cboZoom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboZoom.KeyDown
        If e.KeyCode = Keys.Enter Then
            cboZoom_SelectedValueChanged(sender, EventArgs.Empty)
        End If
    End Sub
    ''' <summary>
    ''' The dialog starts with the editor's current flags and category. They are applied, and the
    ''' graph refreshed, only when the user confirms with OK.
    ''' </summary>
    Private Sub btnOrganize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOrganize.Click
        Dim DisplayOptions As New OrganizeGraph(Analysis)
        DisplayOptions.Flags = TSEditor.DisplayFlags
        DisplayOptions.CategoryName = TSEditor.FilterCategory
        If DisplayOptions.ShowDialog(_FormsMgr.AppWindow) = DialogResult.OK Then
            TSEditor.DisplayFlags = DisplayOptions.Flags
            TSEditor.FilterCategory = DisplayOptions.CategoryName
            RefreshGraph()
        End If
        DisplayOptions.Dispose()
    End Sub
    ''' <summary>
    ''' This acts only after loading, because LoadState sets the panel itself before then. Any error
    ''' from the editor is ignored.
    ''' </summary>
    Private Sub chkLegend_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLegend.CheckedChanged
        Try
            If chkLegend.Checked Then
                If _bLoaded Then
                    pnlLegend.Visible = True
                    TSEditor.ShowLegend = True
                End If
            Else
                If _bLoaded Then
                    pnlLegend.Visible = False
                    TSEditor.ShowLegend = False
                End If
            End If
        Catch exp As Exception

        End Try
    End Sub
    ''' <summary>
    ''' On empty space, every component item is disabled. In stays available while something is
    ''' featured with a MaxDistance above 0, and Out stays available unless the whole analysis is
    ''' shown at maximum zoom. On a node, the object is stored and items are enabled by type: layers
    ''' get Collapse or Expand, elements lose Precedents or Dependents when those lists are empty,
    ''' and charts and alerts never offer Dependents.
    ''' </summary>
    Private Sub TSEditor_MouseDownOnObject(ByVal sender As Object, ByVal e As CVGraphMouseEventArgs) Handles TSEditor.MouseDownOnObject
        If e.Buttons = MouseButtons.Right Then
            If e.Node Is Nothing Then

                mnuZoomTo.Enabled = False
                mnuExpand.Enabled = False
                mnuCollapse.Enabled = False
                mnuIn.Enabled = False
                mnuOut.Enabled = False
                mnuPrecedents.Enabled = False
                mnuDependents.Enabled = False
                mnuValues.Enabled = False
                mnuProperties.Enabled = False
                mnuProperties.Visible = _bAllowSetup

                If Not TSEditor.FeaturedObject Is Nothing Then
                    If TSEditor.MaxDistance > 0 Then
                        mnuIn.Enabled = True
                    End If
                    If Not TSEditor.MaxZoom OrElse Not TypeOf TSEditor.FeaturedObject Is ICVAnalysis Then
                        mnuOut.Enabled = True
                    End If
                End If

            Else
                _Selection = CType(e.Object, ICVAnalysisComponent)
                _SelectedNode = e.Node
                mnuZoomTo.Enabled = True
                mnuExpand.Enabled = False
                mnuCollapse.Enabled = False
                mnuValues.Enabled = False
                mnuIn.Enabled = True
                mnuProperties.Enabled = _bAllowSetup
                mnuProperties.Visible = _bAllowSetup
                mnuPrecedents.Enabled = True
                mnuDependents.Enabled = True
                If TSEditor.MaxZoom AndAlso TypeOf TSEditor.FeaturedObject Is ICVAnalysis Then
                    mnuOut.Enabled = False
                Else
                    mnuOut.Enabled = True
                End If

                If TypeOf e.Object Is ICVLayer Then
                    ' A layer counts as collapsible when it is expanded or has no fold graph.
                    ' Otherwise it offers Expand.
                    If e.Node.expanded OrElse e.Node.foldGraph Is Nothing Then
                        mnuCollapse.Enabled = True
                    Else
                        mnuExpand.Enabled = True
                    End If
                    If TSEditor.ZoomDepth = 0 Then
                        mnuIn.Enabled = False
                    End If
                ElseIf TypeOf e.Object Is ICVElement Then

                    Dim comp As ICVAnalysisComponent
                    comp = CType(e.Object, ICVAnalysisComponent)
                    If comp.Dependents.Count = 0 Then
                        mnuDependents.Enabled = False
                    End If
                    If comp.Precedents.Count = 0 Then
                        mnuPrecedents.Enabled = False
                    End If
                    If TypeOf e.Object Is ICVAssumption OrElse TypeOf e.Object Is ICVIndicator Then
                        mnuValues.Enabled = True
                    End If
                ElseIf TypeOf e.Object Is ICVAlert Then
                    mnuDependents.Enabled = False
                ElseIf TypeOf e.Object Is ICVChart Then
                    mnuValues.Enabled = True
                    mnuDependents.Enabled = False
                End If
            End If

            Dim ctrl As CVGraphEditorControl
            ctrl = CType(sender, CVGraphEditorControl)
            ' The screen cursor position is converted to editor coordinates so the menu opens at
            ' the click.
            GraphMenu.Show(ctrl, ctrl.PointToClient(Control.MousePosition))
        End If
    End Sub
    ''' <summary>
    ''' Drops a closed magnifier. Otherwise it converts the mouse pixel position to graph
    ''' coordinates through the inverse transform (True for x, False for y) and centres the
    ''' magnifier there.
    ''' </summary>
    Private Sub TSEditor_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TSEditor.MouseMove
        If Not _Magnifier Is Nothing Then
            If _Magnifier.Closed Then
                _Magnifier = Nothing
            Else
                Dim transform As TSTransform
                Dim x As Double
                Dim y As Double
                transform = TSEditor.transform
                x = transform.inverseTransformPosition(CType(e.X, Double), True)
                y = transform.inverseTransformPosition(CType(e.Y, Double), False)
                _Magnifier.ZoomCenter(x, y)
            End If
        End If
    End Sub
    Private Sub TSEditor_ZoomChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSEditor.ZoomChanged
        'Fires when the tool causes an interactive zoom on the graph
        If Not _Magnifier Is Nothing AndAlso Not _Magnifier.Closed Then
            Dim transform As TSTransform
            transform = TSEditor.transform
            _Magnifier.SourceGraphExtent = New SizeF(CType(transform.sourceExtentX, Single), CType(transform.sourceExtentY, Single))
        End If

        ' The combo is updated while the flag is set, so its change handler does not send the
        ' displayed value back to the editor. Any negative zoom is shown as the fit item.
        _bIgnoreZoom = True
        If TSEditor.ZoomPct < 0 Then
            cboZoom.SelectedIndex = cboZoom.Items.Count - 1
        Else
            cboZoom.Text = Math.Round(TSEditor.ZoomPct).ToString & "%"
        End If
        _bIgnoreZoom = False

    End Sub
    ''' <summary>
    ''' Keeps the legend panel 16 pixels shorter than the editor, up to a height of 400. An editor
    ''' height of 300 gives 284, and 500 gives 400.
    ''' </summary>
    Private Sub TSEditor_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSEditor.SizeChanged
        If TSEditor.Height < 416 Then
            pnlLegend.Height = TSEditor.Height - 16
        ElseIf pnlLegend.Height <> 400 Then
            pnlLegend.Height = 400
        End If
    End Sub
    ''' <summary>
    ''' Clearing the field lets the Find button open a new dialog.
    ''' </summary>
    Private Sub _FindDlg_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles _FindDlg.Closed
        _FindDlg = Nothing
    End Sub
    ''' <summary>
    ''' Closing the analysis and the forms manager's AnalysisClosed event both end in OnClose, which
    ''' closes this window.
    ''' </summary>
    Private Sub _AppMan_AnalysisClosing(ByVal sender As Object) Handles _Analysis.AnalysisClosing
        OnClose()
    End Sub
    Private Sub _FormsMgr_AnalysisClosed() Handles _FormsMgr.AnalysisClosed
        OnClose()
    End Sub
End Class
