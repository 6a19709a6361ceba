''' <summary>
''' Modal dialog that lets the user choose which charts of an analysis to keep and in what order,
''' narrowing the candidates by category, indicator or assumption. Callers may preset the filters
''' and the chosen charts through the public properties before the form loads. OnLoad then fills the
''' three combo boxes, runs Filter once and, through OrderListItems, lists the preset charts first
''' and checked. _Charts and the rows of lstCharts are kept index-for-index in step by ShowCharts
''' and the move methods, so a row's Index finds its chart. On OK the checked rows are copied into
''' _Checked, which the Charts property returns; combo changes after load rerun Filter and empty
''' _Checked.
''' </summary>
Friend Class OrganizeCharts
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' While True, Filter does nothing; OnLoad sets it around filling the combo boxes.
    ''' </summary>
    Dim _bHoldFilter As Boolean = False
    Dim _Indicator As ICVIndicator
    Dim _Assumption As ICVAssumption
    Dim _sCategory As String
    ''' <summary>
    ''' Charts currently listed, in display order; entry i is the chart shown in row i of lstCharts.
    ''' </summary>
    Dim _Charts As ArrayList
    ''' <summary>
    ''' Holds the caller's preset selection before load, then the rows checked on OK; the Charts
    ''' property returns it.
    ''' </summary>
    Dim _Checked As New ArrayList
    ''' <summary>
    ''' False until OnLoad finishes; the combo handlers and the Charts setter only refilter or
    ''' reorder once it is True.
    ''' </summary>
    Dim _bLoaded As Boolean = False
    ''' <summary>
    ''' Set by the Charts setter so the next CheckListItems checks only charts in _Checked instead
    ''' of every row; CheckListItems resets it.
    ''' </summary>
    Dim _bUserChecked As Boolean
    Dim _Analysis As ICVAnalysis
    ''' <summary>
    ''' Makes lstCharts_ItemCheck return at once while that handler sets the other rows itself, so
    ''' those changes don't re-enter it.
    ''' </summary>
    Dim _bIgnoreCheck As Boolean = False

    Public Sub New(ByVal analysis As ICVAnalysis)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Only stores the analysis and sets localized texts; the combo boxes and chart list are
        ' filled in OnLoad.
        Initialize(analysis)
    End Sub

    Private Sub Initialize(ByVal analysis As ICVAnalysis)
        _Analysis = analysis
        Me.Icon = ResourceLoader.LoadIcon("AnalysisViewer.ico")
        Me.BackColor = ResourceLoader.GetColor("formbg")

        Me.Text = ResourceLoader.LoadString("title_organizecharts")
        lblAsmpTitle.Text = ResourceLoader.LoadString("title_selectchartsthat")
        lblCategory.Text = ResourceLoader.LoadString("str_chartsincategory")
        lblIndicator.Text = ResourceLoader.LoadString("str_containindicator")
        lblAttribute.Text = ResourceLoader.LoadString("str_containassumption")
        lblSpecific.Text = ResourceLoader.LoadString("str_selectspecificcharts")
        colChart.Text = ResourceLoader.LoadString("str_chart")
        btnOK.Text = ResourceLoader.LoadString("btn_ok")
        btnCancel.Text = ResourceLoader.LoadString("btn_cancel")
    End Sub

    Private ReadOnly Property Analysis() As ICVAnalysis
        Get
            Return _Analysis
        End Get
    End Property

    Public Property Assumption() As ICVAssumption
        Get
            Return _Assumption
        End Get
        Set(ByVal value As ICVAssumption)
            _Assumption = value
            ' Nothing selects the "All" entry at index 0, but only once the combo has been filled;
            ' before OnLoad only the field is stored, and PopulateAssumptions later selects the
            ' entry whose object is the same reference.
            If value Is Nothing Then
                If cboAssumption.Items.Count > 0 Then cboAssumption.SelectedIndex = 0
            Else
                cboAssumption.Text = value.Name
            End If
        End Set
    End Property

    Public Property Indicator() As ICVIndicator
        Get
            Return _Indicator
        End Get
        Set(ByVal value As ICVIndicator)
            _Indicator = value
            If value Is Nothing Then
                If cboIndicator.Items.Count > 0 Then cboIndicator.SelectedIndex = 0
            Else
                cboIndicator.Text = value.Name
            End If
        End Set
    End Property

    Public Property Category() As String
        Get
            Return _sCategory
        End Get
        Set(ByVal value As String)
            ' Nothing is stored as "", the same value the category handler stores for the "All"
            ' entry.
            If value Is Nothing Then
                _sCategory = ""
            Else
                _sCategory = value
            End If
            If value Is Nothing OrElse value.Length = 0 Then
                If cboCategory.Items.Count > 0 Then cboCategory.SelectedIndex = 0
            Else
                cboCategory.Text = value
            End If
        End Set
    End Property

    Public Property Charts() As ArrayList
        Get
            Return _Checked
        End Get
        Set(ByVal value As ArrayList)
            ' The caller's charts are copied in, so later changes to the caller's list don't alter
            ' _Checked.
            _Checked.Clear()
            _Checked.AddRange(value)
            _bUserChecked = True

            ' Before load nothing is listed yet; OnLoad's first Filter goes through OrderListItems
            ' and applies this selection then.
            If _bLoaded Then
                OrderListItems()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Pairs each chart with its row by position, so _Charts and lstCharts must already match. With
    ''' _bUserChecked False every row ends up checked.
    ''' </summary>
    Private Sub CheckListItems()
        Dim chart As ICVChart, nIndex As Integer = 0
        For Each chart In _Charts
            If _bUserChecked = False OrElse _Checked.Contains(chart) Then
                lstCharts.Items(nIndex).Checked = True
            Else
                lstCharts.Items(nIndex).Checked = False
            End If
            nIndex += 1
        Next chart
        _bUserChecked = False
    End Sub

    Private Sub OrderListItems()
        Dim chart As ICVChart, sorted As New ArrayList

        ' Charts in _Checked come first in their own order, even ones the current filter would not
        ' list, followed by the other listed charts in their existing order. Example: _Checked [C,
        ' A] and _Charts [A, B, C] give [C, A, B], and CheckListItems then checks C and A and
        ' unchecks B.
        sorted.AddRange(_Checked)
        For Each chart In _Charts
            If Not sorted.Contains(chart) Then
                sorted.Add(chart)
            End If
        Next chart

        _Charts = sorted
        ShowCharts()
        CheckListItems()
    End Sub

    Private Sub FilterCheckedCharts()
        _Checked.Clear()
        Dim item As ListViewItem
        For Each item In lstCharts.Items
            If item.Checked Then
                ' Row Index is a valid _Charts index because ShowCharts, MoveUp and MoveDown
                ' change both lists together.
                _Checked.Add(_Charts.Item(item.Index))
            End If
        Next item
    End Sub

    Private Sub Filter()
        Dim chart As ICVChart, charts As ArrayList

        If _bHoldFilter = False Then
            charts = New ArrayList

            ' Rebuilds the candidate list from every chart of the analysis, so moves made before a
            ' filter change are lost.
            For Each chart In Analysis.Charts
                If IncludeChart(chart) Then
                    charts.Add(chart)
                End If
            Next chart
            _Charts = charts
            ' The first run, from OnLoad, goes through OrderListItems so the preset selection
            ' leads and is checked; later runs just list the matches, all checked.
            If Not _bLoaded Then
                OrderListItems()
            Else
                ShowCharts()
            End If
            ' After any refilter _Checked stays empty until OK rebuilds it from the check boxes.
            _Checked.Clear()
        End If
    End Sub

    Private Sub ShowCharts()
        Dim chart As ICVChart

        lstCharts.Items.Clear()
        For Each chart In _Charts
            ' Every row starts checked; CheckListItems may uncheck rows afterwards.
            lstCharts.Items.Add(chart.Name).Checked = True
        Next chart
    End Sub

    Private Function IncludeChart(ByVal chart As ICVChart) As Boolean
        Dim item As ICVChartItem
        Dim bInclude As Boolean = False
        ' The loop does not stop early, so the result is True if any item of the chart matches. A
        ' chart without items is never included.
        For Each item In chart.Items
            ' An indicator or assumption choice takes precedence; the category is only tested when
            ' both of those combos are on "All".
            If (cboAssumption.SelectedIndex > 0 OrElse cboIndicator.SelectedIndex > 0) Then
                ' Elements are compared by reference with the selected objects, not by name.
                If item.Element Is _Assumption Or item.Element Is _Indicator Then
                    bInclude = True
                End If
            ElseIf cboCategory.SelectedIndex > 0 Then
                If item.Element.Category = _sCategory Then
                    bInclude = True
                End If
            Else
                bInclude = True
            End If
        Next item

        Return bInclude
    End Function

    Private Sub PopulateCategories()
        Dim sCategory As String, nSelected As Integer
        cboCategory.Items.Clear()
        cboCategory.Items.Add(ResourceLoader.LoadString("str_all"))

        For Each sCategory In Analysis.Categories.CategoryNames
            If sCategory = _sCategory Then
                ' Items.Count before the Add is the index this name is about to get, e.g. the
                ' first category after "All" gets 1. If no name matches, nSelected stays 0, the
                ' "All" entry.
                nSelected = cboCategory.Items.Count
            End If
            cboCategory.Items.Add(sCategory)
        Next sCategory

        ' Clear leaves the selection at -1, so this assignment always raises SelectedIndexChanged,
        ' and the handler resets _sCategory from the chosen entry.
        cboCategory.SelectedIndex = nSelected
    End Sub

    Private Sub PopulateIndicators()
        ' add the indicators, select the current
        Dim indicator As ICVIndicator, nSelected As Integer
        cboIndicator.Items.Clear()
        cboIndicator.Items.Add(ResourceLoader.LoadString("str_all"))

        For Each indicator In Analysis.Indicators
            ' Matched by reference; the handler later looks the indicator up again by its
            ' displayed name.
            If indicator Is _Indicator Then
                nSelected = cboIndicator.Items.Count
            End If
            cboIndicator.Items.Add(indicator.Name)
        Next indicator

        cboIndicator.SelectedIndex = nSelected
    End Sub

    Private Sub PopulateAssumptions()
        ' add the assumptions, select the current
        Dim assumption As ICVAssumption, nSelected As Integer
        cboAssumption.Items.Clear()
        cboAssumption.Items.Add(ResourceLoader.LoadString("str_all"))

        For Each assumption In Analysis.Assumptions
            If assumption Is _Assumption Then
                nSelected = cboAssumption.Items.Count
            End If
            cboAssumption.Items.Add(assumption.Name)
        Next

        cboAssumption.SelectedIndex = nSelected
    End Sub

    Private Sub OnOK()
        ' Must run before Close so Charts returns the checked rows in their on-screen order.
        FilterCheckedCharts()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub OnHelp(ByVal iTopic As Integer)
        CVHtmlHelper.DisplayTopic(iTopic, 0)
    End Sub

    Private Sub OnCancel()
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub MoveUp()
        If lstCharts.SelectedIndices.Count > 0 Then
            ' Only the first selected row is moved.
            Dim nIndex As Integer = lstCharts.SelectedIndices.Item(0)
            If nIndex > 0 Then
                Dim item As ICVChart
                item = _Charts.Item(nIndex)
                ' The chart and its row move by the same step to keep the index pairing. Example:
                ' nIndex 2 moves both to position 1.
                _Charts.RemoveAt(nIndex)
                _Charts.Insert(nIndex - 1, item)
                Dim listitem As ListViewItem = lstCharts.Items(nIndex)
                ' Reinserting the same ListViewItem keeps its checked state.
                lstCharts.Items.RemoveAt(nIndex)
                lstCharts.Items.Insert(nIndex - 1, listitem)
                listitem.Selected = True

                EnableMoveButtons()
            End If
        End If
    End Sub

    Private Sub MoveDown()
        If lstCharts.SelectedIndices.Count > 0 Then
            Dim nIndex As Integer = lstCharts.SelectedIndices.Item(0)
            ' The last row cannot move further down.
            If nIndex < _Charts.Count - 1 Then
                Dim item As ICVChart
                item = _Charts.Item(nIndex)
                _Charts.RemoveAt(nIndex)
                _Charts.Insert(nIndex + 1, item)
                Dim listitem As ListViewItem = lstCharts.Items(nIndex)
                lstCharts.Items.RemoveAt(nIndex)
                lstCharts.Items.Insert(nIndex + 1, listitem)
                listitem.Selected = True

                EnableMoveButtons()
            End If
        End If
    End Sub

    Private Sub EnableMoveButtons()
        ' With no selection both buttons keep their previous state. Example: three rows with row 2
        ' selected enables Up and disables Down.
        If lstCharts.SelectedIndices.Count > 0 Then
            Dim nIndex As Integer = lstCharts.SelectedIndices.Item(0)
            If nIndex = 0 Then
                btnMoveUp.Enabled = False
            Else
                btnMoveUp.Enabled = True
            End If
            If nIndex = lstCharts.Items.Count - 1 Then
                btnMoveDown.Enabled = False
            Else
                btnMoveDown.Enabled = True
            End If
        End If
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' Populating raises the combo handlers; _bLoaded is still False, so they only set the
        ' filter fields from the chosen entries and don't filter.
        _bHoldFilter = True
        PopulateCategories()
        PopulateIndicators()
        PopulateAssumptions()
        _bHoldFilter = False
        Filter()

        ' Set only after Filter, so that first Filter takes the OrderListItems path.
        _bLoaded = True
    End Sub

    Private Sub cboCategory_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCategory.SelectedIndexChanged
        ' Index 0 is the "All" entry added by PopulateCategories.
        If cboCategory.SelectedIndex = 0 Then
            _sCategory = ""
        Else
            _sCategory = cboCategory.Text
        End If
        If _bLoaded Then
            Filter()
        End If
    End Sub

    Private Sub cboIndicator_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboIndicator.SelectedIndexChanged
        If cboIndicator.SelectedIndex > 0 Then
            ' The indicator is looked up by the name shown in the combo.
            _Indicator = Analysis.Indicators(cboIndicator.Text)
        Else
            _Indicator = Nothing
        End If
        If _bLoaded Then
            Filter()
        End If
    End Sub

    Private Sub cboAssumption_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboAssumption.SelectedIndexChanged
        If cboAssumption.SelectedIndex > 0 Then
            _Assumption = Analysis.Assumptions(cboAssumption.Text)
        Else
            _Assumption = Nothing
        End If
        If _bLoaded Then
            Filter()
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        OnOK()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        OnCancel()
    End Sub

    Private Sub lstCharts_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstCharts.SelectedIndexChanged
        EnableMoveButtons()
    End Sub

    Private Sub btnMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveUp.Click
        MoveUp()
    End Sub

    Private Sub btnMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveDown.Click
        MoveDown()
    End Sub

    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        GUIHelper.SetArcMapForeground()
        MyBase.OnClosed(e)
    End Sub

    Private Sub lstCharts_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lstCharts.ItemCheck
        If _bIgnoreCheck Then
            Exit Sub
        End If

        ' A Ctrl-click applies the new state to every other row; the clicked row gets it when this
        ' event completes.
        If (ModifierKeys And Keys.Control) = Keys.Control Then
            Dim item As ListViewItem, bChecked As Boolean = e.NewValue = CheckState.Checked
            ' Each assignment below raises ItemCheck again; the flag makes those nested calls
            ' return at once.
            _bIgnoreCheck = True
            For Each item In lstCharts.Items
                If item.Index <> e.Index Then
                    item.Checked = bChecked
                End If
            Next
            _bIgnoreCheck = False
        End If
    End Sub

End Class
