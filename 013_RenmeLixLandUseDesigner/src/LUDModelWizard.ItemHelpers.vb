' Helpers for the land-use designer wizard form. They delete, move and look up model items in the
' four item collections of _ludModelProperties (per feature, per dwelling unit, per floor area,
' per employee), and CurrentItemType decides both which grid is read and which collection is
' changed. Other helpers normalise names, filter layers and fields, resolve bracketed element
' references, fill combo boxes and clean numeric combo text. The _ignoreSelect and
' _ignoreComboEdit flags are raised only while this code changes a control and are lowered right
' after. Shared functions give unit property keys their allowed values, labels and defaults.
Imports RenmeLix.Analysis
Imports RenmeLix.AnalysisUI
Imports RenmeLix.BasicUI
Imports RenmeLix.Utility
Imports System.IO
Imports System.Text.RegularExpressions

Partial Public Class LUDModelWizard
    Inherits System.Windows.Forms.Form

#Region "Member vars"

#End Region

#Region "Item-level property functions"

	''' <summary>
	''' Picks the grid for CurrentItemType, collects its selected rows, and asks for confirmation
	''' with a list of their column 2 text before handing each row to DeleteRow. Returns True only
	''' after a Yes answer. It returns False on any other answer or on an exception; an unmatched
	''' CurrentItemType leaves aDataGrid as Nothing, so the next line throws and the Catch reports
	''' it.
	''' </summary>
	Private Function DeleteModelItem() As Boolean

		Dim i As Integer = 0
		Dim sItemList As String = ""

		Dim aDataGrid As DataGrid = Nothing

		Dim bRet As Boolean = False


		Try

			Select Case Me.CurrentItemType

				Case ecv_LUItemType.PerFeature
					aDataGrid = Me.dgPerFeatureValues

				Case ecv_LUItemType.PerDwellingUnit
					aDataGrid = Me.dgPerHHValues

				Case ecv_LUItemType.PerFloorArea
					aDataGrid = Me.dgPerAreaValues

				Case ecv_LUItemType.PerEmployee
					aDataGrid = Me.dgPerEEValues

			End Select

			' The binding manager's Count is the number of rows in the grid's current data source,
			' so the scan below covers every displayed row index.
			Dim bm As BindingManagerBase = Me.BindingContext(aDataGrid.DataSource, aDataGrid.DataMember)


			' Keyed by row index, with the column 2 text as the value. Hashtable key enumeration
			' has no defined order, so both the listed names and the deletions follow the table's
			' order rather than row order.
			Dim htSelected As New Hashtable

			Dim iCount As Integer = 0

			For i = 0 To bm.Count - 1

				If aDataGrid.IsSelected(i) Then
					htSelected(i) = Convert.ToString(aDataGrid.Item(i, 2))
				End If

			Next


			' The newline goes only between entries because iCount is compared with the total. For
			' selected rows "A" and "B" this gives "A", a newline, then "B".
			For Each iRow As Integer In htSelected.Keys
				i = iRow
				iCount += 1
				sItemList &= Convert.ToString(aDataGrid.Item(iRow, 2))
				If iCount < htSelected.Count Then sItemList &= System.Environment.NewLine
			Next


			' Any answer other than Yes leaves without deleting, and bRet stays False.
			If RenmeLix.BasicUI.MessageBox.Show(Me, LUDResourceLoader.CreateString("msg_msg_ConfirmDelete", System.Environment.NewLine, sItemList), LUDResourceLoader.LoadString("msg_title_ConfirmDelete"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1, Nothing, 0, True) <> Windows.Forms.DialogResult.Yes Then
				Exit Function
			Else

				For Each iRow As Integer In htSelected.Keys
					i = iRow
					Me.DeleteRow(aDataGrid, iRow)
				Next

				bRet = True
			End If

		Catch ex As Exception
			CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Properties_DeleteModelItem"), ex)
		End Try

		Return bRet

	End Function

    ''' <summary>
    ''' Resolves the model item at iRow through the grid's name column. It removes the item's
    ''' attribute from its own layer first, then removes the item by name from the collection for
    ''' CurrentItemType. Errors are reported and swallowed, so a caller looping over rows carries on
    ''' with the next one.
    ''' </summary>
    Private Sub DeleteRow(ByVal theDataGrid As DataGrid, ByVal iRow As Integer)
		Try

            Dim item As ICVLUDModelItem = Nothing

			item = GetDataGridItemNameColumn(theDataGrid).GetItem(iRow)

			' Items without an attribute skip the layer step and are only removed from the model
			' collection.
			If item.Attribute IsNot Nothing Then
				item.Attribute.Layer.Attributes.Remove(item.Attribute)
			End If

			' The collection comes from CurrentItemType, not from the grid passed in, so the
			' caller must pass the grid that matches the current type, as DeleteModelItem does.
			Select Case CurrentItemType

				Case ecv_LUItemType.PerFeature
					_ludModelProperties.ModelPerFeatureCollection.RemoveItem(item.Name)

				Case ecv_LUItemType.PerDwellingUnit
					_ludModelProperties.ModelPerDUCollection.RemoveItem(item.Name)

				Case ecv_LUItemType.PerFloorArea
					_ludModelProperties.ModelPerAreaCollection.RemoveItem(item.Name)

				Case ecv_LUItemType.PerEmployee
					_ludModelProperties.ModelPerEECollection.RemoveItem(item.Name)

			End Select
		Catch ex As Exception
			CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Properties_DeleteRow"), ex)
		End Try
	End Sub

	''' <summary>
	''' Clears the selection on every selected row, using the same binding-manager row range as
	''' DeleteModelItem.
	''' </summary>
	Private Sub DeselectItems(ByVal theDataGrid As DataGrid)

		Dim RowIdx As Integer

		Dim bm As BindingManagerBase = Me.BindingContext(theDataGrid.DataSource, theDataGrid.DataMember)

		For RowIdx = 0 To bm.Count - 1
			If theDataGrid.IsSelected(RowIdx) Then
				theDataGrid.UnSelect(RowIdx)
			End If
		Next

	End Sub

	''' <summary>
	''' Overload that opens the editor without asking it to start on the formula.
	''' </summary>
	Public Shared Sub EditAttribute(ByVal Attribute As ICVAttribute, ByVal FormsMgr As ICVFormsManager)
		EditAttribute(Attribute, FormsMgr, False)
	End Sub

	''' <summary>
	''' Shows EditCalculatedAttribute modally in edit mode on the given attribute, with the layer
	''' locked and bEditFormula passed as InitialEditFormula. An exception while the dialog runs is
	''' shown with its stack trace in a box owned by the application window. The Finally block
	''' disposes the form on every path.
	''' </summary>
	Public Shared Sub EditAttribute(ByVal Attribute As ICVAttribute, ByVal FormsMgr As ICVFormsManager, ByVal bEditFormula As Boolean)

		Dim frmEditAttribute As EditCalculatedAttribute

		frmEditAttribute = New EditCalculatedAttribute(FormsMgr)

		frmEditAttribute.Mode = EditElementMode.EditElement

		frmEditAttribute.Attribute = Attribute
		frmEditAttribute.InitialEditFormula = bEditFormula
		frmEditAttribute.AllowLayerChange = False

		Try
			frmEditAttribute.ShowDialog(FormsMgr.AppWindow)

		Catch ex As Exception
			RenmeLix.BasicUI.MessageBox.Show(FormsMgr.AppWindow, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, _
				MessageBoxDefaultButton.Button1, ex.StackTrace, 400, False)
		Finally
			frmEditAttribute.Dispose()
		End Try

	End Sub

	''' <summary>
	''' Trims the name, replaces an empty result with the resource default model name and cuts it to
	''' 50 characters. For example, a 60-character name keeps its first 50.
	''' </summary>
	Private Function GetBaseName(ByVal sName As String) As String

		sName = sName.Trim

		If sName = "" Then
			sName = LUDResourceLoader.LoadString("str_DefaultModelName")
		End If

		If sName.Length > 50 Then
			sName = sName.Substring(0, 50)
		End If

		Return sName

	End Function

	''' <summary>
	''' Trims the name, uses "New Model" when empty and cuts it to MAX_NAME_LENGTH. It then replaces
	''' each character outside letters, digits, space and the listed punctuation with "_", so
	''' "Zone;A" becomes "Zone_A". The replacement is one for one, so the length limit still holds
	''' afterwards.
	''' </summary>
	Private Shared Function GetCleanName(ByVal Name As String) As String
		Name = Name.Trim
		If Name = "" Then Name = "New Model"
		If Name.Length > LUDDataManager.MAX_NAME_LENGTH Then Name = Name.Substring(0, LUDDataManager.MAX_NAME_LENGTH)
		Name = System.Text.RegularExpressions.Regex.Replace(Name, "[^0-9a-zA-Z\!\@\#\$\%\^\&\*\-_\=\+\\\|\<\>\/\?\`\~\. ]", "_")
		Return Name
	End Function

	''' <summary>
	''' Returns the valid polygon layers from lyrs as an ArrayList. If enumeration throws, the error
	''' is shown and the layers gathered so far are returned.
	''' </summary>
	Private Function GetLandUseLayers(ByVal lyrs As ICollection) As ICollection

		Dim lyrsRet As New ArrayList

		Try
			For Each lyr As ICVLayer In lyrs
				If lyr.IsValid Then
					If lyr.GeometryType = ecv_GeometryType.Polygon OrElse lyr.GeometryType = ecv_GeometryType.Polygon Then
						lyrsRet.Add(lyr)
					End If
				End If
			Next
		Catch ex As Exception
			CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Properties_GetLandUseLayers"), ex)
		End Try

		Return lyrsRet
	End Function

	''' <summary>
	''' Resolves a bracketed reference to an analysis element. The type is the text after the first
	''' "[" up to the first ":". "[Indicator:Total Jobs]" gives type Indicator and element "Total
	''' Jobs", and "[Attribute:Parcels:Area]" gives layer "Parcels" and element "Area". Type names
	''' are matched without regard to case, and only the first regex match is used. An unknown type
	''' or an unknown name returns Nothing.
	''' </summary>
	Private Function GetElement(ByVal sText As String) As ICVElement

		Dim elem As ICVElement = Nothing
		Dim sElement As String = ""
		Dim sElemType As String = ""
		Dim sLayerName As String = ""

		Try

			' Finds only the type; the other two patterns add the element, or the layer and
			' element, and each stops at "]".
			Dim r As New System.Text.RegularExpressions.Regex("[\[]{1}(?<elemtype>[^:]*)", System.Text.RegularExpressions.RegexOptions.None)
			Dim rElement As New System.Text.RegularExpressions.Regex("[\[]{1}(?<elemtype>[^:]*)[:]{1}(?<element>[^\]]*)", System.Text.RegularExpressions.RegexOptions.None)
			Dim rAttrib As New System.Text.RegularExpressions.Regex("[\[]{1}(?<elemtype>[^:]*)[:]{1}(?<layer>[^:]*)[:]{1}(?<element>[^\]]*)", System.Text.RegularExpressions.RegexOptions.None)

			For Each m As System.Text.RegularExpressions.Match In r.Matches(sText)
				sElemType = m.Groups("elemtype").Value.Trim

				Exit For
			Next

			If sElemType <> "" Then
				Select Case sElemType.ToUpper

					Case "ASSUMPTION"
						For Each m As System.Text.RegularExpressions.Match In rElement.Matches(sText)
							sElement = m.Groups("element").Value.Trim

							Exit For
						Next

					Case "INDICATOR"
						For Each m As System.Text.RegularExpressions.Match In rElement.Matches(sText)
							sElement = m.Groups("element").Value.Trim

							Exit For
						Next

					Case "ATTRIBUTE"
						For Each m As System.Text.RegularExpressions.Match In rAttrib.Matches(sText)
							sLayerName = m.Groups("layer").Value.Trim
							sElement = m.Groups("element").Value.Trim

							Exit For
						Next

					Case Else

				End Select

				' Second pass: the parsed name is looked up in the analysis assumptions, the
				' indicators or the model layer's attributes, and it must be non-empty and present
				' in that collection.
				If sElemType.ToUpper = "ASSUMPTION" Then
					If sElement <> "" AndAlso Me.Analysis.Assumptions.Contains(sElement) Then
						elem = Me.Analysis.Assumptions(sElement)
					Else
						elem = Nothing
					End If
				ElseIf sElemType.ToUpper = "INDICATOR" Then
					If sElement <> "" AndAlso Me.Analysis.Indicators.Contains(sElement) Then
						elem = Me.Analysis.Indicators(sElement)
					Else
						elem = Nothing
					End If
				ElseIf sElemType.ToUpper = "ATTRIBUTE" Then
					' Attributes resolve only against the model's own layer. The layer segment
					' must equal that layer's name or be empty, so "[Attribute::Area]" also finds
					' "Area" on the model layer.
					If (sLayerName <> "" AndAlso sElement <> "" AndAlso sLayerName = Me._ludModelProperties.Layer.Name AndAlso Me._ludModelProperties.Layer.Attributes.Contains(sElement)) _
						OrElse (sLayerName = "" AndAlso sElement <> "" AndAlso Me._ludModelProperties.Layer.Attributes.Contains(sElement)) Then
						elem = Me._ludModelProperties.Layer.Attributes(sElement)
					Else
						elem = Nothing
					End If
				End If
			Else
				elem = Nothing
			End If


		Catch ex As Exception
			' Errors here are reported to the parent control rather than to this form.
			CVError.ShowError(Me.Parent, LUDResourceLoader.LoadString("err_Properties_GetElement"), ex)
		End Try

		Return elem

	End Function

	''' <summary>
	''' Keeps only attributes whose data type is Single, Double, Integer or SmallInteger, in their
	''' original order.
	''' </summary>
	Private Function GetNumericFields(ByVal fields As ICollection) As ICollection

		Dim fieldsRet As New ArrayList

		Try
			For Each fld As ICVAttribute In fields
				If fld.DataType = ecv_FieldType.Single OrElse fld.DataType = ecv_FieldType.[Double] OrElse fld.DataType = ecv_FieldType.[Integer] OrElse fld.DataType = ecv_FieldType.SmallInteger Then
					fieldsRet.Add(fld)
				End If
			Next
		Catch ex As Exception
			CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Properties_GetNumericFields"), ex)
		End Try

		Return fieldsRet

	End Function

	''' <summary>
	''' Normalises the start name with GetBaseName, then keeps applying AppendNumber (limited to
	''' MAX_NAME_LENGTH) until the name is not in alNames. ArrayList.Contains uses Equals, so the
	''' comparison is case-sensitive.
	''' </summary>
	Private Function GetUniqueName(ByVal sStartName As String, ByVal alNames As ArrayList) As String

		Dim sRet As String = ""

		sRet = GetBaseName(sStartName)

		While alNames.Contains(sRet)

			sRet = AppendNumber(sRet, LUDDataManager.MAX_NAME_LENGTH)

		End While

		Return sRet

	End Function

	''' <summary>
	''' Overload that shows units by their singular Name.
	''' </summary>
	Private Sub ListComponents(ByVal items As ICollection, ByVal cbo As ComboBox, ByVal bClear As Boolean)

		ListComponents(items, cbo, bClear, False)

	End Sub

	''' <summary>
	''' Fills the combo with ObjectComboItem wrappers. Layers are added only when valid and backed
	''' by a feature class. Units show Name or PluralName depending on bPluralUnits, and every other
	''' component shows Name. The first item is selected afterwards.
	''' </summary>
	Private Sub ListComponents(ByVal items As ICollection, ByVal cbo As ComboBox, ByVal bClear As Boolean, ByVal bPluralUnits As Boolean)

		Dim aLayer As ICVLayer = Nothing
		Dim aUnit As ICVUnit = Nothing

		If bClear Then cbo.Items.Clear()

		For Each obj As ICVAnalysisComponent In items
			If obj.ComponentType = ecv_ComponentType.Layer Then
				aLayer = CType(obj, ICVLayer)
				If aLayer.IsValid And aLayer.SourceType = ecv_DatasetType.FeatureClass Then
					cbo.Items.Add(New ObjectComboItem(obj, obj.Name))
				End If
			ElseIf obj.ComponentType = ecv_ComponentType.Unit Then
                ' Special case for units because of legacy use of Unit.Name for Units Layer attribute setting
                aUnit = CType(obj, ICVUnit)
                If bPluralUnits = False Then
                    cbo.Items.Add(New ObjectComboItem(aUnit, aUnit.Name))
                Else
                    cbo.Items.Add(New ObjectComboItem(aUnit, aUnit.PluralName))
                End If
			Else
				cbo.Items.Add(New ObjectComboItem(obj, obj.Name))
			End If
		Next

		' The first item is selected while _ignoreSelect is raised, and the flag is cleared
		' straight after.
		If cbo.Items.Count > 0 Then
			Me._ignoreSelect = True
			cbo.SelectedIndex = 0
			Me._ignoreSelect = False
		End If

	End Sub

	''' <summary>
	''' ToolStrip overload that shows units by their singular Name.
	''' </summary>
	Private Sub ListComponents(ByVal items As ICollection, ByVal cbo As ToolStripComboBox, ByVal bClear As Boolean)

		ListComponents(items, cbo, bClear, False)

	End Sub

    ''' <summary>
    ''' Same filtering and labelling as the ComboBox version, but the first item is selected without
    ''' raising _ignoreSelect.
    ''' </summary>
    Private Sub ListComponents(ByVal items As ICollection, ByVal cbo As ToolStripComboBox, ByVal bClear As Boolean, ByVal bPluralUnits As Boolean)

        Dim aLayer As ICVLayer = Nothing
        Dim aUnit As ICVUnit = Nothing

        If bClear Then cbo.Items.Clear()

        For Each obj As ICVAnalysisComponent In items
            If obj.ComponentType = ecv_ComponentType.Layer Then
                aLayer = CType(obj, ICVLayer)
                If aLayer.IsValid And aLayer.SourceType = ecv_DatasetType.FeatureClass Then
                    cbo.Items.Add(New ObjectComboItem(obj, obj.Name))
                End If
            ElseIf obj.ComponentType = ecv_ComponentType.Unit Then
                ' Special case for units because of legacy use of Unit.Name for Units Layer attribute setting
                aUnit = CType(obj, ICVUnit)
                If bPluralUnits = False Then
                    cbo.Items.Add(New ObjectComboItem(aUnit, aUnit.Name))
                Else
                    cbo.Items.Add(New ObjectComboItem(aUnit, aUnit.PluralName))
                End If
            Else
                cbo.Items.Add(New ObjectComboItem(obj, obj.Name))
            End If
        Next

        If cbo.Items.Count > 0 Then cbo.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Sets each supported control's Text to the resource string keyed by sPrefix plus the
    ''' control's Name. For example, prefix "str_Wiz_" and a label named "lblLayer" look up
    ''' "str_Wiz_lblLayer". Objects of other types are skipped.
    ''' </summary>
    Private Sub LoadControlText(ByVal sPrefix As String, ByVal ControlArray() As Object)

        Dim i As Integer = 0

        For i = 0 To ControlArray.GetUpperBound(0)

            If TypeOf ControlArray(i) Is CheckBox Then
                DirectCast(ControlArray(i), CheckBox).Text = LUDResourceLoader.LoadString(sPrefix & DirectCast(ControlArray(i), CheckBox).Name)
            ElseIf TypeOf ControlArray(i) Is Label Then
                DirectCast(ControlArray(i), Label).Text = LUDResourceLoader.LoadString(sPrefix & DirectCast(ControlArray(i), Label).Name)
            ElseIf TypeOf ControlArray(i) Is GroupBox Then
                DirectCast(ControlArray(i), GroupBox).Text = LUDResourceLoader.LoadString(sPrefix & DirectCast(ControlArray(i), GroupBox).Name)
            ElseIf TypeOf ControlArray(i) Is RadioButton Then
                DirectCast(ControlArray(i), RadioButton).Text = LUDResourceLoader.LoadString(sPrefix & DirectCast(ControlArray(i), RadioButton).Name)
            ElseIf TypeOf ControlArray(i) Is Button Then
                DirectCast(ControlArray(i), Button).Text = LUDResourceLoader.LoadString(sPrefix & DirectCast(ControlArray(i), Button).Name)
            ElseIf TypeOf ControlArray(i) Is ColumnHeader Then
                DirectCast(ControlArray(i), ColumnHeader).Text = LUDResourceLoader.LoadString(sPrefix & DirectCast(ControlArray(i), ColumnHeader).Name)
            ElseIf TypeOf ControlArray(i) Is TabPage Then
                DirectCast(ControlArray(i), TabPage).Text = LUDResourceLoader.LoadString(sPrefix & DirectCast(ControlArray(i), TabPage).Name)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Overload that opens the new-attribute dialog with an empty default category.
    ''' </summary>
    Private Function NewAttribute() As ICVAttribute
        Return NewAttribute("")
    End Function

	''' <summary>
	''' Opens EditCalculatedAttribute in new-element mode, fixed to the model layer with the given
	''' default category. It returns the created attribute only when the dialog ends with OK,
	''' otherwise Nothing. The attribute is read before the Finally block disposes the form.
	''' </summary>
	Private Function NewAttribute(ByVal sDefaultCategory As String) As ICVAttribute

		Dim frmEditAttribute As EditCalculatedAttribute
		frmEditAttribute = New EditCalculatedAttribute(Me.FormsManager)

		Dim attribute As ICVAttribute = Nothing

		Try
			frmEditAttribute.Mode = EditElementMode.NewElement
			frmEditAttribute.LayerName = _ludModelProperties.Layer.Name
			frmEditAttribute.DefaultCategory = sDefaultCategory

			frmEditAttribute.AllowLayerChange = False

			frmEditAttribute.ShowDialog(Me.FormsManager.AppWindow)

			If frmEditAttribute.DialogResult = Windows.Forms.DialogResult.OK Then
				attribute = frmEditAttribute.Attribute
			End If

		Catch ex As Exception
			CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Properties_NewAttribute"), ex)
		Finally
			frmEditAttribute.Dispose()
		End Try

		Return attribute

	End Function

    ''' <summary>
    ''' Moves the model item at iMoveRow from the collection for CurrentItemType to the one for
    ''' TargetItemType. It adds the item first, then removes it from the current collection by name.
    ''' Unlike DeleteRow, the item's layer attribute is left in place.
    ''' </summary>
    Private Sub ShiftRow(ByVal SourceGrid As DataGrid, ByVal iMoveRow As Integer, ByVal TargetItemType As ecv_LUItemType)

		Try

            Dim item As ICVLUDModelItem = Nothing

			item = GetDataGridItemNameColumn(SourceGrid).GetItem(iMoveRow)

			Select Case TargetItemType

				Case ecv_LUItemType.PerFeature
					_ludModelProperties.ModelPerFeatureCollection.Add(item)

				Case ecv_LUItemType.PerDwellingUnit
					_ludModelProperties.ModelPerDUCollection.Add(item)

				Case ecv_LUItemType.PerFloorArea
					_ludModelProperties.ModelPerAreaCollection.Add(item)

				Case ecv_LUItemType.PerEmployee
					_ludModelProperties.ModelPerEECollection.Add(item)

			End Select

			Select Case CurrentItemType

				Case ecv_LUItemType.PerFeature
					_ludModelProperties.ModelPerFeatureCollection.RemoveItem(item.Name)

				Case ecv_LUItemType.PerDwellingUnit
					_ludModelProperties.ModelPerDUCollection.RemoveItem(item.Name)

				Case ecv_LUItemType.PerFloorArea
					_ludModelProperties.ModelPerAreaCollection.RemoveItem(item.Name)

				Case ecv_LUItemType.PerEmployee
					_ludModelProperties.ModelPerEECollection.RemoveItem(item.Name)

			End Select

		Catch ex As Exception
			CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Properties_ShiftRow"), ex)
		End Try

    End Sub

#End Region

#Region "Combo boxes with text edit"

    ''' <summary>
    ''' Returns True when the file does not exist, or when it opens for reading with CanRead set. It
    ''' returns False when CanRead is False or when any step throws. DoEvents first processes
    ''' pending window messages.
    ''' </summary>
    Private Function TestFile(ByVal sFilePath As String) As Boolean
        Try
            Dim SrcFile As System.IO.FileStream = Nothing

            Application.DoEvents()
            If IO.File.Exists(sFilePath) Then
                SrcFile = System.IO.File.OpenRead(sFilePath)
                If Not SrcFile.CanRead Then
                    Return False
                End If
                SrcFile.Close()
            Else
                Return True
            End If

            Return True
        Catch
            Return False
        End Try
    End Function

	''' <summary>
	''' Overload that falls back to 0.0 when the combo text is empty.
	''' </summary>
	Private Sub VerifyComboEdit(ByVal aLayer As ICVLayer, ByVal theCombo As ComboBox)
		VerifyComboEdit(aLayer, theCombo, 0.0)
	End Sub

	''' <summary>
	''' When the combo text names an attribute of aLayer, the tooltip shows that name. When it
	''' equals _sNONE, the tooltip is cleared. Any other text is cleared from the tooltip and
	''' treated as a number for VerifyComboNumeric. Nothing happens when aLayer is Nothing.
	''' </summary>
	Private Sub VerifyComboEdit(ByVal aLayer As ICVLayer, ByVal theCombo As ComboBox, ByVal dDefaultValue As Double)

		If aLayer IsNot Nothing Then
			If aLayer.Attributes.Contains(theCombo.Text) Then
				Me.tooltipProperties.SetToolTip(theCombo, theCombo.Text)
			Else
				If theCombo.Text = _sNONE Then
					Me.tooltipProperties.SetToolTip(theCombo, "")
				Else
					Me.tooltipProperties.SetToolTip(theCombo, "")
					VerifyComboNumeric(theCombo, True, dDefaultValue)
				End If
			End If
		End If

	End Sub

	''' <summary>
	''' Overload with a default value of 0.0.
	''' </summary>
	Private Sub VerifyComboNumeric(ByVal ctl As ComboBox, ByVal bIgnoreEmpty As Boolean)
		VerifyComboNumeric(ctl, bIgnoreEmpty, 0.0)
	End Sub

	''' <summary>
	''' Overload that ignores empty text and uses a default value of 0.0.
	''' </summary>
	Private Sub VerifyComboNumeric(ByVal ctl As ComboBox)
		VerifyComboNumeric(ctl, True, 0.0)
	End Sub

	''' <summary>
	''' Cleans free text typed into the combo. It skips the cleaning when an ObjectComboItem is
	''' selected, since a listed component was chosen. Text that is empty after trimming becomes
	''' dDefaultValue, and otherwise the text is forced numeric, made non-negative and given a
	''' leading zero.
	''' </summary>
	Private Sub VerifyComboNumeric(ByVal ctl As ComboBox, ByVal bIgnoreEmpty As Boolean, ByVal dDefaultValue As Double)

		Dim bCVLayer As Boolean = False
		Dim alAttribs As New ArrayList

		Dim selstart As Integer = 0

		If TypeOf ctl.SelectedItem Is ObjectComboItem Then
			bCVLayer = True
		End If

		If Not bCVLayer Then

			' Raised for the whole rewrite, because every Text assignment below changes the
			' control.
			Me._ignoreComboEdit = True
			selstart = ctl.SelectionStart

			If ctl.Text.Trim <> "" Then
				' A lone "-" becomes "0" before ForceNumeric runs.
				If ctl.Text.Trim = "-" Then ctl.Text = "0"

				ctl.Text = StringMod.ForceNumeric(ctl.Text, bIgnoreEmpty)

				If ctl.Text <> "." AndAlso System.Convert.ToDouble(ctl.Text) < 0 Then
					ctl.Text = System.Convert.ToString(Math.Abs(System.Convert.ToDouble(ctl.Text)))
				End If

				' A leading "." gets a "0" in front, and the caret moves one place right to stay
				' after the same digit. ".5" with the caret at 2 becomes "0.5" with the caret at
				' 3; a caret past the end goes to the end.
				If ctl.Text.Substring(0, 1) = "." Then
					ctl.Text = "0" & ctl.Text
					If ctl.Text.Length < selstart Then
						ctl.SelectionStart = ctl.Text.Length
					ElseIf selstart >= 0 Then
						ctl.SelectionStart = selstart + 1
					End If
				ElseIf ctl.Text.Length < selstart Then
					ctl.SelectionStart = ctl.Text.Length
				ElseIf selstart >= 0 Then
					ctl.SelectionStart = selstart
				End If
			Else
				' Empty text takes the default value, written with Convert.ToString.
				ctl.Text = Convert.ToString(dDefaultValue)
			End If

			Me._ignoreComboEdit = False

		End If

	End Sub

#End Region

    ''' <summary>
    ''' Shared unit for square feet, looked up once from CVUnits.Instance when the type is
    ''' initialised.
    ''' </summary>
    Private Shared _defaultSqFeetUnits As ICVUnit = CVUnits.Instance("sq feet")

#Region "Properties"

#Region "Get/Set Implementation"

	''' <summary>
	''' Each of the four unit keys returns the names of all area units as an array, and any other
	''' key returns Nothing. The CType succeeds only when GetUnitNames returns an ArrayList.
	''' </summary>
	Public Shared Function GetAllowableValues(ByVal key As String) As Object()
		Select Case key
			Case "DUPerAreaUnits"
				Return CType(CVUnits.Instance.GetUnitNames(ecv_UnitType.Area), ArrayList).ToArray
			Case "SpacePerEmployeeUnits"
				Return CType(CVUnits.Instance.GetUnitNames(ecv_UnitType.Area), ArrayList).ToArray
			Case "CommercialAreaPerFeatUnits"
				Return CType(CVUnits.Instance.GetUnitNames(ecv_UnitType.Area), ArrayList).ToArray
			Case "PerCommercialAreaUnits"
				Return CType(CVUnits.Instance.GetUnitNames(ecv_UnitType.Area), ArrayList).ToArray
		End Select
		Return Nothing
	End Function

	''' <summary>
	''' Every key, known or not, reports String as its value type.
	''' </summary>
	Public Shared Function GetAllowableType(ByVal key As String) As System.Type
		Return GetType(String)
	End Function

	''' <summary>
	''' The four unit keys get a localised label from resources, and any other key is returned
	''' unchanged as its own label.
	''' </summary>
	Public Shared Function GetPropertyLabel(ByVal key As String) As String
		Dim label As String = key
		Select Case key
			Case "DUPerAreaUnits"
				label = LUDResourceLoader.LoadString("str_propLbl_DUPerAreaUnits")
			Case "SpacePerEmployeeUnits"
				label = LUDResourceLoader.LoadString("str_propLbl_SpcPerEEUnits")
			Case "CommercialAreaPerFeatUnits"
				label = LUDResourceLoader.LoadString("str_propLbl_CommFAPerFeatUnits")
			Case "PerCommercialAreaUnits"
				label = LUDResourceLoader.LoadString("str_propLbl_PerCommAreaUnits")
		End Select
		Return label
	End Function

	''' <summary>
	''' Returns the ToString of the matching system-wide unit from LUDModelProperties. An unset unit
	''' falls through to the final "", and unknown keys also return "".
	''' </summary>
	Public Shared Function GetDefaultValue(ByVal key As String) As String
		Select Case key
			Case "DUPerAreaUnits"
				If LUDModelProperties.SystemDUPerAreaUnits IsNot Nothing Then
					Return LUDModelProperties.SystemDUPerAreaUnits.ToString
				End If
			Case "SpacePerEmployeeUnits"
				If LUDModelProperties.SystemSpacePerEEUnits IsNot Nothing Then
					Return LUDModelProperties.SystemSpacePerEEUnits.ToString
				End If
			Case "CommercialAreaPerFeatUnits"
				If LUDModelProperties.SystemCommArea_Units IsNot Nothing Then
					Return LUDModelProperties.SystemCommArea_Units.ToString
				End If
			Case "PerCommercialAreaUnits"
				If LUDModelProperties.SystemPerCommAreaUnits IsNot Nothing Then
					Return LUDModelProperties.SystemPerCommAreaUnits.ToString
				End If
			Case Else
				Return ""
		End Select
		Return ""
	End Function

#End Region

#End Region

End Class
