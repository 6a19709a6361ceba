' A dialog that shows a chart's title, subtitle, display options, chart type and item colors, and
' writes the user's edits back to the chart. The constructor stores the forms manager and chart
' before Initialize runs. ShowChart then fills the controls and the item list from the chart. OnOK
' copies back only the settings that differ from the chart, applying colors only when the color
' combo was changed. It closes the dialog and then raises a component-changed notification if
' anything was written. Other buttons close the dialog and open either an assumptions view or the
' info view for the selected item.
Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.AnalysisViewer.SystemUtilities
Imports ESRI.ArcGIS.Geodatabase
Imports RenmeLix.Viewer.AnalysisViewer
Imports RenmeLix.Viewer.Utilities

Partial Friend Class ChartInfo

    ''' <summary>
    ''' The chart must be stored before Initialize, because Initialize fills the controls only when
    ''' a chart is present.
    ''' </summary>
    Public Sub New(ByVal formsmgr As ICVFormsManager, ByVal chart As ICVChart)

        _FormsMgr = formsmgr
        _Chart = chart
        InitializeComponent()
        Initialize()

    End Sub

    Private _Chart As ICVChart
    Private _FormsMgr As ICVFormsManager
    ''' <summary>
    ''' Becomes True when the user picks a scheme in cboColor, and is reset at the end of ShowChart;
    ''' OnOK overwrites item colors only while it is True.
    ''' </summary>
    Private _bColorChanged As Boolean

    ''' <summary>
    ''' Assigning a chart refreshes every control at once and discards any pending color change.
    ''' </summary>
    Public Property Chart() As ICVChart
        Get
            Return _Chart
        End Get
        Set(ByVal Value As ICVChart)
            _Chart = Value
            Me.ShowChart()
        End Set
    End Property

    Private Sub Initialize()

        Icon = ResourceLoader.LoadIcon("AnalysisViewer.ico")
        BackColor = ResourceLoader.GetColor("formbg")

        ' The color combo is initialized before ShowChart assigns its selected scheme.
        Call cboColor.Initialize()

        If Not (_Chart Is Nothing) Then
            Me.ShowChart()
        End If

    End Sub

    Private Sub ShowChart()

        Dim mem As ICVChartItem
        Dim colorlist As New ArrayList

        lblChartName.Text = _Chart.Name
        lblSubtitle.Text = _Chart.Subtitle

        chk3D.Checked = _Chart.Chart3D
        chkLegend.Checked = _Chart.ShowLegend
        chkValues.Checked = _Chart.ShowValues
        cboChartType.SelectedIndex = Me.IndexOfChartType(_Chart.Type)

        ' Colors are collected in item order, so entry i of the "Defined" scheme is the current
        ' color of item i, and OnOK can write them back unchanged by position.
        For Each mem In Chart.Items
            colorlist.Add(mem.Color)
        Next
        ' default everything to defined
        Me.cboColor.SelectedScheme = New CVColorScheme("Defined", colorlist)

        ' build the list of items
        Call ShowItems()

        ' Cleared last so that any SelectedIndexChanged raised by assigning the scheme above is
        ' not treated as a user change.
        _bColorChanged = False

    End Sub

    Private Sub ShowItems()

        Me.SuspendLayout()

        lstItems.Items.Clear()
        Dim memitem As System.Windows.Forms.ListViewItem
        Dim mem As ICVChartItem
        ' Rows are added in the same order as Chart.Items, so a row's Index is its item's
        ' position, which btnViewItem_Click relies on. Elements that are neither indicators nor
        ' assumptions get no type column.
        For Each mem In _Chart.Items
            memitem = lstItems.Items.Add(mem.Element.Name)
            Select Case mem.Element.ComponentType
                Case ecv_ComponentType.Indicator
                    memitem.SubItems.Add("Indicator")
                Case ecv_ComponentType.Assumption
                    memitem.SubItems.Add("Assumption")
            End Select
        Next

        Me.ResumeLayout()


    End Sub

    Private Sub OnOK()

        Dim bChanged As Boolean = False

        ' color scheme

        If Me._bColorChanged Then
            Dim colorscheme As CVColorScheme = Me.cboColor.SelectedScheme

            Dim mem As ICVChartItem
            Dim iCounter As Integer
            ' iCounter starts at 0, so item 0 gets scheme(0), item 1 gets scheme(1), and so on.
            For Each mem In Me.Chart.Items
                mem.Color = colorscheme(iCounter)
                iCounter += 1
            Next
            bChanged = True
        End If

        ' chart type
        If ChartTypeOfIndex(cboChartType.SelectedIndex) <> _Chart.Type Then
            _Chart.Type = ChartTypeOfIndex(cboChartType.SelectedIndex)
            bChanged = True
        End If

        'chart3d
        If _Chart.Chart3D <> chk3D.Checked Then
            _Chart.Chart3D = chk3D.Checked
            bChanged = True
        End If
        'showlegend
        If _Chart.ShowLegend <> chkLegend.Checked Then
            _Chart.ShowLegend = chkLegend.Checked
            bChanged = True
        End If
        'showvalues
        If _Chart.ShowValues <> chkValues.Checked Then
            _Chart.ShowValues = chkValues.Checked
            bChanged = True
        End If

        ' The dialog is closed before the notification is raised, so listeners react after the
        ' form is gone.
        Me.DialogResult = DialogResult.OK
        Me.Close()

        If bChanged Then
            _FormsMgr.Analysis.RaiseComponentChanged(Me.Chart)
        End If

    End Sub

    Private Sub OnHelp(ByVal iTopic As Int32)

        CVHtmlHelper.DisplayTopic(iTopic, 0)

    End Sub

    Private Sub ViewAssumptions()
        ' Closes with Cancel first, so edits made in this dialog are not applied.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()

        Dim listAssumpComp As New ArrayList
        Dim listImportComp As New ArrayList
        Dim listAssumps As New ArrayList
        Dim oAssump As ICVAssumption
        Dim mem As ICVChartItem
        Try
            ' first build a list of all elements (assumptions, or elements with precedent assumptions)
            For Each mem In Chart.Items
                If mem.Element.ComponentType = ecv_ComponentType.Assumption Then
                    listAssumpComp.Add(mem.Element)
                End If
                ' Adds the assumptions each element depends on, so an item that is itself an
                ' assumption can be listed more than once at this point.
                listAssumpComp.AddRange(mem.Element.GetLinked(ecv_LinkType.Precedents, Nothing, ecv_ComponentType.Assumption, False).GetComponentList)
            Next
            ' now build a list of all assumptions, making sure we have distinct values
            For Each oAssump In listAssumpComp
                ' Removes repeats, for example two items sharing precedent assumption A contribute
                ' A twice to listAssumpComp but once to listAssumps.
                If Not listAssumps.Contains(oAssump) Then
                    listAssumps.Add(oAssump)
                End If
            Next
            ' oAssump stays Nothing when nothing was collected, and in that case no assumptions
            ' form is shown.
            If Not (oAssump Is Nothing) Then
                Dim assumpform As ViewAssumptions = CType(_FormsMgr.GetForm(ecv_Form.AssumptionControl), ViewAssumptions)
                assumpform.ShowAssumptions(listAssumps)
                assumpform.Show(_FormsMgr.AppWindow)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub


    ''' <summary>
    ''' Positions 0 to 5 must match the combo order and mirror ChartTypeOfIndex. Any other type
    ''' falls through and returns 0, selecting the first entry.
    ''' </summary>
    Private Function IndexOfChartType(ByVal ChartType As ecv_ChartType) As Integer

        Select Case ChartType
            Case ecv_ChartType.Point
                Return 0
            Case ecv_ChartType.Bar
                Return 1
            Case ecv_ChartType.Line
                Return 2
            Case ecv_ChartType.Pie
                Return 3
            Case ecv_ChartType.Doughnut
                Return 4
            Case ecv_ChartType.Stacked
                Return 5
        End Select

    End Function
    ''' <summary>
    ''' An index outside 0 to 5, such as -1 with no selection, falls through and returns the enum's
    ''' zero value.
    ''' </summary>
    Private Function ChartTypeOfIndex(ByVal iIndex As Integer) As ecv_ChartType

        Select Case iIndex
            Case 0
                Return ecv_ChartType.Point
            Case 1
                Return ecv_ChartType.Bar
            Case 2
                Return ecv_ChartType.Line
            Case 3
                Return ecv_ChartType.Pie
            Case 4
                Return ecv_ChartType.Doughnut
            Case 5
                Return ecv_ChartType.Stacked
        End Select

    End Function

#Region " Control Event Handlers "

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Call OnOK()

    End Sub

    Private Sub btnModifyAssumptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Call ViewAssumptions()

    End Sub

    Private Sub cboColor_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboColor.SelectedIndexChanged

        _bColorChanged = True

    End Sub

    ''' <summary>
    ''' The form disposes itself when closed, so an instance cannot be shown again after Close.
    ''' </summary>
    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)

        Me.Dispose()
        MyBase.OnClosed(e)

    End Sub

#End Region

    Private Sub btnViewItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If lstItems.SelectedItems.Count > 0 Then
            ' Items is copied into an ArrayList so that the selected row's Index can pick the
            ' matching chart item.
            Dim elem As ICVElement = CType((New ArrayList(_Chart.Items))(lstItems.SelectedItems(0).Index), ICVChartItem).Element
            Me.Close()
            ' Lets the closing dialog process pending messages before the info view opens.
            System.Windows.Forms.Application.DoEvents()
            AnalysisViewer.Instance.ViewInfo(elem)
        End If
    End Sub
End Class
