' Builds its three tab pages in code, fills them from a TimeScopeLayer and the analysis held by a
' TimeScopeSettings, and writes them back to the layer only when OK passes its checks. The Enabled
' state of each control, set by EnableControls from the rate, order and report choices, decides
' both what OK validates and which layer properties it overwrites. The order-field and
' report-field lists are rebuilt whenever the layer or table they depend on changes. Per-scenario
' rates are edited on copies, so Cancel leaves the layer as it was.
Imports RenmeLix.Analysis

''' <summary>
''' Edits the settings of one TimeScope layer that RunLayer reads: the build dates and rate (for the
''' whole layer or per scenario), the order features are built in, and the results (symbology,
''' animation, attribute indexes and the indicator or table report). OK writes them to the layer;
''' RunNow tells the caller to run the layer at once.
''' </summary>
Public Class TSLayerWizard
    Inherits System.Windows.Forms.Form

    Private _FormsMgr As ICVFormsManager
    Private _Layer As TimeScopeLayer
    Private _TSA As TimeScopeSettings
    ''' <summary>
    ''' Copies of the layer's scenario rates, bound to grdRates; the grid edits these copies and OK
    ''' hands each back to the layer through SetRate.
    ''' </summary>
    Private _Rates As New List(Of TimeScopeRate)

    Friend WithEvents tabPages As TabControl
    Friend WithEvents pgTiming As TabPage
    Friend WithEvents pgOrder As TabPage
    Friend WithEvents pgResults As TabPage
    Friend WithEvents lblLayer As Label
    Friend WithEvents txtStart As TextBox
    Friend WithEvents txtEnd As TextBox
    Friend WithEvents cboRateType As ComboBox
    Friend WithEvents txtRate As TextBox
    Friend WithEvents txtInitial As TextBox
    Friend WithEvents txtExisting As TextBox
    Friend WithEvents txtRateAsk As TextBox
    Friend WithEvents chkRatePerScenario As CheckBox
    Friend WithEvents grdRates As DataGridView
    Friend WithEvents cboOrderType As ComboBox
    Friend WithEvents cboOrderLayer As ComboBox
    Friend WithEvents cboOrderField As ComboBox
    Friend WithEvents txtOrderAsk As TextBox
    Friend WithEvents txtOrderFormula As TextBox
    Friend WithEvents chkSymbology As CheckBox
    Friend WithEvents chkAnimation As CheckBox
    Friend WithEvents chkIndex As CheckBox
    Friend WithEvents cboReportType As ComboBox
    Friend WithEvents txtReportName As TextBox
    Friend WithEvents cboReportCategory As ComboBox
    Friend WithEvents txtReportInterval As TextBox
    Friend WithEvents chkReportChart As CheckBox
    Friend WithEvents chkDeleteOld As CheckBox
    Friend WithEvents cboReportTable As ComboBox
    Friend WithEvents cboReportDate As ComboBox
    Friend WithEvents cboReportValue As ComboBox
    Friend WithEvents chkRunNow As CheckBox
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button

    Public Sub New(ByVal formsmgr As ICVFormsManager, ByVal layer As TimeScopeLayer, ByVal tsa As TimeScopeSettings)
        _FormsMgr = formsmgr
        _Layer = layer
        _TSA = tsa
        InitializeComponent()
        ' ShowLayer needs the controls InitializeComponent creates and the layer and settings
        ' stored above, so these steps must keep this order.
        ShowLayer()
    End Sub

    ''' <summary>True when the user asked to run the layer once the settings are kept.</summary>
    Public ReadOnly Property RunNow() As Boolean
        Get
            ' Read by the caller after the dialog closes; the box is not tied to DialogResult, so
            ' it returns its state after Cancel as well.
            Return chkRunNow.Checked
        End Get
    End Property

    ''' <summary>
    ''' Lays out one row of a page: rows are 28 pixels apart and the label sits 4 pixels lower than
    ''' its control. With a label the control starts at x 190, without one at x 10; for row 3 the
    ''' label goes to y 98 and the control to y 94.
    ''' </summary>
    Private Function AddControl(Of T As {Control, New})(ByVal page As Control, ByVal sLabel As String, ByVal iRow As Integer, Optional ByVal iWidth As Integer = 200) As T
        Dim ctl As New T
        If sLabel.Length > 0 Then
            page.Controls.Add(New Label With {.Text = sLabel, .Location = New Point(10, 14 + iRow * 28), .AutoSize = True})
            ctl.Location = New Point(190, 10 + iRow * 28)
        Else
            ctl.Location = New Point(10, 10 + iRow * 28)
        End If
        ctl.Width = iWidth
        page.Controls.Add(ctl)
        Return ctl
    End Function

    Private Function AddCombo(ByVal page As Control, ByVal sLabel As String, ByVal iRow As Integer) As ComboBox
        Dim cbo As ComboBox = AddControl(Of ComboBox)(page, sLabel, iRow, 240)
        ' DropDownList allows only listed items, so SelectedObject returns either Nothing or an
        ' object this form put in the list.
        cbo.DropDownStyle = ComboBoxStyle.DropDownList
        Return cbo
    End Function

    Private Function AddCheck(ByVal page As Control, ByVal sText As String, ByVal iRow As Integer) As CheckBox
        Dim chk As CheckBox = AddControl(Of CheckBox)(page, "", iRow, 420)
        chk.Text = sText
        Return chk
    End Function

    Private Sub InitializeComponent()
        Me.Text = "TimeScope Layer"
        Me.ClientSize = New Size(520, 470)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Icon = Resources.LoadIcon("CV.ico")
        Me.BackColor = Resources.GetColor("formbg")

        lblLayer = New Label With {.Location = New Point(10, 10), .AutoSize = True}
        tabPages = New TabControl With {.Location = New Point(10, 32), .Size = New Size(500, 390)}
        pgTiming = New TabPage("Build dates and rate")
        pgOrder = New TabPage("Build order")
        pgResults = New TabPage("Results")
        tabPages.TabPages.AddRange(New TabPage() {pgTiming, pgOrder, pgResults})

        txtStart = AddControl(Of TextBox)(pgTiming, "First year:", 0, 80)
        txtEnd = AddControl(Of TextBox)(pgTiming, "Last year:", 1, 80)
        cboRateType = AddCombo(pgTiming, "Build rate:", 2)
        cboRateType.Items.AddRange(New Object() {New ObjectComboItem("All features at one time", ecv_TSRateType.All), _
            New ObjectComboItem("Linear (features per year)", ecv_TSRateType.Linear), _
            New ObjectComboItem("Exponential (% growth per year)", ecv_TSRateType.Exponential), _
            New ObjectComboItem("Ask the user", ecv_TSRateType.Ask)})
        txtRate = AddControl(Of TextBox)(pgTiming, "Rate (or build year):", 3, 80)
        txtInitial = AddControl(Of TextBox)(pgTiming, "Features built in the first year:", 4, 80)
        txtExisting = AddControl(Of TextBox)(pgTiming, "Features existing before:", 5, 80)
        txtRateAsk = AddControl(Of TextBox)(pgTiming, "Question for the user:", 6, 280)
        chkRatePerScenario = AddCheck(pgTiming, "A different rate in each scenario", 7)
        grdRates = AddControl(Of DataGridView)(pgTiming, "", 8, 470)
        grdRates.Height = 120
        grdRates.AllowUserToAddRows = False
        grdRates.AllowUserToDeleteRows = False
        grdRates.RowHeadersVisible = False
        grdRates.AutoGenerateColumns = False
        For Each sColumn As String() In New String()() {New String() {"ScenarioName", "Scenario"}, New String() {"BuildDate", "Build year"}, _
                New String() {"LinRate", "Per year"}, New String() {"ExpRate", "% per year"}, New String() {"InitialFeatures", "First year"}, New String() {"ExistingFeatures", "Existing"}}
            grdRates.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = sColumn(0), .HeaderText = sColumn(1), .Width = 75, .ReadOnly = sColumn(0) = "ScenarioName"})
        Next

        cboOrderType = AddCombo(pgOrder, "Features are built:", 0)
        cboOrderType.Items.AddRange(New Object() {New ObjectComboItem("In random order", ecv_TSOrderType.Random), _
            New ObjectComboItem("By a phasing attribute of the layer", ecv_TSOrderType.PhasingAttr), _
            New ObjectComboItem("By a phasing attribute of another layer", ecv_TSOrderType.PhasingLayer), _
            New ObjectComboItem("By proximity to another layer", ecv_TSOrderType.Proximity), _
            New ObjectComboItem("As the user answers", ecv_TSOrderType.Ask), _
            New ObjectComboItem("By a custom formula", ecv_TSOrderType.Custom)})
        cboOrderLayer = AddCombo(pgOrder, "Other layer:", 1)
        cboOrderField = AddCombo(pgOrder, "Phasing attribute:", 2)
        txtOrderAsk = AddControl(Of TextBox)(pgOrder, "Question for the user:", 3, 280)
        txtOrderFormula = AddControl(Of TextBox)(pgOrder, "Custom formula:", 4, 280)

        chkSymbology = AddCheck(pgResults, "Symbolize the layer by built and not yet built", 0)
        chkAnimation = AddCheck(pgResults, "Make animation tracks", 1)
        chkIndex = AddCheck(pgResults, "Index the attributes TimeScope uses", 2)
        cboReportType = AddCombo(pgResults, "Report:", 3)
        cboReportType.Items.AddRange(New Object() {New ObjectComboItem("None", ecv_TimeScopeReportType.None), _
            New ObjectComboItem("Indicators", ecv_TimeScopeReportType.Indicator), _
            New ObjectComboItem("Table", ecv_TimeScopeReportType.Table)})
        txtReportName = AddControl(Of TextBox)(pgResults, "Indicator name:", 4, 240)
        cboReportCategory = AddCombo(pgResults, "Indicator category:", 5)
        txtReportInterval = AddControl(Of TextBox)(pgResults, "Years between reports:", 6, 80)
        chkReportChart = AddCheck(pgResults, "Make a chart of the indicators", 7)
        chkDeleteOld = AddCheck(pgResults, "Delete the indicators of an earlier report", 8)
        cboReportTable = AddCombo(pgResults, "Report table:", 9)
        cboReportDate = AddCombo(pgResults, "Year attribute:", 10)
        cboReportValue = AddCombo(pgResults, "Value attribute:", 11)

        chkRunNow = New CheckBox With {.Text = "Run TimeScope for this layer now", .Location = New Point(10, 434), .Width = 280}
        btnOK = New Button With {.Text = "OK", .Location = New Point(350, 430), .Width = 75}
        btnCancel = New Button With {.Text = "Cancel", .Location = New Point(435, 430), .Width = 75, .DialogResult = DialogResult.Cancel}
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.Controls.AddRange(New Control() {lblLayer, tabPages, chkRunNow, btnOK, btnCancel})
    End Sub

    ''' <summary>
    ''' Matches by Object.Equals, so boxed enums, integer IDs and strings compare by value, strings
    ''' case-sensitively. With no match the selection is left as it was; if several items match, the
    ''' last one stays selected. Selecting raises the combo's SelectedIndexChanged handlers.
    ''' </summary>
    Private Shared Sub SelectItem(ByVal cbo As ComboBox, ByVal value As Object)
        For Each item As ObjectComboItem In cbo.Items
            If Object.Equals(item.Object, value) Then cbo.SelectedItem = item
        Next
    End Sub

    ''' <summary>
    ''' Nothing when no item is chosen; callers that CType this to an enum then get the enum's zero
    ''' value.
    ''' </summary>
    Private Shared Function SelectedObject(ByVal cbo As ComboBox) As Object
        If cbo.SelectedItem Is Nothing Then Return Nothing
        Return CType(cbo.SelectedItem, ObjectComboItem).Object
    End Function

    ''' <summary>Fills the pages from the layer's settings.</summary>
    Private Sub ShowLayer()
        lblLayer.Text = "Layer: " & _Layer.LayerName
        txtStart.Text = _Layer.StartDate.ToString
        txtEnd.Text = _Layer.EndDate.ToString
        SelectItem(cboRateType, _Layer.RateType)
        txtRate.Text = _Layer.Rate.ToString
        txtInitial.Text = _Layer.InitialFeatures.ToString
        txtExisting.Text = _Layer.ExistingFeatures.ToString
        txtRateAsk.Text = _Layer.RateAskMessage
        chkRatePerScenario.Checked = _Layer.RatePerScenario
        For Each rate As TimeScopeRate In _Layer.ScenarioRates
            _Rates.Add(rate.Clone())
        Next
        grdRates.DataSource = _Rates

        ' Selecting the order type already fires cboOrder_Changed while cboOrderLayer is still
        ' empty; the field list is rebuilt again below, once the other layer has been selected.
        SelectItem(cboOrderType, _Layer.OrderType)
        ' The host layer is left out of the other-layer list; items carry ArcLayerID integers,
        ' which OK writes back as OrderLayerID.
        For Each layer As ICVLayer In _TSA.Analysis.Layers
            If layer.ArcLayerID <> _Layer.ArcLayerID Then
                cboOrderLayer.Items.Add(New ObjectComboItem(layer.Name, layer.ArcLayerID))
            End If
        Next
        SelectItem(cboOrderLayer, _Layer.OrderLayerID)
        ShowOrderFields()
        ' Must follow ShowOrderFields, which fills the list this name is matched against.
        SelectItem(cboOrderField, _Layer.OrderFieldName)
        txtOrderAsk.Text = _Layer.OrderAskMessage
        txtOrderFormula.Text = _Layer.OrderFormula

        chkSymbology.Checked = _Layer.CreateSymbology
        ' When the symbology cannot be modified, the box is disabled and OK writes False whatever
        ' its checked state.
        chkSymbology.Enabled = _TSA.CanModifySymbology(_Layer.Layer)
        chkAnimation.Checked = _Layer.GenerateAnimationRequested
        chkIndex.Checked = _Layer.AutomaticallyIndexAttributes
        SelectItem(cboReportType, _Layer.ReportType)
        txtReportName.Text = _Layer.ReportIndicator
        For Each category As ICVCategory In _TSA.Analysis.Categories
            cboReportCategory.Items.Add(New ObjectComboItem(category.Name, category))
        Next
        SelectItem(cboReportCategory, _Layer.ReportCategory)
        ' Falls back to the first category when the layer's own is not in the list, so an
        ' indicator report starts with one chosen.
        If cboReportCategory.SelectedItem Is Nothing AndAlso cboReportCategory.Items.Count > 0 Then cboReportCategory.SelectedIndex = 0
        txtReportInterval.Text = _Layer.ReportInterval.ToString
        chkReportChart.Checked = _Layer.CreateReportChart
        chkDeleteOld.Checked = _Layer.DeleteOldIndicators
        For Each layer As ICVLayer In _TSA.Analysis.Layers
            ' Unlike the other-layer list, these items carry the ICVLayer itself, which OK stores
            ' as ReportTable.
            If layer.ArcLayerID <> _Layer.ArcLayerID Then cboReportTable.Items.Add(New ObjectComboItem(layer.Name, layer))
        Next
        SelectItem(cboReportTable, _Layer.ReportTable)
        ShowReportFields()
        ' The report fields resolve in the report table only.
        If Not _Layer.ReportTable Is Nothing Then
            SelectItem(cboReportDate, _Layer.ReportDateField)
            SelectItem(cboReportValue, _Layer.ReportValueField)
        End If
        EnableControls()
    End Sub

    ''' <summary>The phasing attributes: the fields of the host layer, or of the other layer.</summary>
    Private Sub ShowOrderFields()
        Dim layer As ICVLayer = _Layer.Layer
        cboOrderField.Items.Clear()
        ' Only the PhasingLayer choice reads another layer's fields; for every other order type,
        ' Proximity included, the list shows the host layer's fields. With no other layer chosen
        ' the list stays empty.
        If CType(SelectedObject(cboOrderType), ecv_TSOrderType) = ecv_TSOrderType.PhasingLayer Then
            If cboOrderLayer.SelectedItem Is Nothing Then Return
            ' The stored ArcLayerID is passed to Layers.Item to get that layer.
            layer = _TSA.Analysis.Layers.Item(CInt(SelectedObject(cboOrderLayer)))
        End If
        If layer Is Nothing Then Return
        Dim fields As ESRI.ArcGIS.Geodatabase.IFields = layer.GetArcLayer.FeatureClass.Fields
        For i As Integer = 0 To fields.FieldCount - 1
            ' Each item uses the field name as both text and object, so SelectItem and OK work
            ' with plain names.
            cboOrderField.Items.Add(New ObjectComboItem(fields.get_Field(i).Name, fields.get_Field(i).Name))
        Next
    End Sub

    Private Sub ShowReportFields()
        ' Clearing both lists drops any earlier choice, so changing the table makes the user pick
        ' the year and value attributes again, and OK refuses a table report until they do.
        cboReportDate.Items.Clear()
        cboReportValue.Items.Clear()
        Dim table As ICVLayer = CType(SelectedObject(cboReportTable), ICVLayer)
        If table Is Nothing Then Return
        For Each attribute As ICVAttribute In table.Attributes
            cboReportDate.Items.Add(New ObjectComboItem(attribute.Name, attribute))
            cboReportValue.Items.Add(New ObjectComboItem(attribute.Name, attribute))
        Next
    End Sub

    Private Sub EnableControls()
        ' Enabled here marks what applies to the chosen settings: btnOK validates and writes only
        ' enabled entries. For example, rate type Linear with per-scenario unchecked enables
        ' txtRate; checking per-scenario disables it, and OK then keeps the layer's earlier rate,
        ' initial and existing counts.
        Dim rateType As ecv_TSRateType = CType(SelectedObject(cboRateType), ecv_TSRateType)
        Dim orderType As ecv_TSOrderType = CType(SelectedObject(cboOrderType), ecv_TSOrderType)
        Dim reportType As ecv_TimeScopeReportType = CType(SelectedObject(cboReportType), ecv_TimeScopeReportType)
        txtRate.Enabled = rateType <> ecv_TSRateType.Ask AndAlso Not chkRatePerScenario.Checked
        txtInitial.Enabled = txtRate.Enabled
        txtExisting.Enabled = txtRate.Enabled
        txtRateAsk.Enabled = rateType = ecv_TSRateType.Ask
        grdRates.Enabled = chkRatePerScenario.Checked
        cboOrderLayer.Enabled = orderType = ecv_TSOrderType.PhasingLayer OrElse orderType = ecv_TSOrderType.Proximity
        cboOrderField.Enabled = orderType = ecv_TSOrderType.PhasingAttr OrElse orderType = ecv_TSOrderType.PhasingLayer
        txtOrderAsk.Enabled = orderType = ecv_TSOrderType.Ask
        txtOrderFormula.Enabled = orderType = ecv_TSOrderType.Custom
        txtReportName.Enabled = reportType = ecv_TimeScopeReportType.Indicator
        cboReportCategory.Enabled = txtReportName.Enabled
        chkReportChart.Enabled = txtReportName.Enabled
        ' The interval serves both indicator and table reports.
        txtReportInterval.Enabled = reportType <> ecv_TimeScopeReportType.None
        cboReportTable.Enabled = reportType = ecv_TimeScopeReportType.Table
        cboReportDate.Enabled = cboReportTable.Enabled
        cboReportValue.Enabled = cboReportTable.Enabled
    End Sub

    ''' <summary>
    ''' Handlers are attached when InitializeComponent assigns the WithEvents fields, so these also
    ''' run while ShowLayer fills the form.
    ''' </summary>
    Private Sub Choice_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles cboRateType.SelectedIndexChanged, cboReportType.SelectedIndexChanged, chkRatePerScenario.CheckedChanged
        EnableControls()
    End Sub

    Private Sub cboOrder_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles cboOrderType.SelectedIndexChanged, cboOrderLayer.SelectedIndexChanged
        ' The field list depends on both the order type and the other layer, so it is rebuilt
        ' before the controls are enabled.
        ShowOrderFields()
        EnableControls()
    End Sub

    Private Sub cboReportTable_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboReportTable.SelectedIndexChanged
        ShowReportFields()
    End Sub

    ''' <summary>The settings are checked, then written to the layer; a wrong entry keeps the window open on its page.</summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Dim dStart, dEnd, dRate, dInterval As Double
        Dim iInitial, iExisting As Integer
        Dim sError As String = Nothing
        ' The page shown with the error; the timing checks leave it on this default.
        Dim page As TabPage = pgTiming
        Dim orderType As ecv_TSOrderType = CType(SelectedObject(cboOrderType), ecv_TSOrderType)
        Dim reportType As ecv_TimeScopeReportType = CType(SelectedObject(cboReportType), ecv_TimeScopeReportType)

        ' Checks run in order and only the first failure is reported. Years parse with the current
        ' culture; equal years pass, e.g. 2020 to 2020, while 2021 to 2020 is refused.
        If Not Double.TryParse(txtStart.Text, dStart) OrElse Not Double.TryParse(txtEnd.Text, dEnd) OrElse dEnd < dStart Then
            sError = "Enter a first and a last year, the last not before the first."
        ElseIf txtRate.Enabled AndAlso (Not Double.TryParse(txtRate.Text, dRate) OrElse Not Integer.TryParse(txtInitial.Text, iInitial) OrElse Not Integer.TryParse(txtExisting.Text, iExisting)) Then
            sError = "Enter the rate and the numbers of features as numbers."
        ElseIf txtRateAsk.Enabled AndAlso txtRateAsk.Text.Trim.Length = 0 Then
            sError = "Enter the question the user is asked for the build date."
        ElseIf cboOrderLayer.Enabled AndAlso cboOrderLayer.SelectedItem Is Nothing Then
            sError = "Choose the other layer."
            page = pgOrder
        ElseIf cboOrderField.Enabled AndAlso cboOrderField.SelectedItem Is Nothing Then
            sError = "Choose the phasing attribute."
            page = pgOrder
        ElseIf txtOrderFormula.Enabled AndAlso txtOrderFormula.Text.Trim.Length = 0 Then
            sError = "Enter the custom formula."
            page = pgOrder
        ElseIf reportType <> ecv_TimeScopeReportType.None AndAlso (Not Double.TryParse(txtReportInterval.Text, dInterval) OrElse dInterval <= 0) Then
            sError = "Enter the years between reports as a number above 0."
            page = pgResults
        ElseIf reportType = ecv_TimeScopeReportType.Indicator AndAlso (txtReportName.Text.Trim.Length = 0 OrElse cboReportCategory.SelectedItem Is Nothing) Then
            sError = "Enter the indicators' name and choose their category."
            page = pgResults
        ElseIf reportType = ecv_TimeScopeReportType.Table AndAlso (cboReportDate.SelectedItem Is Nothing OrElse cboReportValue.SelectedItem Is Nothing) Then
            sError = "Choose the report table and its year and value attributes."
            page = pgResults
        End If
        ' btnOK has no DialogResult, so returning here keeps the dialog open on the page of the
        ' failed check.
        If Not sError Is Nothing Then
            tabPages.SelectedTab = page
            RenmeLix.BasicUI.MessageBox.Show(Me, sError, "TimeScope", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        _Layer.StartDate = dStart
        _Layer.EndDate = dEnd
        _Layer.RateType = CType(SelectedObject(cboRateType), ecv_TSRateType)
        ' dRate, iInitial and iExisting hold parsed values only when txtRate was enabled during
        ' the checks.
        If txtRate.Enabled Then
            _Layer.Rate = dRate
            _Layer.InitialFeatures = iInitial
            _Layer.ExistingFeatures = iExisting
        End If
        _Layer.RateAskMessage = txtRateAsk.Text
        _Layer.RatePerScenario = chkRatePerScenario.Checked
        ' Every copied rate is written back whether or not per-scenario rates are turned on.
        For Each rate As TimeScopeRate In _Rates
            _Layer.SetRate(rate.Scenario, rate)
        Next
        _Layer.OrderType = orderType
        ' Disabled choices leave the layer's earlier other layer and phasing field in place.
        If cboOrderLayer.Enabled Then _Layer.OrderLayerID = CInt(SelectedObject(cboOrderLayer))
        If cboOrderField.Enabled Then _Layer.OrderFieldName = CStr(SelectedObject(cboOrderField))
        _Layer.OrderAskMessage = txtOrderAsk.Text
        _Layer.OrderFormula = txtOrderFormula.Text
        _Layer.CreateSymbology = chkSymbology.Checked AndAlso chkSymbology.Enabled
        _Layer.GenerateAnimationRequested = chkAnimation.Checked
        ' Removal is asked for only when an existing animation is being turned off.
        _Layer.RemoveAnimationRequested = Not chkAnimation.Checked AndAlso _Layer.HasAnimation
        _Layer.AutomaticallyIndexAttributes = chkIndex.Checked
        ' Taken before ReportIndicator may be overwritten below, so the name of the earlier
        ' report's indicators stays known.
        _Layer.OldIndicatorName = _Layer.ReportIndicator
        _Layer.ReportType = reportType
        ' dInterval was parsed in the checks only when a report is chosen.
        If reportType <> ecv_TimeScopeReportType.None Then _Layer.ReportInterval = dInterval
        If reportType = ecv_TimeScopeReportType.Indicator Then
            _Layer.ReportIndicator = txtReportName.Text.Trim
            _Layer.ReportCategory = CType(SelectedObject(cboReportCategory), ICVCategory)
            _Layer.CreateReportChart = chkReportChart.Checked
        ElseIf reportType = ecv_TimeScopeReportType.Table Then
            _Layer.ReportTable = CType(SelectedObject(cboReportTable), ICVLayer)
            _Layer.ReportDateField = CType(SelectedObject(cboReportDate), ICVAttribute)
            _Layer.ReportValueField = CType(SelectedObject(cboReportValue), ICVAttribute)
        End If
        _Layer.DeleteOldIndicators = chkDeleteOld.Checked
        ' Setting DialogResult closes the modal form; Cancel closes without any of the writes
        ' above.
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
