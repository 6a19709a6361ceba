' Drives a wizard dialog that creates or edits land-use model properties. The constructor stores
' the forms manager and analysis, wires the tooltip timer, and calls Initialize to style controls
' and load localized text. OnLoad picks the starting page from DisplayMode. The first page's Next
' handler decides how _ludModelProperties is seeded (empty, template, existing model, sketch
' style, or a list of models from a file), then shows the properties page and calls
' InitializeProperties. On that page, Back/Next buttons step a tab control through a fixed order,
' and the grid handlers share _clickRow, _ignoreCheck and the tooltip flags.
Option Strict On

Imports ActiproSoftware.Wizard
Imports RenmeLix.Analysis
Imports RenmeLix.BasicUI
Imports RenmeLix.Utility
Imports RenmeLix.Sketch
Imports RenmeLix.AnalysisUI
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Timers
Imports System.Windows.Forms


Partial Public Class LUDModelWizard
    Inherits System.Windows.Forms.Form

#Region "Helper Functions"
    ''' <summary>
    ''' Order matters here: _formsMgr must be stored before Initialize runs, because Initialize
    ''' builds grid columns from FormsManager, and Initialize must follow InitializeComponent
    ''' because it touches designer-created controls.
    ''' </summary>
    Public Sub New(ByVal formsmgr As ICVFormsManager)

        ' This call is required by the Windows Form Designer.
        _formsMgr = formsmgr
        ' The analysis is read straight from the forms manager, so passing Nothing for formsmgr
        ' fails here with a NullReferenceException before any control exists.
        _analysis = _formsMgr.Analysis
        InitializeComponent()
        '   Initialize form colors

        AddHandler _toolTipTimer.Elapsed, New ElapsedEventHandler(AddressOf _ToolTipTimer_Elapsed)
        ' Runs once per form instance; it resets _ludModelProperties to Nothing, so a caller must
        ' assign ModelProp after construction for the wizard pages to have a model to work on.
        Initialize()

    End Sub

    ''' <summary>
    ''' Applies colors, images and localized strings, configures the tooltip timer, creates the
    ''' per-grid name columns and remembers where the Back button sits so later tab switches can
    ''' restore it.
    ''' </summary>
    Private Sub Initialize()

#Region "Styling"

        ' The form and first page share the resource color "formbg";
        ' wzdLUDModelProperties_AfterPageSelect switches the wizard itself between this color and
        ' the system Control color as pages change.
        Me.BackColor = LUDResourceLoader.GetColor("formbg")

        '   Wizard page
        wpgNewLUDModel.BackColor = LUDResourceLoader.GetColor("formbg")
        ' The properties page uses the system Control color rather than "formbg", matching the
        ' wizard color set when that page is selected.
        wpgLUDModelProps.BackColor = Color.FromKnownColor(KnownColor.Control)

        '   Help button and icon
        btnHelp.Image = LUDResourceLoader.LoadBitmap("Help-16.gif")
        '       Apply Help tooltip
        tooltipProperties.SetToolTip(btnHelp, LUDResourceLoader.LoadString("tip_btnHelp"))
        ' The icon is brought to the front here and again on every page change, so it stays above
        ' the wizard header image.
        pctIcon.Image = LUDResourceLoader.LoadBitmap("LUDProperties-32.gif")
        pctIcon.BringToFront()
        wzdLUDModelProperties.HeaderImage = LUDResourceLoader.LoadBitmap("45x45.gif")

        '   Child controls
        For Each aControl As Control In Me.Controls

            ' Only controls placed directly on the form are visited; controls nested inside wizard
            ' pages, panels or tab pages keep their own background colors. Making these
            ' transparent lets the form background show through behind them.
            If TypeOf aControl Is TrackBar Then
                aControl.BackColor = Color.Transparent
            End If

            If TypeOf aControl Is RadioButton Then
                aControl.BackColor = Color.Transparent

            End If
            If TypeOf aControl Is Label Then
                aControl.BackColor = Color.Transparent
            End If

            If TypeOf aControl Is CheckBox Then
                aControl.BackColor = Color.Transparent
            End If

            If TypeOf aControl Is GroupBox Then
                aControl.BackColor = Color.Transparent
            End If
        Next


        '   WPG0: caption, description, and titlebartext   
        wpgNewLUDModel.PageCaption = LUDResourceLoader.LoadString("title_Properties_p0_Caption")
        ' Each page text comes from a resource key, so changing the wording means editing the
        ' resource strings, not this code.
        wpgNewLUDModel.PageDescription = LUDResourceLoader.LoadString("title_Properties_p0_Description")
        wpgNewLUDModel.PageTitleBarText = LUDResourceLoader.LoadString("title_Properties_p0_TitleBar")

        '   WPG0: rest of the controls
        LoadControlText("str_p0_", _
                           New Object() {rdoCreateEmptyLUModel, rdoCreateLUModelFrom, rdoFromTemplate, _
                                         lblTemplate, rdoFromExistingLUModel, lblExistingLUModelLayer, _
                                         lblExistingLUModel, rdoFromExistingSketchStyle, lblExistingSketchStyleLayer, _
                                         lblExistingSketchStyle, rdoFromFile})

        '   WPG1 tabpages.
        LoadControlText("str_p1_", _
                           New Object() {tpgBaseProps, tpgPerFeature, tpgUsage, _
                                         tpgPerHousehold, tpgPerArea, tpgPerEmployee})
        '   WPG1 tab0
        LoadControlText("str_tp1_", _
                           New Object() {lblLUModelName, lblLUModelDescription, lblLUModelSource})


        '   WPG1 tab3
        LoadControlText("str_tp3_", _
                           New Object() {lblSpecifyUsage, rdoSpecifyDensity, rdoSpecifyCount, _
                                         lblDUPerArea, lblDUPerArea_Number, lblDUPerArea_Per, _
                                         lblDUPerArea_Units, lblFAR, lblDUPerFeature, _
                                         lblCommArea, lblCommArea_Units, lblSpacePerEmployee, _
                                         lblSpacePerEmployee_Units, lblEEPerFeature})

        '   WPG1 tab5
        LoadControlText("str_tp5_", _
                           New Object() {tslblCAUnits})

        ' Cleared so no model leaks in from construction; wpgNewLUDModel_NextButtonClick reads its
        ' UniqueNames and Layer, so ModelProp must be set before the user presses Next on the
        ' first page.
        _ludModelProperties = Nothing

        ' 6000 ms gives a six-second tooltip window; with AutoReset False the Elapsed handler
        ' fires once per start rather than repeatedly.
        _toolTipTimer.Interval = 6000
        _toolTipTimer.AutoReset = False
        '   Columns within DGs
        _colAttr_Name = New DataGridLUModelLabelColumn(FormsManager)
        ' One name column per grid, stored in its own field so GetDataGridItemNameColumn can hand
        ' back the column that belongs to a given grid.
        _colPerHH_Name = New DataGridLUModelLabelColumn(FormsManager)
        _colPerArea_Name = New DataGridLUModelLabelColumn(FormsManager)
        _colPerEE_Name = New DataGridLUModelLabelColumn(FormsManager)

        ' Saved because the tab handler moves btnBack into btnNext's spot on the last tab and must
        ' put it back on every other tab.
        _locBack = btnBack.Location
        ' Both panels are placed at the same spot so they can occupy the same area of the usage
        ' tab.
        pnlSpecifyDensity.Location = pnlSpecifyCount.Location
#End Region
    End Sub

    ''' <summary>
    ''' Builds a six-column style in a fixed order: check box, image, name, value, units, category.
    ''' If any step throws, the error is shown and the partly built style is still returned.
    ''' </summary>
    Private Function CreateTableStyle(ByVal sMappingName As String, ByVal aDataGrid As DataGrid) As DataGridTableStyle

        ' Bound to "IncludeInModel"; this is column index 0, which ItemDataGrid_Click treats as
        ' the check-box column it toggles.
        Dim colSelect As New DataGridLUModelBoolColumn
        Dim tStyle As New DataGridTableStyle

        Try
            '   Checks
            colSelect.MappingName = "IncludeInModel"
            colSelect.HeaderText = ""
            colSelect.Width = 25
            colSelect.AllowNull = False

            '   Image column
            Dim colImage = New DataGridDynAttrImageColumn(Me, LUDResourceLoader.LoadBitmap("NewAttribute-16.gif"))
            colImage.MappingName = "DynamicImage"
            colImage.HeaderText = ""
            colImage.Width = 25

            '   Attribute name
            SetDataGridItemNameColumn(aDataGrid, New DataGridLUModelLabelColumn(FormsManager))
            GetDataGridItemNameColumn(aDataGrid).MappingName = "Name"
            GetDataGridItemNameColumn(aDataGrid).HeaderText = "Attribute"
            GetDataGridItemNameColumn(aDataGrid).Width = 150

            '   Value
            Dim colValue As New DataGridLUModelValueColumn
            colValue.MappingName = "Value"
            colValue.HeaderText = "Value"
            colValue.Width = 95

            '   Units
            Dim colUnits As New DataGridLUModelLabelColumn(FormsManager, True)
            colUnits.MappingName = "Units"
            colUnits.HeaderText = "Units"
            colUnits.Width = 80

            '   Category
            Dim colSubcategory As New DataGridLUModelLabelColumn(FormsManager, True)
            colSubcategory.MappingName = "Category"
            colSubcategory.HeaderText = "Category"
            colSubcategory.Width = 118

            '(5) add custom bool, number, label, text column styles to table style object
            ' Check column style which displays checkmarks.
            Dim aBackgroundColor As Color = Color.FromArgb(255, 255, 192)

            ' Add order fixes column indexes: 0 is the check box used by ItemDataGrid_Click and 2
            ' is the name column that ItemDataGrid_MouseMove reads for tooltips; reordering these
            ' breaks both handlers.
            tStyle.GridColumnStyles.Add(colSelect)
            tStyle.GridColumnStyles.Add(colImage)
            tStyle.GridColumnStyles.Add(GetDataGridItemNameColumn(aDataGrid))
            tStyle.GridColumnStyles.Add(colValue)
            tStyle.GridColumnStyles.Add(colUnits)
            tStyle.GridColumnStyles.Add(colSubcategory)

            '(11) set remaining properties for DataGridTableStyle
            tStyle.AllowSorting = True
            tStyle.RowHeadersVisible = True
            tStyle.RowHeaderWidth = 25
            tStyle.GridLineStyle = DataGridLineStyle.Solid
            tStyle.GridLineColor = Color.Gray

            '(12) set MappingName property to the name of the DataTable
            '       that this TableStyle will be used to display.

            tStyle.MappingName = sMappingName
        Catch ex As Exception
            CVError.ShowError(FormsManager.AppWindow, LUDResourceLoader.LoadString("err_Properties_CreateTableStyle"), ex, ecv_ErrorLevel.Critical)
        End Try

        ' Reached after the Catch too, so a failed build still hands back a style object.
        CreateTableStyle = tStyle
    End Function

#End Region

#Region "Properties"
    Private ReadOnly Property Analysis() As ICVAnalysis
        Get
            Return _analysis
        End Get
    End Property

    ''' <summary>
    ''' Set by ItemDataGrid_MouseMove so the timer's Elapsed handler knows which grid's tooltip to
    ''' clear.
    ''' </summary>
    Private Property CurrentDataGrid() As DataGrid
        Get
            Return _currentDataGrid
        End Get
        Set(ByVal value As DataGrid)
            _currentDataGrid = value
        End Set
    End Property

    ''' <summary>
    ''' Matches grids by Name, not by reference; any grid other than the four item grids gets
    ''' Nothing.
    ''' </summary>
    Private Function GetDataGridItemNameColumn(ByVal aDataGrid As DataGrid) As DataGridLUModelLabelColumn

        If aDataGrid.Name = dgPerFeatureValues.Name Then
            Return _colAttr_Name
        ElseIf aDataGrid.Name = dgPerHHValues.Name Then
            Return _colPerHH_Name
        ElseIf aDataGrid.Name = dgPerAreaValues.Name Then
            Return _colPerArea_Name
        ElseIf aDataGrid.Name = dgPerEEValues.Name Then
            Return _colPerEE_Name
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Mirrors GetDataGridItemNameColumn with the same Name matching; an unrecognised grid is
    ''' silently ignored.
    ''' </summary>
    Private Sub SetDataGridItemNameColumn(ByVal aDataGrid As DataGrid, ByVal value As DataGridLUModelLabelColumn)

        If aDataGrid.Name = dgPerFeatureValues.Name Then
            _colAttr_Name = value
        ElseIf aDataGrid.Name = dgPerHHValues.Name Then
            _colPerHH_Name = value
        ElseIf aDataGrid.Name = dgPerAreaValues.Name Then
            _colPerArea_Name = value
        ElseIf aDataGrid.Name = dgPerEEValues.Name Then
            _colPerEE_Name = value
        End If
    End Sub

    ''' <summary>
    ''' Read once in OnLoad to choose the starting page, so it has to be set before the form is
    ''' shown.
    ''' </summary>
    Public Property DisplayMode() As ecv_LUDisplayMode
        Get
            DisplayMode = _displayMode
        End Get
        Set(ByVal Value As ecv_LUDisplayMode)
            _displayMode = Value
        End Set
    End Property

    Public Property ModelNames() As ArrayList
        Get
            ModelNames = _modelNames
        End Get
        Set(ByVal value As ArrayList)
            _modelNames = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the forms manager passed to the constructor; the Initialize and CreateTableStyle grid
    ''' columns are built from it.
    ''' </summary>
    Private ReadOnly Property FormsManager() As ICVFormsManager
        Get
            Return _formsMgr
        End Get
        '   Add setter via constructor.
    End Property

    Public Property LandUseLayerList() As LandUseLayerList
        Get
            LandUseLayerList = _landUseLayerList
        End Get
        Set(ByVal Value As LandUseLayerList)
            _landUseLayerList = Value
        End Set
    End Property

    Public Property LandUseTemplates() As LUDModelPropertiesList
        Get
            LandUseTemplates = _landUseTemplates
        End Get
        Set(ByVal Value As LUDModelPropertiesList)
            _landUseTemplates = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by the same field the first page's Next handler and wpgSelectModel_NextButtonClick
    ''' replace, so after the wizard runs the getter can return a different object from the one the
    ''' caller assigned.
    ''' </summary>
    Public Property ModelProp() As LUDModelProperties
        Get
            ModelProp = _ludModelProperties
        End Get
        Set(ByVal Value As LUDModelProperties)
            _ludModelProperties = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the four grid tabs on the properties page map to an item type; the base and usage tabs,
    ''' or any other wizard page, give None. ItemDataGrid_ConfirmRowDelete uses this to pick the
    ''' matching delete button.
    ''' </summary>
    Public ReadOnly Property CurrentItemType() As ecv_LUItemType
        Get
            Dim eType As ecv_LUItemType = ecv_LUItemType.None

            If wzdLUDModelProperties.SelectedPage Is wpgLUDModelProps Then
                If tabctrlSettings.SelectedTab.Name = tpgPerFeature.Name Then
                    eType = ecv_LUItemType.PerFeature
                ElseIf tabctrlSettings.SelectedTab.Name = tpgPerHousehold.Name Then
                    eType = ecv_LUItemType.PerDwellingUnit
                ElseIf tabctrlSettings.SelectedTab.Name = tpgPerArea.Name Then
                    eType = ecv_LUItemType.PerFloorArea
                ElseIf tabctrlSettings.SelectedTab.Name = tpgPerEmployee.Name Then
                    eType = ecv_LUItemType.PerEmployee
                End If
            End If
            Return eType
        End Get
    End Property

#End Region

#Region "Event Handlers"
#Region "Overrides"
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)

        Try
            ' DisplayMode values other than these two leave the wizard on whatever page the
            ' designer selected.
            Select Case DisplayMode
                Case ecv_LUDisplayMode.NewModel
                    wpgNewLUDModel.Visible = True
                    '   This will load populate controls
                    wzdLUDModelProperties.SelectedPage = wpgNewLUDModel
                    ' These are the tab-stepping buttons of the properties page, hidden while the
                    ' first page is showing.
                    btnBack.Visible = False
                    btnNext.Visible = False
                Case ecv_LUDisplayMode.EditModel
                    wpgNewLUDModel.Visible = False
                    '   This will load populate controls
                    wzdLUDModelProperties.SelectedPage = wpgLUDModelProps
                    btnNext.Visible = True
            End Select

            ' The properties page always opens on the base tab, whatever tab was last selected in
            ' the designer.
            tabctrlSettings.SelectedTab = tpgBaseProps
            wpgLUDModelProps.BackButtonVisible = False

            '       This was a hack (based upon some bug in the
            '       wizard dll).
            wpgLUDModelProps.BackButtonEnabled = 0
            wpgLUDModelProps.NextButtonEnabled = 0
            ' _hasLoaded becomes True only after PopulateControls returns, and _currentModelName
            ' records the name text as it stands after population.
            PopulateControls()
            _hasLoaded = True
            _currentModelName = txtbxLUModelName.Text
            ' The base OnLoad sits inside the Try, so if any earlier step throws, the Load event
            ' is never raised for this form.
            MyBase.OnLoad(e)
        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Properties_Onload"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub
#End Region

#Region "Other code"

    ''' <summary>
    ''' Clears the tooltip only when _bDisplayTip is set, then resets _tipRow to -1 and sets
    ''' _tipElapsed, which ItemDataGrid_Leave and ItemDataGrid_MouseMove check before clearing
    ''' tooltips themselves.
    ''' </summary>
    Private Sub _ToolTipTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)

        If _bDisplayTip Then
            tooltipProperties.SetToolTip(CurrentDataGrid, "")
        End If

        _tipRow = -1
        _tipElapsed = True
    End Sub

    Private Sub wzdLUDModelProperties_CancelButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)

        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' The dialog closes with OK only when Apply returns True; a False result leaves the wizard
    ''' open so the user can correct input.
    ''' </summary>
    Private Sub wzdLUDModelProperties_FinishButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            If Apply() Then
                DialogResult = DialogResult.OK
                Close()
            End If
        Catch ex As Exception
            '   Error message
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Properties_wzdLUDModelProperties_FinishButtonClick"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Picks a help topic from the selected tab; unlike the other handlers it compares against
    ''' literal tab names, so renaming a tab page in the designer stops its topic from matching. Any
    ''' page other than the properties page shows the general wizard topic.
    ''' </summary>
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim strFileName As String = ""

        If wzdLUDModelProperties.SelectedPage Is wpgLUDModelProps Then
            If tabctrlSettings.SelectedTab.Name = "tpgBaseProps" Then
                strFileName = "Land-Use_Model_Wizard_-_Properties_tab.htm"
            ElseIf tabctrlSettings.SelectedTab.Name = "tpgPerFeature" Then
                strFileName = "Land-Use_Model_Wizard_–_Per_Feature_tab.htm"
            ElseIf tabctrlSettings.SelectedTab.Name = "tpgUsage" Then
                strFileName = "Land-Use_Model_Wizard_–_Building_Info_tab.htm"
            ElseIf tabctrlSettings.SelectedTab.Name = "tpgPerHousehold" Then
                strFileName = "Land-Use_Model_Wizard_–_Per_Dwelling_Unit_tab.htm"
            ElseIf tabctrlSettings.SelectedTab.Name = "tpgPerArea" Then
                strFileName = "Land-Use_Model_Wizard_–_Per_Commercial_Area_tab.htm"
            ElseIf tabctrlSettings.SelectedTab.Name = "tpgPerEmployee" Then
                strFileName = "Land-Use_Model_Wizard_–_Per_Employee_tab.htm"
            End If
        Else
            strFileName = "Land-Use_Model_Properties_Wizard.htm"
        End If

        ' The topic file name is appended to a fixed folder path inside the help system.
        CVHtmlHelper.DisplayTopic("Land-Use_Designer\Land-Use_Model_Properties_Wizard\" + strFileName)

    End Sub

    Private Sub lnkNewAttributeClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)

        '   Load help page for creating new attributes
        CVHtmlHelper.DisplayTopic("Land-Use_Designer\Land-Use_Model_Properties_Wizard\About_creating_new_attributes.htm")

    End Sub

    ''' <summary>
    ''' Steps one tab backward along a fixed chain: PerEmployee to PerArea to PerHousehold to Usage
    ''' to PerFeature to Base. The base tab is the start, so Back does nothing there.
    ''' </summary>
    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If tabctrlSettings.SelectedTab.Name = "" Then
                Exit Sub
            End If

            If tabctrlSettings.SelectedTab.Name = tpgBaseProps.Name Then
                Exit Sub
            End If

            If tabctrlSettings.SelectedTab.Name = tpgPerFeature.Name Then
                tabctrlSettings.SelectedTab = tpgBaseProps
            ElseIf tabctrlSettings.SelectedTab.Name = tpgUsage.Name Then
                tabctrlSettings.SelectedTab = tpgPerFeature
            ElseIf tabctrlSettings.SelectedTab.Name = tpgPerHousehold.Name Then
                tabctrlSettings.SelectedTab = tpgUsage
            ElseIf tabctrlSettings.SelectedTab.Name = tpgPerArea.Name Then
                tabctrlSettings.SelectedTab = tpgPerHousehold
            ElseIf tabctrlSettings.SelectedTab.Name = tpgPerEmployee.Name Then
                tabctrlSettings.SelectedTab = tpgPerArea
            Else
                Exit Sub
            End If
        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Properties_btnBack_Click"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Steps one tab forward along the same chain btnBack_Click walks in reverse; both handlers
    ''' must change together if a tab is added. The PerEmployee tab is the end, so Next does nothing
    ''' there.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As System.Object, _
                                 ByVal e As System.EventArgs)
        Try
            If tabctrlSettings.SelectedTab.Name = "" Then
                Exit Sub
            End If
            If tabctrlSettings.SelectedTab.Name = tpgBaseProps.Name Then
                tabctrlSettings.SelectedTab = tpgPerFeature
            ElseIf tabctrlSettings.SelectedTab.Name = tpgPerFeature.Name Then
                tabctrlSettings.SelectedTab = tpgUsage
            ElseIf tabctrlSettings.SelectedTab.Name = tpgUsage.Name Then
                tabctrlSettings.SelectedTab = tpgPerHousehold
            ElseIf tabctrlSettings.SelectedTab.Name = tpgPerHousehold.Name Then
                tabctrlSettings.SelectedTab = tpgPerArea
            ElseIf tabctrlSettings.SelectedTab.Name = tpgPerArea.Name Then
                tabctrlSettings.SelectedTab = tpgPerEmployee
            ElseIf tabctrlSettings.SelectedTab.Name = tpgPerEmployee.Name Then
                Exit Sub
            Else
                Exit Sub
            End If
        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Properties_btnNext_Click"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    Private Sub tabctrlSettings_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The key is built from the tab name; for example, the usage tab loads
            ' "title_tpgUsage_Description". Most branches below set the same key again, while the
            ' per-area branch overrides it with _perCADescription.
            wpgLUDModelProps.PageDescription = LUDResourceLoader.LoadString("title_" & tabctrlSettings.SelectedTab.Name & "_" & "Description")

            If tabctrlSettings.SelectedTab.Name <> "" Then

                If tabctrlSettings.SelectedTab.Name = tpgBaseProps.Name Then
                    btnBack.Visible = False
                    ' Restores the saved position because the PerEmployee branch moves btnBack
                    ' into btnNext's place.
                    btnBack.Location = _locBack
                    btnNext.Visible = True
                    wpgLUDModelProps.PageDescription = LUDResourceLoader.LoadString("title_" & tpgBaseProps.Name & "_" & "Description")
                ElseIf tabctrlSettings.SelectedTab.Name = tpgPerFeature.Name Then
                    btnBack.Location = _locBack
                    btnBack.Visible = True
                    btnNext.Visible = True
                    ' On each grid tab, selection is cleared and _clickRow reset before
                    ' ResetDatagridControls runs, so that call works from a grid with no
                    ' remembered row.
                    DeselectItems(dgPerFeatureValues)
                    _clickRow = -1
                    ResetDatagridControls(dgPerFeatureValues)
                    wpgLUDModelProps.PageDescription = LUDResourceLoader.LoadString("title_" & tpgPerFeature.Name & "_" & "Description")
                ElseIf tabctrlSettings.SelectedTab.Name = tpgUsage.Name Then
                    btnBack.Location = _locBack
                    btnBack.Visible = True
                    btnNext.Visible = True
                    wpgLUDModelProps.PageDescription = LUDResourceLoader.LoadString("title_" & tpgUsage.Name & "_" & "Description")
                ElseIf tabctrlSettings.SelectedTab.Name = tpgPerHousehold.Name Then
                    btnBack.Location = _locBack
                    btnBack.Visible = True
                    btnNext.Visible = True
                    DeselectItems(dgPerHHValues)
                    _clickRow = -1
                    ResetDatagridControls(dgPerHHValues)
                    wpgLUDModelProps.PageDescription = LUDResourceLoader.LoadString("title_" & tpgPerHousehold.Name & "_" & "Description")
                ElseIf tabctrlSettings.SelectedTab.Name = tpgPerArea.Name Then
                    btnBack.Location = _locBack
                    btnBack.Visible = True
                    btnNext.Visible = True
                    DeselectItems(dgPerAreaValues)
                    _clickRow = -1
                    ResetDatagridControls(dgPerAreaValues)
                    wpgLUDModelProps.PageDescription = _perCADescription
                ElseIf tabctrlSettings.SelectedTab.Name = tpgPerEmployee.Name Then
                    btnBack.Visible = True
                    ' On the last tab Next is hidden, so Back slides into its place; the other
                    ' branches move it back to _locBack.
                    btnBack.Location = btnNext.Location
                    btnNext.Visible = False
                    DeselectItems(dgPerEEValues)
                    _clickRow = -1
                    ResetDatagridControls(dgPerEEValues)
                    wpgLUDModelProps.PageDescription = LUDResourceLoader.LoadString("title_" & tpgPerEmployee.Name & "_" & "Description")
                End If

                ' Applied after any named tab is selected, so the Finish button is shown on every
                ' tab of the properties page.
                wpgLUDModelProps.FinishButtonEnabled = 0
                wpgLUDModelProps.FinishButtonVisible = True
            End If
            ' Reset even when the tab name is empty, so a stale row from the previous grid is
            ' never reused.
            _clickRow = -1
        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Properties_tabctrlSettings_SelectedIndexChanged"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Decides how the model is seeded from the chosen radio button. For the properties page it
    ''' cancels the wizard's own navigation, selects the page directly and then calls
    ''' InitializeProperties. For the file option it leaves the event uncancelled so the wizard
    ''' moves on by itself.
    ''' </summary>
    Private Sub wpgNewLUDModel_NextButtonClick(ByVal sender As Object, e As ActiproSoftware.Wizard.WizardPageCancelEventArgs)

        Try
            ' Defaults to the current page, which cancels navigation, unless a branch below picks
            ' another target.
            Dim aPageAfter As WizardPage = wpgNewLUDModel
            '   'Empty model' selected
            If rdoCreateEmptyLUModel.Checked Then
                ' An empty model keeps the existing properties object and only clears its source.
                _ludModelProperties.ModelSource = Nothing
                aPageAfter = wpgLUDModelProps
            Else


                Dim aModelTemplate As LUDModelProperties = Nothing
                Dim aStyle As Style = Nothing

                If rdoFromTemplate.Checked Then
                    '   LUD Template button was clicked
                    aModelTemplate = CType(CType(cboTemplate.SelectedItem, ObjectComboItem).Object, LUDModelProperties)
                    ' Arguments are evaluated before the assignment, so the unique-name list and
                    ' layer come from the old object while the exported copy replaces it. If no
                    ' template is selected, SelectedItem is Nothing and the cast chain throws into
                    ' the Catch.
                    _ludModelProperties = aModelTemplate.ExportToNewModel(GetUniqueName(GetCleanName(aModelTemplate.Name), _ludModelProperties.UniqueNames), _ludModelProperties.Layer)
                    aPageAfter = wpgLUDModelProps
                ElseIf rdoFromExistingLUModel.Checked Then
                    '   Existing land use model button was clicked
                    aModelTemplate = CType(CType(cboExistingLUModel.SelectedItem, ObjectComboItem).Object, LUDModelProperties)
                    _ludModelProperties = aModelTemplate.ExportToNewModel(GetUniqueName(GetCleanName(aModelTemplate.Name), _ludModelProperties.UniqueNames), _ludModelProperties.Layer)
                    aPageAfter = wpgLUDModelProps
                ElseIf rdoFromExistingSketchStyle.Checked Then
                    '   Existing sketch style button was clicked
                    aStyle = CType(CType(cboExistingSketchStyle.SelectedItem, ObjectComboItem).Object, Style)
                    ' A sketch style is copied into the existing object rather than replacing it,
                    ' and the model takes a unique name built from the style's display text.
                    _ludModelProperties.ApplyStyleValues(aStyle)
                    _ludModelProperties.Name = GetUniqueName(GetCleanName(cboExistingSketchStyle.Text), _ludModelProperties.UniqueNames)
                    aPageAfter = wpgLUDModelProps
                ElseIf rdoFromFile.Checked Then
                    '   'From file' button was selected: dynamically populate.
                    aPageAfter = wpgSelectModel
                Else
                    '   Error!!!  No selections
                    e.Cancel = True
                    ' Navigation is cancelled before throwing, so the error message is shown while
                    ' the user stays on the first page.
                    Throw New Exception(LUDResourceLoader.LoadString("err_Properties_wpgNewLUDModel_NextButtonClick_bonk"))
                End If
            End If

            If aPageAfter.Name = wpgNewLUDModel.Name Then
                e.Cancel = True
            ElseIf aPageAfter.Name = wpgSelectModel.Name Then
                ' nothing to do!!!
            ElseIf aPageAfter.Name = wpgLUDModelProps.Name Then
                ' Cancelled first so the wizard does not also run its default navigation after the
                ' page is selected below.
                e.Cancel = True

                wzdLUDModelProperties.SelectedPage = wpgLUDModelProps
                ' Selecting the page raises AfterPageSelect, which reads _ludModelProperties.Name
                ' and Layer, so the model must already be assigned by the branches above when this
                ' runs.
                InitializeProperties()
            End If
        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Properties_wpgNewLUDModel_NextButtonClick"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the model object stored in the first selected list item's Tag directly, without
    ''' exporting a copy. With nothing selected, SelectedItems(0) throws, and the Catch cancels
    ''' navigation so the user stays on the list.
    ''' </summary>
    Private Sub wpgSelectModel_NextButtonClick(ByVal sender As System.Object, e As ActiproSoftware.Wizard.WizardPageCancelEventArgs)

        Dim aModelTemplate As LUDModelProperties

        Try
            If TypeOf lstvwLUModels.SelectedItems(0).Tag Is LUDModelProperties Then
                aModelTemplate = CType(lstvwLUModels.SelectedItems(0).Tag, LUDModelProperties)
                _ludModelProperties = aModelTemplate
                InitializeProperties()
            Else
                e.Cancel = True
                Throw New Exception(LUDResourceLoader.CreateString("err_Properties_wpgSelectModel_NextButtonClick_bonk", New String() {Environment.NewLine}))
            End If
        Catch ex As Exception
            e.Cancel = True
            ' The exception's own message is shown, so the formatted "bonk" text, with its line
            ' break, reaches the user as written.
            CVError.ShowError(Me, ex.Message, ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' Runs after each page change: it keeps the icon on top, and on the properties page it fills
    ''' the caption from the model and layer names and switches the wizard color to Control.
    ''' </summary>
    Private Sub wzdLUDModelProperties_AfterPageSelect(ByVal sender As Object, ByVal e As EventArgs)


        Try
            pctIcon.BringToFront()

            If wzdLUDModelProperties.SelectedPage.Name = "" Then Exit Sub
            If wzdLUDModelProperties.SelectedPage.Name = wpgLUDModelProps.Name Then
                ' Requires _ludModelProperties and its Layer to be non-null on this page;
                ' otherwise the Catch shows a critical error.
                wpgLUDModelProps.PageCaption = LUDResourceLoader.CreateString("title_wpgLUDModelProps", _
                                                                              New String() {_ludModelProperties.Name, _
                                                                              _ludModelProperties.Layer.Name})
                wpgLUDModelProps.PageDescription = LUDResourceLoader.LoadString("title_" & tabctrlSettings.SelectedTab.Name & "_" & "Description")
                wzdLUDModelProperties.BackColor = Color.FromKnownColor(KnownColor.Control)
                wpgLUDModelProps.NextButtonEnabled = 0
                wpgLUDModelProps.NextButtonVisible = True
            Else
                wzdLUDModelProperties.BackColor = LUDResourceLoader.GetColor("formbg")
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Properties_wzdLUDModelProperties_AfterPageSelect"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Shares DeleteModelItem with the grid's row-delete confirmation, so both paths delete in the
    ''' same way.
    ''' </summary>
    Private Sub DeleteModelItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DeleteModelItem()

    End Sub

    ''' <summary>
    ''' Hit-tests the current mouse position, since Click carries no coordinates. Only a click on a
    ''' bound row's check-box cell (column 0) toggles a value; other clicks just restore the
    ''' remembered row's selection. ResetDatagridControls then runs for every click.
    ''' </summary>
    Private Sub ItemDataGrid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim aDataGrid As DataGrid = Nothing


            aDataGrid = CType(sender, DataGrid)
            Dim pointClientCoords As Point = aDataGrid.PointToClient(MousePosition)
            Dim hti As DataGrid.HitTestInfo = aDataGrid.HitTest(pointClientCoords)
            Dim cm As BindingManagerBase = Me.BindingContext(aDataGrid.DataSource, aDataGrid.DataMember)
            Dim bCheckValue As Boolean = False
            Dim index As Integer = 0
            Dim iSelected As Integer = -1

            ' Returns early while this handler is itself selecting rows or writing cells, so those
            ' programmatic changes do not re-enter the toggle logic.
            If _ignoreCheck Then Return

            ' The row check guards against hits past the last bound row, such as the new-row line.
            If hti.Row < cm.Count AndAlso hti.Type = DataGrid.HitTestType.Cell AndAlso hti.Column = 0 Then
                ' Also stops ItemDataGrid_CurrentCellChanged from overwriting _clickRow while rows
                ' are selected below.
                _ignoreCheck = True ' stop recursing into this routine

                '   Toggle checkbox
                bCheckValue = Not Convert.ToBoolean(aDataGrid(hti.Row, hti.Column))
                ' Example: with three rows where row 1 is selected and is _clickRow, a Ctrl-click
                ' on an unchecked cell in row 2 checks rows 0 to 2. Because the first selected row
                ' found is row 1, which equals _clickRow, row 1 is selected again afterwards.
                If (Control.ModifierKeys And Keys.Control) = Keys.Control Then
                    '   CTRL is pressed down.  Ensure that 1) *all*
                    '   items are checked (not just selected), and
                    '   that 2) If the row which is currently active
                    '   falls within the selection band, it remains
                    '   selected.
                    index = 0
                    ' Finds only the first selected row; later selected rows are not remembered
                    ' and end up unselected after the loop below.
                    While index <= cm.Count - 1
                        If aDataGrid.IsSelected(index) Then
                            '   We've found a selected item
                            iSelected = index
                            Exit While
                        End If
                        index += 1
                    End While

                    index = 0
                    While index <= cm.Count - 1
                        ' Each row is selected before its cell is written and unselected right
                        ' after, so the loop leaves no row selected.
                        aDataGrid.Select(index)
                        aDataGrid(index, hti.Column) = bCheckValue
                        aDataGrid.UnSelect(index)
                        index += 1
                    End While

                    ' Restores a selection: the first selected row if it was the remembered row,
                    ' or the remembered row when nothing was selected.
                    If iSelected > -1 AndAlso iSelected = _clickRow Then
                        aDataGrid.Select(iSelected)
                    ElseIf iSelected = -1 AndAlso _clickRow > -1 Then
                        aDataGrid.Select(_clickRow)
                    End If
                    aDataGrid.Refresh()
                Else
                    If hti.Column = 0 Then
                        If hti.Row > -1 Then
                            ' A plain click makes the clicked row the remembered row, then selects
                            ' it and writes the toggled value into its check box.
                            _clickRow = hti.Row
                        End If
                        aDataGrid.Select(_clickRow)
                        aDataGrid(_clickRow, hti.Column) = bCheckValue
                    Else
                        If _clickRow > -1 AndAlso aDataGrid.IsSelected(_clickRow) = False Then
                            aDataGrid.Select(_clickRow)
                        End If
                    End If
                End If

                ' Released only after all programmatic selection and cell writes are done; an
                ' exception before this line leaves it True and blocks later toggles.
                _ignoreCheck = False
            Else
                ' Clicks outside the check-box column re-select the remembered row if the grid
                ' dropped its selection.
                If _clickRow > -1 AndAlso aDataGrid.IsSelected(_clickRow) = False Then
                    aDataGrid.Select(_clickRow)
                End If
            End If

            ResetDatagridControls(aDataGrid)

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Properties_ItemDataGrid_Click"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Tracks the grid's current row as _clickRow for user moves, but skips the update while
    ''' ItemDataGrid_Click is changing rows itself. _afterCurrentCellChanged is set on every call,
    ''' even when the row was not recorded.
    ''' </summary>
    Private Sub ItemDataGrid_CurrentCellChanged(ByVal sender As System.Object, _
                                       ByVal e As System.EventArgs)
        Try
            Dim aDataGrid As DataGrid = Nothing
            aDataGrid = CType(sender, DataGrid)

            If Not _ignoreCheck Then
                _clickRow = aDataGrid.CurrentRowIndex
            End If

            ResetDatagridControls(aDataGrid)
            _afterCurrentCellChanged = True
        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Properties_ItemDataGrid_CurrentCellChanged"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' A delete key in a grid goes through the same gate as the toolbar: the delete button for the
    ''' current tab must be enabled. The Case Else exit keeps delBtn from being used as Nothing when
    ''' no grid tab is current.
    ''' </summary>
    Private Sub ItemDataGrid_ConfirmRowDelete(ByVal sender As System.Object, _
                                          ByVal e As System.ComponentModel.CancelEventArgs)
        '(8) Delete rows from DataTable
        Dim delBtn As ToolStripButton = Nothing

        Select Case CurrentItemType
            Case ecv_LUItemType.PerFeature
                delBtn = tsbtnDeletePerF
            Case ecv_LUItemType.PerDwellingUnit
                delBtn = tsbtnDeletePerHH
            Case ecv_LUItemType.PerFloorArea
                delBtn = tsbtnDeletePerCA
            Case ecv_LUItemType.PerEmployee
                delBtn = tsbtnDeletePerEE
            Case Else
                Exit Sub
        End Select

        If delBtn.Enabled Then
            DeleteModelItem()
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the grid on exit, and if the tooltip timer has already elapsed, re-arms
    ''' _bDisplayTip and clears the grid's tooltip.
    ''' </summary>
    Private Sub ItemDataGrid_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim aDataGrid As DataGrid = Nothing
        aDataGrid = CType(sender, DataGrid)
        aDataGrid.Refresh()
        If _tipElapsed Then
            _bDisplayTip = True
            tooltipProperties.SetToolTip(aDataGrid, "")
        End If
    End Sub

    ''' <summary>
    ''' Shows a tooltip over the name column (index 2) only when the cell text is not stored as a
    ''' key mapped to itself in the column's LabelNames table. A missing key looks up to Nothing,
    ''' which Convert.ToString turns into an empty string, so any non-empty unknown label gets a
    ''' tooltip.
    ''' </summary>
    Private Sub ItemDataGrid_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            Dim aDataGrid As DataGrid = Nothing
            aDataGrid = CType(sender, DataGrid)
            Dim pointClientCoords As Point = aDataGrid.PointToClient(MousePosition)
            Dim hti As DataGrid.HitTestInfo = aDataGrid.HitTest(pointClientCoords)
            Dim table As Hashtable = Nothing
            Dim cm As BindingManagerBase = Me.BindingContext(aDataGrid.DataSource, aDataGrid.DataMember)
            Dim sLabel As String = Nothing

            ' Recorded on every move so the timer's Elapsed handler clears the tooltip on the grid
            ' last under the mouse.
            CurrentDataGrid = aDataGrid

            If hti.Row < cm.Count AndAlso hti.Type = DataGrid.HitTestType.Cell AndAlso hti.Column = 2 Then
                '   Get the most up-to-date names, and confirm cell value is a
                '   name (and not a description).
                table = GetDataGridItemNameColumn(aDataGrid).LabelNames
                sLabel = Convert.ToString(aDataGrid(hti.Row, hti.Column))

                ' Example: if LabelNames maps "Retail" to "Retail", the texts match and the
                ' tooltip is cleared; if the cell text is missing from the table or mapped to
                ' other text, that cell text becomes the tooltip.
                If sLabel <> Convert.ToString(table(sLabel)) Then
                    tooltipProperties.SetToolTip(aDataGrid, sLabel)
                Else
                    tooltipProperties.SetToolTip(aDataGrid, "")
                End If
            Else
                ' Outside the name column, _bDisplayTip is set the first time only, and the
                ' tooltip is cleared only when the timer has already elapsed.
                If _bDisplayTip = False Then
                    _bDisplayTip = True

                    If _tipElapsed Then
                        tooltipProperties.SetToolTip(aDataGrid, "")
                    End If
                End If
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Properties_ItemDataGrid_MouseMove"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

#End Region

#End Region

End Class
