' A settings dialog for a TimeScope analysis. It lets the user choose which analysis layers carry
' TimeScope settings, create or edit those settings through a wizard, run them, remove them and
' change the shared range assumption. OnLoad calls ShowTSA, which fills the assumption labels,
' loads the hide-reference-layers checkbox under a guard flag, resets orderings that have lost
' their order layer, and fills the list view. Each list item's Tag holds either a TimeScopeLayer
' or a plain ICVLayer, and the selection-driven handlers act according to that Tag's type. Every
' change is written into the TimeScopeSettings passed to the constructor, and the list is rebuilt
' after each change.
Imports RenmeLix.Analysis
Imports RenmeLix.Utility

Partial Public Class SettingsWindow

    ''' <summary>
    ''' Edits, runs and removals made in this form all go through this object and its Analysis.
    ''' </summary>
    Private _TSA As TimeScopeSettings
    Private _FormsMgr As ICVFormsManager
    ''' <summary>
    ''' True only while ShowTSA loads the checkbox from the settings, so that
    ''' chkHideRefLayers_CheckedChanged neither rebuilds the list nor writes the value back during
    ''' that load.
    ''' </summary>
    Private _bIgnoreCheck As Boolean

    Public Sub New(ByVal formsmgr As ICVFormsManager, ByVal tsa As TimeScopeSettings)
        _FormsMgr = formsmgr
        _TSA = tsa
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Must follow InitializeComponent, because it sets properties on the form and on the
        ' designer-created picture box.
        Initialize()
    End Sub

    Private Sub Initialize()
        Me.Icon = Resources.LoadIcon("CV.ico")
        Me.BackColor = Resources.GetColor("formbg")
        ' Index 2 is the same image index that ListLayers gives to TimeScope items.
        pctTSLayers.Image = ListImages.Images(2)
    End Sub

    ''' <summary>
    ''' Builds a read-only, unsortable grid style with five columns bound to TimeScope layer
    ''' properties; a DataGrid applies it only to a list whose name matches the
    ''' TimeScopeLayerCollection mapping name.
    ''' </summary>
    Private Function MakeTSLayerTableStyle() As DataGridTableStyle

        Dim colLayerCol As New DataGridStaticColumn
        With colLayerCol
            .MappingName = "LayerName"
            .Width = 100
            .ReadOnly = True
            .HeaderText = "Layer"
        End With

        Dim colStartYearCol As New DataGridStaticColumn
        With colStartYearCol
            .MappingName = "StartYear"
            .Width = 50
            .ReadOnly = True
            .HeaderText = "Start"
        End With

        Dim colEndYearCol As New DataGridStaticColumn
        With colEndYearCol
            .MappingName = "EndYear"
            .Width = 50
            .ReadOnly = True
            .HeaderText = "End"
        End With

        Dim colRateCol As New DataGridStaticColumn
        With colRateCol
            .MappingName = "RateDescription"
            .Width = 200
            .ReadOnly = True
            .HeaderText = "Rate"
        End With

        Dim colOrderCol As New DataGridStaticColumn
        With colOrderCol
            .MappingName = "OrderDescription"
            .Width = 200
            .ReadOnly = True
            .HeaderText = "Ordering"
        End With

        Dim TS As New DataGridTableStyle
        With TS
            .RowHeadersVisible = True
            .MappingName = "TimeScopeLayerCollection"
            .AllowSorting = False
            .GridLineColor = Color.Gray
            .GridLineStyle = DataGridLineStyle.Solid
            .GridColumnStyles.Add(colLayerCol)
            .GridColumnStyles.Add(colStartYearCol)
            .GridColumnStyles.Add(colEndYearCol)
            .GridColumnStyles.Add(colRateCol)
            .GridColumnStyles.Add(colOrderCol)
        End With

        Return TS
    End Function

    Private Sub ListLayers()
        ' Every item's Tag is a non-null layer object, so passing Nothing leaves all rebuilt items
        ' unselected.
        ListLayers(Nothing)
    End Sub

    ''' <summary>
    ''' Lists the analysis's layers: a TimeScope layer (image 2) with its dates, rate and ordering, and
    ''' each other layer (image 1 dynamic, 0 static) unless reference layers are hidden. The item
    ''' holding obj is selected.
    ''' </summary>
    Private Sub ListLayers(ByVal obj As Object)
        Dim item As ListViewItem
        lstLayers.Items.Clear()
        ' The outer loop keeps the list in the analysis's layer order, and the inner loop finds
        ' that layer's TimeScope settings by ArcLayerID.
        For Each layer As ICVLayer In _TSA.Analysis.Layers
            Dim tsLayer As TimeScopeLayer = Nothing
            For Each oLayer As TimeScopeLayer In _TSA.Layers
                ' No Exit For, so if two TimeScope layers share an ArcLayerID, the later one in
                ' _TSA.Layers is the one listed.
                If oLayer.ArcLayerID = layer.ArcLayerID Then tsLayer = oLayer
            Next
            If Not tsLayer Is Nothing Then
                item = New ListViewItem(New String() {tsLayer.LayerName, tsLayer.StartDate.ToString, tsLayer.EndDate.ToString, tsLayer.RateDescription, tsLayer.OrderDescription}, 2)
                item.Tag = tsLayer
            ElseIf chkHideRefLayers.Checked Then
                ' A layer without TimeScope settings counts as a reference layer and is left out
                ' while the box is checked.
                Continue For
            Else
                item = New ListViewItem(CType(layer, ICVAnalysisComponent).Name, If(layer.IsDynamic, 1, 0))
                item.Tag = layer
            End If
            lstLayers.Items.Add(item)
            ' Selection is set after the item is added and compares references, so a caller can
            ' reselect an object across a rebuild.
            item.Selected = item.Tag Is obj
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing when no item's Tag is the same reference as obj.
    ''' </summary>
    Private Function FindListItem(ByVal obj As Object) As ListViewItem
        For Each lstItem As ListViewItem In lstLayers.Items
            If lstItem.Tag Is obj Then
                Return lstItem
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Splits the selection by Tag type, so handlers can tell configured TimeScope layers apart
    ''' from plain analysis layers.
    ''' </summary>
    Private Function GetSelectedTSLayers() As ArrayList
        Dim oArrayList As New ArrayList

        ' Put selected listview items into arraylist
        For Each oLvItem As ListViewItem In lstLayers.SelectedItems
            If TypeOf oLvItem.Tag Is TimeScopeLayer Then
                oArrayList.Add(oLvItem.Tag)
            End If
        Next
        Return oArrayList
    End Function

    Private Function GetSelectedCVLayers() As ArrayList
        Dim oArrayList As New ArrayList

        ' Put selected listview items into arraylist
        For Each oLvItem As ListViewItem In lstLayers.SelectedItems
            If TypeOf oLvItem.Tag Is ICVLayer Then
                oArrayList.Add(oLvItem.Tag)
            End If
        Next
        Return oArrayList
    End Function


    ''' <summary>
    ''' Returns True when the layer is already dynamic, or when the user accepts and
    ''' MakeLayerDynamic succeeds. No is the default button, and a refusal or an exception returns
    ''' False.
    ''' </summary>
    Private Function CheckDynamic(ByVal layer As ICVLayer) As Boolean

        If Not layer.IsDynamic Then
            If MessageBox.Show("The layer '" & CType(layer, ICVAnalysisComponent).Name & "' " & _
                               "must be dynamic in order to use TimeScope.  Do you want to make " & _
                               "this layer dynamic now?", "TimeScope", _
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
                               MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                Try
                    _TSA.Analysis.MakeLayerDynamic(layer)
                    ' Updates only the icon to the dynamic image instead of rebuilding the whole
                    ' list.
                    FindListItem(layer).ImageIndex = 1
                    Return True
                Catch ex As Exception
                    Util.ShowError(ex)
                    Return False
                End Try
            Else
                Return False
            End If
        Else
            Return True
        End If
    End Function

    Private Sub ShowTSAssumption()
        Dim oAssumpt As ICVAssumption = _TSA.Assumption
        ' With an assumption, the labels come from its range; without one, they fall back to the
        ' settings' own year range, increment and units.
        If Not (oAssumpt Is Nothing) Then
            Dim cr As ICVContinuousRange = CType(oAssumpt.Range, ICVContinuousRange)
            lblMinYear.Text = cr.Minimum.ToString
            lblMaxYear.Text = cr.Maximum.ToString
            lblIncrement.Text = cr.Increment.ToString
            lblUnits.Text = CType(oAssumpt, ICVElement).Units

        Else
            ' No Assumption in Analysis
            lblMinYear.Text = _TSA.MinYear.ToString
            lblMaxYear.Text = _TSA.MaxYear.ToString
            lblIncrement.Text = _TSA.Increment.ToString
            lblUnits.Text = _TSA.Units

        End If
    End Sub

    Private Sub ShowTSA()
        ShowTSAssumption()

        ' The flag wraps the assignment because setting Checked raises CheckedChanged.
        _bIgnoreCheck = True
        chkHideRefLayers.Checked = _TSA.HideReferenceLayers
        _bIgnoreCheck = False

        ' Phasing-layer and proximity orderings need an OrderLayer. Any that have none are
        ' switched to Random in the settings themselves, not just on screen, before the list is
        ' drawn.
        For Each oLayer As TimeScopeLayer In _TSA.Layers
            If oLayer.OrderType = ecv_TSOrderType.PhasingLayer OrElse _
               oLayer.OrderType = ecv_TSOrderType.Proximity Then
                If oLayer.OrderLayer Is Nothing Then
                    oLayer.OrderType = ecv_TSOrderType.Random
                End If
            End If
        Next

        ListLayers()

    End Sub

    ''' <summary>
    ''' A False result from RunLayer shows _TSA.ErrorMessage, while exceptions go to Util.ShowError.
    ''' Finally restores the cursor on every path.
    ''' </summary>
    Private Sub Run(ByVal layer As TimeScopeLayer)

        Try
            Cursor.Current = Windows.Forms.Cursors.WaitCursor
            If Not _TSA.RunLayer(layer) Then
                MessageBox.Show(_TSA.ErrorMessage, "TimeScope Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As System.Exception
            Util.ShowError(ex)
        Finally
            Cursor.Current = Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Starts a new TimeScopeLayer for a plain layer, with dates defaulting to the settings' full
    ''' MinYear..MaxYear span. The layer is added to _TSA.Layers only if the wizard returns OK, so
    ''' cancelling discards it.
    ''' </summary>
    Private Sub EditLayer(ByVal layer As ICVLayer)
        Dim oTimeScopeLayer As TimeScopeLayer = Nothing
        If Not CheckDynamic(layer) Then
            Exit Sub
        End If
        oTimeScopeLayer = New TimeScopeLayer(_TSA)
        oTimeScopeLayer.StartDate = _TSA.MinYear
        oTimeScopeLayer.EndDate = _TSA.MaxYear
        oTimeScopeLayer.ArcLayerID = layer.ArcLayerID
        EditLayer(oTimeScopeLayer)
    End Sub

    ''' <summary>
    ''' Used for both new and existing layers. The Contains check keeps an edited layer from being
    ''' added twice.
    ''' </summary>
    Private Sub EditLayer(ByVal layer As TimeScopeLayer)
        Dim w As TSLayerWizard = Nothing

        w = New TSLayerWizard(_FormsMgr, layer, _TSA)

        If w.ShowDialog() = DialogResult.OK Then
            _TSA.Analysis.Dirty = True
            If Not _TSA.Layers.Contains(layer) Then
                _TSA.Layers.Add(layer)
            End If

            If w.RunNow Then
                ' The run is bracketed by DecisionToolStart and DecisionToolFinish under the
                ' TimeScope tool name.
                _TSA.Analysis.DecisionToolStart(TimeScopeDecisionTool.ToolName)
                ' Need to let the layer properties be changed on the active map
                ' by doing a DoEvents
                Application.DoEvents()
                Run(layer)
                _TSA.Analysis.DecisionToolFinish(TimeScopeDecisionTool.ToolName, True)
            End If
            ListLayers()
        End If
        ' Disposed whether the wizard returned OK or not, because a form shown with ShowDialog is
        ' not disposed on close.
        w.Dispose()
    End Sub
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        ShowTSA()
    End Sub

    ''' <summary>
    ''' Wired to btnClose; the dialog closes with OK, and no other state is touched here.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs each selected TimeScope layer in turn. Plain layers in the selection are skipped, and
    ''' the list is not rebuilt.
    ''' </summary>
    Private Sub btnRunLayer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRunLayer.Click
        Dim oArrayList As ArrayList = GetSelectedTSLayers()

        For Each oTSLayer As TimeScopeLayer In oArrayList
            Run(oTSLayer)
        Next
    End Sub

    Private Sub btnEditLayer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditLayer.Click
        Dim lvItem As ListViewItem = Nothing
        Try
            ' Edits only the first selected item. Its Tag type picks the overload: a plain layer
            ' gets new settings, and a TimeScope layer is edited in place.
            lvItem = lstLayers.SelectedItems(0)
            If TypeOf lvItem.Tag Is ICVLayer Then
                EditLayer(CType(lvItem.Tag, ICVLayer))
            ElseIf TypeOf lvItem.Tag Is TimeScopeLayer Then
                EditLayer(CType(lvItem.Tag, TimeScopeLayer))
            End If
        Catch ex As System.Exception
            Util.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' For example, two TimeScope layers plus one plain layer enable Run and Remove but not Edit.
    ''' One plain layer alone enables only Edit, and two plain layers enable nothing.
    ''' </summary>
    Private Sub lstLayers_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstLayers.SelectedIndexChanged
        Dim oArrayList As ArrayList = GetSelectedTSLayers()
        Dim oCVArrayList As ArrayList = GetSelectedCVLayers()

        btnEditLayer.Enabled = False
        btnRemove.Enabled = False
        btnRunLayer.Enabled = False

        If oArrayList.Count > 0 Then
            btnRunLayer.Enabled = True
            btnRemove.Enabled = True
            If oArrayList.Count = 1 Then
                btnEditLayer.Enabled = True
            End If
        Else
            If oCVArrayList.Count = 1 Then
                btnEditLayer.Enabled = True
            End If
        End If
    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        Dim bRemoveIndicators As Boolean = False
        If MessageBox.Show("This will remove TimeScope information and symbology " & _
                           "from the selected layers.  Are you sure you want to continue?", _
                           "TimeScope", MessageBoxButtons.YesNo, _
                           MessageBoxIcon.Question) = DialogResult.Yes Then
            For Each oLayer As TimeScopeLayer In GetSelectedTSLayers()
                ' Reset for each layer, so declining indicator removal for one layer does not
                ' carry over to the next.
                bRemoveIndicators = True
                If oLayer.ReportType = ecv_TimeScopeReportType.Indicator Then
                    If MessageBox.Show("The layer '" & oLayer.LayerName & "' has indicators " & _
                                       "that are used to report TimeScope results.  Do you " & _
                                       "want to remove these indicators from the analysis?", _
                                       "TimeScope", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> _
                                       DialogResult.Yes Then
                        bRemoveIndicators = False
                    End If
                End If

                ' Removal applies to the analysis's active map, and the list is rebuilt once after
                ' all selected layers are removed.
                _TSA.RemoveLayer(oLayer, _TSA.Analysis.ActiveMapName, bRemoveIndicators)
            Next
            ListLayers()
        End If

    End Sub


    Private Sub chkHideRefLayers_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHideRefLayers.CheckedChanged
        ' ListLayers reads the checkbox directly, so the list reflects the new state before the
        ' setting is stored.
        If Not _bIgnoreCheck Then
            ListLayers()
            _TSA.HideReferenceLayers = chkHideRefLayers.Checked
        End If
    End Sub


    Private Sub btnEditAssumption_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditAssumption.Click
        Dim EA As AnalysisUI.EditAssumption
        Dim oCR As ICVContinuousRange = Nothing
        Dim dMin As Double = 0
        Dim dMax As Double = 0

        ' SetupAnalysis is expected to create the assumption, since the code below uses
        ' _TSA.Assumption without checking it.
        If _TSA.Assumption Is Nothing Then
            _TSA.SetupAnalysis()
        End If
        EA = New AnalysisUI.EditAssumption(_TSA.Analysis.Application.FormsManager)
        oCR = CType(_TSA.Assumption.Range, ICVContinuousRange)
        ' The old bounds are captured before the dialog so that a change can be detected
        ' afterwards.
        dMin = oCR.Minimum
        dMax = oCR.Maximum

        EA.Assumption = _TSA.Assumption
        EA.InitialTab = AnalysisUI.EditAssumptionTabs.eatRangeTab
        If EA.ShowDialog() = DialogResult.OK Then
            ShowTSAssumption()
            oCR = CType(_TSA.Assumption.Range, ICVContinuousRange)
            If oCR.Minimum <> dMin OrElse oCR.Maximum <> dMax Then
                Dim aLayers As New ArrayList
                For Each oLayer As TimeScopeLayer In _TSA.Layers
                    ' For example, a range changed from 2000–2030 to 2005–2030 collects a layer
                    ' starting in 2000, but not a layer ending in 2030, because the maximum did
                    ' not change. With ElseIf, a layer matching both tests is collected once.
                    If dMin <> oCR.Minimum AndAlso oLayer.StartDate = dMin Then
                        aLayers.Add(oLayer)
                    ElseIf dMax <> oCR.Maximum AndAlso oLayer.EndDate = dMax Then
                        aLayers.Add(oLayer)
                    End If
                Next
                If aLayers.Count > 0 Then
                    If MessageBox.Show("One or more layers are using the old assumption values " & _
                                       "as their start or end dates.  Do you want to change the " & _
                                       "dates to the new values, and re-run TimeScope for these " & _
                                       "layers?", "TimeScope", MessageBoxButtons.YesNo, _
                                       MessageBoxIcon.Question) = DialogResult.Yes Then

                        For Each oLayer As TimeScopeLayer In aLayers
                            ' Both dates are tested again, because a layer collected for its start
                            ' may also end on the old maximum. When a bound is unchanged, the new
                            ' value equals the old one and the assignment changes nothing.
                            If oLayer.StartDate = dMin Then
                                oLayer.StartDate = oCR.Minimum
                            End If

                            If oLayer.EndDate = dMax Then
                                oLayer.EndDate = oCR.Maximum
                            End If
                            ' Each updated layer is re-run immediately, and the list is rebuilt
                            ' once at the end to show the new dates.
                            Run(oLayer)
                        Next
                        ListLayers()
                    End If
                End If
            End If
        End If
    End Sub


    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        ' The topic is a path relative to the help file that CVHtmlHelper opens.
        OnHelp("TimeScope\Setting_up_a_TimeScope_analysis\Setting_up_a_TimeScope_analysis.htm")
    End Sub

    Private Sub lstLayers_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstLayers.DoubleClick
        ' A double click behaves exactly like pressing Edit on the current selection.
        btnEditLayer_Click(btnEditLayer, EventArgs.Empty)
    End Sub

    Private Sub OnHelp(ByVal topic As String)
        CVHtmlHelper.DisplayTopic(topic)
    End Sub

End Class
