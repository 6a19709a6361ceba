Option Explicit On

Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem

Imports RenmeLix.Analysis
Imports RenmeLix.AnalysisUI
Imports RenmeLix.BasicUI
Imports RenmeLix.Sketch
Imports RenmeLix.Utility

Imports Winforms = System.Windows.Forms

Partial Public Class LUDModelWizard
    Inherits Form

#Region " Methods "

    ''' <summary>
    ''' Copies the dialog values into _ludModelProperties. Returns False to keep the wizard open,
    ''' either after a name clash or after an exception. Properties are written one at a time, so an
    ''' exception part way through leaves the earlier ones already changed.
    ''' </summary>
    Private Function Apply() As Boolean
        Try
            ' Validate the model name before saving.
            Dim modelName As String = txtbxLUModelName.Text.Trim()
            ' Only new models are checked against UniqueNames; in edit mode the trimmed name is
            ' taken as typed.
            If DisplayMode = ecv_LUDisplayMode.NewModel AndAlso _
               _ludModelProperties.UniqueNames.Contains(modelName) Then
                MessageBox.Show(Me, LUDResourceLoader.CreateString("msg_msg_ModelNameExists", _
                                txtbxLUModelName.Text.Trim(), System.Environment.NewLine), _
                                LUDResourceLoader.LoadString("msg_title_ModelNameExists"), _
                                MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, _
                                Nothing, 0, True)
                ' The suggested unique name is only put in the text box, not saved. Returning
                ' False lets the user see it and apply again.
                txtbxLUModelName.Text = GetUniqueName(modelName, _ludModelProperties.UniqueNames)
                Return False
            End If

            ' Set the simple properties.
            _ludModelProperties.Name = modelName
            _ludModelProperties.Description = txtbxLUModelDescription.Text.Trim()

            ' Set the Usage mode.
            If rdoSpecifyDensity.Checked Then
                ' For point layers the radio buttons are hidden, but rdoSpecifyCount was checked
                ' during initialization, so Count is stored.
                _ludModelProperties.UsageMode = ecv_LUUsageMode.Density
            Else
                _ludModelProperties.UsageMode = ecv_LUUsageMode.Count
            End If

            ' Values should be in, for example, DU/acre, assuming we're counting all
            ' acres, not just acres that are suitable.

            ' Set Density values.
            _ludModelProperties.DUPerArea = cboDUPerArea.Text

            ' A unit is stored only when the selection is an ObjectComboItem wrapping an ICVUnit.
            ' Anything else, including no selection, stores Nothing.
            If (cboDUPerArea_Units.SelectedItem IsNot Nothing) AndAlso _
               (TypeOf (cboDUPerArea_Units.SelectedItem) Is ObjectComboItem) AndAlso _
               (CType(cboDUPerArea_Units.SelectedItem, ObjectComboItem).Object IsNot Nothing) AndAlso _
               (TypeOf (CType(cboDUPerArea_Units.SelectedItem, ObjectComboItem).Object) Is ICVUnit) Then
                _ludModelProperties.DUPerArea_Units = CType(CType(cboDUPerArea_Units.SelectedItem, ObjectComboItem).Object, ICVUnit)
            Else
                _ludModelProperties.DUPerArea_Units = Nothing
            End If

            ' As with DUPerArea, the combo Text is stored: either a field name picked from the
            ' list or a typed constant. ResetUsageCombo resolves it back through GetAttribute when
            ' the model is reopened.
            _ludModelProperties.FAR = cboFAR.Text
            _ludModelProperties.SpacePerEE = cboSpacePerEE.Text

            If (cboSpacePerEE_Units.SelectedItem IsNot Nothing) AndAlso _
               (TypeOf (cboSpacePerEE_Units.SelectedItem) Is ObjectComboItem) AndAlso _
               (CType(cboSpacePerEE_Units.SelectedItem, ObjectComboItem).Object IsNot Nothing) AndAlso _
               (TypeOf (CType(cboSpacePerEE_Units.SelectedItem, ObjectComboItem).Object) Is ICVUnit) Then
                _ludModelProperties.SpacePerEE_Units = CType(CType(cboSpacePerEE_Units.SelectedItem, ObjectComboItem).Object, ICVUnit)
            Else
                _ludModelProperties.SpacePerEE_Units = Nothing
            End If

            ' Set Count values.
            _ludModelProperties.DUPerFeature = cboDUPerFeature.Text
            ' Density and count values are both saved whatever the usage mode, so the hidden
            ' panel's values are written too.
            _ludModelProperties.ComAreaPerFeature = cboCommArea.Text

            If (cboCommArea_Units.SelectedItem IsNot Nothing) AndAlso _
               (TypeOf (cboCommArea_Units.SelectedItem) Is ObjectComboItem) AndAlso _
               (CType(cboCommArea_Units.SelectedItem, ObjectComboItem).Object IsNot Nothing) AndAlso _
               (TypeOf (CType(cboCommArea_Units.SelectedItem, ObjectComboItem).Object) Is ICVUnit) Then
                _ludModelProperties.CommArea_Units = CType(CType(cboCommArea_Units.SelectedItem, ObjectComboItem).Object, ICVUnit)
            Else
                _ludModelProperties.CommArea_Units = Nothing
            End If

            _ludModelProperties.EEPerFeature = cboEEPerFeature.Text

            ' tscboCAUnits holds the per-commercial-area units, kept apart from cboCommArea_Units.
            If (tscboCAUnits.SelectedItem IsNot Nothing) AndAlso _
               (TypeOf (tscboCAUnits.SelectedItem) Is ObjectComboItem) AndAlso _
               (CType(tscboCAUnits.SelectedItem, ObjectComboItem).Object IsNot Nothing) AndAlso _
               (TypeOf (CType(tscboCAUnits.SelectedItem, ObjectComboItem).Object) Is ICVUnit) Then
                _ludModelProperties.PerCommArea_Units = CType(CType(tscboCAUnits.SelectedItem, ObjectComboItem).Object, ICVUnit)
            Else
                _ludModelProperties.PerCommArea_Units = Nothing
            End If


            ' Every successful apply clears DefaultModel, edits of an existing model included.
            _ludModelProperties.DefaultModel = False

            Return True

        Catch ex As Exception
            CVError.ShowError(FormsManager.AppWindow, LUDResourceLoader.LoadString("err_Properties_Apply"), ex, ecv_ErrorLevel.Critical)

            Return False
        End Try
    End Function


    ''' <summary>
    ''' Loads _ludModelProperties into the settings controls, and the order matters. The usage
    ''' combos are filled before the unit combos because ResetUnitsCombo reads the field selected in
    ''' cboDUPerArea, cboCommArea and cboSpacePerEE. tscboCAUnits is filled last because
    ''' ResetPerUnitsCombo copies the cboCommArea_Units choice. An exception is shown and every
    ''' later step is skipped, so the controls after the failing step keep their designer state.
    ''' </summary>
    Private Sub InitializeProperties()
        Dim perCommAreaUnitsPluralName As String = Nothing

        Try
            'Set default name for LudModelProperties, if empty.
            If DisplayMode <> ecv_LUDisplayMode.EditModel Then
                ' Outside edit mode the name is cleaned and made unique within the layer's model
                ' list before it is shown.
                _ludModelProperties.Name = _
                    Me.LandUseLayerList.GetLandUseLayer(_ludModelProperties.Layer).LUDModelPropList.GetUniqueModelName( _
                    GetCleanName(_ludModelProperties.Name), _ludModelProperties)
            End If

            'Per Feature
            dgPerFeatureValues.TableStyles.Add(CreateTableStyle("ModelPerFeatureCollection", dgPerFeatureValues))
            dgPerFeatureValues.SetDataBinding(_ludModelProperties.ModelPerFeatureCollection, "")
            dgPerFeatureValues.Refresh()

            'Per DU
            dgPerHHValues.TableStyles.Add(CreateTableStyle("ModelMetaCollection", dgPerHHValues))
            dgPerHHValues.SetDataBinding(_ludModelProperties.ModelPerDUCollection, "")
            dgPerHHValues.Refresh()

            'Per Commercial Area
            dgPerAreaValues.TableStyles.Add(CreateTableStyle("ModelMetaCollection", dgPerAreaValues))
            dgPerAreaValues.SetDataBinding(_ludModelProperties.ModelPerAreaCollection, "")
            dgPerAreaValues.Refresh()

            'Per Equiv Employee
            dgPerEEValues.TableStyles.Add(CreateTableStyle("ModelMetaCollection", dgPerEEValues))
            dgPerEEValues.SetDataBinding(_ludModelProperties.ModelPerEECollection, "")
            dgPerEEValues.Refresh()

            txtbxLUModelName.Text = _ludModelProperties.Name
            txtbxLUModelDescription.Text = _ludModelProperties.Description
            If _ludModelProperties.ModelSource Is Nothing Then ' just created new, empty model
                lblLUModelSourceValue.Visible = False
            Else
                lblLUModelSourceValue.Visible = True
                lblLUModelSourceValue.Text = _ludModelProperties.ModelSource.Name
            End If

            ' Count is forced before the Select Case below so the hidden radio buttons, and later
            ' Apply, agree with it.
            If (_ludModelProperties.Layer.GeometryType = ecv_GeometryType.Point) Then
                _ludModelProperties.UsageMode = ecv_LUUsageMode.Count ' points always must use count
                Me.rdoSpecifyDensity.Visible = False
                Me.rdoSpecifyCount.Visible = False
                Me.lblSpecifyUsage.Text = LUDResourceLoader.LoadString("str_SpecifyUsageByCount")
            End If

            Select Case _ludModelProperties.UsageMode
                Case ecv_LUUsageMode.Density
                    rdoSpecifyDensity.Checked = True
                    rdoSpecifyCount.Checked = False
                Case ecv_LUUsageMode.Count
                    rdoSpecifyDensity.Checked = False
                    rdoSpecifyCount.Checked = True
            End Select

            ' Only the panel for the checked mode is shown and enabled.
            pnlSpecifyDensity.Visible = rdoSpecifyDensity.Checked
            pnlSpecifyDensity.Enabled = rdoSpecifyDensity.Checked
            pnlSpecifyCount.Visible = rdoSpecifyCount.Checked
            pnlSpecifyCount.Enabled = rdoSpecifyCount.Checked

            '-----------------
            'Density values
            '-----------------
            'DU per Area
            Dim asPerAreaDefaultNames As String() = {_sFN_DUPERAREA}
            ' The last argument is the constant used when no saved value or default field applies:
            ' "1" for the DU rates and "0" for the others. Within each default-name array the
            ' first name found on the layer wins.
            ResetUsageCombo(cboDUPerArea, _ludModelProperties.Layer, _ludModelProperties.DUPerArea, asPerAreaDefaultNames, "1")

            'FAR
            Dim asFARDefaultNames As String() = {_sFN_FAR1, _sFN_FAR2}
            ResetUsageCombo(cboFAR, _ludModelProperties.Layer, _ludModelProperties.FAR, asFARDefaultNames, "0")
            '-----------------
            'Count value values
            '-----------------
            'DU per feature
            Dim asPerFeatureDefaultNames As String() = {_sFN_DU1, _sFN_SpatialDU, _sFN_NumericDU, _
                                                        _sFN_HU, _sFN_DU2}
            ResetUsageCombo(cboDUPerFeature, _ludModelProperties.Layer, _ludModelProperties.DUPerFeature, asPerFeatureDefaultNames, "1")

            'Commercial area
            Dim asPerCommArea As String() = {_sFN_FA, _sFN_SpatialFA, _sFN_NumericFA}
            ResetUsageCombo(cboCommArea, _ludModelProperties.Layer, _ludModelProperties.ComAreaPerFeature, asPerCommArea, "0")

            'Equiv employee
            Dim asPerEE As String() = {_sFN_EE1, _sFN_EE2}
            ResetUsageCombo(cboEEPerFeature, _ludModelProperties.Layer, _ludModelProperties.EEPerFeature, asPerEE, "0")

            'Space per EE
            Dim asPerSpaceDefaultNames As String() = {_sFN_SpacePerEE1a, _sFN_SpacePerEE1b, _
                                                                      _sFN_SpacePerEE2a, _sFN_SpacePerEE2b}
            ResetUsageCombo(cboSpacePerEE, _ludModelProperties.Layer, _ludModelProperties.SpacePerEE, asPerSpaceDefaultNames, "0")

            '-----------------------------
            'Set the Per Unit combos
            '-----------------------------
            Dim perCommAreaUnits As ArrayList = New ArrayList
            Dim FoundDefaultAreaUnits As Boolean = False
            Dim index As Integer = 0
            Dim unitCollection As CVUnits
            ' One list of area units is built once and listed into all four unit combos.
            For Each unitName As String In Me.Analysis.Units.GetUnitNames(ecv_UnitType.Area)
                unitCollection = CVUnits.Instance
                perCommAreaUnits.Add(unitCollection(unitName))
            Next
            ListComponents(perCommAreaUnits, cboDUPerArea_Units, True)
            ' Index 0 is the starting choice. When no item matches the stored unit,
            ' ResetUnitsCombo picks one from the field's units instead. The loop has no Exit Do,
            ' so the last matching item wins.
            cboDUPerArea_Units.SelectedIndex = 0
            ' Set combo to unit stored with the model layer.
            If _ludModelProperties.DUPerArea_Units IsNot Nothing Then
                index = 0
                Do While index <= cboDUPerArea_Units.Items.Count - 1
                    If TypeOf (cboDUPerArea_Units.Items(index)) Is ObjectComboItem Then
                        Dim oci As ObjectComboItem = CType(cboDUPerArea_Units.Items(index), ObjectComboItem)
                        ' This combo is matched on the unit's Name; the three combos below match
                        ' on PluralName.
                        If oci.Text = _ludModelProperties.DUPerArea_Units.Name Then
                            cboDUPerArea_Units.SelectedIndex = index
                            FoundDefaultAreaUnits = True
                        End If
                    End If
                    index = index + 1
                Loop
            End If
            If Not FoundDefaultAreaUnits Then
                ResetUnitsCombo(cboDUPerArea, cboDUPerArea_Units)
            End If

            FoundDefaultAreaUnits = False
            ListComponents(perCommAreaUnits, cboCommArea_Units, True, True)
            cboCommArea_Units.SelectedIndex = 0
            If Me._ludModelProperties.CommArea_Units IsNot Nothing Then
                index = 0
                Do While index <= cboCommArea_Units.Items.Count - 1
                    If TypeOf (cboCommArea_Units.Items(index)) Is ObjectComboItem Then
                        Dim oci As ObjectComboItem = CType(cboCommArea_Units.Items(index), ObjectComboItem)
                        If oci.Text = Me._ludModelProperties.CommArea_Units.PluralName Then
                            cboCommArea_Units.SelectedIndex = index
                            FoundDefaultAreaUnits = True
                        End If
                    End If
                    index = index + 1
                Loop
            End If
            If Not FoundDefaultAreaUnits Then
                ResetUnitsCombo(cboCommArea, cboCommArea_Units)
            End If

            '  combo to unit stored with the model layer.
            FoundDefaultAreaUnits = False
            ListComponents(perCommAreaUnits, cboSpacePerEE_Units, True, True)
            If _ludModelProperties.SpacePerEE_Units IsNot Nothing Then
                index = 0
                Do While index <= cboSpacePerEE_Units.Items.Count - 1
                    If TypeOf (cboSpacePerEE_Units.Items(index)) Is ObjectComboItem Then
                        Dim oci As ObjectComboItem = CType(cboSpacePerEE_Units.Items(index), ObjectComboItem)
                        If oci.Text = _ludModelProperties.SpacePerEE_Units.PluralName Then
                            cboSpacePerEE_Units.SelectedIndex = index
                            FoundDefaultAreaUnits = True
                        End If
                    End If
                    index = index + 1
                Loop
            End If
            If Not FoundDefaultAreaUnits Then
                ResetUnitsCombo(cboSpacePerEE, cboSpacePerEE_Units)
            End If

            ' per commercial area units
            FoundDefaultAreaUnits = False
            ListComponents(perCommAreaUnits, tscboCAUnits, True, True)
            tscboCAUnits.SelectedIndex = 0
            If _ludModelProperties.PerCommArea_Units IsNot Nothing Then
                ' Unlike the other unit loops, this one stops at the first match.
                perCommAreaUnitsPluralName = _ludModelProperties.PerCommArea_Units.PluralName
                index = 0
                Do While index <= tscboCAUnits.Items.Count - 1
                    If TypeOf (Me.tscboCAUnits.Items(index)) Is ObjectComboItem Then
                        Dim oci As ObjectComboItem = CType(Me.tscboCAUnits.Items(index), ObjectComboItem)
                        If oci.Text = perCommAreaUnitsPluralName Then
                            Me.tscboCAUnits.SelectedIndex = index
                            FoundDefaultAreaUnits = True
                            Exit Do
                        End If
                    End If
                    index = index + 1
                Loop
            End If
            If Not FoundDefaultAreaUnits Then
                ' if commercial area units not set, set equal to area units
                ' but typically commercial area units is set from the commercial area field units
                ResetPerUnitsCombo()
            End If

            ' Always opens on the base-properties tab.
            tabctrlSettings.SelectedTab = tpgBaseProps
            btnNext.Visible = True
        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Properties_InitializeProperties"), ex, ecv_ErrorLevel.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' True when any other model on the same layer has an item with this name and IncludeInModel
    ''' set. Models are told apart by Name, so a model named like the current one is skipped. Items
    ''' present but excluded from their model do not count.
    ''' </summary>
    Private Function isModelItemInUse(ByVal modelItemName As String) As Boolean

        ' is model item in use?  If not by another model, then ok to prompt to delete
        ' if it is in use in another model, then making it unavailable in this model
        ' but we don't know if the field is also used in another model
        ' if we just remove it from this model, it would no longer appear in the model item list
        ' and the user would have no way to update the field
        Dim anotherModelUsesField As Boolean = False

        For Each anotherModel As LUDModelProperties In Me._landUseLayerList.GetLandUseLayer(Me._ludModelProperties.Layer).LUDModelPropList
            If anotherModel.Name <> Me._ludModelProperties.Name Then
                ' this checks every model, even if it is a template (not available in the list in the wizard)
                ' arguably we want to exclude LUD_Definitions template, which is used for the LUD Definitions dialog
                For Each item As ICVLUDModelItem In anotherModel.GetAllItems()
                    If item.Name = modelItemName Then
                        If item.IncludeInModel Then
                            ' field is used in another model at least
                            anotherModelUsesField = True
                            ' Exit For leaves only the item loop. The outer loop keeps checking
                            ' the remaining models, which cannot change a True result.
                            Exit For
                        End If
                    End If
                Next
            End If
        Next

        If anotherModelUsesField Then
            Return True
        Else
            Return False
        End If


    End Function
    ''' <summary>
    ''' In new-model mode this fills the three source choices and enables each radio button only
    ''' when it has entries. In other modes it loads the model through InitializeProperties instead.
    ''' </summary>
    Private Sub PopulateControls()

        Try
            If Me.DisplayMode = ecv_LUDisplayMode.NewModel Then

                rdoCreateEmptyLUModel.Checked = True

                'Must check whether the rdoCreateLUModelFrom buttons is Checked
                'first...in the Form_Load, there are calls to code that set enabled
                'to False and the setting of Checked = True for both rdoCreateLUModelFrom 
                'and rdoCreateEmptyLUModel creates a "catch-22" situation...each
                'makes the other event code execute, with the event handlers never defaulting 
                'to their initial settings, pnlCreateFromOptions.Enabled must be set to rdoCreateLUModelFrom.Checked,
                'not to its logical inverse.

                pnlCreateFromOptions.Enabled = rdoCreateLUModelFrom.Checked

                'LandUseTemplates for use creating an empty model from a template
                If Not (Me.LandUseTemplates Is Nothing) Then

                    For Each template As LUDModelProperties In Me.LandUseTemplates
                        Me.cboTemplate.Items.Add(New ObjectComboItem(template, template.Name))
                    Next

                    Me.cboTemplate.SelectedIndex = 0
                    Me.rdoFromTemplate.Enabled = True
                Else
                    Me.rdoFromTemplate.Enabled = False
                End If
                'Existing land use models for use creating an empty model from an existing model
                Dim bExistingModels As Boolean = False

                ' First check whether there are any landuse models.
                If Me.LandUseLayerList IsNot Nothing Then
                    For Each targetLandUseLayer As LandUseLayer In Me.LandUseLayerList
                        If targetLandUseLayer.LUDModelPropList.Count > 0 Then
                            bExistingModels = True
                            Exit For
                        End If
                    Next
                End If

                If bExistingModels Then
                    Me.rdoFromExistingLUModel.Enabled = True

                    ' bExistingModels was set from LandUseLayerList, so the list is not Nothing
                    ' here. Only layers with at least one model are added, so every entry gives
                    ' ResetModelsList a model to select.
                    For Each targetLandUseLayer As LandUseLayer In Me.LandUseLayerList
                        If targetLandUseLayer.LUDModelPropList.Count > 0 Then
                            ' Each entry wraps the layer's model list object itself;
                            ' ResetModelsList casts it back to LUDModelPropertiesList.
                            Me.cboExistingLUModelLayer.Items.Add(New ObjectComboItem(targetLandUseLayer.LUDModelPropList, targetLandUseLayer.Layer.Name))
                        End If
                    Next

                    Me.cboExistingLUModelLayer.SelectedIndex = 0

                    ResetModelsList()

                Else
                    Me.rdoFromExistingLUModel.Enabled = False
                End If
                'Existing sketch styles for use creating an empty model from an existing model
                Dim bExistingStyles As Boolean = False

                'First check whether there are any sketch styles.
                If Me.LandUseLayerList IsNot Nothing Then
                    For Each lul As LandUseLayer In Me.LandUseLayerList
                        If lul.SketchStyleCollection.Count > 0 Then
                            bExistingStyles = True
                            Exit For
                        End If
                    Next
                End If

                If bExistingStyles Then
                    rdoFromExistingSketchStyle.Enabled = True

                    ' As with models, only layers that have styles are added, so ResetStylesList
                    ' always has an item at index 0.
                    For Each lul As LandUseLayer In Me.LandUseLayerList
                        If lul.SketchStyleCollection.Count > 0 Then
                            cboExistingSketchStyleLayer.Items.Add(New ObjectComboItem(lul.SketchStyleCollection, lul.Layer.Name))
                        End If
                    Next

                    Me.cboExistingSketchStyleLayer.SelectedIndex = 0

                    ResetStylesList()
                Else
                    rdoFromExistingSketchStyle.Enabled = False
                End If
            Else
                InitializeProperties()
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Properties_PopulateControls"), ex, ecv_ErrorLevel.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Refills cboExistingLUModel from the list selected in cboExistingLUModelLayer and selects the
    ''' first model. It needs a selected ObjectComboItem wrapping a non-empty
    ''' LUDModelPropertiesList; otherwise the cast or SelectedIndex = 0 throws.
    ''' </summary>
    Private Sub ResetModelsList()

        Dim theModels As LUDModelPropertiesList = CType(CType(Me.cboExistingLUModelLayer.SelectedItem, ObjectComboItem).Object, LUDModelPropertiesList)
        Me.cboExistingLUModel.Items.Clear()

        For Each model As LUDModelProperties In theModels
            Me.cboExistingLUModel.Items.Add(New ObjectComboItem(model, model.Name))
        Next

        Me.cboExistingLUModel.SelectedIndex = 0
    End Sub

    'Sets buttons and menu items appropriately depending on whether accompanying data grids are populated and rows are selected
    '  and type of data grid item selected
    Private Sub ResetDatagridControls(ByVal theDataGrid As DataGrid)
        ResetDatagridControls(theDataGrid, False, -1)
    End Sub

    Private Sub ResetDatagridControls(ByVal theDataGrid As DataGrid, ByVal bRightClick As Boolean)
        ResetDatagridControls(theDataGrid, bRightClick, -1)
    End Sub

    ''' <summary>
    ''' Does nothing while _ignoreCheck is set. A right click updates only the move menu items;
    ''' otherwise the toolstrip move and delete buttons are set too.
    ''' </summary>
    Private Sub ResetDatagridControls(ByVal theDataGrid As DataGrid, ByVal bRightClick As Boolean, ByVal iRightClickRow As Integer)
        '  IF bRightClick= False, enable/disable buttons for the given datagrid
        '  IF bRightClick = True, enable/disable menu item for iRightClickRow given datagrid
        Dim canMove As Boolean
        Dim rowTaken As Boolean
        Dim currModelItem As ICVLUDModelItem = Nothing
        Dim i As Integer
        Dim bmDatagrid As BindingManagerBase
        Dim bDeletePerF_Enabled As Boolean = False

        Try
            If Not (_ignoreCheck) Then

                canMove = False
                rowTaken = False

                bmDatagrid = Me.BindingContext(theDataGrid.DataSource, theDataGrid.DataMember)
                i = 0

                '-----------------------
                'Reset the remove model
                'item button as well as
                'the that creates a new
                'model item
                '-----------------------

                rowTaken = False
                ' A right click with row -1 takes the selection path below but still updates only
                ' the menu items.
                If bRightClick AndAlso (iRightClickRow > -1) Then
                    canMove = False

                    ' Menu should apply to the row that the mouse click was in.
                    i = iRightClickRow
                    If i > -1 Then
                        currModelItem = GetDataGridItemNameColumn(theDataGrid).GetItem(i)
                        ' On a right click only CanShift decides; Required is not checked on this
                        ' path.
                        canMove = currModelItem.CanShift
                    End If
                Else
                    ' Starts True. It is cleared by any selected row that cannot shift or is
                    ' Required, by a clicked row that cannot shift, or by having no row selected
                    ' at all.
                    canMove = True
                    i = 0
                    Do While i <= bmDatagrid.Count - 1
                        currModelItem = GetDataGridItemNameColumn(theDataGrid).GetItem(i)
                        If theDataGrid.IsSelected(i) AndAlso _
                           (Not currModelItem.CanShift OrElse currModelItem.Required) Then
                            canMove = False
                            rowTaken = True

                        ElseIf theDataGrid.IsSelected(i) Then
                            rowTaken = True
                        End If
                        i += 1
                    Loop

                    ' make sure the actual mouse click was also on item that could be moved
                    If _clickRow > -1 Then
                        currModelItem = GetDataGridItemNameColumn(theDataGrid).GetItem(_clickRow)
                        If Not currModelItem.CanShift Then
                            canMove = False
                        End If
                    End If

                    If Not rowTaken Then
                        canMove = False
                    End If
                End If
                If canMove Then

                    Me.miMoveToPerFeature.Enabled = True
                    Me.miMoveToPerDU.Enabled = True
                    Me.miMoveToPerCA.Enabled = True
                    Me.miMoveToPerEE.Enabled = True

                    If Not bRightClick Then

                        ' There is no overall Edit menu so we always need to set the
                        ' Edit toolstrip buttons.

                        Me.tsbtnFeature2CA.Enabled = True
                        Me.tsbtnFeature2HH.Enabled = True
                        Me.tsbtnFeature2EE.Enabled = True
                        Me.tsbtnHH2Feature.Enabled = True
                        Me.tsbtnHH2CA.Enabled = True
                        Me.tsbtnHH2EE.Enabled = True
                        Me.tsbtnCA2Feature.Enabled = True
                        Me.tsbtnCA2HH.Enabled = True
                        Me.tsbtnCA2EE.Enabled = True
                        Me.tsbtnEE2Feature.Enabled = True
                        Me.tsbtnEE2HH.Enabled = True
                        Me.tsbtnEE2CA.Enabled = True

                        ' be sure field is not in use in another model (see comment in isModelItemInUse)
                        bDeletePerF_Enabled = Not (isModelItemInUse(currModelItem.Name))
                        ' currModelItem is the _clickRow item when _clickRow > -1, and otherwise
                        ' the grid's last row, because the loop above always runs to the end. This
                        ' one result drives all four delete buttons. Deletion is never enabled
                        ' while moving is disabled.
                        Me.tsbtnDeletePerF.Enabled = bDeletePerF_Enabled
                        Me.tsbtnDeletePerHH.Enabled = bDeletePerF_Enabled
                        Me.tsbtnDeletePerCA.Enabled = bDeletePerF_Enabled
                        Me.tsbtnDeletePerEE.Enabled = bDeletePerF_Enabled

                    End If

                Else

                    ' no row(s) selected

                    Me.miMoveToPerFeature.Enabled = False
                    Me.miMoveToPerDU.Enabled = False
                    Me.miMoveToPerCA.Enabled = False
                    Me.miMoveToPerEE.Enabled = False

                    If Not bRightClick Then
                        Me.tsbtnFeature2CA.Enabled = False
                        Me.tsbtnFeature2HH.Enabled = False
                        Me.tsbtnFeature2EE.Enabled = False
                        Me.tsbtnHH2Feature.Enabled = False
                        Me.tsbtnHH2CA.Enabled = False
                        Me.tsbtnHH2EE.Enabled = False
                        Me.tsbtnCA2Feature.Enabled = False
                        Me.tsbtnCA2HH.Enabled = False
                        Me.tsbtnCA2EE.Enabled = False
                        Me.tsbtnEE2Feature.Enabled = False
                        Me.tsbtnEE2HH.Enabled = False
                        Me.tsbtnEE2CA.Enabled = False

                        Me.tsbtnDeletePerF.Enabled = False
                        Me.tsbtnDeletePerHH.Enabled = False
                        Me.tsbtnDeletePerCA.Enabled = False
                        Me.tsbtnDeletePerEE.Enabled = False
                    End If
                End If

            End If ' not ignore check

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Properties_ResetDatagridControls"), ex, ecv_ErrorLevel.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Selects the tscboCAUnits item whose text equals the cboCommArea_Units selection. When there
    ''' is no valid selection or no match, tscboCAUnits is left as it was. With several matches the
    ''' last one wins.
    ''' </summary>
    Private Sub ResetPerUnitsCombo()
        If (cboCommArea_Units.SelectedItem IsNot Nothing) AndAlso _
           (TypeOf (cboCommArea_Units.SelectedItem) Is ObjectComboItem) AndAlso _
           (CType(cboCommArea_Units.SelectedItem, ObjectComboItem).Object IsNot Nothing) AndAlso _
           (TypeOf (CType(cboCommArea_Units.SelectedItem, ObjectComboItem).Object) Is ICVUnit) Then
            Dim unitName As String = CType(cboCommArea_Units.SelectedItem, ObjectComboItem).Text
            For i As Integer = 0 To tscboCAUnits.Items.Count - 1
                If TypeOf (tscboCAUnits.Items(i)) Is ObjectComboItem AndAlso _
                   TypeOf (cboCommArea_Units.SelectedItem) Is ObjectComboItem Then
                    If CType(tscboCAUnits.Items(i), ObjectComboItem).Text = unitName Then
                        tscboCAUnits.SelectedIndex = i
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Refills cboExistingSketchStyle from the StyleCollection selected in
    ''' cboExistingSketchStyleLayer and selects the first style. An empty collection would make
    ''' SelectedIndex = 0 throw.
    ''' </summary>
    Private Sub ResetStylesList()

        Dim theStyles As StyleCollection = CType(CType(Me.cboExistingSketchStyleLayer.SelectedItem, ObjectComboItem).Object, StyleCollection)

        Me.cboExistingSketchStyle.Items.Clear()

        For Each theStyle As Style In theStyles
            Me.cboExistingSketchStyle.Items.Add(New ObjectComboItem(theStyle, theStyle.Name))
        Next

        Me.cboExistingSketchStyle.SelectedIndex = 0

    End Sub

    Private Sub ResetUnitsCombo(ByVal theAttrCombo As ComboBox, ByVal theUnitsCombo As ComboBox)
        'Resets the specified units combobox based on the specified attribute combo's value.
        '- Assumes to works with a numerator-type of field: area-type field on a 
        '  units combo for area-type fields.
        '- If the specified field's units cannot be identified on the combobox, looks
        '  for either "acres" or "square feet" and defaults to that on the units combo.
        Try

            Dim bFound As Boolean = False
            Dim i As Integer = 0
            Dim sUnitName As String = Nothing
            Dim sUnitPlural As String = Nothing
            Dim cvUnit As ICVUnit = Nothing

            'Determine the units for the specified field (assumes the first item read is the numerator)
            If (theAttrCombo.SelectedIndex > -1) AndAlso _
              (TypeOf theAttrCombo.SelectedItem Is ObjectComboItem) AndAlso _
              (CType(theAttrCombo.SelectedItem, ObjectComboItem).Object IsNot Nothing) AndAlso _
              (TypeOf CType(theAttrCombo.SelectedItem, ObjectComboItem).Object Is ICVAttribute) Then
                ' Units come from the attribute's Units text, trimmed. An empty value skips
                ' straight to the fallback.
                sUnitPlural = DirectCast(CType(theAttrCombo.SelectedItem, ObjectComboItem).Object, ICVElement).Units.Trim().ToUpper()

                If Not sUnitPlural = "" Then
                    'Reset the units combo using these units, if found
                    i = 0
                    Do While i <= (theUnitsCombo.Items.Count - 1)
                        If TypeOf theUnitsCombo.Items(i) Is ObjectComboItem Then
                            If CType(theUnitsCombo.Items(i), ObjectComboItem).Text.ToUpper() = sUnitPlural OrElse _
                               CType(CType(theUnitsCombo.Items(i), ObjectComboItem).Object, ICVUnit).PluralName.ToUpper() = sUnitPlural Then
                                'Found
                                theUnitsCombo.SelectedIndex = i
                                bFound = True
                            End If
                        End If
                        i += 1
                    Loop
                End If
            End If

            ' With no matching field units, the two square-feet combos pick _defaultSqFeetUnits
            ' and stop. Any other combo picks the item whose upper-cased name or plural equals
            ' _sDEFAULTAREAUNIT or _sDEFAULTAREAUNITS, so those must be upper case to match. With
            ' no match the current selection is left as it was.
            If Not bFound Then
                'default area value, if present, is in acres; always want units to be sorted in combobox
                i = 0
                Do While i <= (theUnitsCombo.Items.Count - 1)
                    If TypeOf theUnitsCombo.Items(i) Is ObjectComboItem Then
                        sUnitPlural = CType(CType(theUnitsCombo.Items(i), ObjectComboItem).Object, ICVUnit).PluralName.ToUpper()
                        sUnitName = DirectCast(CType(theUnitsCombo.Items(i), ObjectComboItem).Object, ICVAnalysisComponent).Name.ToUpper()
                        ' The combo is recognised by its Name, so this branch covers only
                        ' cboSpacePerEE_Units and cboCommArea_Units.
                        If theUnitsCombo.Name = cboSpacePerEE_Units.Name OrElse theUnitsCombo.Name = cboCommArea_Units.Name Then
                            cvUnit = CType(CType(theUnitsCombo.Items(i), ObjectComboItem).Object, ICVUnit)
                            If cvUnit IsNot Nothing Then
                                If cvUnit.Equals(_defaultSqFeetUnits) Then
                                    theUnitsCombo.SelectedIndex = i
                                    Exit Do
                                End If
                            ElseIf sUnitName.ToUpper() = "SQ FOOT" OrElse sUnitPlural.ToUpper() = "SQ FEET" OrElse sUnitName.ToUpper() = "SQUARE FOOT" OrElse sUnitPlural.ToUpper() = "SQUARE FEET" Then
                                theUnitsCombo.SelectedIndex = i
                            End If
                        ElseIf sUnitName = _sDEFAULTAREAUNIT OrElse sUnitPlural = _sDEFAULTAREAUNITS Then
                            theUnitsCombo.SelectedIndex = i
                        End If
                    End If
                    i += 1
                Loop
            End If
        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Properties_ResetUnitsCombo"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Fills theCombo with _sNONE and then the layer's numeric fields. It selects, in order: the
    ''' saved field named by sValue; sValue as a typed constant when it is numeric and greater than
    ''' -1; the first of sDefaultFieldNames present on the layer; and finally sDefaultValue as typed
    ''' text. For example, a saved "2.5" is shown as text. A saved value that GetAttribute cannot
    ''' resolve, with none of the default fields present, shows sDefaultValue. Without a layer only
    ''' _sNONE is listed and the combo is disabled.
    ''' </summary>
    Private Sub ResetUsageCombo(ByVal theCombo As ComboBox, ByVal aLayer As ICVLayer, ByVal sValue As String, ByVal sDefaultFieldNames As String(), ByVal sDefaultValue As String)
        Try
            Dim aAttribute As ICVAttribute = Nothing
            Dim bDefaultNames As Boolean = False
            Dim bDefaultToConstant As Boolean = False
            Dim ic As ICollection = Nothing
            Dim i As Integer = 0
            Dim defaultFieldName As String = ""

            ' Ensure the combo box is clear.
            theCombo.Items.Clear()
            ' _sNONE always sits at index 0, ahead of the fields.
            theCombo.Items.Add(_sNONE)

            ' If there is no layer then there is nothing else to do.
            If aLayer Is Nothing Then
                theCombo.Enabled = False
            Else ' there is a layer, add attributes to combo

                theCombo.Enabled = True

                ' Get the numeric fields from the layer.
                ' Changed 05/06/14 to call GetNumericFields instead of direct call to layer.Attributes.NumericFields(True)
                '   bug in ArcObjects that was fixed in build 50500?
                ic = GetNumericFields(aLayer.Attributes)

                ' Load numeric fields into combobox.
                ListComponents(ic, theCombo, False)

                ' Now check for existing association with layer.
                If aLayer IsNot Nothing Then
                    aAttribute = _ludModelProperties.GetAttribute(sValue, aLayer)
                    If aAttribute IsNot Nothing Then

                        ' Find desired attribute in combo list.
                        i = 0
                        Do While i <= (theCombo.Items.Count - 1)
                            If TypeOf (theCombo.Items(i)) Is ObjectComboItem Then
                                Dim oci As ObjectComboItem = DirectCast(theCombo.Items(i), ObjectComboItem)

                                If oci.Text = DirectCast(aAttribute, ICVAnalysisComponent).Name Then
                                    theCombo.SelectedIndex = i
                                End If
                            End If
                            i += 1
                        Loop
                    Else ' no attribute was found, attempt to find it by layer failed.
                        ' Now look for default attributes.
                        bDefaultNames = True
                    End If
                Else ' There is no layer so default names and constant value are the only options.
                    bDefaultNames = True
                End If

                ' The field has not been selected and if there is no layer, then bDefaultNames is true
                If bDefaultNames Then
                    ' Now that we know that we need the default name, set the default
                    ' constant if it is indeed an acceptable value.
                    If _ludModelProperties.IsNumeric(sValue) AndAlso (_ludModelProperties.GetNumber(sValue) > -1) Then
                        ' The current text value qualifies as a valid constant value.
                        theCombo.SelectedIndex = -1
                        ' SelectedIndex is cleared first so the typed constant is shown instead of
                        ' a list item.
                        theCombo.Text = sValue
                    Else
                        ' The current value is not a valid constant.
                        ' Check for default field, set combo to first field found.
                        i = 0
                        ' The outer loop runs over the default names, so the array order sets the
                        ' priority, not the layer's field order.
                        Do While i <= (sDefaultFieldNames.GetUpperBound(0))
                            ' Compare default name with each attr name, if there is a match then set default field name
                            ' attribute and leave.
                            For Each aAttribute In ic
                                If DirectCast(aAttribute, ICVAnalysisComponent).Name = sDefaultFieldNames(i) Then
                                    bDefaultToConstant = True
                                    defaultFieldName = sDefaultFieldNames(i)
                                    Exit For
                                End If
                            Next
                            If bDefaultToConstant Then
                                Exit Do
                            End If
                            i += 1
                        Loop

                        ' bDefaultToConstant is True when a default field was found, not when
                        ' falling back to the constant.
                        If bDefaultToConstant Then
                            ' A match in the attr name collection was found for a default value.
                            ' Default field names are not saved in the model, so find the 
                            ' default field name in the combo to set the combo.
                            i = 0
                            Do While i <= theCombo.Items.Count - 1
                                ' Is the current item Not a constant or a null and is also the default field name.
                                If TypeOf theCombo.Items(i) Is ObjectComboItem AndAlso _
                                   CType(theCombo.Items(i), ObjectComboItem).Text = defaultFieldName Then
                                    theCombo.SelectedIndex = i
                                End If
                                i += 1
                            Loop
                        Else
                            ' No match in the attr name collection has been found.
                            ' Therefore, default to the constant value.
                            theCombo.SelectedIndex = -1
                            theCombo.Text = sDefaultValue
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Properties_ResetUsageCombo"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub
    Private Sub AddListViewItem(ByVal theListView As ListView, ByVal alList As ArrayList, ByVal aTag As Object)
        ' Defaults to unchecked.
        AddListViewItem(theListView, alList, aTag, False)
    End Sub
    Private Sub AddListViewItem(ByVal theListView As ListView, ByVal alList As ArrayList)
        ' Defaults to no tag and unchecked.
        AddListViewItem(theListView, alList, Nothing, False)
    End Sub
    ''' <summary>
    ''' Element 0 becomes the item text and element k its k-th subitem. One blank subitem is added
    ''' per element on top of the item's own, so the last subitem stays blank. An empty list gives a
    ''' blank item. The item joins the ListView before its texts are set. Checked is applied only
    ''' when the ListView shows check boxes.
    ''' </summary>
    Private Sub AddListViewItem(ByVal theListView As ListView, ByVal alList As ArrayList, ByVal aTag As Object, ByVal bChecked As Boolean)
        Try
            Dim SubItemTemp As String
            Dim aLVItem As New ListViewItem

            For Each SubItemTemp In alList
                aLVItem.SubItems.Add("")
            Next

            theListView.Items.AddRange(New ListViewItem() {aLVItem})

            Dim i As Integer
            For i = 0 To alList.Count - 1
                aLVItem.SubItems(i).Text = Convert.ToString(alList.Item(i))
            Next

            aLVItem.Tag = aTag

            If theListView.CheckBoxes Then
                aLVItem.Checked = bChecked
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.CreateString("err_Setup_AddListViewItem", theListView.Name), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub
    Private Function AppendNumber(ByVal inString As String) As String
        Return AppendNumber(inString, 0)
    End Function
    ''' <summary>
    ''' Returns inString with its trailing number incremented, or with "2" appended when it has
    ''' none.
    ''' </summary>
    Private Function AppendNumber(ByVal inString As String, ByVal MaxLength As Integer) As String
        'Takes string arguments, finds trailing numbers, 
        '   increments them by one, and adds leading 0s
        Dim i As Integer = 0
        Dim strDigits1 As Integer = 0
        Dim strDigits2 As String = "1"

        ' things break if there are leading or trailing blanks
        inString = inString.Trim(" "c)

        'Find last numeric character in inString (if any)
        strDigits1 = inString.Length

        'Loop unitil no more numbers
        i = strDigits1
        ' i >= 1 is appropriate because we want to be able to pick up leading zeroes
        Do While i >= 1
            If Not (IsNumeric(inString.Substring(i - 1, 1))) Then
                Exit Do
            Else
                strDigits2 = inString.Substring(inString.Length - (strDigits1 - i + 1))
            End If
            i -= 1
        Loop

        'Increment strDigits2 by 1, keeping its leading zeroes
        strDigits2 = (System.Numerics.BigInteger.Parse(strDigits2) + 1).ToString("D" & strDigits2.Length)

        'so if inString is cat01, then i = 3, strDigits1 = 5, strDigits2 = "02"
        If MaxLength = 0 Then
            ' A MaxLength of 0 means no length limit.
            inString = inString.Substring(0, i) + strDigits2
        Else
            inString = inString.Substring(0, i)
            ' The prefix is cut so that prefix plus digits fit in MaxLength. For example,
            ' "parcel_9" with MaxLength 8 gives "parcel" + "10" = "parcel10". A MaxLength smaller
            ' than the digit count makes Substring throw.
            If MaxLength > (inString.Length + strDigits2.Length) Then
                inString = inString + strDigits2
            Else
                inString = inString.Substring(0, MaxLength - strDigits2.Length) + strDigits2
            End If
        End If

        Return inString
    End Function
    ''' <summary>
    ''' Only cboDUPerArea and cboFAR are mapped; any other combo name is ignored.
    ''' </summary>
    Private Sub AssignClassValue(ByVal sComboName As String, ByVal sComboText As String)
        If sComboName = Me.cboDUPerArea.Name Then
            _ludModelProperties.DUPerArea = sComboText
        ElseIf sComboName = Me.cboFAR.Name Then
            _ludModelProperties.FAR = sComboText
        End If
    End Sub

#End Region

End Class
