' A configuration dialog that shows one tab for each registered configuration-settings object,
' each tab holding a four-column grid: property label, current value, an editable new value, and a
' filler. CreateTabPages sorts the registered configurations, swaps each one for the instance held
' in the forms manager's collection, and builds a grid whose Tag points back at that settings
' object. The grid handlers and the save and restore routines recover the settings through that
' Tag and the property key stored in each row's Tag. Edits stay in the grids until OK, when
' SaveAllSettings writes the changed new values into each settings object and raises its modified
' event. Controls hosted in the new-value column are repositioned on every grid paint, and they
' count as changed only once clicked, which _activatedControls records.
Option Strict On
Imports ESRI.ArcGIS.Framework
Imports RenmeLix.BasicUI
Imports RenmeLix.Utility
Imports RenmeLix.Analysis

Public Class ConfigSettings

#Region "Private Variables"
    ''' <summary>
    ''' Supplies the extension's collection of configuration settings; when it is Nothing,
    ''' CreateTabPages builds no tabs at all.
    ''' </summary>
    Private _formsMgr As ICVFormsManager
    ''' <summary>
    ''' Used as both the header text and the column name of the first grid column.
    ''' </summary>
    Private Const _colNameProperty As String = "Property"
    Private Const _colNameCurrVal As String = "CurrentValue"
    Private Const _colNameNewVal As String = "NewValue"
    Private Const _colNameFill As String = "Filler"

    ''' <summary>
    ''' AddColumns overwrites these indexes with the positions returned by Columns.Add. Every grid
    ''' gets the same four columns in the same order, so one set of indexes serves all tabs.
    ''' </summary>
    Private _indxProperty As Integer
    Private _indxCurrentVal As Integer = 1
    Private _indxNewVal As Integer = 2
    Private _indxFill As Integer = 3
    ''' <summary>
    ''' Upper bound in pixels for the automatic widening in SizeColumn; content wider than this is
    ''' wrapped instead.
    ''' </summary>
    Private _maxColW As Integer = 250

    ''' <summary>
    ''' Shared, so the tab that was selected when OK was last pressed is selected again the next
    ''' time the dialog is built; Cancel leaves it unchanged.
    ''' </summary>
    Private Shared _lastTab As Integer

    Private _activatedControls As New ArrayList 'maintain a list of the controls that have been used (input) so we don't have to do checking on all controls later

    ''' <summary>
    ''' Raised by hosted controls and also called directly by RestoreRowToDefault. The Contains
    ''' check keeps each control in the list once, and SaveConfiguredSettings treats a listed
    ''' control as modified.
    ''' </summary>
    Private Sub cntrl_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not (_activatedControls.Contains(sender)) Then _activatedControls.Add(sender)
    End Sub

#End Region

#Region "Constructor"
    ''' <summary>
    ''' The manager must be stored before Initialize runs, because CreateTabPages reads it and
    ''' builds nothing without it.
    ''' </summary>
    Public Sub New(ByVal formsMgr As RenmeLix.Analysis.ICVFormsManager)

        _formsMgr = formsMgr

        InitializeComponent()
        Initialize()
    End Sub

    ''' <summary>
    ''' Loads the localized texts and images, then builds the tabs. A failure while building is
    ''' shown in a message box with the stack trace instead of aborting construction, and any tabs
    ''' added before the failure stay.
    ''' </summary>
    Private Sub Initialize()
        lblTitle.Text = CVResourceLoader.LoadString("title_config")
        lblDesc.Text = CVResourceLoader.LoadString("str_config_desc")

        btnCancel.Text = CVResourceLoader.LoadString("btn_cancel")
        btnOK.Text = CVResourceLoader.LoadString("btn_ok")
        btnRestoreAllDefaults.Text = CVResourceLoader.LoadString("btn_restorealldefaults")

        btnRestoreDefaults.Image = CVResourceLoader.LoadBitmap("Revert-1-16.gif")

        toolTip1.SetToolTip(btnRestoreAllDefaults, CVResourceLoader.LoadString("tip_restoredefaults"))
        toolTip1.SetToolTip(btnHelp, CVResourceLoader.LoadString("tip_help"))
        toolTip1.SetToolTip(btnRestoreDefaults, CVResourceLoader.LoadString("tip_restoreselecteddefaults"))

        Try
            CreateTabPages()
        Catch ex As Exception
            MessageBox.Show(Me, "Error initializing Configuration UI" & Environment.NewLine & ex.Message,
                                "Error initializing", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error,
                                MessageBoxDefaultButton.Button1, ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Combo and image cells cancel the error silently, for example a combo value that is not among
    ''' its items. Any other cell has its editor text cleared, and the user is told the expected
    ''' type through GetValueTypeDescription. The index checks keep the cell lookup inside the grid.
    ''' </summary>
    Private Sub dgv_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs)
        Dim dgv As DataGridView = TryCast(sender, DataGridView)
        If Not dgv Is Nothing AndAlso e.RowIndex < dgv.Rows.Count AndAlso e.ColumnIndex < dgv.Columns.Count Then
            Dim currentCell As DataGridViewCell = dgv.Rows(e.RowIndex).Cells(e.ColumnIndex)
            If TypeOf currentCell Is DataGridViewComboBoxCell Then
                e.Cancel = True
            ElseIf TypeOf currentCell Is DataGridViewImageCell Then
                e.Cancel = True
            Else

                If Not (dgv.EditingControl Is Nothing) Then
                    dgv.EditingControl.Text = ""
                End If

                Dim strDescrip As String = GetValueTypeDescription(currentCell)
                MessageBox.Show(Me, "Incorrect type entered; please enter a " & strDescrip, "Invalid Type",
                                    System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Validates text cells in two passes against the settings object found in the grid's Tag,
    ''' keyed by the row's Tag. The first pass is the settings' own Validate. The second rejects a
    ''' negative number for keys that disallow negatives. Example: "-3" passes Validate,
    ''' AllowNegativeValues is False, and it parses to -3 &lt; 0, so the edit is cancelled. Text
    ''' that does not parse as a Double passes the sign check.
    ''' </summary>
    Private Sub dgv_CellValidating(ByVal sender As Object, ByVal e As DataGridViewCellValidatingEventArgs)
        Dim dgv As DataGridView = TryCast(sender, DataGridView)
        If dgv Is Nothing Then Exit Sub

        Dim cvConfig As CVConfigurationSettings = TryCast(dgv.Tag, CVConfigurationSettings)
        If cvConfig Is Nothing Then Exit Sub

        Dim currentCell As DataGridViewCell = dgv.Rows(e.RowIndex).Cells(e.ColumnIndex)

        ' Only text cells are checked here; check box, combo and image cells never reach either
        ' pass.
        If TypeOf currentCell Is DataGridViewTextBoxCell Then
            Dim valueType As System.Type = currentCell.ValueType

            If Not cvConfig.Validate(TryCast(currentCell.OwningRow.Tag, String), e.FormattedValue) Then
                If Not (dgv.EditingControl Is Nothing) Then
                    dgv.EditingControl.Text = ""
                End If

                ' Cancelling keeps the focus in the cell, so the user must correct the entry or
                ' leave it blank.
                e.Cancel = True '-- don't allow edit to continue

                Dim strDescrip As String = GetValueTypeDescription(currentCell)
                MessageBox.Show(Me, "Incorrect type entered; please enter a " & strDescrip, "Invalid Type", _
                                        System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            Else
                Dim parsedNum As Double

                If Not cvConfig.AllowNegativeValues(TryCast(currentCell.OwningRow.Tag, String)) Then
                    If e.FormattedValue IsNot Nothing AndAlso Double.TryParse(e.FormattedValue.ToString, parsedNum) AndAlso _
                        parsedNum < 0 Then

                        If Not (dgv.EditingControl Is Nothing) Then
                            dgv.EditingControl.Text = ""
                        End If

                        e.Cancel = True '-- don't allow edit to continue

                        Dim strDescrip As String = GetValueTypeDescription(currentCell)
                        MessageBox.Show(Me, "Incorrect type entered; please enter a " & strDescrip, "Invalid Type", _
                                                System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds the phrase for the error messages from the cell's ValueType and the row's settings.
    ''' Example: an Integer cell whose key disallows negatives and has the range {1, 10} gives
    ''' "positive integer between 1 and 10". The range is appended only when it has exactly two
    ''' elements. A type other than Integer, Double or Single falls back to its type name.
    ''' </summary>
    Private Function GetValueTypeDescription(ByVal cell As DataGridViewCell) As String

        Dim prefix As String = ""
        Dim cvConfig As CVConfigurationSettings = TryCast(cell.DataGridView.Tag, CVConfigurationSettings)
        If Not cvConfig.AllowNegativeValues(TryCast(cell.OwningRow.Tag, String)) Then prefix = "positive "

        If cell.ValueType Is GetType(Integer) Then
            Dim temp As String = prefix & "integer"
            Dim vRange() As Integer = cvConfig.GetValidRange(TryCast(cell.OwningRow.Tag, String))
            If vRange IsNot Nothing AndAlso vRange.Length = 2 Then
                temp &= " between " & vRange(0).ToString & " and " & vRange(1).ToString
            End If
            Return temp
        ElseIf cell.ValueType Is GetType(Double) OrElse cell.ValueType Is GetType(Single) Then
            Return prefix & "numeric value"
        Else
            Return cell.ValueType.Name
        End If
    End Function

    ''' <summary>
    ''' Attached only to grids that host controls. It moves those controls on each paint so they
    ''' follow scrolling and column resizing.
    ''' </summary>
    Private Sub dgv_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim dgv As DataGridView = TryCast(sender, DataGridView)
        If Not dgv Is Nothing AndAlso dgv.Controls.Count > 0 Then
            SetControlsLocation(dgv)
        End If
    End Sub

    ''' <summary>
    ''' Clears the tabs and adds one for each configuration that yields a grid; a configuration
    ''' without property keys, or whose grid fails to build, gets no tab. Each grid whose three
    ''' sized columns plus 25 px exceed its width records the shortfall. The form then grows by the
    ''' largest shortfall that is under a quarter of its width. Example: form width 800 with
    ''' shortfalls 300 and 150: 300 is not below 200, so the form grows by 150 to 950.
    ''' </summary>
    Private Sub CreateTabPages()

        If _formsMgr Is Nothing Then Exit Sub

        Dim cvConfigSettings As CVConfigurationSettings = Nothing
        Dim tabPg As TabPage
        Dim dgv As DataGridView
        Dim sortedTabs As New ArrayList

        '-- The form may have later configurations already created but not realized. Find
        '   all configurations already registered.
        Dim regConfigs As New ArrayList(CVConfigurationManager.GetAllRegisteredConfigurations)

        ' Tab order follows the ordering defined by ConfigComparer.
        regConfigs.Sort(New ConfigComparer)

        Dim allDGsDisplayWidth As Integer

        tabConfiguredForms.TabPages.Clear()

        '-- Populate tab pages with configurations (usually one per form).
        For Each config As Object In regConfigs
            cvConfigSettings = TryCast(config, CVConfigurationSettings)

            If Not cvConfigSettings Is Nothing Then

                ' Uses the instance held in the forms manager's collection, so edits and saves go
                ' to that object rather than to the registered one.
                cvConfigSettings = GetConfigSettingsByType(cvConfigSettings)
                dgv = CreateAndPopulateDataGrid(cvConfigSettings)

                If Not dgv Is Nothing Then
                    tabPg = New TabPage(cvConfigSettings.HostName)
                    tabPg.BackColor = Color.Transparent
                    tabPg.UseVisualStyleBackColor = True

                    tabConfiguredForms.TabPages.Add(tabPg)

                    tabPg.Controls.Add(dgv)

                    ' If any of the three columns is missing, the width becomes 0 and no shortfall
                    ' is recorded for this tab.
                    Try
                        allDGsDisplayWidth = dgv.Columns(_indxProperty).Width + dgv.Columns(_indxCurrentVal).Width + _
                            dgv.Columns(_indxNewVal).Width + 25
                    Catch
                        allDGsDisplayWidth = 0
                    End Try

                    If allDGsDisplayWidth > dgv.Width Then sortedTabs.Add(allDGsDisplayWidth - dgv.Width)

                End If

            End If
        Next

        ' Sorting and then reversing puts the largest shortfalls first, so the loop picks the
        ' largest one that fits the quarter-width limit.
        If sortedTabs.Count > 0 Then
            sortedTabs.Sort()
            sortedTabs.Reverse()

            '-- determine maximum width, make sure it's no more than 1/4 larger
            For Each widthDiff As Integer In sortedTabs
                ' Integer division, so a form 803 wide allows growth below 200.
                If widthDiff < Me.Width \ 4 Then
                    Me.Width += widthDiff
                    Exit For
                End If
            Next
        End If

        ' The remembered tab is reselected only while it still exists; otherwise the default
        ' selection stays.
        If _lastTab < tabConfiguredForms.TabCount Then tabConfiguredForms.SelectedIndex = _lastTab

    End Sub

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Builds one row per property key, with the key in the row's Tag. Returns Nothing when there
    ''' are no keys or when any step throws. The new-value editor depends on GetValidType and
    ''' GetValidValues. Nothing gives a read-only cell; Boolean gives a three-state check box; a
    ''' Control subclass with valid values hosts the first value as a live control; other valid
    ''' values give a combo; otherwise a typed text box is used. The widest measured text in each
    ''' column then drives SizeColumn.
    ''' </summary>
    Private Function CreateAndPopulateDataGrid(ByVal parentConfig As CVConfigurationSettings) As DataGridView

        Dim maxColWidth1 As Single = 0
        Dim maxColWidth2 As Single = 0
        Dim maxColWidth3 As Single = 0
        Dim colWidth As Single

        Dim propertyLabel As String
        Dim idValue As String
        Dim propertyValue As Object
        Dim defaultValue As String
        Dim dgvFont As Font
        Dim controlAdded As Boolean = False

        If parentConfig.PropertyKeys Is Nothing OrElse parentConfig.PropertyKeys.Length = 0 Then Return Nothing

        Dim dgv As New DataGridView

        dgv.Dock = DockStyle.Fill

        dgv.EditMode = DataGridViewEditMode.EditOnEnter
        dgv.AllowUserToAddRows = False
        dgv.AllowUserToDeleteRows = False
        dgv.RowHeadersVisible = False
        dgv.BackgroundColor = dgv.DefaultCellStyle.BackColor
        dgv.ScrollBars = ScrollBars.Vertical
        ' Every handler and the save and restore routines find the settings object through this
        ' Tag.
        dgv.Tag = parentConfig

        Try

            Call AddColumns(dgv)
            parentConfig.ResetControlsState()

            For Each idValue In parentConfig.PropertyKeys

                'First, calculate the width of each string in a measurement grid, then take
                'the maximum of those to determine the total width of that column.

                'Column 1 is property name
                propertyLabel = parentConfig.GetPropertyLabel(idValue)
                ' Flattens the label to one line so that its measured width matches what is
                ' displayed; "A" CR LF "B" becomes "A B".
                propertyLabel = propertyLabel.Replace(vbCr, " ") : propertyLabel = propertyLabel.Replace(vbLf, "")

                Dim row As New DataGridViewRow
                row.Tag = idValue
                row.CreateCells(dgv)
                row.Cells(_indxProperty).Value = propertyLabel

                '-- Column 2 is Property Current Value
                propertyValue = parentConfig.GetPropertyValue(idValue, False)

                ' A Boolean current value is shown as a two-state check box instead of the text
                ' "True" or "False".
                If TypeOf (propertyValue) Is Boolean Then
                    Dim cbxCell As New DataGridViewCheckBoxCell
                    cbxCell.ThreeState = False
                    cbxCell.Value = DirectCast(propertyValue, Boolean)
                    cbxCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    '-- leave cb blank

                    ReplaceCell(row, _indxCurrentVal, cbxCell)

                ElseIf TypeOf (propertyValue) Is Image Then
                    Dim imgCell As New DataGridViewImageCell

                    '-- get the shape of the image cell
                    '-- adjust dimensions of image
                    Dim cellPad As Padding = row.Cells(_indxCurrentVal).Style.Padding
                    ' Scales the image to the cell's inner area: the column width minus the
                    ' horizontal padding, by the row height minus the vertical padding.
                    Dim tgtWidth As Integer = dgv.Columns(_indxCurrentVal).Width - cellPad.Horizontal
                    Dim tgtHeight As Integer = row.Height - cellPad.Vertical

                    Dim bmp As Image = New Bitmap(tgtWidth, tgtHeight)
                    Dim gdiGraph As Graphics = Graphics.FromImage(bmp)

                    gdiGraph.DrawImage(DirectCast(propertyValue, Image), New Rectangle(0, 0, bmp.Width, bmp.Height))
                    gdiGraph.Dispose()

                    imgCell.Value = bmp

                    ReplaceCell(row, _indxCurrentVal, imgCell)
                    ' Cleared so that the width measurement below treats the image row as empty
                    ' text.
                    propertyValue = ""

                Else
                    row.Cells(_indxCurrentVal).Value = propertyValue.ToString
                    ' The Tag keeps the original object while the cell shows its string form.
                    row.Cells(_indxCurrentVal).Tag = propertyValue

                End If

                colWidth = MeasureStringWidth(row.Cells(_indxProperty), dgv, propertyLabel)
                If colWidth > maxColWidth1 Then maxColWidth1 = colWidth

                colWidth = MeasureStringWidth(row.Cells(_indxCurrentVal), dgv, propertyValue.ToString)
                If colWidth > maxColWidth2 Then maxColWidth2 = colWidth

                ' Rereads the value with the default overload to compare it with the default. A
                ' non-empty value whose string differs is marked in italics, and a text
                ' current-value cell also gets a tooltip showing the default.
                propertyValue = parentConfig.GetPropertyValue(idValue)

                '-- add italic font to labels that have been modified from their default
                If propertyValue.ToString <> "" Then
                    defaultValue = parentConfig.GetDefaultValue(idValue)

                    If propertyValue.ToString <> defaultValue Then
                        dgvFont = row.Cells(_indxProperty).Style.Font
                        If dgvFont Is Nothing Then dgvFont = dgv.DefaultCellStyle.Font
                        Dim boldFont As New Font(dgvFont, FontStyle.Italic)
                        row.Cells(_indxProperty).Style.Font = boldFont

                        If TypeOf row.Cells(_indxCurrentVal) Is DataGridViewImageCell Then
                            parentConfig.ResetControlsState()
                        Else
                            dgvFont = row.Cells(_indxCurrentVal).Style.Font
                            If dgvFont Is Nothing Then dgvFont = dgv.DefaultCellStyle.Font
                            Dim boldFont2 As New Font(dgvFont, FontStyle.Italic)
                            row.Cells(_indxCurrentVal).Style.Font = boldFont2
                            row.Cells(_indxCurrentVal).ToolTipText = "System Default: " & defaultValue
                        End If

                    End If
                End If

                ' GetValidValues and GetValidType together decide which kind of editor replaces
                ' the new-value cell.
                Dim ptrValidVals() As Object = parentConfig.GetValidValues(idValue)
                Dim updateableCellType As System.Type = parentConfig.GetValidType(idValue)

                '-- Column 3 depends on content.  
                If updateableCellType Is Nothing Then
                    row.Cells(_indxNewVal).ReadOnly = True

                ElseIf updateableCellType Is GetType(Boolean) Then
                    Dim cbxCell As New DataGridViewCheckBoxCell
                    cbxCell.ThreeState = True
                    cbxCell.Value = CheckState.Unchecked
                    ' A three-state box starts at Indeterminate, which SaveConfiguredSettings
                    ' reads as "no change".
                    cbxCell.Value = CheckState.Indeterminate
                    cbxCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    '-- leave cb blank

                    ReplaceCell(row, _indxNewVal, cbxCell)

                ElseIf updateableCellType.IsSubclassOf(GetType(Control)) AndAlso Not ptrValidVals Is Nothing AndAlso ptrValidVals.Length <> 0 Then
                    ' The image cell holds a blank 100x20 placeholder bitmap, while its Tag
                    ' references the control. SetControlsLocation and SaveConfiguredSettings find
                    ' the control through that Tag.
                    Dim imgCell As New DataGridViewImageCell()
                    Dim tempCntrl As Control = TryCast(ptrValidVals(0), Control)

                    Dim ptrBM As New Bitmap(100, 20)
                    ptrBM.Tag = False

                    imgCell.Value = ptrBM
                    imgCell.Tag = tempCntrl

                    ReplaceCell(row, _indxNewVal, imgCell)
                    tempCntrl.Visible = True
                    dgv.Controls.Add(tempCntrl)

                    AddHandler tempCntrl.Click, AddressOf cntrl_Click

                    ' The paint handler is attached once per grid, however many rows host
                    ' controls.
                    If Not controlAdded Then
                        AddHandler dgv.Paint, AddressOf dgv_Paint
                        controlAdded = True
                    End If

                    ' Sizes the new-value column from the control's text measured in its own font,
                    ' plus its horizontal margins.
                    Dim ptrGraphic = tempCntrl.CreateGraphics
                    Dim size As SizeF = ptrGraphic.MeasureString(tempCntrl.Text, tempCntrl.Font)

                    colWidth = size.Width
                    ptrGraphic.Dispose()
                    colWidth += tempCntrl.Margin.Horizontal
                    If colWidth > maxColWidth3 Then maxColWidth3 = colWidth

                ElseIf Not ptrValidVals Is Nothing AndAlso ptrValidVals.Length <> 0 Then
                    Dim cmbCell As New DataGridViewComboBoxCell
                    Dim colVals As New ArrayList(ptrValidVals)

                    ' The blank item comes first and is also the initial value.
                    ' SaveConfiguredSettings skips empty strings, so leaving the blank means "no
                    ' change".
                    If Not colVals.Contains("") Then colVals.Insert(0, "")

                    For Each x As Object In colVals
                        cmbCell.Items.Add(x.ToString)
                    Next

                    cmbCell.Value = ""
                    cmbCell.ValueType = updateableCellType
                    ReplaceCell(row, _indxNewVal, cmbCell)

                    For Each s As Object In colVals
                        colWidth = MeasureStringWidth(row.Cells(_indxNewVal), dgv, s.ToString)
                        ' Adds 15 px beyond the measured text of each item.
                        colWidth += 15
                        If colWidth > maxColWidth3 Then maxColWidth3 = colWidth
                    Next

                Else
                    Dim txtCell As New DataGridViewTextBoxCell

                    ' Starts empty to mean "no change". The ValueType set here is what
                    ' GetValueTypeDescription reports and what the grid uses when parsing entries.
                    txtCell.Value = ""
                    txtCell.ValueType = updateableCellType
                    ReplaceCell(row, _indxNewVal, txtCell)

                End If

                dgv.Rows.Add(row)
            Next

            ' SizeColumn only widens columns. Images in a widened column were scaled to the old
            ' width, so they are redrawn below at the new cell size. The property column holds
            ' only text and is left out.
            Dim changedColIndexes As New ArrayList
            Dim theColumn As DataGridViewColumn

            theColumn = dgv.Columns(_indxProperty)
            ' Each measured maximum gets 5 px of slack before sizing.
            SizeColumn(theColumn, Convert.ToInt32(maxColWidth1) + 5)

            '-- Special processing in case current values column is small, but it contains long words
            theColumn = dgv.Columns(_indxCurrentVal)
            Dim oldWidth As Integer = theColumn.Width
            SizeColumn(theColumn, Convert.ToInt32(maxColWidth2) + 5)
            If (oldWidth <> theColumn.Width) Then changedColIndexes.Add(_indxCurrentVal)

            theColumn = dgv.Columns(_indxNewVal)
            oldWidth = theColumn.Width
            SizeColumn(theColumn, Convert.ToInt32(maxColWidth3) + 5)
            If (oldWidth <> theColumn.Width) Then changedColIndexes.Add(_indxNewVal)

            For Each dgvColIndex As Integer In changedColIndexes
                For Each dgvRow As DataGridViewRow In dgv.Rows
                    If TypeOf dgvRow.Cells(dgvColIndex) Is DataGridViewImageCell Then
                        If Not dgvRow.Cells(dgvColIndex).Value Is Nothing Then
                            Dim curImage As Image = TryCast(dgvRow.Cells(dgvColIndex).Value, Image)
                            Dim tgtWidth, tgtHeight As Integer

                            Dim cellPad As Padding = dgvRow.Cells(dgvColIndex).Style.Padding
                            tgtWidth = dgv.Columns(dgvColIndex).Width - cellPad.Horizontal
                            tgtHeight = dgvRow.Height - cellPad.Vertical

                            Dim bmp As Image = New Bitmap(tgtWidth, tgtHeight)
                            Dim gdiGraph As Graphics = Graphics.FromImage(bmp)

                            gdiGraph.DrawImage(curImage, New Rectangle(0, 0, bmp.Width, bmp.Height))
                            gdiGraph.Dispose()

                            dgvRow.Cells(dgvColIndex).Value = bmp
                        End If

                    End If
                Next
            Next

            ' These handlers are attached only after population succeeds; on an exception the grid
            ' is discarded instead.
            AddHandler dgv.DataError, AddressOf dgv_DataError
            AddHandler dgv.CellValidating, AddressOf dgv_CellValidating
            AddHandler dgv.SelectionChanged, AddressOf dgv_SelectionChanged

        Catch
            dgv = Nothing
        End Try

        Return dgv

    End Function

    ''' <summary>
    ''' Enables the restore-selected button when the grid on the selected tab has any selected rows
    ''' or cells. The grid is found through the selected tab, not through the sender.
    ''' </summary>
    Private Sub dgv_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim dgv As DataGridView = Nothing

        For Each ctrl As Object In tabConfiguredForms.SelectedTab.Controls
            dgv = TryCast(DirectCast(ctrl, Control), DataGridView)
            If Not dgv Is Nothing Then
                btnRestoreDefaults.Enabled = (dgv.SelectedRows.Count > 0 OrElse dgv.SelectedCells.Count > 0)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Lays each Tag-referenced control over its cell's displayed rectangle, clipped to the visible
    ''' part, and hides the controls while the grid is not visible.
    ''' </summary>
    Private Sub SetControlsLocation(ByVal dgv As DataGridView)

        If dgv Is Nothing OrElse dgv.Controls.Count = 0 Then Exit Sub

        For Each row As DataGridViewRow In dgv.Rows
            For Each cell As DataGridViewCell In row.Cells

                Dim cellCntrl As Control = TryCast(cell.Tag, Control)
                If Not cellCntrl Is Nothing Then
                    If dgv.Visible Then
                        Dim dispRect As Rectangle = dgv.GetCellDisplayRectangle(cell.ColumnIndex, cell.RowIndex, True)

                        cellCntrl.Location = dispRect.Location
                        ' A combo box keeps its own height: under mono each new size for it repaints the grid, without end.
                        If cellCntrl.Width <> dispRect.Width OrElse Not TypeOf cellCntrl Is ComboBox Then cellCntrl.Size = dispRect.Size()
                        cellCntrl.Visible = True
                    Else
                        cellCntrl.Visible = False
                    End If
                End If

            Next
        Next
    End Sub

    ''' <summary>
    ''' Uses the cell's own font, otherwise the grid default. Returns -1 when neither exists, which
    ''' never wins the callers' maximum checks.
    ''' </summary>
    ''' <summary>
    ''' Puts a cell of another kind in the row's place. (Mono's cell collection inserts on an indexed
    ''' set, which would leave the row with more cells than the grid has columns.)
    ''' </summary>
    Private Shared Sub ReplaceCell(ByVal row As DataGridViewRow, ByVal index As Integer, ByVal cell As DataGridViewCell)
        row.Cells.RemoveAt(index)
        row.Cells.Insert(index, cell)
    End Sub

    ''' <summary>
    ''' Measures with a Graphics created from the grid, so widths follow the grid's display surface.
    ''' </summary>
    Private Function MeasureStringWidth(ByVal dgvCell As DataGridViewCell, ByVal parentDGV As DataGridView, _
                                        ByVal stringToMsr As String) As Single

        Dim dgvFont As Font = Nothing
        Dim cellFont As Font

        Dim gdiGraph As Graphics = parentDGV.CreateGraphics
        dgvFont = parentDGV.DefaultCellStyle.Font

        cellFont = dgvCell.Style.Font
        If cellFont Is Nothing Then
            If dgvFont Is Nothing Then
                Return -1.0F
            Else
                Dim size As SizeF = gdiGraph.MeasureString(stringToMsr, dgvFont)
                Return size.Width
            End If
        End If

        Dim size2 As SizeF = gdiGraph.MeasureString(stringToMsr, cellFont)
        Return size2.Width


    End Function

    ''' <summary>
    ''' Looks up a settings object of the same runtime type in the extension's collection. If none
    ''' is present, it adds the passed object and flags the collection as modified. Returns Nothing
    ''' when the manager or the collection is missing, or when any step throws.
    ''' </summary>
    Private Function GetConfigSettingsByType(ByVal mgr As CVConfigurationSettings) As CVConfigurationSettings

        Try
            Dim retValue As CVConfigurationSettings = Nothing

            '-- The form may have later configurations already created but not realized. Find
            '   all configurations already registered.

            If Not _formsMgr Is Nothing Then

                Dim cfgCollection As ICVConfigCollection = _formsMgr.Extension.ConfigurationSettingsCollection

                If Not (cfgCollection Is Nothing) Then

                    retValue = cfgCollection.GetItem(mgr.GetType)
                    If retValue Is Nothing Then
                        retValue = mgr
                        cfgCollection.Add(retValue)
                        cfgCollection.ItemModified = True
                    End If
                End If
            End If

            Return retValue
        Catch
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Fixes the column order: property, current value, new value, filler. The Fill mode on the
    ''' last column takes up the remaining width, so the sized columns keep their widths.
    ''' </summary>
    Private Sub AddColumns(ByVal dataGrid As DataGridView)
        dataGrid.Columns.Clear()

        Dim colProperty As New DataGridViewTextBoxColumn
        Dim colCurVal As New DataGridViewColumn
        Dim colNewVal As New DataGridViewColumn

        colProperty.HeaderText = _colNameProperty
        colProperty.Name = _colNameProperty
        colProperty.MinimumWidth = 10
        colProperty.ReadOnly = True
        colProperty.Resizable = DataGridViewTriState.True

        ' The index returned here replaces the initial value of the field.
        _indxProperty = dataGrid.Columns.Add(colProperty)

        '-- Column is read only, but enable more flexible resizing by making this a 
        '   regular column (not text).
        colCurVal.CellTemplate = New DataGridViewTextBoxCell
        colCurVal.Name = _colNameCurrVal
        colCurVal.MinimumWidth = 10
        colCurVal.HeaderText = "Current Value"
        colCurVal.ReadOnly = True
        colCurVal.Resizable = DataGridViewTriState.True
        ' The grey background sets the read-only current values apart from the editable column.
        colCurVal.DefaultCellStyle.BackColor = SystemColors.Control
        _indxCurrentVal = dataGrid.Columns.Add(colCurVal)

        colNewVal.CellTemplate = New DataGridViewTextBoxCell
        colNewVal.HeaderText = "New Value"
        colNewVal.Name = "NewVal"
        colNewVal.MinimumWidth = 10
        colNewVal.Resizable = DataGridViewTriState.True
        _indxNewVal = dataGrid.Columns.Add(colNewVal)

        '-- blank column to complete width of datagridview
        Dim colFill As New DataGridViewTextBoxColumn

        colFill.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        colFill.Name = "Blank"
        colFill.HeaderText = ""
        colFill.ReadOnly = True
        _indxFill = dataGrid.Columns.Add(colFill)

    End Sub

    ''' <summary>
    ''' Only widens a column, capped at _maxColW. Example with a current width of 100: a target of
    ''' 180 gives 180; a target of 400 gives 250, with wrapping on every row and automatic row
    ''' heights so the text stays readable; a target of 80 leaves the width at 100.
    ''' </summary>
    Private Sub SizeColumn(ByVal targetColumn As DataGridViewColumn, ByVal targetWidth As Integer)

        If targetWidth > targetColumn.Width Then
            If targetWidth < _maxColW Then
                targetColumn.Width = targetWidth
            Else
                targetColumn.Width = _maxColW

                'Enable text wrapping to autosize the existing column
                For Each dRow As DataGridViewRow In targetColumn.DataGridView.Rows
                    dRow.Cells(targetColumn.Index).Style.WrapMode = DataGridViewTriState.True
                Next

                targetColumn.DataGridView.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            End If
        End If

    End Sub

    ''' <summary>
    ''' Saves the grid of every tab, not only the selected one, through the settings object in each
    ''' grid's Tag.
    ''' </summary>
    Private Sub SaveAllSettings()
        Dim dgv As DataGridView = Nothing
        Dim cvConfig As CVConfigurationSettings

        For Each tbPg As TabPage In tabConfiguredForms.TabPages
            dgv = Nothing

            For Each ctrl As Object In tbPg.Controls
                dgv = TryCast(DirectCast(ctrl, Control), DataGridView)
                If Not dgv Is Nothing Then '-- there is only one DGV on each tab pg, use it
                    cvConfig = TryCast(dgv.Tag, CVConfigurationSettings)
                    If Not cvConfig Is Nothing Then
                        SaveConfiguredSettings(cvConfig, dgv)
                    End If
                End If
            Next

        Next
    End Sub

    ''' <summary>
    ''' Handles each row by the content of its new-value cell. A hosted control only flags a change
    ''' if it was clicked. A CheckState other than Indeterminate is written as "True" or "False"
    ''' when it differs. Any other non-empty string is written when it differs. The modified event
    ''' is raised once, after all rows, and only if something changed. Example: Checked with a
    ''' stored "False" writes "True".
    ''' </summary>
    Private Sub SaveConfiguredSettings(ByVal config As CVConfigurationSettings, ByVal dgv As DataGridView)

        Dim propKey As String
        Dim propVal As Object
        Dim propStringVal As String
        Dim propControlVal As Control
        Dim bModified As Boolean = False

        For Each r As DataGridViewRow In dgv.Rows
            propKey = TryCast(r.Tag, String)
            propVal = r.Cells(_indxNewVal).Value

            If Not propVal Is Nothing Then
                propControlVal = TryCast(r.Cells(_indxNewVal).Tag, Control)
                If Not propControlVal Is Nothing Then
                    ' Only the modified flag is set here; the control's value is not written into
                    ' Properties by this routine.
                    If _activatedControls.Contains(propControlVal) Then  '-- if the control has been updated, record its value
                        bModified = True
                    End If
                ElseIf TypeOf propVal Is CheckState Then
                    Dim tempVal As CheckState = DirectCast(propVal, CheckState)
                    If tempVal <> CheckState.Indeterminate Then
                        Dim bVal As Boolean = tempVal = CheckState.Checked

                        ' Boolean.ToString yields "True" or "False", and the comparison with the
                        ' stored string is case-sensitive.
                        If config.Properties(propKey) <> bVal.ToString Then
                            config.Properties(propKey) = bVal.ToString
                            bModified = True
                        End If
                    End If
                Else
                    propStringVal = propVal.ToString

                    If Not String.IsNullOrEmpty(propStringVal) AndAlso config.Properties(propKey) <> propStringVal Then
                        config.Properties(propKey) = propStringVal
                        bModified = True
                    End If

                End If
            End If
        Next

        If bModified Then config.RaiseConfigurationModified(Me)

    End Sub

    ''' <summary>
    ''' Changes only the new-value cells; nothing reaches the settings until OK saves them. In
    ''' selected mode, several cells of one row can be selected, so rows are tracked by index and
    ''' restored once.
    ''' </summary>
    Private Sub RestoreDefaultSettings(ByVal config As CVConfigurationSettings, ByVal dgv As DataGridView, ByVal allRows As Boolean)

        Dim propKey As String
        Dim defaultVal As String

        If allRows Then

            For Each r As DataGridViewRow In dgv.Rows
                propKey = TryCast(r.Tag, String)
                defaultVal = config.GetDefaultValue(propKey)

                RestoreRowToDefault(r, defaultVal)
            Next

        Else

            Dim processedRowIndex As New ArrayList 'store the row indexes as we process them. Don't process a row more than once.
            Dim targetRow As DataGridViewRow

            For Each selectedCell As DataGridViewCell In dgv.SelectedCells
                If Not processedRowIndex.Contains(selectedCell.RowIndex) Then
                    targetRow = dgv.Rows(selectedCell.RowIndex)
                    propKey = TryCast(targetRow.Tag, String)
                    defaultVal = config.GetDefaultValue(propKey)

                    RestoreRowToDefault(targetRow, defaultVal)

                    processedRowIndex.Add(selectedCell.RowIndex)
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' A check box takes the parsed default: in three-state mode True maps to Checked (1) and False
    ''' to Unchecked (0), and an unparseable default leaves the box unchanged. A hosted control is
    ''' only marked as activated, so saving flags it as modified. Any other cell receives the
    ''' default string.
    ''' </summary>
    Private Sub RestoreRowToDefault(ByVal row As DataGridViewRow, ByVal defaultValue As String)
        Dim propChkCell As DataGridViewCheckBoxCell = TryCast(row.Cells(_indxNewVal), DataGridViewCheckBoxCell)

        If Not propChkCell Is Nothing Then
            Dim bDefaultVal As Boolean
            If Boolean.TryParse(defaultValue, bDefaultVal) Then
                If propChkCell.ThreeState Then
                    Dim chkState As CheckState = CType(If(bDefaultVal, 1, 0), CheckState)
                    propChkCell.Value = chkState
                Else
                    propChkCell.Value = bDefaultVal
                End If
            End If
        Else
            If TypeOf row.Cells(_indxNewVal).Tag Is Control Then
                cntrl_Click(row.Cells(_indxNewVal).Tag, Nothing)
            Else
                row.Cells(_indxNewVal).Value = defaultValue
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the settings object of the first grid on the tab that carries one, or Nothing.
    ''' </summary>
    Private Function GetConfigSettingsForTab(ByVal tabPg As TabPage) As CVConfigurationSettings
        Dim cvConfig As CVConfigurationSettings
        Dim dgv As DataGridView

        For Each ctrl As Object In tabPg.Controls
            dgv = TryCast(DirectCast(ctrl, Control), DataGridView)

            If Not dgv Is Nothing Then
                cvConfig = TryCast(dgv.Tag, CVConfigurationSettings)
                If Not cvConfig Is Nothing Then Return cvConfig
            End If
        Next

        Return Nothing

    End Function

#End Region

#Region "Event Procedures"
    ''' <summary>
    ''' Closes without saving, so all grid edits are discarded and the remembered tab stays as it
    ''' was.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Saves before closing, then remembers the tab for the next time the dialog is opened.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SaveAllSettings()
        _lastTab = tabConfiguredForms.SelectedIndex
        Me.Close()
    End Sub

    ''' <summary>
    ''' Opens the help topic of the selected tab's settings, falling back to a fixed topic when the
    ''' tab has none.
    ''' </summary>
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim cfg As CVConfigurationSettings = GetConfigSettingsForTab(tabConfiguredForms.SelectedTab)
        If Not cfg Is Nothing Then
            CVHtmlHelper.DisplayTopic(cfg.HelpTopicID)
        Else
            CVHtmlHelper.DisplayTopic(2)
        End If
    End Sub

    ''' <summary>
    ''' Restores every row on every tab, wrapping each tab in SuspendLayout and ResumeLayout.
    ''' </summary>
    Private Sub btnRestoreAllDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dgv As DataGridView
        Dim cvConfig As CVConfigurationSettings

        For Each tbPg As TabPage In tabConfiguredForms.TabPages
            tbPg.SuspendLayout()

            For Each ctrl As Object In tbPg.Controls

                dgv = TryCast(DirectCast(ctrl, Control), DataGridView)

                If Not dgv Is Nothing Then '-- there is only one DGV on each tab pg, use it
                    cvConfig = TryCast(dgv.Tag, CVConfigurationSettings)
                    ' Exit For leaves only the loop over the tab's controls; the loop continues
                    ' with the next tab.
                    If cvConfig Is Nothing Then Exit For '-- step out of the loop if we can't get the config setting

                    RestoreDefaultSettings(cvConfig, dgv, True)
                    Exit For
                End If

            Next

            tbPg.ResumeLayout()

        Next


    End Sub

    ''' <summary>
    ''' Restores only the rows that have selected cells in the grid on the selected tab.
    ''' </summary>
    Private Sub btnRestoreDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dgv As DataGridView
        Dim cvConfig As CVConfigurationSettings
        Dim tbPg As TabPage = Me.tabConfiguredForms.SelectedTab

        tbPg.SuspendLayout()

        For Each ctrl As Object In tbPg.Controls

            dgv = TryCast(DirectCast(ctrl, Control), DataGridView)

            If Not dgv Is Nothing Then '-- there is only one DGV on each tab pg, use it
                cvConfig = TryCast(dgv.Tag, CVConfigurationSettings)

                If Not cvConfig Is Nothing Then
                    RestoreDefaultSettings(cvConfig, dgv, False)
                End If
            End If

        Next

        tbPg.ResumeLayout()


    End Sub
#End Region

End Class
