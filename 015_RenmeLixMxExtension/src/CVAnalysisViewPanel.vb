' A docked panel of picture-and-link pairs that run named commands of the extension against the
' active analysis's document, plus a combo box that mirrors and switches the analysis's active
' scenario map. The constructor subscribes to extension and editor events, builds the controls,
' then brings them into line with any analysis that is already open. Each loaded analysis gets its
' own event subscriptions, which are swapped out whenever a different analysis arrives or it
' closes. The field _bIgnoreMapChange is shared by the event handlers: they raise it while writing
' the combo box so that the write is not sent back as a map activation. A one-second timer,
' running only while an analysis is held, refreshes dynamic layer icons and ticks the analysis.
Option Explicit On 

Imports RenmeLix.Analysis

Public Class CVAnalysisViewPanel
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' ext must not be Nothing, since its events are subscribed and its EditorEvents read before
    ''' anything else; InitializeComponent has to run before Initialize because Initialize writes to
    ''' the designer controls and may call the event handlers directly.
    ''' </summary>
    Public Sub New(ByVal ext As Analysis.ICVApplication)

        _Extension = ext
        AddHandler _Extension.AnalysisLoaded, AddressOf _AppMan_AnalysisLoaded 'add ability to handle ext.AnalysisLoaded gracefully

        _Editor = _Extension.EditorEvents           ' pick up editor events (eg edit started and stopped)
        AddHandler _Editor.EditingStarted, AddressOf _Editor_EditingStarted
        AddHandler _Editor.EditingStopped, AddressOf _Editor_EditingStopped

        InitializeComponent()
        Initialize()

        _bInitializing = False
    End Sub
    ''' <summary>
    ''' Builds the timer first, since the replayed AnalysisLoaded below enables it. Then it applies
    ''' resource images and strings, adopts the forms manager and synchronises the panel with the
    ''' current analysis and editing state.
    ''' </summary>
    Private Sub Initialize()
        _Timer = New System.Windows.Forms.Timer()
        _Timer.Enabled = False                  'disabled till we work out the scenario selector issue
        _Timer.Interval = 1000                  'check Active Layers window every second
        AddHandler _Timer.Tick, AddressOf _Timer_Tick

        Me.BackColor = Utility.CVResourceLoader.GetColor("formbg")
        Me.pctAssumptions.Image = Utility.CVResourceLoader.LoadBitmap("Assumptions-32.gif")
        Me.pctIndicators.Image = Utility.CVResourceLoader.LoadBitmap("Indicators-32.gif")
        Me.pctCharts.Image = Utility.CVResourceLoader.LoadBitmap("Charts-32.gif")
        Me.pctCompare.Image = Utility.CVResourceLoader.LoadBitmap("Scenarios-32.gif")
        Me.pctAlerts.Image = Utility.CVResourceLoader.LoadBitmap("Alerts-32.gif")
        Me.pctViews.Image = Utility.CVResourceLoader.LoadBitmap("SavedViews-32.gif")
        Me.pctReports.Image = Utility.CVResourceLoader.LoadBitmap("Reports-32.gif")
        Me.pct3D.Image = Utility.CVResourceLoader.LoadBitmap("3D-32.gif")

        Me.pctFeatures.Image = Utility.CVResourceLoader.LoadBitmap("StartEditingMap-32.gif")
        Me.pctAttributes.Image = Utility.CVResourceLoader.LoadBitmap("DynamicAttributes-32.gif")
        Me.pctDisplayMode.Image = Utility.CVResourceLoader.LoadBitmap("DisplayMode-32.gif")

        Me.lnkAssumptions.Text = Utility.CVResourceLoader.LoadString("str_modifyassumptions")
        Me.lnkIndicators.Text = Utility.CVResourceLoader.LoadString("str_viewindicators")
        Me.lnkCharts.Text = Utility.CVResourceLoader.LoadString("str_viewcharts")
        Me.lnkCompare.Text = Utility.CVResourceLoader.LoadString("str_comparescenarios")
        Me.lnkAlerts.Text = Utility.CVResourceLoader.LoadString("str_viewalerts")
        Me.lnkReports.Text = Utility.CVResourceLoader.LoadString("str_viewreports")
        Me.lnkViews.Text = Utility.CVResourceLoader.LoadString("str_savedviews")
        Me.lnk3D.Text = Utility.CVResourceLoader.LoadString("str_3d")

        Me.lnkFeatures.Text = Utility.CVResourceLoader.LoadString("str_startedit")
        Me.lnkAttributes.Text = Utility.CVResourceLoader.LoadString("str_modifyattributes")
        Me.lnkDisplayMode.Text = Utility.CVResourceLoader.LoadString("str_display_mode")

        ' The enabled link colour is read once and copied to every other link; later handlers
        ' restore an enabled link by copying lnkAssumptions.LinkColor, so that link's colour is
        ' the reference for all of them.
        Me.lnkAssumptions.LinkColor = Utility.CVResourceLoader.GetColor("link")
        Me.lnkIndicators.LinkColor = Me.lnkAssumptions.LinkColor
        Me.lnkCharts.LinkColor = Me.lnkAssumptions.LinkColor
        Me.lnkCompare.LinkColor = Me.lnkAssumptions.LinkColor
        Me.lnkAlerts.LinkColor = Me.lnkAssumptions.LinkColor
        Me.lnkReports.LinkColor = Me.lnkAssumptions.LinkColor
        Me.lnkViews.LinkColor = Me.lnkAssumptions.LinkColor
        Me.lnk3D.LinkColor = Me.lnkAssumptions.LinkColor
        Me.lnkFeatures.LinkColor = Me.lnkAssumptions.LinkColor
        Me.lnkAttributes.LinkColor = Me.lnkAssumptions.LinkColor
        Me.lnkDisplayMode.LinkColor = Me.lnkAssumptions.LinkColor


        ' Shared singleton state; here only its IsAnalysis flag is read, to decide whether an open
        ' analysis should be adopted.
        _State = Utility.CVState.Instance()

        ' Removing before replacing keeps a repeated call from subscribing twice; on the first
        ' call _FormsMgr is still Nothing, so the remove returns at once.
        RemoveFormsMgrHandlers()
        _FormsMgr = _Extension.FormsManager
        AddFormsMgrHandlers()

        ' An analysis that was already open when the panel was built is adopted by calling the
        ' load handler directly, so the panel does not wait for a later AnalysisLoaded event.
        If _State.IsAnalysis AndAlso Not _Extension.ActiveAnalysis Is Nothing Then
            Me._AppMan_AnalysisLoaded(Me, New Analysis.AnalysisEventArgs(Me._Extension.ActiveAnalysis))
        End If

        ' This runs after the possible load replay, so the features picture it picks already
        ' follows the enabled state set by CheckDynamicLayers; the handler ignores its arguments,
        ' so the synthetic ones are enough.
        Me._Editor_EditingStopped(Me._Editor, New Analysis.EditingStoppedEventArgs(False)) 'make sure buttons/menus are correct for current editing state

    End Sub

    Private _bActivated As Boolean

    ''' <summary>
    ''' Held only through the Document property; no other member of the class reads it.
    ''' </summary>
    Private _MXDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
    Private _State As Utility.CVState
    Private _Analysis As Analysis.ICVAnalysis
    Private _Extension As Analysis.ICVApplication
    Private _FormsMgr As Analysis.ICVFormsManager
    Private _Editor As Analysis.ICVEditorEvents
    ''' <summary>
    ''' Raised around code that writes cboActiveScenario so cboActiveScenario_SelectedIndexChanged
    ''' skips ActivateMap; without it, mirroring a map change would activate that map again.
    ''' </summary>
    Private _bIgnoreMapChange As Boolean
    Private _Timer As System.Windows.Forms.Timer
    Private _bInitializing As Boolean = True


    ''' <summary>
    ''' One tooltip component serves the features and attributes pictures and links; setting an
    ''' empty string clears a tip.
    ''' </summary>
    Private Tips As Windows.Forms.ToolTip = New Windows.Forms.ToolTip

#Region "Framework Maintenance"
    ''' <summary>
    ''' Subscribes to whatever _Analysis holds, so callers assign the field first; it is paired with
    ''' RemoveAnalysisHandlers, which must run while the field still holds the old analysis, or the
    ''' old analysis keeps calling this panel.
    ''' </summary>
    Private Sub AddAnalysisHandlers()
        If Analysis Is Nothing Then Exit Sub
        AddHandler _Analysis.AnalysisClosing, AddressOf _AppMan_AnalysisClosing
        AddHandler _Analysis.AnalysisClosed, AddressOf _AppMan_AnalysisClosed

        AddHandler _Analysis.ComponentAdded, AddressOf _Analysis_ComponentAdded
        AddHandler _Analysis.ComponentChanged, AddressOf _Analysis_ComponentChanged
        AddHandler _Analysis.ComponentRemoved, AddressOf _Analysis_ComponentRemoved
        AddHandler _Analysis.ComponentRenamed, AddressOf _Analysis_ComponentRenamed

        AddHandler _Analysis.ActiveMapChanged, AddressOf _AnalysisEvents_ActiveMapChanged

    End Sub

    ''' <summary>
    ''' The forms manager's only event used here is ExtensionClosing, which triggers the full
    ''' teardown.
    ''' </summary>
    Private Sub AddFormsMgrHandlers()
        If _FormsMgr Is Nothing Then Exit Sub

        AddHandler _FormsMgr.ExtensionClosing, AddressOf _FormsMgr_ExtensionClosing

    End Sub

    Private Sub RemoveAnalysisHandlers()
        If Analysis Is Nothing Then Exit Sub
        RemoveHandler _Analysis.AnalysisClosing, AddressOf _AppMan_AnalysisClosing
        RemoveHandler _Analysis.AnalysisClosed, AddressOf _AppMan_AnalysisClosed

        RemoveHandler _Analysis.ComponentAdded, AddressOf _Analysis_ComponentAdded
        RemoveHandler _Analysis.ComponentChanged, AddressOf _Analysis_ComponentChanged
        RemoveHandler _Analysis.ComponentRemoved, AddressOf _Analysis_ComponentRemoved
        RemoveHandler _Analysis.ComponentRenamed, AddressOf _Analysis_ComponentRenamed

        RemoveHandler _Analysis.ActiveMapChanged, AddressOf _AnalysisEvents_ActiveMapChanged
    End Sub
    Private Sub RemoveFormsMgrHandlers()
        If _FormsMgr Is Nothing Then Exit Sub

        RemoveHandler _FormsMgr.ExtensionClosing, AddressOf _FormsMgr_ExtensionClosing
    End Sub

    ''' <summary>
    ''' The Show methods take a parameter with the same name, which shadows this property inside
    ''' them.
    ''' </summary>
    Private ReadOnly Property Analysis() As Analysis.ICVAnalysis
        Get
            Return _Analysis
        End Get
    End Property
#End Region
#Region "Get/Set"

    ''' <summary>
    ''' Assigning the same instance again returns early without touching the field.
    ''' </summary>
    Public Property Document() As ESRI.ArcGIS.ArcMapUI.IMxDocument
        Get
            Return _MXDoc
        End Get
        Set(ByVal Value As ESRI.ArcGIS.ArcMapUI.IMxDocument)
            If _MXDoc Is Value Then Exit Property
            _MXDoc = Value

        End Set
    End Property

#End Region
#Region "CVTOC Management"
    ''' <summary>
    ''' Scans Analysis.Layers and stops at the first dynamic layer, so it needs a loaded analysis.
    ''' Controls change only when the enabled state flips: for example, with the link enabled and
    ''' every layer static, the link is disabled, greyed, given the -D bitmap and a tooltip; a
    ''' second call with the same result does nothing. The text is always reset to the start-edit
    ''' string, whatever the editing state.
    ''' </summary>
    Private Sub CheckDynamicLayers()
        Dim bHasDynamicLayer As Boolean = False
        Dim layer As Analysis.ICVLayer

        For Each layer In Analysis.Layers
            If layer.IsDynamic = True Then
                bHasDynamicLayer = True
                Exit For
            End If
        Next

        If Me.lnkFeatures.Enabled <> bHasDynamicLayer Then
            Me.lnkFeatures.Enabled = bHasDynamicLayer
            If bHasDynamicLayer Then
                Tips.SetToolTip(pctFeatures, "")
                Tips.SetToolTip(lnkFeatures, "")
                Me.pctFeatures.Image = Utility.CVResourceLoader.LoadBitmap("StartEditingMap-32.gif")
                Me.pctFeatures.Cursor = Windows.Forms.Cursors.Hand
                Me.lnkFeatures.Text = Utility.CVResourceLoader.LoadString("str_startedit")
                Me.lnkFeatures.LinkColor = Me.lnkAssumptions.LinkColor
            Else
                Tips.SetToolTip(pctFeatures, Utility.CVResourceLoader.LoadString("tip_nodynamiclayers"))
                Tips.SetToolTip(lnkFeatures, Utility.CVResourceLoader.LoadString("tip_nodynamiclayers"))
                Me.pctFeatures.Image = Utility.CVResourceLoader.LoadBitmap("StartEditingMap-32-D.gif")
                Me.pctFeatures.Cursor = Windows.Forms.Cursors.Default
                Me.lnkFeatures.Text = Utility.CVResourceLoader.LoadString("str_startedit")
                Me.lnkFeatures.LinkColor = Drawing.Color.DarkGray
            End If

        End If

    End Sub
#End Region
#Region "Commands"

#Region "Model Commands"
    ''' <summary>
    ''' Each Show method resolves the analysis's underlying document and executes the extension
    ''' command whose name it passes, so the passed analysis and its Document must not be Nothing.
    ''' </summary>
    Private Sub ShowAssumptions(ByVal Analysis As Analysis.ICVAnalysis)
        RenmeLix.Analysis.ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.ListAssumptionsCmd")
    End Sub

    Private Sub ShowIndicators(ByVal Analysis As Analysis.ICVAnalysis)
        RenmeLix.Analysis.ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.ListIndicatorsCmd")
    End Sub

    Private Sub ShowCharts(ByVal Analysis As Analysis.ICVAnalysis)
        RenmeLix.Analysis.ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.ListChartsCmd")
    End Sub

    Private Sub ShowCompare(ByVal Analysis As Analysis.ICVAnalysis)
        RenmeLix.Analysis.ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.CompareScenariosCmd")
    End Sub

    Private Sub ShowAlerts(ByVal Analysis As Analysis.ICVAnalysis)
        RenmeLix.Analysis.ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.ListAlertsCmd")
    End Sub

    Private Sub ShowReports(ByVal Analysis As Analysis.ICVAnalysis)
        RenmeLix.Analysis.ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.OpenReportCmd")
    End Sub

    Private Sub ShowDiagram(ByVal Analysis As Analysis.ICVAnalysis)
        RenmeLix.Analysis.ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.OpenDiagramCmd")
    End Sub



    Private Sub ShowDisplayMode(ByVal Analysis As Analysis.ICVAnalysis)
        RenmeLix.Analysis.ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.DisplayModeCmd")
    End Sub

    Private Sub ShowSavedViews(ByVal Analysis As Analysis.ICVAnalysis)
        RenmeLix.Analysis.ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.SavedViewsCmd")
    End Sub


#End Region
#Region "Edit Commands"
    Private Sub ShowDynamicUpdates(ByVal Analysis As Analysis.ICVAnalysis)
        RenmeLix.Analysis.ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.DynamicUpdatesCmd")
    End Sub

    ''' <summary>
    ''' The same command runs whether the link reads start or stop; only the editor events switch
    ''' that label and picture.
    ''' </summary>
    Private Sub StartEditing(ByVal Analysis As Analysis.ICVAnalysis)
        RenmeLix.Analysis.ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.EditingCmd")
    End Sub

    Private Sub EditAttributes(ByVal Analysis As Analysis.ICVAnalysis)
        RenmeLix.Analysis.ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.AttributeCmd")
    End Sub

#End Region
#Region "3D commands"
    Private Sub Show3D(ByVal analysis As Analysis.ICVAnalysis)
        RenmeLix.Analysis.ArcHelper.ExecuteCommandItem(analysis.Document.Document, "RenmeLix.MxExtension.3DCmd")
    End Sub

#End Region
#Region "Hydrology Commands"


    Private Sub UpdateAnalysis(ByVal Analysis As Analysis.ICVAnalysis)

        RenmeLix.Analysis.ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.UpdateAnalysisCmd")
    End Sub

#End Region


#End Region
#Region "CVWindow Sync"
    ''' <summary>
    ''' Rebuilds the list from the data frames in their returned order, keeping only names that are
    ''' also scenarios: frames A, B, C with scenarios A and C give the items A, C. The active map
    ''' name is then written as the combo text.
    ''' </summary>
    Private Sub PopulateScenarios()
        Dim sDataFrames As String
        Dim sScenarios As ArrayList

        Me.cboActiveScenario.Items.Clear()
        sScenarios = RenmeLix.Analysis.ArcHelper.GetDataFrames(Analysis)
        For Each sDataFrames In sScenarios
            If Analysis.Scenarios.Contains(sDataFrames) Then Me.cboActiveScenario.Items.Add(sDataFrames)
        Next
        Me.cboActiveScenario.Text = Analysis.ActiveMapName
    End Sub


#End Region
#Region "Handle VB user control events"


    ''' <summary>
    ''' Each picture and its link call the same Show method, so both routes behave alike.
    ''' </summary>
    Private Sub pctAssumptions_Click(ByVal sender As Object, ByVal e As EventArgs)
        ShowAssumptions(Analysis)
    End Sub

    Private Sub lnkAssumptions_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        ShowAssumptions(Analysis)
    End Sub

    Private Sub pctIndicators_Click(ByVal sender As Object, ByVal e As EventArgs)
        ShowIndicators(Analysis)
    End Sub

    Private Sub lnkIndicators_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        ShowIndicators(Analysis)
    End Sub

    Private Sub pctCharts_Click(ByVal sender As Object, ByVal e As EventArgs)
        ShowCharts(Analysis)
    End Sub

    Private Sub lnkCharts_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        ShowCharts(Analysis)
    End Sub

    Private Sub pctCompare_Click(ByVal sender As Object, ByVal e As EventArgs)
        ShowCompare(Analysis)
    End Sub

    Private Sub lnkCompare_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        ShowCompare(Analysis)
    End Sub

    Private Sub pctAlerts_Click(ByVal sender As Object, ByVal e As EventArgs)
        ShowAlerts(Analysis)
    End Sub

    Private Sub lnkAlerts_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        ShowAlerts(Analysis)
    End Sub

    Private Sub pctReports_Click(ByVal sender As Object, ByVal e As EventArgs)
        ShowReports(Analysis)
    End Sub

    Private Sub lnkReports_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        ShowReports(Analysis)
    End Sub


    Private Sub pctViews_Clicked(ByVal sender As Object, ByVal e As EventArgs)
        ShowSavedViews(Analysis)
    End Sub


    Private Sub lnkVIews_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        ShowSavedViews(Analysis)
    End Sub

    ''' <summary>
    ''' A picture box has no disabled look of its own, so the click is gated on its link's Enabled
    ''' state; the disabled link itself raises no LinkClicked.
    ''' </summary>
    Private Sub pct3D_Click(ByVal sender As Object, ByVal e As EventArgs)
        If lnk3D.Enabled Then
            Show3D(Analysis)
        End If
    End Sub

    Private Sub lnk3D_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Show3D(Analysis)
    End Sub
    Private Sub lnkDisplayMode_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        ShowDisplayMode(Analysis)
    End Sub

    Private Sub pctDisplayMode_Click(ByVal sender As Object, ByVal e As EventArgs)
        ShowDisplayMode(Analysis)
    End Sub


    Private Sub pctFeatures_Click(ByVal sender As Object, ByVal e As EventArgs)
        If lnkFeatures.Enabled Then
            StartEditing(Analysis)
        End If
    End Sub

    Private Sub lnkFeatures_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        StartEditing(Analysis)
    End Sub

    Private Sub pctAttributes_Click(ByVal sender As Object, ByVal e As EventArgs)
        If lnkAttributes.Enabled Then
            EditAttributes(Analysis)
        End If
    End Sub

    Private Sub lnkAttributes_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        EditAttributes(Analysis)
    End Sub

    ''' <summary>
    ''' Activates the map named by the combo text unless the change was made by this panel while
    ''' mirroring analysis events.
    ''' </summary>
    Private Sub cboActiveScenario_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If (_bIgnoreMapChange = False) Then Analysis.Document.ActivateMap(Me.cboActiveScenario.Text)
    End Sub
#End Region
#Region "Handle Analysis events"
    ''' <summary>
    ''' The old analysis's handlers are removed before the field is replaced, then the new one's are
    ''' added. The saved window state is read, the features link and scenario list are refreshed,
    ''' and the timer starts last, once _Analysis is set for its ticks.
    ''' </summary>
    Private Sub _AppMan_AnalysisLoaded(ByVal sender As Object, ByVal e As Analysis.AnalysisEventArgs)
        Dim coll As Collections.IDictionary = Nothing
        Dim height As Integer
        Dim width As Integer
        Dim size As Drawing.Size

        RemoveAnalysisHandlers()
        _Analysis = e.Analysis
        AddAnalysisHandlers()

        coll = analysisui.GUIHelper.LoadWindowState("AnalysisTOC", Me.Analysis)

        ' Width is read only when a Height entry exists: Height "300" and Width "200" give a 200
        ' by 300 size; a missing Width converts to 0.
        If coll.Item("Height") Is Nothing = False Then
            width = Convert.ToInt32(coll.Item("Width"))
            height = Convert.ToInt32(coll.Item("Height"))
            size = New Drawing.Size(width, height)
        End If

        Me.CheckDynamicLayers()
        Me.PopulateScenarios()
        _Timer.Enabled = True

    End Sub

    ''' <summary>
    ''' The timer stops at Closing, before Closed clears _Analysis, so a tick never runs against
    ''' Nothing.
    ''' </summary>
    Private Sub _AppMan_AnalysisClosing(ByVal sender As Object)
        _Timer.Enabled = False
    End Sub
    ''' <summary>
    ''' The handlers are removed while _Analysis still refers to the closing analysis.
    ''' </summary>
    Private Sub _AppMan_AnalysisClosed(ByVal sender As Object)
        RemoveAnalysisHandlers()

        _Analysis = Nothing
    End Sub

    ''' <summary>
    ''' Each remove runs before its field is cleared, for the same reason. The timer is stopped
    ''' first.
    ''' </summary>
    Private Sub _FormsMgr_ExtensionClosing()
        _Timer.Enabled = False
        ' The extension and editor stop holding references to this panel's handlers, so they no
        ' longer call into it after teardown.
        RemoveHandler _Extension.AnalysisLoaded, AddressOf _AppMan_AnalysisLoaded
        RemoveHandler _Editor.EditingStarted, AddressOf _Editor_EditingStarted
        RemoveHandler _Editor.EditingStopped, AddressOf _Editor_EditingStopped
        _Extension = Nothing
        _State = Nothing
        RemoveFormsMgrHandlers()
        _FormsMgr = Nothing

        ' RemoveAnalysisHandlers reads _Analysis, so it must run before the field is cleared on
        ' the next line.
        RemoveAnalysisHandlers()
        _Analysis = Nothing


    End Sub

#End Region
#Region "Handle CVEditorEvents"
    ''' <summary>
    ''' Editing enables the attributes link and switches the features link to its stop state; the
    ''' features link's Enabled state is left to CheckDynamicLayers.
    ''' </summary>
    Private Sub _Editor_EditingStarted(ByVal sender As Object, ByVal e As Analysis.EditingStartedEventArgs)

        Me.lnkAttributes.Enabled = True

        Me.pctFeatures.Image = Utility.CVResourceLoader.LoadBitmap("StopEditingMap-32.gif")
        Me.pctAttributes.Image = Utility.CVResourceLoader.LoadBitmap("DynamicAttributes-32.gif")
        Me.pctAttributes.Cursor = Windows.Forms.Cursors.Hand
        Tips.SetToolTip(pctAttributes, "")

        Me.lnkFeatures.Text = Utility.CVResourceLoader.LoadString("str_stopedit")
        Me.lnkAttributes.LinkColor = Me.lnkAssumptions.LinkColor


    End Sub

    ''' <summary>
    ''' The attributes link is disabled and greyed with a must-be-editing tip. The features picture
    ''' follows lnkFeatures.Enabled, the same choice CheckDynamicLayers makes, so the two never
    ''' disagree.
    ''' </summary>
    Private Sub _Editor_EditingStopped(ByVal sender As Object, ByVal e As Analysis.EditingStoppedEventArgs)

        Me.lnkAttributes.Enabled = False
        If Me.lnkFeatures.Enabled Then Me.pctFeatures.Image = Utility.CVResourceLoader.LoadBitmap("StartEditingMap-32.gif") Else Me.pctFeatures.Image = Utility.CVResourceLoader.LoadBitmap("StartEditingMap-32-D.gif")
        Me.pctAttributes.Image = Utility.CVResourceLoader.LoadBitmap("DynamicAttributes-32-D.gif")
        Tips.SetToolTip(pctAttributes, Utility.CVResourceLoader.LoadString("str_mustbeediting"))
        Me.pctAttributes.Cursor = Windows.Forms.Cursors.Default

        Me.lnkAttributes.LinkColor = Drawing.Color.DarkGray
        Me.lnkFeatures.Text = Utility.CVResourceLoader.LoadString("str_startedit")


    End Sub
#End Region
#Region "Handle CVAnalysisEvents"
    ''' <summary>
    ''' A new scenario is appended at the end rather than in data-frame order. If it is already the
    ''' active map, it is selected with the guard raised so no activation is sent back. Layer
    ''' additions recheck dynamic layers.
    ''' </summary>
    Private Sub _Analysis_ComponentAdded(ByVal sender As Object, ByVal e As Analysis.ComponentEventArgs)
        If e.ComponentType = ecv_ComponentType.Scenario Then
            Me.cboActiveScenario.Items.Add(e.Component.Name)
            If Analysis.ActiveMapName = e.Component.Name Then
                Me._bIgnoreMapChange = True
                Me.cboActiveScenario.Text = e.Component.Name
                Me._bIgnoreMapChange = False
            End If
        End If

        If e.ComponentType = ecv_ComponentType.Layer Then

            Me.CheckDynamicLayers()
        End If
    End Sub
    ''' <summary>
    ''' Only layer changes matter here, because a layer may switch between dynamic and static.
    ''' </summary>
    Private Sub _Analysis_ComponentChanged(ByVal sender As Object, ByVal e As Analysis.ComponentEventArgs)

        If e.ComponentType = ecv_ComponentType.Layer Then
            Me.CheckDynamicLayers()

        End If

    End Sub

    Private Sub _Analysis_ComponentRemoved(ByVal sender As Object, ByVal e As Analysis.ComponentEventArgs)
        If e.ComponentType = ecv_ComponentType.Scenario Then
            Dim nIndex As Integer = 0
            ' Entries are found by name; a name not in the list returns -1 and nothing happens.
            nIndex = Me.cboActiveScenario.Items.IndexOf(e.Component.Name)
            If nIndex >= 0 Then
                If Me.cboActiveScenario.Text = e.Component.Name AndAlso Me.cboActiveScenario.Items.Count > 1 Then
                    ' The removed scenario is the selected one, so selection moves to another
                    ' entry first, which activates that map through the handler above. If the
                    ' removed entry is the only one, the selection is not moved.
                    If Me.cboActiveScenario.SelectedIndex = 0 Then
                        ' Example: items A, B, C with A selected and removed gives index 1, so B
                        ' is selected, then A is removed, leaving B, C with B selected; removing a
                        ' selected B moves selection to index 0 instead.
                        Me.cboActiveScenario.SelectedIndex = 1
                    Else
                        Me.cboActiveScenario.SelectedIndex = 0
                    End If
                End If
                Me.cboActiveScenario.Items().RemoveAt(nIndex)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The entry is replaced in place under its old name's position, so list order is kept; a name
    ''' not in the list is ignored.
    ''' </summary>
    Private Sub _Analysis_ComponentRenamed(ByVal sender As Object, ByVal e As Analysis.ComponentRenamedEventArgs)
        If e.ComponentType = ecv_ComponentType.Scenario Then
            Dim nIndex As Integer = 0
            nIndex = Me.cboActiveScenario.Items.IndexOf(e.OldName)
            If nIndex >= 0 Then
                Me.cboActiveScenario.Items.Item(nIndex) = e.Component.Name
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the analysis's new active map in the combo box, with the guard raised so the write
    ''' does not call ActivateMap again.
    ''' </summary>
    Private Sub _AnalysisEvents_ActiveMapChanged(ByVal sCurrentMapName As String, ByVal sLastMapName As String)
        _bIgnoreMapChange = True
        Me.cboActiveScenario.Text = sCurrentMapName
        _bIgnoreMapChange = False
    End Sub

#End Region


    ''' <summary>
    ''' Runs every 1000 ms while enabled, which the load, closing and teardown handlers limit to
    ''' times when _Analysis is set. It refreshes dynamic layer icons through the drawer singleton,
    ''' then ticks the analysis.
    ''' </summary>
    Private Sub _Timer_Tick(ByVal sender As Object, ByVal e As EventArgs)
        CVTOCDrawer.Instance.SetDynamicLayerIcons()
        Analysis.Tick()
    End Sub


End Class
