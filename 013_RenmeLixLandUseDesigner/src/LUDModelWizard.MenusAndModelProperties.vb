' Handles the interactive parts of the land-use model wizard. Right-click menus and toolbar
' buttons add model items to, or move them between, the four value grids (per feature, per
' dwelling unit, per commercial area, per employee). Other handlers load models from a serialized
' file, switch the creation mode, check the model name, and show alert icons for the default-value
' combos. The right-click handler stores the hit row in _moveRow, and the move handlers read it
' when the context menu raised them. Every move ends in ShiftModelItem, which picks the source
' grid from CurrentItemType. Many handlers finish by enabling or disabling the wizard's Next
' button, and several combo handlers feed into UpdateAlerts.
Imports RenmeLix.Analysis
Imports RenmeLix.Utility
Imports RenmeLix.BasicUI
Imports System.Xml.Serialization
Imports System.IO

Partial Public Class LUDModelWizard
    Inherits System.Windows.Forms.Form

#Region "DatagridAndMenus"

    ''' <summary>
    ''' Opens the item context menu only for a right-click on a bound data cell. Before showing it,
    ''' each move entry is relabelled with the clicked item's name, and the entry that would move
    ''' the item into the grid it already sits in is hidden. A grid that matches none of the four
    ''' hides all four entries. The hit row is kept in _moveRow so the move handlers can act on it
    ''' after the menu closes.
    ''' </summary>
    Private Sub ItemDataGrid_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim item As ICVLUDModelItem = Nothing
                ' Create a DataGrid and cast the sender as DataGrid object 
                Dim grid As DataGrid = CType(sender, DataGrid)

                ' Set where the menu is displayed 
                Dim pt As Point = grid.PointToClient(MousePosition)
                ' MousePosition is in screen coordinates, so it is converted to the grid's client
                ' space; the same point is used for the hit test and to place the menu.
                Dim dgInfo As DataGrid.HitTestInfo = grid.HitTest(pt)

                ' The binding manager's Count is the number of bound rows, so a hit at or past it
                ' has no item behind it, and the handler leaves before GetItem is asked for that
                ' row.
                Dim cm As BindingManagerBase = Me.BindingContext(grid.DataSource, grid.DataMember)
                'if the cell is out of bounds, don't show the shortcut menu.
                If (dgInfo.Row >= cm.Count) Then Exit Sub

                ' Only cell hits open the menu; clicks on headers, captions or empty grid space do
                ' nothing.
                If (dgInfo.Type = DataGrid.HitTestType.Cell) Then
                    _moveRow = dgInfo.Row

                    ' The item's Name fills the placeholder in each of the four menu captions
                    ' below.
                    item = GetDataGridItemNameColumn(grid).GetItem(_moveRow)
                    miMoveToPerFeature.Text = LUDResourceLoader.CreateString("str_Properties_miMoveToPerFeature", _
                                                                              item.Name)
                    miMoveToPerDU.Text = LUDResourceLoader.CreateString("str_Properties_miMoveToPerDU", _
                                                                         item.Name)
                    miMoveToPerCA.Text = LUDResourceLoader.CreateString("str_Properties_miMoveToPerCA", _
                                                                         item.Name)
                    miMoveToPerEE.Text = LUDResourceLoader.CreateString("str_Properties_miMoveToPerEE", _
                                                                         item.Name)
                    ' Grids are matched by control Name, and the target matching the source grid
                    ' is the one hidden.
                    If grid.Name = dgPerFeatureValues.Name Then
                        miMoveToPerFeature.Visible = False
                        miMoveToPerDU.Visible = True
                        miMoveToPerCA.Visible = True
                        miMoveToPerEE.Visible = True
                    ElseIf grid.Name = dgPerHHValues.Name Then
                        miMoveToPerFeature.Visible = True
                        miMoveToPerDU.Visible = False
                        miMoveToPerCA.Visible = True
                        miMoveToPerEE.Visible = True
                    ElseIf grid.Name = dgPerAreaValues.Name Then
                        miMoveToPerFeature.Visible = True
                        miMoveToPerDU.Visible = True
                        miMoveToPerCA.Visible = False
                        miMoveToPerEE.Visible = True
                    ElseIf grid.Name = dgPerEEValues.Name Then
                        miMoveToPerFeature.Visible = True
                        miMoveToPerDU.Visible = True
                        miMoveToPerCA.Visible = True
                        miMoveToPerEE.Visible = False
                    Else
                        miMoveToPerFeature.Visible = False
                        miMoveToPerDU.Visible = False
                        miMoveToPerCA.Visible = False
                        miMoveToPerEE.Visible = False
                    End If

                    ' The menu appears at the hit-tested client point, then ResetDatagridControls
                    ' is called with the grid, True and the saved row.
                    mnuModelItem.Show(grid, pt)
                    ResetDatagridControls(grid, True, _moveRow)
                End If
            End If
        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Properties_ItemDataGrid_MouseUp"), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Moves an item into the per commercial area grid. If a ToolStripMenuItem (the context menu)
    ''' raised the click, the row comes from _moveRow, and ShiftModelItem moves just that row with
    ''' no prompt. Any other sender uses _clickRow and takes the confirm-and-move-selected path.
    ''' </summary>
    Private Sub miMoveToCommArea_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim iRowNumber As Integer = 0
        Dim bIsRightClick As Boolean = False
        If TypeOf sender Is ToolStripMenuItem Then
            bIsRightClick = True
            iRowNumber = _moveRow
        Else
            iRowNumber = _clickRow
        End If
        ShiftModelItem(dgPerAreaValues, ecv_LUItemType.PerFloorArea, iRowNumber, bIsRightClick)
    End Sub

    ''' <summary>
    ''' Same pattern as the commercial area handler, with the per dwelling unit grid and item type
    ''' as the target.
    ''' </summary>
    Private Sub miMoveToPerDU_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim iRowNumber As Integer = 0
        Dim bIsRightClick As Boolean = False
        If TypeOf sender Is ToolStripMenuItem Then
            bIsRightClick = True
            iRowNumber = _moveRow
        Else
            iRowNumber = _clickRow
        End If
        ShiftModelItem(dgPerHHValues, ecv_LUItemType.PerDwellingUnit, iRowNumber, bIsRightClick)
    End Sub

    ''' <summary>
    ''' Same pattern, with the per employee grid and item type as the target.
    ''' </summary>
    Private Sub miMoveToPerEE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim iRowNumber As Integer = 0
        Dim bIsRightClick As Boolean = False
        If TypeOf sender Is ToolStripMenuItem Then
            bIsRightClick = True
            iRowNumber = _moveRow
        Else
            iRowNumber = _clickRow
        End If
        ShiftModelItem(dgPerEEValues, ecv_LUItemType.PerEmployee, iRowNumber, bIsRightClick)
    End Sub

    ''' <summary>
    ''' Same pattern, with the per feature grid and item type as the target.
    ''' </summary>
    Private Sub miMoveToPerFeature_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim iRowNumber As Integer = 0
        Dim bIsRightClick As Boolean = False
        If TypeOf sender Is ToolStripMenuItem Then
            bIsRightClick = True
            iRowNumber = _moveRow
        Else
            iRowNumber = _clickRow
        End If
        ShiftModelItem(dgPerFeatureValues, ecv_LUItemType.PerFeature, iRowNumber, bIsRightClick)
    End Sub

    ''' <summary>
    ''' Adds a new attribute to the grid that belongs to the toolbar button raising the click; any
    ''' other button leaves at once. NewAttribute returns Nothing when no attribute was made, and
    ''' that also ends the handler. The new name is then checked against the names already used by
    ''' model items until it is free. Only boolean, integer or double attributes go on to become a
    ''' model item.
    ''' </summary>
    Private Sub NewAttribute_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim attribute As ICVAttribute = Nothing
        Dim otherTables As New ArrayList
        Dim grid As DataGrid = Nothing
        Dim TSButton As ToolStripButton = Nothing
        Dim ludnames As ArrayList = Nothing
        Dim valueType As ecv_ValueType = Nothing
        Try
            TSButton = CType(sender, ToolStripButton)
            If TSButton.Name = tsbtnNewAttribute.Name Then
                grid = dgPerFeatureValues
            ElseIf TSButton.Name = tsbtnNewPerHHAttribute.Name Then
                grid = dgPerHHValues
            ElseIf TSButton.Name = tsbtnNewPerCAAttribute.Name Then
                grid = dgPerAreaValues
            ElseIf TSButton.Name = tsbtnNewPerEEAttribute.Name Then
                grid = dgPerEEValues
            Else
                Exit Sub
            End If

            'ask the user for the unique name of the new model item
            ludnames = _ludModelProperties.UniqueItemNames

            attribute = NewAttribute(LUDResourceLoader.LoadString("str_LUDGeneralCategory"))

            If attribute Is Nothing Then Exit Sub

            ' Every existing item in all four collections is marked non-renameable while the new
            ' name is settled. The items are collected in otherTables so the same items can be
            ' made renameable again afterwards.
            For Each item As ICVLUDModelItem In _ludModelProperties.ModelPerFeatureCollection
                item.CanRename = False
                otherTables.Add(item)
            Next
            For Each item As ICVLUDModelItem In _ludModelProperties.ModelPerDUCollection
                item.CanRename = False
                otherTables.Add(item)
            Next
            For Each item As ICVLUDModelItem In _ludModelProperties.ModelPerAreaCollection
                item.CanRename = False
                otherTables.Add(item)
            Next
            For Each item As ICVLUDModelItem In _ludModelProperties.ModelPerEECollection
                item.CanRename = False
                otherTables.Add(item)
            Next

            ' While the name clashes, the user is told and the attribute is renamed to a name
            ' GetUniqueName derives from the clashing one. EditAttribute then reopens so the user
            ' can adjust it. If the edited name clashes again, the loop repeats, so it only ends
            ' on an unused name.
            While (ludnames.Contains(attribute.Name))
                MessageBox.Show(Me, LUDResourceLoader.CreateString("msg_msg_AttributeNameUsed", _
                                                                    Environment.NewLine, attribute.Name), _
                                LUDResourceLoader.LoadString("msg_title_AttributeNameUsed"), _
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                attribute.Layer.Attributes.RenameAttribute(attribute, GetUniqueName(attribute.Name, ludnames))

                EditAttribute(attribute, FormsManager)

            End While

            ' Restores renaming on every item that was locked before the naming loop.
            For Each od As Object In otherTables
                CType(od, ICVLUDModelItem).CanRename = True
            Next
            ' add the attribute to the appropriate ModelItemCollection.  All categories should basically be the same.
            If Not attribute Is Nothing Then
                ' Boolean attributes and the integer and double field types are added; any other
                ' data type leaves all four collections unchanged.
                If attribute.IsBoolean Or _
                   attribute.DataType = ecv_FieldType.SmallInteger Or _
                   attribute.DataType = ecv_FieldType.Integer Or _
                   attribute.DataType = ecv_FieldType.Integer Or _
                   attribute.DataType = ecv_FieldType.SmallInteger Or _
                   attribute.DataType = ecv_FieldType.Double Then

                    ' The boolean check comes first, so a boolean attribute gets the Boolean value
                    ' type whatever its field type; integer and double types both map to Number.
                    If (attribute.IsBoolean) Then
                        valueType = ecv_ValueType.Boolean
                    Else
                        Select Case attribute.DataType
                            Case ecv_FieldType.SmallInteger, ecv_FieldType.Integer, ecv_FieldType.Integer, ecv_FieldType.SmallInteger
                                valueType = ecv_ValueType.Number
                            Case ecv_FieldType.Double
                                valueType = ecv_ValueType.Number
                        End Select
                    End If

                    ' The per feature grid wraps the attribute itself in a ModelAttrItem. The
                    ' other three build a ModelMetaItem on the model's layer from the attribute's
                    ' name, formula flag, units and category, passing False and an empty string
                    ' for the remaining arguments.
                    If grid.Name = dgPerFeatureValues.Name Then
                        Dim mi As ModelAttrItem = Nothing
                        mi = New ModelAttrItem(attribute)
                        _ludModelProperties.ModelPerFeatureCollection.Add(mi)
                    ElseIf grid.Name = dgPerHHValues.Name Then
                        Dim mm As ModelMetaItem = Nothing
                        mm = New ModelMetaItem(attribute.Name, _ludModelProperties.Layer, valueType, attribute.HasFormula, False, "", attribute.Units, attribute.Category)
                        _ludModelProperties.ModelPerDUCollection.Add(mm)
                    ElseIf grid.Name = dgPerAreaValues.Name Then
                        Dim mm As ModelMetaItem = Nothing
                        mm = New ModelMetaItem(attribute.Name, _ludModelProperties.Layer, valueType, attribute.HasFormula, False, "", attribute.Units, attribute.Category)
                        _ludModelProperties.ModelPerAreaCollection.Add(mm)
                    ElseIf grid.Name = dgPerEEValues.Name Then
                        Dim mm As ModelMetaItem = Nothing
                        mm = New ModelMetaItem(attribute.Name, _ludModelProperties.Layer, valueType, attribute.HasFormula, False, "", attribute.Units, attribute.Category)
                        _ludModelProperties.ModelPerEECollection.Add(mm)
                    End If
                    ' Refresh redraws the grid so the added item shows up.
                    grid.Refresh()
                End If
            End If
        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Properties_NewAttribute_Click"), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Moves rows from the grid of the current item type into TargetItemType's grid. A negative
    ''' row, or a CurrentItemType outside the four handled types, does nothing. A context-menu move
    ''' shifts just iMoveRow with no prompt. Otherwise every selected source row is listed in a
    ''' Yes/No prompt and shifted only on Yes. Both grids are refreshed and the source grid's
    ''' controls are reset whether or not the user confirmed.
    ''' </summary>
    Private Sub ShiftModelItem(ByVal TargetGrid As DataGrid, ByVal TargetItemType As ecv_LUItemType, _
                               ByVal iMoveRow As Integer, ByVal bRightClick As Boolean)
        Dim iRow As Integer = 0
        Dim sGridItems As String = ""
        Dim SourceGrid As DataGrid = Nothing
        Try
            If iMoveRow > -1 Then

                Select Case CurrentItemType
                    Case ecv_LUItemType.PerFeature
                        SourceGrid = dgPerFeatureValues
                    Case ecv_LUItemType.PerDwellingUnit
                        SourceGrid = dgPerHHValues
                    Case ecv_LUItemType.PerFloorArea
                        SourceGrid = dgPerAreaValues
                    Case ecv_LUItemType.PerEmployee
                        SourceGrid = dgPerEEValues
                    Case Else
                        Exit Sub
                End Select

                If Not bRightClick Then

                    ' The binding manager's Count bounds the selection scan, so every bound row,
                    ' including the last, is checked for selection.
                    Dim cm As BindingManagerBase = MyBase.BindingContext(SourceGrid.DataSource, SourceGrid.DataMember)
                    Dim LUCategory As String = ""
                    Dim itemRows As New Hashtable
                    Dim nSelections As Integer = 0

                    ' The category text only fills the confirmation message; a target grid
                    ' matching none of the four leaves it empty.
                    If TargetGrid.Name = dgPerFeatureValues.Name Then
                        LUCategory = "Per Feature Settings"
                    ElseIf TargetGrid.Name = dgPerHHValues.Name Then
                        LUCategory = "Per Dwelling Unit Settings"
                    ElseIf TargetGrid.Name = dgPerAreaValues.Name Then
                        LUCategory = "Per Commercial Area Settings"
                    ElseIf TargetGrid.Name = dgPerEEValues.Name Then
                        LUCategory = "Per Employee Settings"
                    End If

                    For iRow = 0 To cm.Count - 1 ' must not forget the last row
                        If SourceGrid.IsSelected(iRow) Then
                            ' Keying the Hashtable by row index records each selected row once,
                            ' with the text from its third column as the value.
                            itemRows(iRow) = Convert.ToString(SourceGrid.Item(iRow, 2))
                        End If           'column index starts at 0
                    Next

                    ' Hashtable enumeration order is not defined, so the names in the prompt and
                    ' the order of the later ShiftRow calls need not follow row order.
                    For Each iRow In itemRows.Keys
                        nSelections += 1
                        sGridItems = sGridItems & Convert.ToString(SourceGrid.Item(iRow, 2))
                        ' A newline goes between names but not after the last. For example, two
                        ' selected rows give the two names on separate lines with no trailing
                        ' break.
                        If nSelections < itemRows.Count Then sGridItems = sGridItems & Environment.NewLine
                    Next

                    If MessageBox.Show(Me, LUDResourceLoader.CreateString("msg_msg_ConfirmShift", _
                                                LUCategory, Environment.NewLine, sGridItems), _
                                       LUDResourceLoader.LoadString("msg_title_ConfirmShift"), _
                                       MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        ' Each selected row is passed to ShiftRow by the index it had during the
                        ' scan.
                        For Each iRow In itemRows.Keys
                            ShiftRow(SourceGrid, iRow, TargetItemType)
                        Next
                    End If

                Else
                    ShiftRow(SourceGrid, iMoveRow, TargetItemType)
                End If

                ' Both grids are redrawn so the moved rows disappear from one and appear in the
                ' other.
                SourceGrid.Refresh()
                TargetGrid.Refresh()
                ResetDatagridControls(SourceGrid)

            End If
        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Properties_ShiftModelItem"), ex)
        End Try
    End Sub

    ''' <summary>
    ''' The tooltip text is looked up under "tip_" plus the button's name, so a button named
    ''' tsbtnNewAttribute reads "tip_tsbtnNewAttribute". It is set on the owning ToolStrip because
    ''' ToolTip.SetToolTip takes a Control, and a ToolStripButton is not one.
    ''' </summary>
    Private Sub MoveButton_MouseEnter(ByVal sender As System.Object, e As System.EventArgs)
        Dim TSButton As ToolStripButton = Nothing
        TSButton = CType(sender, ToolStripButton)
        tooltipProperties.SetToolTip(TSButton.Owner, LUDResourceLoader.LoadString("tip_" & TSButton.Name))
    End Sub

    ''' <summary>
    ''' Clearing the owner's tooltip on leave keeps one button's hint from lingering over the rest
    ''' of the strip.
    ''' </summary>
    Private Sub MoveButton_MouseLeave(ByVal sender As System.Object, e As System.EventArgs)
        Dim TSButton As ToolStripButton = Nothing
        TSButton = CType(sender, ToolStripButton)
        tooltipProperties.SetToolTip(TSButton.Owner, "")
    End Sub

#End Region

#Region "ModelPropertiesLoadFromFile&GoBack"

    ''' <summary>
    ''' Lets the user pick a model file and deserializes it as an LUDModelPropertiesList. Each model
    ''' is rebuilt on the current layer through ExportToNewModel, then listed in lstvwLUModels. Next
    ''' is enabled when at least one model was imported. An empty file prompts the user: any answer
    ''' but Yes clears ModelSource, enables Next and selects the create-empty option; Yes clears the
    ''' list and disables Next. Cancelling the dialog leaves Next set by whether the list already
    ''' holds models.
    ''' </summary>
    Private Sub btnGetFileModel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'initialize an Open file dialog
        Dim fileDlg As New OpenFileDialog
        Dim fileStream As FileStream = Nothing
        Dim Model As LUDModelProperties = Nothing
        Dim ModelProperties As LUDModelPropertiesList = Nothing
        Dim arrModels As ArrayList = Nothing
        Try
            fileDlg.Filter = LUDResourceLoader.LoadString("str_LUFileFilter")
            fileDlg.FilterIndex = 0
            fileDlg.Multiselect = False
            If fileDlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' The wait cursor pushed here is popped on each way out: the busy-file branch, the
                ' normal end and the Catch block.
                WaitCursor.Push()
                lstvwLUModels.Items.Clear()

                Dim ImportedModel As LUDModelProperties
                Dim formatter As New XmlSerializer(GetType(LUDModelPropertiesList))

                'make sure that we can open the file...
                If Not TestFile(fileDlg.FileName) Then
                    WaitCursor.Pop()
                    MessageBox.Show(Me, LUDResourceLoader.CreateString("msg_msg_BusyModelFile", _
                                                                       Environment.NewLine), _
                                    LUDResourceLoader.LoadString("msg_title_BusyModelFile"), _
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                    lblFileModelName.Text = ""
                    wzdLUDModelProperties.NextButtonEnabled = False
                    Exit Sub
                End If

                lblFileModelName.Text = fileDlg.FileName
                ' OpenFile opens the chosen file for reading; the stream is closed right after
                ' deserializing, before any model is processed.
                fileStream = CType(fileDlg.OpenFile, FileStream)
                ' XmlSerializer.Deserialize throws on content that does not match the list type,
                ' which lands in the Catch block.
                ModelProperties = CType(formatter.Deserialize(fileStream), LUDModelPropertiesList)

                fileStream.Close()

                ' The list and then each model are initialized with the FormsManager, and each
                ' model also gets the current model's four reserved-name lists and unique names,
                ' before being copied onto the current layer.
                ModelProperties.Initialize(FormsManager)
                Dim NewModelProperties As New LUDModelPropertiesList(FormsManager)
                For Each Model In ModelProperties
                    Model.Initialize(FormsManager, _ludModelProperties.ReservedPerFeatureList, _ludModelProperties.ReservedPerHHList, _
                                     _ludModelProperties.ReservedPerAreaList, _ludModelProperties.ReservedPerEEList, _ludModelProperties.UniqueNames)
                    ' ModelSource is read before ExportToNewModel and put back on the copy only
                    ' when it is not Nothing; otherwise the copy keeps whatever source export gave
                    ' it.
                    Dim oldSource As LUDModelProperties
                    oldSource = Model.ModelSource
                    ImportedModel = Model.ExportToNewModel(Model.Name, _ludModelProperties.Layer)
                    If oldSource IsNot Nothing Then ImportedModel.ModelSource = oldSource
                    NewModelProperties.Add(ImportedModel)
                Next

                If NewModelProperties.Count > 0 Then
                    'Update Listbox
                    For Each Model In NewModelProperties
                        ' A fresh one-entry list per model holds the model's name as the row text,
                        ' and the model itself goes to AddListViewItem with it.
                        arrModels = New ArrayList
                        arrModels.Add(Model.Name)
                        AddListViewItem(lstvwLUModels, arrModels, Model)
                    Next
                    wzdLUDModelProperties.NextButtonEnabled = True
                Else
                    If MessageBox.Show(Me, LUDResourceLoader.CreateString("msg_msg_EmptyModelFile", _
                                                                          Environment.NewLine), _
                                       LUDResourceLoader.LoadString("msg_title_EmptyModelFile"), _
                                       MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then
                        _ludModelProperties.ModelSource = Nothing
                        wzdLUDModelProperties.NextButtonEnabled = True
                        rdoCreateEmptyLUModel.Checked = True
                    Else
                        lstvwLUModels.Items.Clear()
                        wzdLUDModelProperties.NextButtonEnabled = False
                    End If
                End If
                WaitCursor.Pop()
            Else
                ' Dialog cancelled: Next depends only on whether models from an earlier load are
                ' still listed.
                If lstvwLUModels.Items.Count > 0 Then
                    wzdLUDModelProperties.NextButtonEnabled = True
                Else
                    wzdLUDModelProperties.NextButtonEnabled = False
                End If
            End If 'ShowDialog
        Catch ex As Exception
            ' On failure the stream is closed if it was opened and the wait cursor is popped
            ' before the error is shown.
            If fileStream IsNot Nothing Then fileStream.Close()
            WaitCursor.Pop()
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Properties_btnGetFileModel_Click"), ex)
        End Try

    End Sub

#End Region

#Region "ModelPropertiesCreateMode"

    ''' <summary>
    ''' Choosing a different existing layer rebuilds the list of models through ResetModelsList.
    ''' </summary>
    Private Sub cboExistingLUModelLayer_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ResetModelsList()
    End Sub

    ''' <summary>
    ''' Choosing a different sketch-style layer rebuilds the styles list through ResetStylesList.
    ''' </summary>
    Private Sub cboExistingSketchStyleLayer_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ResetStylesList()
    End Sub

#Region "CheckedMode"

    ''' <summary>
    ''' The create-from panel is enabled only while rdoCreateLUModelFrom is checked, and inside it
    ''' only the panel of the checked source option is enabled. Next is disabled only in from-file
    ''' mode with an empty model list; every other combination enables it.
    ''' </summary>
    Private Sub CreateMode_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        pnlCreateFromOptions.Enabled = rdoCreateLUModelFrom.Checked
        If rdoCreateLUModelFrom.Checked Then
            pnlFromTemplate.Enabled = rdoFromTemplate.Checked
            pnlFromExistingLUModel.Enabled = rdoFromExistingLUModel.Checked
            pnlFromExistingSketchStyle.Enabled = rdoFromExistingSketchStyle.Checked
            pnlFromFile.Enabled = rdoFromFile.Checked
            If rdoFromFile.Checked Then
                If lstvwLUModels.Items.Count > 0 Then
                    wzdLUDModelProperties.NextButtonEnabled = True
                Else
                    wzdLUDModelProperties.NextButtonEnabled = False
                End If
            Else
                wzdLUDModelProperties.NextButtonEnabled = True
            End If
        Else
            wzdLUDModelProperties.NextButtonEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' Handles changes among the source options: only the checked option's panel is enabled, and
    ''' Next follows the same from-file rule as CreateMode_CheckedChanged.
    ''' </summary>
    Private Sub CreateFromMode_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        pnlFromTemplate.Enabled = rdoFromTemplate.Checked
        pnlFromExistingLUModel.Enabled = rdoFromExistingLUModel.Checked
        pnlFromExistingSketchStyle.Enabled = rdoFromExistingSketchStyle.Checked
        pnlFromFile.Enabled = rdoFromFile.Checked
        If rdoFromFile.Checked Then
            If lstvwLUModels.Items.Count > 0 Then
                wzdLUDModelProperties.NextButtonEnabled = True
            Else
                wzdLUDModelProperties.NextButtonEnabled = False
            End If
        Else
            wzdLUDModelProperties.NextButtonEnabled = True
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Next on the select-model page is enabled only when exactly one model is selected; none or
    ''' several disable it.
    ''' </summary>
    Private Sub lstvwLUModels_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If lstvwLUModels.SelectedItems.Count = 1 Then
            wpgSelectModel.NextButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True
        Else
            wpgSelectModel.NextButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False
        End If
    End Sub

#End Region

#Region "ModelPropertiesInputTypeSelection"

    ''' <summary>
    ''' Checks the trimmed name against _modelNames when the name box loses focus. A clash replaces
    ''' the text with a unique name built from the cleaned name and shows the user the name they
    ''' typed. An empty name is replaced by a unique name derived from the model's current Name, and
    ''' focus returns to the box. The final text then sets the page caption, the model's Name and
    ''' the value of the "LU Land Use Name" item, keeping all three in step.
    ''' </summary>
    Private Sub txtbxLUModelName_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim newName As String = ""
        Try
            newName = txtbxLUModelName.Text.Trim
            If (Me.DisplayMode = ecv_LUDisplayMode.EditModel) Then
                ' In edit mode the model may keep its own current name; String.Compare is
                ' case-sensitive, so even a change of letter case goes on to the clash check.
                If String.Compare(newName, _currentModelName) <> 0 Then
                    If _modelNames.Contains(newName) Then
                        txtbxLUModelName.Text = GetUniqueName(GetCleanName(newName), _modelNames)
                        MessageBox.Show(Me, LUDResourceLoader.CreateString("msg_msg_ModelNameExists", newName, Environment.NewLine), _
                                        LUDResourceLoader.LoadString("msg_title_ModelNameExists"), _
                                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If
            Else
                If _modelNames.Contains(newName) Then
                    txtbxLUModelName.Text = GetUniqueName(GetCleanName(newName), _modelNames)
                    MessageBox.Show(Me, LUDResourceLoader.CreateString("msg_msg_ModelNameExists", newName, Environment.NewLine), _
                                     LUDResourceLoader.LoadString("msg_title_ModelNameExists"), _
                                     MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If

            ' newName still holds the typed text, so this catches a box left blank or holding only
            ' spaces, even when the text was replaced above.
            If newName = "" Then
                MessageBox.Show(Me, LUDResourceLoader.CreateString("msg_msg_NoModelName", Environment.NewLine), _
                                LUDResourceLoader.LoadString("msg_title_NoModelName"), _
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                txtbxLUModelName.Text = GetUniqueName(_ludModelProperties.Name, _ludModelProperties.UniqueNames)
                txtbxLUModelName.Focus()
            End If

            wpgLUDModelProps.PageCaption = LUDResourceLoader.CreateString("title_wpgLUDModelProps", _
                                                                           txtbxLUModelName.Text.Trim, _
                                                                           _ludModelProperties.Layer.Name)
            _ludModelProperties.Name = txtbxLUModelName.Text.Trim

            ' Change the standard attribute for the ModelItemName
            _ludModelProperties.ModelPerFeatureCollection.GetItem("LU Land Use Name").Value = txtbxLUModelName.Text.Trim

        Catch ex As System.Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Properties_txtbxLUModelName_Leave"), ex)
        End Try

    End Sub

#Region "Defaults"

#Region "Checked"

    ''' <summary>
    ''' ResetPerUnitsCombo runs only once _hasLoaded is True; selection changes before that skip it.
    ''' </summary>
    Private Sub cboCommArea_Units_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If _hasLoaded Then
            ResetPerUnitsCombo()
        End If
    End Sub

    Private Sub cboDUPerArea_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        UpdateAlerts()
    End Sub

    Private Sub cboSpacePerEE_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        UpdateAlerts()
    End Sub

    ''' <summary>
    ''' Shared handler for the density and count options. Only for a polygon layer does it show and
    ''' enable the panel of the checked option and set UsageMode: Density when that option is
    ''' checked, Count otherwise. Alerts are recomputed in every case.
    ''' </summary>
    Private Sub ChangeUsageInput(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not _ludModelProperties Is Nothing AndAlso _ludModelProperties.Layer.GeometryType = ecv_GeometryType.Polygon Then
            pnlSpecifyDensity.Visible = rdoSpecifyDensity.Checked
            pnlSpecifyDensity.Enabled = rdoSpecifyDensity.Checked
            pnlSpecifyCount.Visible = rdoSpecifyCount.Checked
            pnlSpecifyCount.Enabled = rdoSpecifyCount.Checked
            If rdoSpecifyDensity.Checked Then
                _ludModelProperties.UsageMode = ecv_LUUsageMode.Density
            Else
                _ludModelProperties.UsageMode = ecv_LUUsageMode.Count
            End If
        End If
        UpdateAlerts()
    End Sub

#End Region

#Region "Combos"

    ''' <summary>
    ''' Shared edit handler for the six default-value combos. The dwelling-unit combos map to a
    ''' ReservedAttr of 1 and the others to 0; a combo matching none keeps 0. That value goes to
    ''' VerifyComboEdit with the layer and the combo. While _ignoreComboEdit is set, checking is
    ''' skipped but alerts are still updated.
    ''' </summary>
    Private Sub LUModelComboEdit(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If Not _ignoreComboEdit Then

                Dim Layer As ICVLayer = Nothing
                Dim ReservedAttr As Double = 0
                Dim LUCombo As ComboBox = Nothing

                LUCombo = CType(sender, ComboBox)
                Layer = _ludModelProperties.Layer
                If LUCombo.Name = cboDUPerArea.Name Then
                    ReservedAttr = 1
                ElseIf LUCombo.Name = cboFAR.Name Then
                    ReservedAttr = 0
                ElseIf LUCombo.Name = cboDUPerFeature.Name Then
                    ReservedAttr = 1
                ElseIf LUCombo.Name = cboCommArea.Name Then
                    ReservedAttr = 0
                ElseIf LUCombo.Name = cboSpacePerEE.Name Then
                    ReservedAttr = 0
                ElseIf LUCombo.Name = cboEEPerFeature.Name Then
                    ReservedAttr = 0
                End If
                ' Code that would normally update any derived settings (like Area for FAR/Area).
                'But this doesn't exist anymore, so can just change the error checking
                If Not Layer Is Nothing Then VerifyComboEdit(Layer, LUCombo, ReservedAttr)
            End If
            UpdateAlerts()
        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Properties_LUModelComboEdit"), ex)
        End Try
    End Sub

    Private Sub cboEEPerFeature_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        UpdateAlerts()
    End Sub

    ''' <summary>
    ''' A combo left empty, or holding only ".", goes back to its first entry, and its text is then
    ''' set to _sNONE.
    ''' </summary>
    Private Sub LUModelComboLeave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Combo As ComboBox = CType(sender, ComboBox)
        If Combo.Text = "" OrElse Combo.Text = "." Then
            Combo.SelectedIndex = 0
            Combo.Text = _sNONE
        End If
    End Sub

#End Region

#End Region

#End Region

#Region "SharedCode"

    ''' <summary>
    ''' True when the text is not empty, not the _sNONE placeholder and not numeric by
    ''' LUDEngine.IsNumeric; the alert logic takes such text to name a layer attribute.
    ''' </summary>
    Private Function isAttributeName(ByVal attrName As String) As Boolean
        Return attrName <> "" AndAlso attrName <> _sNONE AndAlso Not LUDEngine.IsNumeric(attrName)
    End Function

    ''' <summary>
    ''' Shows an alert beside each default combo whose text names an attribute, checking only the
    ''' three combos of the active mode. Density mode checks dwelling units per area, FAR and space
    ''' per employee; count mode checks the three per-feature combos. Alerts of the inactive mode
    ''' keep their earlier visibility. The shared label and legend appear when any of the three
    ''' checked combos uses an attribute; for example, in density mode with only the FAR text naming
    ''' an attribute, alertFAR, the label and the legend show.
    ''' </summary>
    Private Sub UpdateAlerts()
        Dim usesLayerAttr As New Dictionary(Of String, Boolean)
        Dim oneUsesAttr As Boolean = False
        oneUsesAttr = False
        If rdoSpecifyDensity.Checked Then
            ' do density stuff with alerts
            usesLayerAttr("DUPerArea") = isAttributeName(cboDUPerArea.Text)
            alertDUPerArea.Visible = usesLayerAttr("DUPerArea")

            ' _sFN_FAR2 serves here only as a dictionary key for the FAR flag.
            usesLayerAttr(_sFN_FAR2) = isAttributeName(cboFAR.Text)
            alertFAR.Visible = usesLayerAttr(_sFN_FAR2)

            usesLayerAttr("SpacePerEE") = isAttributeName(cboSpacePerEE.Text)
            alertSpacePerEE.Visible = usesLayerAttr("SpacePerEE")

            oneUsesAttr = usesLayerAttr("DUPerArea") Or usesLayerAttr(_sFN_FAR2) Or usesLayerAttr("SpacePerEE")
        Else
            ' do count stuff with alerts
            usesLayerAttr("DUPerFeature") = isAttributeName(cboDUPerFeature.Text)
            alertDUPerFeature.Visible = usesLayerAttr("DUPerFeature")

            usesLayerAttr("CommArea") = isAttributeName(cboCommArea.Text)
            alertCommArea.Visible = usesLayerAttr("CommArea")

            usesLayerAttr("EEPerFeature") = isAttributeName(cboEEPerFeature.Text)
            alertEEPerFeature.Visible = usesLayerAttr("EEPerFeature")

            oneUsesAttr = usesLayerAttr("DUPerFeature") Or usesLayerAttr("CommArea") Or usesLayerAttr("EEPerFeature")
        End If
        ' The same combined flag drives both the label and the legend, so they always appear
        ' together.
        lblAllModelsInLayer.Visible = oneUsesAttr
        alertLegend.Visible = oneUsesAttr
    End Sub

#End Region

#Region "VerifyModelProperties"

    ''' <summary>
    ''' When the units selection is an ObjectComboItem wrapping an ICVUnit, the per commercial area
    ''' description is rebuilt with that unit's name and kept in _perCADescription. Any other
    ''' selection leaves the stored description as it was.
    ''' </summary>
    Private Sub tscboCAUnits_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Set the perCA page description appropriately so people know what's going on
        If Not tscboCAUnits.SelectedItem Is Nothing AndAlso ( _
            TypeOf tscboCAUnits.SelectedItem Is ObjectComboItem AndAlso _
            CType(tscboCAUnits.SelectedItem, ObjectComboItem).Object IsNot Nothing AndAlso _
            TypeOf (CType(tscboCAUnits.SelectedItem, ObjectComboItem)).Object Is ICVUnit) Then
            Dim currSelection As String = (CType((CType(tscboCAUnits.SelectedItem, ObjectComboItem)).Object, ICVUnit)).Name
            _perCADescription = LUDResourceLoader.CreateString("title_tpgPerArea_Description", currSelection)
            ' The page description changes at once only while the model-properties page and its
            ' per-area tab are on screen; otherwise only the stored text is updated.
            If wzdLUDModelProperties.SelectedPage Is wpgLUDModelProps Then
                If tabctrlSettings.SelectedTab.Name = tpgPerArea.Name Then
                    wpgLUDModelProps.PageDescription = _perCADescription
                End If
            End If
        End If
    End Sub

#End Region

End Class
