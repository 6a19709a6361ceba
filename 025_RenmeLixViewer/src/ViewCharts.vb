' A window that shows one chart row per chart of an analysis, stacked vertically inside a panel
' that is scrolled one row at a time. The combo box picks the chart mode: the active scenario, all
' scenarios grouped by item, all scenarios grouped by scenario, or one named scenario. Each change
' of selection rebuilds every row from the stored chart list in that mode. Analysis events, the
' organize dialog, row expansion and outline resizing all lead back to the rebuild or the layout,
' which also recomputes the scroll range.
#Region "Imports statements"
Imports ESRI.ArcGIS.PublisherControls
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Drawing
Imports System.Collections
#End Region

Friend Class ViewCharts
    Inherits System.Windows.Forms.Form

    #Region "Class Member Declarations"
    Private _Rows As New ArrayList
    Private WithEvents _Analysis As ICVAnalysis
    Private _Charts As New ArrayList
    Private _Mode As ecv_ChartMode = ecv_ChartMode.ActiveScenario
    #End Region

    Public Sub New(ByVal analysis As ICVAnalysis)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Initialize(analysis)
    End Sub

    Private ReadOnly Property Analysis As ICVAnalysis
        Get
            Return _Analysis
        End Get
    End Property

    Private Sub Initialize(ByVal analysis As ICVAnalysis)
        Icon = ResourceLoader.LoadIcon("AnalysisViewer.ico")
        BackColor = ResourceLoader.GetColor("formbg")

        _Analysis = analysis

        ' The first three fixed entries map to indexes 0 to 2, and scenario names follow from
        ' index 3. Both ShowCharts and the selection handler rely on this order.
        cboScenario.Items.Clear()
        cboScenario.Items.Add("Active Scenario (" & analysis.ActiveMapName & ")")
        cboScenario.Items.Add("All Scenarios (Group By Item)")
        cboScenario.Items.Add("All Scenarios (Group By Scenario)")
        Dim scenario As ICVScenario
        For Each scenario In analysis.Scenarios
            cboScenario.Items.Add(scenario.Name)
        Next
    End Sub

    Public Sub ShowCharts(ByVal charts As ICollection, ByVal ChartMode As ecv_ChartMode, ByVal scenario As ICVScenario)
        _Charts = New ArrayList(charts)

        ' Resetting to -1 first makes the next assignment always change the index and so raise
        ' SelectedIndexChanged, even when the same mode is chosen again. The -1 pass itself
        ' returns early in the handler.
        cboScenario.SelectedIndex = -1
        Select Case ChartMode
            Case ecv_ChartMode.ActiveScenario
                cboScenario.SelectedIndex = 0

            Case ecv_ChartMode.AllByItem
                cboScenario.SelectedIndex = 1

            Case ecv_ChartMode.AllByScenario
                cboScenario.SelectedIndex = 2

            Case ecv_ChartMode.Scenario
                cboScenario.SelectedItem = scenario.Name
        End Select
    End Sub

    Private Sub ShowCharts(ByVal charts As ICollection)
        _Charts = New ArrayList(charts)
        ' The mode and selection stay unchanged, so the handler is called directly to rebuild the
        ' rows with the new list.
        cboScenario_SelectedIndexChanged(cboScenario, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Old rows are disposed before the new ones are built, and each new row gets the current
    ''' _Mode. The scenario is Nothing for the two all-scenario modes.
    ''' </summary>
    Private Sub MyShowCharts(ByVal charts As ICollection, ByVal scenario As ICVScenario)
        ClearRows()
        _Charts = New ArrayList(charts)
        Dim chart As ICVChart
        For Each chart In charts
            Me.AddChart(chart, _Mode, scenario)
        Next
        LayoutRows()
    End Sub

    Private Sub AddChart(ByVal chart As ICVChart, ByVal mode As ecv_ChartMode, ByVal scenario As ICVScenario)
        Dim row As New CVChartRow(_Analysis.Application.FormsManager)
        row.Chart = chart
        row.Expanded = True
        row.Horizontal = True
        row.Scenario = scenario

        row.ChartMode = mode
        row.Refresh()
        AddRow(row)
    End Sub

    Private Sub AddRow(ByVal row As CVChartRow)
        _Rows.Add(row)
        row.Width = pnlCharts.Width
        ' This handler is removed again in ClearRows. Each expand or collapse changes a row's
        ' height, so the rows are laid out again.
        AddHandler row.ExpandedChanged, New CVChartRow.ExpandedChangedEventHandler(AddressOf Row_ExpandedChanged)
        pnlCharts.Controls.Add(row)
    End Sub

    ''' <summary>
    ''' Each row's Top is the sum of the heights above it. The panel is then sized to the total
    ''' height so that scrolling can shift it upward.
    ''' </summary>
    Private Sub LayoutRows()
        Dim top As Integer
        Dim cnt As Integer
        Dim row As CVChartRow
        For Each row In _Rows
            row.Top = top
            row.Width = pnlCharts.Width

            'Allow the first row to be larger
            If top > pnlChartOutline.Height Then
                cnt = cnt + 1
            End If

            top += row.Height
        Next row
        pnlCharts.Height = top
        CalcScroll()
    End Sub

    Private Sub ClearRows()
        pnlCharts.Controls.Clear()
        Dim row As CVChartRow
        For Each row In _Rows
            RemoveHandler row.ExpandedChanged, AddressOf Row_ExpandedChanged
            row.Dispose()
        Next
        _Rows.Clear()
    End Sub

    ''' <summary>
    ''' Each row after the first whose bottom falls below the visible outline counts as one scroll
    ''' step. For example, an outline 300 high with rows 200, 150 and 150 gives bottoms of 200, 350
    ''' and 500, so two steps and a range of 0 to 2.
    ''' </summary>
    Private Sub CalcScroll()
        Dim cnt As Integer
        Dim sCnt As Integer
        Dim row As CVChartRow
        For Each row In _Rows
            If row.Bottom > pnlChartOutline.Height Then
                If cnt > 0 Then
                    'Allow the first row to be larger
                    sCnt += 1
                End If
            End If
            cnt += 1
        Next
        If sCnt = 0 Then
            ChartScroll.Value = 0
            ChartScroll.Enabled = False
        Else
            ' The value is clamped before Maximum is lowered so that it never lies above the new
            ' range.
            If ChartScroll.Value > sCnt Then ChartScroll.Value = sCnt
            ChartScroll.Maximum = sCnt
            ChartScroll.Enabled = True
        End If
    End Sub

    Private Sub Row_ExpandedChanged(ByVal sender As Object, ByVal e As EventArgs)
        LayoutRows()
    End Sub

    Private Sub ChartScroll_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ChartScroll.ValueChanged
        If ChartScroll.Value = 0 Then
            pnlCharts.Top = 0
        Else
            ' The scroll value is used as an index into _Rows, so the panel moves up until that
            ' row sits at the outline's top edge. In the example above, a value of 2 moves the
            ' panel up by 350.
            pnlCharts.Top = -CType(_Rows.Item(ChartScroll.Value), CVChartRow).Top
        End If
    End Sub

    Private Sub pnlChartOutline_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles pnlChartOutline.SizeChanged
        LayoutRows()
    End Sub


#Region "Analysis Event Handlers"
    Private Sub _AnalysisEvents_ActiveMapChanged(ByVal CurrentMapName As String, ByVal OldMapName As String) Handles _Analysis.ActiveMapChanged
        ' Only the active-scenario entry reacts to a map change, and only when the new map is a
        ' scenario. Its label is then rewritten in place.
        If cboScenario.SelectedIndex = 0 AndAlso Analysis.ActiveMapIsScenario Then
            'REPLACE text in active map label choice
            cboScenario.Items(0) = "Active Scenario (" & CurrentMapName & ")"

            MyShowCharts(_Charts, Analysis.Scenarios(CurrentMapName))
        End If
    End Sub

    Private Sub _AnalysisEvents_ComponentChanged(ByVal Chart As ICVChart) Handles _Analysis.ComponentChanged
        ' The analysis's full chart list replaces any organized list, and the rows are rebuilt in
        ' the currently selected mode.
        ShowCharts(_Analysis.Charts)
    End Sub
#End Region

    Private Sub cboScenario_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboScenario.SelectedIndexChanged
        If cboScenario.SelectedIndex < 0 Then Return
        If cboScenario.SelectedIndex = 0 Then
            _Mode = ecv_ChartMode.ActiveScenario
            If Analysis.ActiveMapIsScenario Then
                MyShowCharts(_Charts, Analysis.Scenarios(Analysis.ActiveMapName))
            Else
                ' When the active map is not a scenario, the base scenario is used instead.
                Dim bScen As ICVScenario = Analysis.Scenarios.BaseScenario
                MyShowCharts(_Charts, bScen)
            End If

        ElseIf cboScenario.SelectedIndex = 1 Then
            _Mode = ecv_ChartMode.AllByItem
            MyShowCharts(_Charts, Nothing)

        ElseIf cboScenario.SelectedIndex = 2 Then
            _Mode = ecv_ChartMode.AllByScenario
            MyShowCharts(_Charts, Nothing)

        Else
            _Mode = ecv_ChartMode.Scenario
            MyShowCharts(_Charts, Analysis.Scenarios(CStr(cboScenario.SelectedItem)))
        End If
    End Sub

    Private Sub btnOrganize_Click(sender As Object, e As EventArgs) Handles btnOrganize.Click
        ' The dialog edits the current list, and only an OK result replaces it and rebuilds the
        ' rows. Using disposes the dialog afterward.
        Using org As New OrganizeCharts(_Analysis)
            org.Charts = _Charts
            If org.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                ShowCharts(org.Charts)
            End If
        End Using
    End Sub
End Class
