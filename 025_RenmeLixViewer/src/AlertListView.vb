' Shows the analysis's alerts for one chosen scenario as rows in three collapsible sections
' (attribute, indicator, assumption) inside a scrolling panel. `_Alerts` records, for each
' scenario, the alerts reported active by the analysis's AlertsActivated and AlertsCleared events.
' `_Rows` holds the row controls built for the scenario currently in `_Scenario`. ShowScenario
' rebuilds the rows when the combo selection or the all/active mode changes. LayoutPanels then
' stacks the rows and gives each visible one a scroll step and a pixel offset, which
' `VScroll_ValueChanged` uses to move `pnlAlerts`. Checking an attribute row draws or clears that
' alert through the document's AlertsDrawingManager.
Imports RenmeLix.Controls.Markup
Imports System.Collections.Specialized
Imports System.ComponentModel

Friend Class AlertListView
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declared WithEvents so the AnalysisClosed, ActiveMapChanged, AlertsCleared and
    ''' AlertsActivated handlers at the end of the class are wired to this analysis.
    ''' </summary>
    Private WithEvents _Analysis As ICVAnalysis
    Private WithEvents _FormsMgr As ICVFormsManager
    ''' <summary>
    ''' Scenario whose rows are on screen; stays Nothing until ShowScenario receives a scenario, and
    ''' AlertRow_CheckedChanged does nothing while it is Nothing.
    ''' </summary>
    Private _Scenario As ICVScenario

    ''' <summary>
    ''' Set only at the end of OnLoad, so radio-button changes made during construction and loading
    ''' do not rebuild the rows.
    ''' </summary>
    Private _bLoaded As Boolean

    ''' <summary>
    ''' Every row currently placed on the three section panels, including rows in collapsed
    ''' sections; RemoveRow and AddRow keep it in step with the panels' Controls.
    ''' </summary>
    Private _Rows As ArrayList = ArrayList.Synchronized(New ArrayList())
    ''' <summary>
    ''' Rebuilt by each LayoutPanels call with only the rows of expanded sections, top to bottom;
    ''' `VScroll_ValueChanged` walks it by position.
    ''' </summary>
    Private _Ordered As ArrayList = ArrayList.Synchronized(New ArrayList())
    ''' <summary>
    ''' Maps a scenario to the list of alerts recorded as active for it; lists are created on first
    ''' use by AddAlert or ShowAlerts, so a scenario may have no entry at all.
    ''' </summary>
    Private _Alerts As Hashtable = Hashtable.Synchronized(New Hashtable())

    ''' <summary>
    ''' The two background colours alternate between rows, restarting with `_Color1` at the top of
    ''' each section.
    ''' </summary>
    Private _Color1 As Color = ResourceLoader.GetColor("formbg")
    Private _Color2 As Color = ResourceLoader.GetColor("logogrey")

    ''' <summary>
    ''' Height in pixels given to each new row by ShowAlert; a row may later change height, which
    ''' triggers a relayout.
    ''' </summary>
    Private _iRowHeight As Integer = 33
    ''' <summary>
    ''' True means the attribute section's rows are laid out; false collapses the section to its
    ''' header.
    ''' </summary>
    Private _bAttrExpand As Boolean = True
    Private _bIndExpand As Boolean = True
    Private _bAsmpExpand As Boolean = True
    Private _imgPlus As Image
    Private _imgMinus As Image
    ''' <summary>
    ''' Number of rows in expanded sections after the last LayoutPanels; it also supplies each
    ''' visible row's Index while the layout runs.
    ''' </summary>
    Private _iVisibleAlerts As Integer = 0
    '=========================================================================
    ' PRIVATE PROPERTIES
    '=========================================================================
    Private ReadOnly Property AlertsDrawingManager As ICVAlertsDrawingManager
        Get
            ' Resolved through Analysis.Document on every access rather than cached.
            Return _
                Analysis.Document.AlertsDrawingManager
        End Get
    End Property

    Private ReadOnly Property Analysis As ICVAnalysis
        Get
            Return _Analysis
        End Get
    End Property
    '=========================================================================
    ' PUBLIC METHODS
    '=========================================================================
    Public Sub New(ByVal formsmgr As ICVFormsManager)
        MyBase.New()
        ' The analysis is assigned before Initialize runs because Initialize ends with
        ' PopulateScenarios, which reads the analysis's scenarios and active map name.
        _Analysis = formsmgr.Analysis
        _FormsMgr = formsmgr
        InitializeComponent()
        Initialize()
    End Sub

    Public Sub EnsureVisible(ByVal alert As ICVAlert, ByVal scenario As ICVScenario)
        ' Putting the scenario's name into the combo selects the matching item;
        ' cboScenario_SelectedIndexChanged then rebuilds the rows for it.
        If Not scenario Is _Scenario Then cboScenario.Text = scenario.Name
        ' Expands the alert's section first, because rows in a collapsed section get ScrollValue 0
        ' and could not be scrolled to.
        Select Case alert.LinkType
            Case ecv_ComponentType.Assumption
                If Not _bAsmpExpand Then pctAsmpExpand_Click(pctAsmpExpand, EventArgs.Empty)
            Case ecv_ComponentType.Attribute
                If Not _bAttrExpand Then pctAttrExpand_Click(pctAttrExpand, EventArgs.Empty)
            Case ecv_ComponentType.Indicator
                If Not _bIndExpand Then pctIndExpand_Click(pctIndExpand, EventArgs.Empty)
        End Select
        Dim row As CVAlertRow = GetRow(alert)
        ' An alert with no row is recorded for the scenario; AddAlert builds a row only when that
        ' scenario is the one shown, so the second lookup can still return Nothing.
        If row Is Nothing Then
            AddAlert(alert, scenario)
            row = GetRow(alert)
        End If
        ' The row's ScrollValue equals its visible index, so the first visible row scrolls the
        ' list back to the top.
        If row IsNot Nothing Then VScroll.Value = row.ScrollValue
    End Sub
    '=========================================================================
    ' PRIVATE METHODS
    '=========================================================================
    Private Sub OnHelp(ByVal iTopic As Integer)
        CVHtmlHelper.DisplayTopic(iTopic, 0)
    End Sub

    ''' <summary>
    ''' Removes every row of the shown scenario while leaving the recorded alerts in `_Alerts`
    ''' untouched.
    ''' </summary>
    Private Sub ClearRows()
        Dim rows As ArrayList = New ArrayList()
        SyncLock _Rows.SyncRoot
            ' Enumerates a copy because RemoveRow deletes from `_Rows`, and changing a list while
            ' enumerating it throws; RemoveRow's own locked removal re-enters the same SyncRoot on
            ' this thread.
            rows.AddRange(_Rows)
            ' The next statement removes the row from _Rows.  
            For Each row As CVAlertRow In rows
                RemoveRow(row)
            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' Detaches a row from its section panel and from `_Rows`, unhooks its events so the disposed
    ''' control no longer triggers layout or drawing, and disposes it. The caller must run
    ''' LayoutPanels afterwards.
    ''' </summary>
    Private Sub RemoveRow(ByVal row As CVAlertRow)
        Select Case row.Alert.LinkType
            Case ecv_ComponentType.Attribute
                Dim attr As ICVAttribute =
                    CType(row.Alert.LinkElement,  _
                                  ICVAttribute)
                pnlAttribute.Controls.Remove(row)
                RemoveHandler row.CheckedChanged, AddressOf AlertRow_CheckedChanged
                ' Attribute rows may have drawn their alert on the map, so the drawing keyed by
                ' alert ID, layer and the shown scenario's name is cleared; this needs `_Scenario`
                ' to be set.
                AlertsDrawingManager.ClearAlert(row.Alert.ID, attr.Layer.ArcLayerID, _Scenario.Name)
            Case ecv_ComponentType.Indicator
                 pnlIndicator.Controls.Remove(row)
            Case ecv_ComponentType.Assumption
                 pnlAssumption.Controls.Remove(row)
        End Select
        RemoveHandler row.HeightChanged, AddressOf AlertRow_HeightChanged
        _Rows.Remove(row)
        row.Dispose()
    End Sub

    ''' <summary>
    ''' Counterpart of RemoveRow: registers the row, hooks its height changes, and places it in the
    ''' panel for its link type. Rows of any other link type are kept in `_Rows` but shown on no
    ''' panel.
    ''' </summary>
    Private Sub AddRow(ByVal row As CVAlertRow)
        _Rows.Add(row)
        AddHandler row.HeightChanged, AddressOf AlertRow_HeightChanged
        Select Case row.Alert.LinkType
            Case ecv_ComponentType.Attribute
                pnlAttribute.Controls.Add(row)
                ' The handler is attached before Checked is set, so if setting Checked raises
                ' CheckedChanged, the new attribute alert is drawn at once.
                AddHandler row.CheckedChanged, AddressOf AlertRow_CheckedChanged
                row.Checked = True
            Case ecv_ComponentType.Indicator
                pnlIndicator.Controls.Add(row)
            Case ecv_ComponentType.Assumption
                pnlAssumption.Controls.Add(row)
        End Select
    End Sub

    ''' <summary>
    ''' Records an alert for a scenario without duplicating it. A row is built and laid out only
    ''' when that scenario is the one shown; for other scenarios the alert appears when ShowScenario
    ''' next switches to them.
    ''' </summary>
    Private Sub AddAlert(ByVal alert As ICVAlert, ByVal scenario As ICVScenario)
        Dim alerts As ArrayList = CType(_Alerts(scenario), ArrayList)
        If alerts Is Nothing Then
            alerts = ArrayList.Synchronized(New ArrayList())
            _Alerts(scenario) = alerts
        End If
        If Not alerts.Contains(alert) Then
            alerts.Add(alert)
            If _Scenario Is scenario Then
                ShowAlert(alert, scenario)
                LayoutPanels()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a row as wide as `pnlAlerts` at the standard height and registers it. It does not
    ''' position the row; every caller runs LayoutPanels after adding.
    ''' </summary>
    Private Sub ShowAlert(ByVal alert As ICVAlert, ByVal scenario As ICVScenario)
        Dim row As CVAlertRow = New CVAlertRow(alert.Analysis)
        row.Alert = alert
        row.Scenario = scenario
        row.Size = New Size(pnlAlerts.Width, _iRowHeight)
        AddRow(row)
    End Sub

    ''' <summary>
    ''' Linear search of `_Rows` by reference; returns Nothing when the alert has no row in the
    ''' shown scenario.
    ''' </summary>
    Private Function GetRow(ByVal alert As ICVAlert) As CVAlertRow
        For Each row As CVAlertRow In _Rows
            If row.Alert Is alert Then
                Return row
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The row is found under the lock, but RemoveRow is called only after the loop ends, so
    ''' `_Rows` is never changed during its own enumeration.
    ''' </summary>
    Private Sub RemoveAlertRow(ByVal alert As ICVAlert)
        Dim rowtoremove As CVAlertRow = Nothing
        SyncLock _Rows.SyncRoot
            For Each row As CVAlertRow In _Rows
                If row.Alert Is alert Then
                    rowtoremove = row
                    Exit For
                End If
            Next
        End SyncLock
        If Not rowtoremove Is Nothing Then
            RemoveRow(rowtoremove)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds all rows for a scenario according to the display mode; a Nothing scenario leaves
    ''' the current rows as they are.
    ''' </summary>
    Private Sub ShowScenario(ByVal scenario As ICVScenario)
        If scenario Is Nothing Then Exit Sub
        _Scenario = scenario
        Dim alert As ICVAlert
        Dim alerts As ArrayList = CType(_Alerts(_Scenario), ArrayList)
        ClearRows()
        If rdoAllAlerts.Checked Then
            ' In all-alerts mode every alert of the analysis gets a row, and those not recorded
            ' for this scenario are dimmed. The GetRow call cannot return Nothing here because
            ' ShowAlert has just added the row.
            For Each alert In Analysis.Alerts
                ShowAlert(alert, _Scenario)
                If alerts Is Nothing OrElse Not alerts.Contains(alert) Then
                    GetRow(alert).AlertActive = False
                End If
            Next
        Else
            ' In active-only mode only recorded alerts get rows; a scenario with no `_Alerts`
            ' entry shows an empty list.
            If Not alerts Is Nothing Then
                SyncLock alerts.SyncRoot
                    For Each alert In alerts
                        ShowAlert(alert, _Scenario)
                    Next
                End SyncLock
            End If
        End If
        LayoutPanels()
    End Sub

    ''' <summary>
    ''' Fills the combo with the active-map entry at index 0 followed by one entry per scenario, and
    ''' tries to keep the previous selection.
    ''' </summary>
    Private Sub PopulateScenarios()
        Dim index As Integer = 0
        Dim scenario As ICVScenario
        Dim sItemName As String = Nothing
        If cboScenario.Items.Count > 0 Then
            sItemName = cboScenario.Text
        End If
        cboScenario.Items.Clear()
        cboScenario.Items.Add(ResourceLoader.CreateString("str_activecomboitem", Analysis.ActiveMapName))
        For Each scenario In Analysis.Scenarios
            ' Index is the position the matching name is about to take. For example, with
            ' scenarios A, B, C and B previously selected, B is found when Count is 2, so index 2
            ' is reselected; an unmatched or first-time selection falls back to index 0.
            If scenario.Name = sItemName Then index = cboScenario.Items.Count
            cboScenario.Items.Add(scenario.Name)
        Next
        ' Selecting an index after Clear changes the selection, and
        ' cboScenario_SelectedIndexChanged builds the rows for it.
        cboScenario.SelectedIndex = index
    End Sub

    ''' <summary>
    ''' Merges newly active alerts into the scenario's record and refreshes the display when that
    ''' scenario is shown.
    ''' </summary>
    Private Sub ShowAlerts(ByVal alerts As ArrayList, ByVal scenario As ICVScenario)
        Dim alert As ICVAlert
        Dim alertstoadd As ArrayList = New ArrayList()
        Dim existing As ArrayList = CType(_Alerts(scenario), ArrayList)
        Dim row As CVAlertRow
        If existing Is Nothing Then
            existing = ArrayList.Synchronized(New ArrayList())
            _Alerts(scenario) = existing
        End If
        For Each alert In alerts
            If Not existing.Contains(alert) Then existing.Add(alert)
            ' Rows are looked up only for the shown scenario; for any other scenario every alert
            ' falls through to `alertstoadd`, which is then ignored.
            If scenario Is _Scenario Then row = GetRow(alert) Else row = Nothing
            If row Is Nothing Then
                alertstoadd.Add(alert)
            Else
                ' An alert that already has a row (for example, a dimmed row in all-alerts mode)
                ' is redrawn and re-activated in place. A checked row has its drawing activated
                ' again through the CheckedChanged handler.
                row.Refresh()
                row.AlertActive = True
                If row.Checked Then
                    AlertRow_CheckedChanged(row, EventArgs.Empty)
                End If
            End If
        Next
        ' New rows are built after the loop so that one layout pass covers all of them.
        If scenario Is _Scenario Then
            For Each alert In alertstoadd
                ShowAlert(alert, scenario)
            Next
            LayoutPanels()
        End If
    End Sub

    ''' <summary>
    ''' Drops alerts from a scenario's record; when no scenario is given, the call repeats for each
    ''' scenario of the analysis.
    ''' </summary>
    Private Sub RemoveAlerts(ByVal alerts As ArrayList, Optional ByVal scenario As ICVScenario = Nothing, Optional ByVal bForceRemoveRows As Boolean = False)
        Dim alert As ICVAlert
        If scenario Is Nothing Then
            For Each scenario In Analysis.Scenarios
                RemoveAlerts(alerts, scenario, bForceRemoveRows)
            Next
        Else
            Dim existing As ArrayList = CType(_Alerts(scenario), ArrayList)
            If Not existing Is Nothing Then
                For Each alert In alerts
                    existing.Remove(alert)
                Next
            End If

            If scenario Is _Scenario Then
                For Each alert In alerts
                    ' Active-only mode, or a forced call, deletes the rows. All-alerts mode keeps
                    ' them but marks them inactive.
                    If rdoActiveAlerts.Checked OrElse bForceRemoveRows Then
                        RemoveAlertRow(alert)
                    Else
                        Dim row As CVAlertRow = GetRow(alert)
                        If Not row Is Nothing Then
                            row.AlertActive = False
                        End If
                    End If
                Next
                LayoutPanels()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stacks each section's header and rows, sizes the panels so that each section starts where
    ''' the previous one ends, and gives each visible row its Index, ScrollValue and a Tag holding
    ''' its scroll offset in pixels inside `pnlAlerts`. Rows follow the order of their panel's
    ''' Controls collection.
    ''' </summary>
    Private Sub LayoutPanels()
        _Ordered.Clear()
        _iVisibleAlerts = 0
        pnlAttribute.Width = pnlScroll.Width
        pnlIndicator.Width = pnlScroll.Width
        pnlAssumption.Width = pnlScroll.Width
        lblAttribute.Width = pnlScroll.Width
        lblIndicator.Width = pnlScroll.Width
        lblAssumption.Width = pnlScroll.Width
        lblIndLine.Width = pnlScroll.Width
        lblAsmpLine.Width = pnlScroll.Width
        Dim ctrl As Control
        Dim row As CVAlertRow
        Dim bColor1 As Boolean
        Dim iScrollIncrement As Integer
        Dim iAlertHeight As Integer
        Dim iHeight As Integer
        Dim iTotalHeight As Integer
        ' ATTRIBUTES
        iHeight = lblAttribute.Height
        ' `iHeight` runs within the current section panel, while `iAlertHeight` runs across the
        ' whole `pnlAlerts`, including every header.
        iAlertHeight = lblAttribute.Height
        If _bAttrExpand Then
            bColor1 = True
            For Each ctrl In pnlAttribute.Controls
                If TypeOf ctrl Is CVAlertRow Then
                    row = CType(ctrl, CVAlertRow)
                    row.Index = _iVisibleAlerts
                    _Ordered.Add(row)
                    ' The first row of a section gets the offset of the section's top, so
                    ' scrolling to it also shows the header. Example with 20-pixel headers and
                    ' 33-pixel rows: the attribute rows get Tags 0 and 53, and the following
                    ' indicator row gets Tag 86, where pnlIndicator starts.
                    If iHeight = lblAttribute.Height Then
                        row.Tag = iAlertHeight - lblAttribute.Height
                    Else
                        row.Tag = iAlertHeight
                    End If
                    If bColor1 Then
                        ctrl.BackColor = _Color1
                    Else
                        ctrl.BackColor = _Color2
                    End If
                    bColor1 = Not bColor1
                    ctrl.Top = iHeight
                    ctrl.Width = pnlAttribute.Width
                    iHeight += ctrl.Height
                    iAlertHeight += ctrl.Height
                    ' ScrollValue ends up equal to Index: 0 for the first visible row overall,
                    ' then 1, 2, and so on across the sections.
                    If _iVisibleAlerts > 0 Then
                        iScrollIncrement += 1
                        row.ScrollValue = iScrollIncrement
                    Else
                        row.ScrollValue = 0
                    End If
                    _iVisibleAlerts += 1
                End If
            Next
        Else
            ' Rows of a collapsed section stay on their panel but are cut off by its header-only
            ' height, and ScrollValue 0 keeps them out of the scroll range.
            For Each ctrl In pnlAttribute.Controls
                If TypeOf ctrl Is CVAlertRow Then
                    row = CType(ctrl, CVAlertRow)
                    row.ScrollValue = 0
                End If
            Next
        End If
        pnlAttribute.Height = iHeight
        iTotalHeight += iHeight
        ' INDICATORS
        pnlIndicator.Top = iTotalHeight
        iHeight = lblIndicator.Height
        iAlertHeight += lblIndicator.Height
        If _bIndExpand Then
            bColor1 = True
            For Each ctrl In pnlIndicator.Controls
                If TypeOf ctrl Is CVAlertRow Then
                    row = CType(ctrl, CVAlertRow)
                    row.Index = _iVisibleAlerts
                    _Ordered.Add(row)
                    If iHeight = lblIndicator.Height Then
                        row.Tag = iAlertHeight - lblIndicator.Height
                    Else
                        row.Tag = iAlertHeight
                    End If
                    If bColor1 Then
                        ctrl.BackColor = _Color1
                    Else
                        ctrl.BackColor = _Color2
                    End If
                    bColor1 = Not bColor1
                    ctrl.Top = iHeight
                    ' Every section panel was given the same width above, so the attribute panel's
                    ' width fits rows in all sections.
                    ctrl.Width = pnlAttribute.Width
                    iHeight += ctrl.Height
                    iAlertHeight += ctrl.Height
                    If _iVisibleAlerts > 0 Then
                        iScrollIncrement += 1
                        row.ScrollValue = iScrollIncrement
                    Else
                        row.ScrollValue = 0
                    End If
                    _iVisibleAlerts += 1
                End If
            Next
        Else
            For Each ctrl In pnlIndicator.Controls
                If TypeOf ctrl Is CVAlertRow Then
                    row = CType(ctrl, CVAlertRow)
                    row.ScrollValue = 0
                End If
            Next
        End If
        pnlIndicator.Height = iHeight
        iTotalHeight += iHeight
        ' ASSUMPTIONS
        pnlAssumption.Top = iTotalHeight
        iHeight = lblAssumption.Height
        iAlertHeight += lblAssumption.Height
        If _bAsmpExpand Then
            bColor1 = True
            For Each ctrl In pnlAssumption.Controls
                If TypeOf ctrl Is CVAlertRow Then
                    row = CType(ctrl, CVAlertRow)
                    row.Index = _iVisibleAlerts
                    _Ordered.Add(row)
                    If iHeight = lblAssumption.Height Then
                        row.Tag = iAlertHeight - lblAssumption.Height
                    Else
                        row.Tag = iAlertHeight
                    End If
                    If bColor1 Then
                        ctrl.BackColor = _Color1
                    Else
                        ctrl.BackColor = _Color2
                    End If
                    bColor1 = Not bColor1
                    ctrl.Top = iHeight
                    ctrl.Width = pnlAttribute.Width
                    iHeight += ctrl.Height
                    iAlertHeight += ctrl.Height
                    If _iVisibleAlerts > 0 Then
                        iScrollIncrement += 1
                        row.ScrollValue = iScrollIncrement
                    Else
                        row.ScrollValue = 0
                    End If
                    _iVisibleAlerts += 1
                End If
            Next
        Else
            For Each ctrl In pnlAssumption.Controls
                If TypeOf ctrl Is CVAlertRow Then
                    row = CType(ctrl, CVAlertRow)
                    row.ScrollValue = 0
                End If
            Next
        End If
        pnlAssumption.Height = iHeight
        iTotalHeight += iHeight
        ' The container's height is the sum of the three section heights.
        pnlAlerts.Height = iTotalHeight
        SetScroll()
        CheckAlertCount()
    End Sub

    ''' <summary>
    ''' Shows the minus or plus expander only for sections that contain rows, and removes the image
    ''' from an empty section's expander.
    ''' </summary>
    Private Sub CheckAlertCount()
        Dim bAlerts As Boolean = False
        For Each ctrl As Control In pnlAttribute.Controls
            If TypeOf ctrl Is CVAlertRow Then bAlerts = True
        Next
        If bAlerts Then
            If _bAttrExpand Then
                pctAttrExpand.Image = _imgMinus
            Else
                pctAttrExpand.Image = _imgPlus
            End If
        Else
            pctAttrExpand.Image = Nothing
        End If
        bAlerts = False
        For Each ctrl As Control In pnlAssumption.Controls
            If TypeOf ctrl Is CVAlertRow Then bAlerts = True
        Next
        If bAlerts Then
            If _bAsmpExpand Then
                pctAsmpExpand.Image = _imgMinus
            Else
                pctAsmpExpand.Image = _imgPlus
            End If
        Else
            pctAsmpExpand.Image = Nothing
        End If
        bAlerts = False
        For Each ctrl As Control In pnlIndicator.Controls
            If TypeOf ctrl Is CVAlertRow Then bAlerts = True
        Next
        If bAlerts Then
            If _bIndExpand Then
                pctIndExpand.Image = _imgMinus
            Else
                pctIndExpand.Image = _imgPlus
            End If
        Else
            pctIndExpand.Image = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Sets the scroll range to the largest ScrollValue, which is the number of visible rows minus
    ''' one. With three visible rows the maximum is 2; with one row or none, the bar is reset to 0
    ''' and disabled.
    ''' </summary>
    Private Sub SetScroll()
        Dim cValue As Integer = 0
        Dim ycvrRow As CVAlertRow
        SyncLock _Rows.SyncRoot
            For Each ycvrRow In _Rows
                If ycvrRow.ScrollValue > cValue Then cValue = ycvrRow.ScrollValue
            Next
        End SyncLock
        If cValue > 0 Then
            VScroll.Maximum = cValue
            VScroll.Enabled = True
        Else
            VScroll.Value = 0
            VScroll.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Draws a checked attribute alert on the map, or clears it when unchecked, for the shown
    ''' scenario. Errors are shown to the user as critical and are not rethrown.
    ''' </summary>
    Private Sub AlertRow_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        If _Scenario Is Nothing Then Exit Sub
        Dim row As CVAlertRow = CType(sender, CVAlertRow)
        Dim alert As ICVAlert = row.Alert
        Dim attr As ICVAttribute = CType(alert.LinkElement, ICVAttribute)
        Try
            If row.Checked Then
                ' Dynamic layers get the alert query built for the current scenario; other layers
                ' get the query built with no scenario.
                If attr.Layer.IsDynamic Then
                    AlertsDrawingManager.ActivateAlert(alert.ID, attr.Layer.ArcLayerID, alert.GetAlertQuery(_Scenario), alert.Color.ToArgb(),  _
                                                       _Scenario.Name)
                Else
                    AlertsDrawingManager.ActivateAlert(alert.ID, attr.Layer.ArcLayerID, alert.GetAlertQuery(Nothing), alert.Color.ToArgb(),  _
                                                       _Scenario.Name)
                End If
            Else
                AlertsDrawingManager.ClearAlert(alert.ID, attr.Layer.ArcLayerID, _
                                                _Scenario.Name)
            End If
        Catch ex As Exception
            CVError.ShowError(Me, New GuiException("Error drawing alerts", ex, ecv_ErrorLevel.Critical))
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Row positions and scroll offsets depend on every row's height, so any height change redoes
    ''' the whole layout.
    ''' </summary>
    Private Sub AlertRow_HeightChanged(ByVal sender As Object, ByVal e As EventArgs)
        LayoutPanels()
    End Sub

    Private Sub _FormsMgr_LoadState(ByVal state As IDictionary) Handles _FormsMgr.LoadState
        ' Each form keeps its settings in a sub-dictionary of the manager's state, keyed by the
        ' form's Name.
        If Not state(Me.Name) Is Nothing Then
            LoadState(CType(state(Me.Name), IDictionary))
        End If
    End Sub

    Private Sub _FormsMgr_SaveState(ByVal state As IDictionary) Handles _FormsMgr.SaveState
        If state(Me.Name) Is Nothing Then
            ' Creates the sub-dictionary on the first save so that SaveState always receives a
            ' dictionary and does not persist on its own.
            state(Me.Name) = New ListDictionary()
        End If
        SaveState(CType(state(Me.Name), IDictionary))
    End Sub

    ''' <summary>
    ''' With no dictionary given, reads this window's stored state for the analysis through
    ''' GUIHelper before restoring the position.
    ''' </summary>
    Public Sub LoadState(Optional ByVal state As IDictionary = Nothing)
        If state Is Nothing Then
            state = GUIHelper.LoadWindowState(Me.Name, Analysis)
        End If
        GUIHelper.LoadWindowPos(Me, state)
    End Sub

    ''' <summary>
    ''' When no dictionary is supplied, the stored state is loaded, updated with the window position
    ''' and written back. A supplied dictionary is only filled in, and persisting it is left to the
    ''' caller.
    ''' </summary>
    Public Sub SaveState(Optional ByVal state As IDictionary = Nothing)
        Dim bNeedToSave As Boolean = False
        If state Is Nothing Then
            state = GUIHelper.LoadWindowState(Me.Name, Analysis)
            bNeedToSave = True
        End If
        GUIHelper.SaveWindowPos(Me, state)
        If bNeedToSave Then GUIHelper.SaveWindowState(Me.Name, Analysis, state)
    End Sub

    '========================================================================
    ' PROTECTED
    '========================================================================
    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim iIncrement As Integer
        ' Each wheel event moves the bar exactly one row, whatever the size of the delta; a
        ' positive delta lowers Value and so scrolls toward the top.
        If e.Delta > 0 Then
            iIncrement = 1
        ElseIf e.Delta < 0 Then
            iIncrement = -1
        Else
            Exit Sub
        End If
        ' Clamps to the range 0 to Maximum and assigns only when the value would change. For
        ' example, at Value 0 with a positive delta nothing is set.
        If VScroll.Value - iIncrement < 0 Then
            If VScroll.Value > 0 Then
                VScroll.Value = 0
            End If
        ElseIf VScroll.Value - iIncrement > VScroll.Maximum Then
            If VScroll.Value < VScroll.Maximum Then
                VScroll.Value = VScroll.Maximum
            End If
        Else
            VScroll.Value -= iIncrement
        End If
        MyBase.OnMouseWheel(e)
    End Sub

    '=========================================================================
    ' EVENT HANDLERS
    '=========================================================================
    Private Sub btnClearAllAlerts_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClearAllAlerts.Click
        ' Rows are not touched here; the list changes only through the AlertsCleared and
        ' AlertsActivated handlers.
        Analysis.Alerts.ClearAll()
    End Sub

    Private Sub btnRunAllAlerts_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRunAllAlerts.Click
        Try
            ' Before any scenario has been shown, alerts are evaluated without a scenario.
            ' Application exceptions use the shared error dialog, and any other exception goes to
            ' a message box with its stack trace.
            If _Scenario Is Nothing Then
                Analysis.Alerts.EvaluateAll(True)
            Else
                Analysis.Alerts.EvaluateAll(_Scenario, True)
            End If
        Catch exy As CVException
            CVError.ShowError(Me, exy)
        Catch ex As Exception
            CVMessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error,  _
                              MessageBoxDefaultButton.Button1, ex.StackTrace, 400, False)
        End Try
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub cboScenario_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboScenario.SelectedIndexChanged
        Dim scenario As ICVScenario
        ' With no scenarios, nothing is shown. Entry 0 resolves to the scenario named after the
        ' active map when that map is a scenario, otherwise to the base scenario.
        If Analysis.Scenarios.Count = 0 Then Exit Sub
        Try
            If cboScenario.SelectedIndex = 0 Then
                If Analysis.ActiveMapIsScenario Then
                    scenario = Analysis.Scenarios.Item(Analysis.ActiveMapName)
                Else
                    scenario = Analysis.Scenarios.BaseScenario
                End If
            Else
                scenario = Analysis.Scenarios.Item(cboScenario.Text)
            End If
        Catch
            ' A failed lookup leaves the current rows and `_Scenario` unchanged.
            Exit Sub
        End Try
        ShowScenario(scenario)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        LoadState(Nothing)
        LayoutPanels()

        ' Set last so that radio-button changes during loading are ignored and do not rebuild the
        ' rows.
        _bLoaded = True
    End Sub

    Protected Overrides Sub OnClosed(ByVal e As EventArgs)
        Dispose()
        MyBase.OnClosed(e)
    End Sub

    Protected Overrides Sub OnClosing(ByVal e As CancelEventArgs)
        ' Unless the analysis itself is closing, closing is cancelled and the window is only
        ' hidden, so its rows and recorded alerts survive. Window state is saved only on a real
        ' close.
        If _FormsMgr.AnalysisClosing Then
            SaveState()
        Else
            e.Cancel = True
            Me.Hide()
        End If
        MyBase.OnClosing(e)
    End Sub

    ''' <summary>
    ''' The plus and minus images are loaded before PopulateScenarios, because the selection it
    ''' makes builds rows and runs CheckAlertCount, which assigns those images.
    ''' </summary>
    Private Sub Initialize()
        BackColor = ResourceLoader.GetColor("formbg")
        Icon = ResourceLoader.LoadIcon("AnalysisViewer.ico")
        Text = ResourceLoader.LoadString("title_activealerts", True)
        lblScreenTitle.Text = Text
        pctLogo.Image = ResourceLoader.LoadBitmap("CV-Logo-2-Tone-32.gif")
        pctGridType.Image = ResourceLoader.LoadBitmap("Alerts-32.gif")
        _imgPlus = ResourceLoader.LoadBitmap("plus.gif")
        _imgMinus = ResourceLoader.LoadBitmap("minus.gif")
        ' All three sections start expanded, matching the expand flags' initial values.
        pctAttrExpand.Image = _imgMinus
        pctIndExpand.Image = _imgMinus
        pctAsmpExpand.Image = _imgMinus
        lblIndLine.BackColor = ResourceLoader.GetColor("cvorange")
        lblAsmpLine.BackColor = lblIndLine.BackColor
        lblAttribute.Text = ResourceLoader.LoadString("str_attributealerts")
        lblIndicator.Text = ResourceLoader.LoadString("str_indicatoralerts")
        lblAssumption.Text = ResourceLoader.LoadString("str_assumptionalerts")
        lblScenario.Text = ResourceLoader.LoadString("str_scenario", True)
        rdoRunAlertsAutomatically.Text = ResourceLoader.LoadString("str_runalertsauto")
        rdoRunAlertsManually.Text = ResourceLoader.LoadString("str_runalertsmanual")
        lblAuto.Text = ResourceLoader.LoadString("str_alertautodescription")
        lblManual.Text = ResourceLoader.LoadString("str_alertmanualdescription")
        btnClearAllAlerts.Text = ResourceLoader.LoadString("btn_clearallalerts")
        btnRunAllAlerts.Text = ResourceLoader.LoadString("btn_runallalerts")
        btnClose.Text = ResourceLoader.LoadString("btn_close")
        btnClearAllAlerts.Image = ResourceLoader.LoadBitmap("Delete-16.gif")
        btnRunAllAlerts.Image = ResourceLoader.LoadBitmap("Alerts-16.gif")
        PopulateScenarios()
    End Sub

    ''' <summary>
    ''' Keeps the container, panels, labels and rows as wide as the visible area, then redoes the
    ''' layout so positions and the scroll range match.
    ''' </summary>
    Private Sub pnlScroll_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles pnlScroll.SizeChanged
        Dim w As Integer = pnlScroll.Width
        Dim ctrl As Control
        pnlAlerts.Width = w
        pnlAttribute.Width = w
        pnlIndicator.Width = w
        pnlAssumption.Width = w
        lblAttribute.Width = w
        lblIndicator.Width = w
        lblIndLine.Width = w
        lblAssumption.Width = w
        lblAsmpLine.Width = w
        For Each ctrl In pnlAttribute.Controls
            If TypeOf ctrl Is CVAlertRow Then ctrl.Width = w
        Next
        For Each ctrl In pnlIndicator.Controls
            If TypeOf ctrl Is CVAlertRow Then ctrl.Width = w
        Next
        For Each ctrl In pnlAssumption.Controls
            If TypeOf ctrl Is CVAlertRow Then ctrl.Width = w
        Next
        LayoutPanels()
    End Sub

    ''' <summary>
    ''' Moves `pnlAlerts` up by the Tag offset of the row whose ScrollValue equals the bar's value.
    ''' Value 0, or a value that matches no row, returns to the top.
    ''' </summary>
    Private Sub VScroll_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles VScroll.ValueChanged
        Dim row As CVAlertRow
        Dim ySelectedRow As CVAlertRow = Nothing
        Dim pnl As Panel = Nothing
        Dim iTop As Integer
        Dim iHTop As Integer
        Dim x As Integer = VScroll.Value
        If x = 0 Then
            iHTop = 0
        Else
            ' Only rows of expanded sections can match, because collapsed rows carry ScrollValue 0
            ' and this branch runs only for positive values.
            For Each row In _Rows
                If row.ScrollValue = x Then
                    Select Case row.Alert.LinkType
                        Case ecv_ComponentType.Assumption
                            pnl = pnlAssumption
                        Case ecv_ComponentType.Attribute
                            pnl = pnlAttribute
                        Case ecv_ComponentType.Indicator
                            pnl = pnlIndicator
                    End Select
                    ' `iTop` is the row's top within `pnlAlerts`, found by adding its section
                    ' panel's offset.
                    iTop = row.Top + pnl.Top
                    iHTop = CInt(row.Tag)
                    ySelectedRow = row
                End If
            Next
            If Not ySelectedRow Is Nothing Then
                ' A row above the visible top gets its Tag offset. Otherwise the loop can run only
                ' when the row, or for a section's first row the row plus its header, is taller
                ' than `pnlScroll`. In that case it walks `_Ordered` from the start and stops at
                ' the selected row, so `iHTop` again ends as that row's Tag.
                If iTop < 0 - pnlAlerts.Top Then
                    iHTop = CInt(ySelectedRow.Tag)
                Else
                    Dim count As Integer = 0
                    row = CType(_Ordered.Item(0), CVAlertRow)
                    Do While Not row Is ySelectedRow AndAlso count < _Ordered.Count AndAlso iTop + ySelectedRow.Height - iHTop > pnlScroll.Height
                        row = CType(_Ordered.Item(count), CVAlertRow)
                        iHTop = CInt(row.Tag)
                        count += 1
                    Loop
                End If
            End If
        End If
        ' Example from the layout: at value 2 the indicator row with Tag 86 sets Top to -86, which
        ' shows the indicator header and then the row.
        pnlAlerts.Top = 0 - iHTop
    End Sub

    Private Sub pctAttrExpand_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pctAttrExpand.Click
        ' Toggles the section and redoes the layout; collapsing gives the section's rows
        ' ScrollValue 0 and so shrinks the scroll range.
        If _bAttrExpand Then
            pctAttrExpand.Image = _imgPlus
            _bAttrExpand = False
        Else
            pctAttrExpand.Image = _imgMinus
            _bAttrExpand = True
        End If
        LayoutPanels()
    End Sub

    Private Sub pctIndExpand_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pctIndExpand.Click
        If _bIndExpand Then
            pctIndExpand.Image = _imgPlus
            _bIndExpand = False
        Else
            pctIndExpand.Image = _imgMinus
            _bIndExpand = True
        End If
        LayoutPanels()
    End Sub

    Private Sub pctAsmpExpand_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pctAsmpExpand.Click
        If _bAsmpExpand Then
            pctAsmpExpand.Image = _imgPlus
            _bAsmpExpand = False
        Else
            pctAsmpExpand.Image = _imgMinus
            _bAsmpExpand = True
        End If
        LayoutPanels()
    End Sub

    Private Sub rdoAllAlerts_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rdoAllAlerts.CheckedChanged
        ' A change of display mode rebuilds the rows for the same scenario.
        If _bLoaded Then
            ShowScenario(_Scenario)
        End If
    End Sub

    Private Sub rdoActiveAlerts_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rdoActiveAlerts.CheckedChanged
        If _bLoaded Then
            ShowScenario(_Scenario)
        End If
    End Sub

    Private Sub _AppMan_AnalysisClosed(ByVal sender As Object) Handles _Analysis.AnalysisClosed
        ' Close passes through OnClosing, which closes the form only when the forms manager
        ' reports that the analysis is closing; the form is then disposed.
        Close()
        Me.Dispose()
    End Sub

    Private Sub _AnalysisEvents_ActiveMapChanged(ByVal sCurrentMapName As String, ByVal _
     sLastMapName As String) Handles _Analysis.ActiveMapChanged
        ' Renames entry 0 after the new active map. The selection is resolved again only when
        ' entry 0 is selected and the new map's name is one of the listed scenarios.
        cboScenario.Items.Item(0) = ResourceLoader.CreateString("str_activecomboitem", sCurrentMapName)
        If cboScenario.SelectedIndex = 0 AndAlso cboScenario.Items.Contains(sCurrentMapName) Then
            cboScenario_SelectedIndexChanged(cboScenario, EventArgs.Empty)
        End If
    End Sub

    Private Sub _AnalysisEvents_ClearAlerts(ByVal scenario As ICVScenario) Handles _Analysis.AlertsCleared
        Dim alerts As ArrayList = New ArrayList()
        ' Works on a copy because RemoveAlerts removes entries from this same recorded list while
        ' it iterates the list it is given.
        If Not _Alerts(scenario) Is Nothing Then
            alerts.AddRange(CType(_Alerts(scenario), ArrayList))
            RemoveAlerts(alerts, scenario)
        End If
    End Sub

    Private Sub _AnalysisEvents_AlertsActivated(ByVal activeAlerts As ArrayList, ByVal inactiveAlerts As ArrayList, ByVal scenario As ICVScenario) Handles _Analysis.AlertsActivated
        ' Inactive alerts are handled first, so an alert in both lists ends up shown as active; in
        ' all-alerts mode the inactive ones stay as dimmed rows.
        RemoveAlerts(inactiveAlerts, scenario)
        ShowAlerts(activeAlerts, scenario)
    End Sub

End Class
