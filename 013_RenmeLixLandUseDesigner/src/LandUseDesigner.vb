' Drives a dialog where the user keeps land use models for each eligible analysis layer, picks
' which summary indicators to report, and then saves the settings or runs the land use engine. All
' per-layer state lives in LandUseLayer entries of _landUseLayerList, and CurrentLayer, read from
' the layer combo, decides which entry every handler reads and writes. OnLoad must run before most
' handlers, because it creates the LUDDataManager, loads the saved settings and fills the layer
' combo, model list and summary grid. Model edits follow a common sequence: change the layer's
' model list and list view, call SyncLayerModels to align the other models' items, call
' ShowCurrentSummaryIndicators to rebuild the grid, and call UpdateRunStatus to flag the layer for
' a run. Boolean guard fields are raised around programmatic control changes so the matching event
' handlers skip them.
Imports RenmeLix.BasicUI
Imports RenmeLix.Analysis
Imports RenmeLix.Sketch
Imports RenmeLix.Utility

Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto

Public Class LandUseDesigner
    ''' <summary>
    ''' Set once by the public constructor from the forms manager; the Analysis property and the
    ''' run, category and scenario code all read it.
    ''' </summary>
    Private _analysis As RenmeLix.Analysis.ICVAnalysis
    ''' <summary>
    ''' Raised by dgSummaryIndicators_CurrentCellChanged whenever the grid's current cell moves.
    ''' </summary>
    Private _afterCurrentCellChanged As Boolean
    ''' <summary>
    ''' Becomes True after the model table closes, after an accepted wizard, after a model check box
    ''' change or after the Delete key removes models, and is passed to LUDEngine.ProcessLandUse,
    ''' together with the layer's Processed state, in its last argument.
    ''' </summary>
    Private _attributesModified As Boolean
    ''' <summary>
    ''' Created in OnLoad rather than in the constructor, so any member that touches DataManager is
    ''' valid only after the form has loaded.
    ''' </summary>
    Private _dataManager As LUDDataManager
    Private _formsMgr As RenmeLix.Analysis.ICVFormsManager
    ''' <summary>
    ''' Raised while code itself changes chkbxPredefined, list view check boxes or summary grid
    ''' cells, so chkbxPredefined_CheckedChanged, lstvwLUModels_ItemCheck, ListViewCheck and
    ''' dgSummaryIndicators_Click ignore those changes; each setter lowers it again right after.
    ''' </summary>
    Private _ignoreCheck As Boolean
    ''' <summary>
    ''' Raised by VerifyComboNumeric while it rewrites a combo's text and lowered when it is done.
    ''' </summary>
    Private _ignoreComboEdit As Boolean
    ''' <summary>
    ''' Silences lstvwLUModels_ItemCheck while ShowModelProperties or the ctrl-click branch of that
    ''' handler set check boxes themselves, so one user click is not applied again through the
    ''' handler.
    ''' </summary>
    Private _ignoreModelCheck As Boolean
    ''' <summary>
    ''' While True, tscboLandUseLayer_SelectedIndexChanged does not rebuild the form; the
    ''' CurrentLayer setter and the ComboBox overload of ListComponents raise it around their own
    ''' selections.
    ''' </summary>
    Private _ignoreSelect As Boolean
    ''' <summary>
    ''' Exposed as HasInitialized and set at the start of OnLoad; until then AdjustDefaultModels and
    ''' the layer combo and predefined check box handlers do nothing. The tool strip overload of
    ''' ListComponents clears it briefly for the same reason.
    ''' </summary>
    Private _isInitialized As Boolean
    ''' <summary>
    ''' Set only after PopulateForm and VerifyControlSettings finish in OnLoad, so the output check
    ''' box handlers and the run-status updates inside some handlers do not react to the values the
    ''' form loads into its controls.
    ''' </summary>
    Private _isLoaded As Boolean
    Private _landUseTemplates As LUDModelPropertiesList
    ''' <summary>
    ''' Starts as a list built in Initialize and is replaced in OnLoad by the list the data manager
    ''' loads; every per-layer lookup in the form goes through it.
    ''' </summary>
    Private _landUseLayerList As LandUseLayerList
    ''' <summary>
    ''' The attribute name column of the summary grid; built by CreateTableStyle and read by the
    ''' mouse-move handler for its label name table.
    ''' </summary>
    Private _ludAttributeColumn As DataGridLabelNameColumn
    ''' <summary>
    ''' Looked up from the analysis tools by a fixed GUID in the public constructor and handed to
    ''' the data manager in OnLoad.
    ''' </summary>
    Private _ludTool As LUDDecisionTool
    ''' <summary>
    ''' Last layer resolved from the layer combo; CurrentLayer returns it whenever the combo holds
    ''' no ObjectComboItem selection, such as while the user is typing a name.
    ''' </summary>
    Private _lyrCurrent As ICVLayer
    Private _sketchTool As Sketch.SketchDecisionTool
    ''' <summary>
    ''' One ascending flag per list view column, two entries in all; each header click sorts with
    ''' the stored direction for that column and then flips it.
    ''' </summary>
    Private _sortAscending() As Boolean

    ''' <summary>
    ''' Field names looked for on a layer; SetDefaultDUPerFeature binds a new default model to the
    ''' dwelling unit field and SetDefaultComAreaPerFeature to the floor area field when the layer
    ''' carries them.
    ''' </summary>
    Private Const _sFN_DU As String = "Dwelling Units"
    Private Const _sFN_DUperArea As String = "Dwelling Units per Area"
    Private Const _sFN_EE As String = "Employees"
    Private Const _sFN_ExistingDU As String = "Existing Dwelling Units"
    Private Const _sFN_ExistingDUperA As String = "Existing DU per Area"
    Private Const _sFN_ExistingEE As String = "Existing Employees"
    Private Const _sFN_ExistingFA As String = "Existing Floor Area"
    Private Const _sFN_ExistingFAR1 As String = "Existing Floor Area Ratio"
    Private Const _sFN_ExistingFAR2 As String = "Existing FAR"
    Private Const _sFN_ExistingSpacePerEE As String = "Existing Space per EE"
    Private Const _sFN_FA As String = "Floor Area"
    Private Const _sFN_FAR1 As String = "Floor Area Ratio"
    Private Const _sFN_FAR2 As String = "FAR"
    Private Const _sFN_NumericDU As String = "Numeric Dwelling Units"
    Private Const _sFN_NumericFA As String = "Numeric Floor Area"
    Private Const _sFN_SpacePerEE1 As String = "Commercial Space per EE"
    Private Const _sFN_SpacePerEE2 As String = "Space per Employee"
    Private Const _sFN_SpatialDU As String = "Spatial Dwelling Units"
    Private Const _sFN_SpatialFA As String = "Spatial Floor Area"

    ''' <summary>
    ''' Help topic numbers passed to CVHtmlHelper.DisplayTopic by btnHelp_Click, one for each tab.
    ''' </summary>
    Private Working_with_the_Land_Use_Designer As Integer = 620
    Private Summary_Indicators_tab As Integer = 621
    Private Output_tab As Integer = 622

    ''' <summary>
    ''' Names of the analysis categories recorded when the form loads; ResetAnalysisCategories keeps
    ''' these on close and removes other categories that have no dependents.
    ''' </summary>
    Private _categories As New ArrayList
    ''' <summary>
    ''' Summary grid row that a plain click writes to; set from the hit row on click and from the
    ''' current row whenever the grid's current cell changes, and -1 until either happens.
    ''' </summary>
    Private _clickRow As Integer = -1
    ''' <summary>
    ''' Tooltip state for the summary grid: the Leave, mouse-move and timer handlers use _displayTip
    ''' and _tipElapsed to decide when the grid tip may be cleared.
    ''' </summary>
    Private _displayTip As Boolean = True
    Private _reservedNames As New ArrayList
    Private _tipElapsed As Boolean = True
    ''' <summary>
    ''' Reset to -1 when the tooltip timer elapses.
    ''' </summary>
    Private _tipRow As Integer = -1
    Private _viewedLayers As New List(Of ICVLayer)
    ''' <summary>
    ''' Configured in Initialize as a single six-second shot; its elapsed handler clears the grid
    ''' tip and resets the tip state.
    ''' </summary>
    Private _toolTipTimer As New System.Timers.Timer
    ''' <summary>
    ''' Fallback area unit used by ResetUnitsCombo, compared with upper-cased unit names in singular
    ''' and plural form.
    ''' </summary>
    Private _sDEFAULTAREAUNIT As String = "ACRE"
    Private _sDEFAULTAREAUNITS As String = "ACRES"
    ''' <summary>
    ''' First entry of every usage combo filled by ResetUsageCombo; VerifyComboEdit treats this text
    ''' as no value and does not force it to a number.
    ''' </summary>
    Private _sNONE As String = "(none)"

    ''' <summary>
    ''' Builds only the designer controls; the forms manager, analysis and decision tool stay unset
    ''' and Initialize is not run, so members that depend on them need the public constructor.
    ''' </summary>
    Friend Sub New()
        InitializeComponent()
    End Sub

#Region "Properties"
    Private ReadOnly Property Analysis() As ICVAnalysis
        Get
            Return _analysis
        End Get
    End Property

    Private Property Categories() As ArrayList
        Get
            Return _categories
        End Get
        Set(ByVal Value As ArrayList)
            _categories = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads the layer from the combo's selected ObjectComboItem and caches it in _lyrCurrent; when
    ''' the combo holds typed text or nothing, the cached layer is returned, which is Nothing until
    ''' a layer has been selected once.
    ''' </summary>
    Private Property CurrentLayer() As RenmeLix.Analysis.ICVLayer
        Get
            Dim aLayer As RenmeLix.Analysis.ICVLayer = Nothing

            If tscboLandUseLayer.SelectedItem IsNot Nothing AndAlso _
             TypeOf tscboLandUseLayer.SelectedItem Is ObjectComboItem Then

                aLayer = CType(CType(tscboLandUseLayer.SelectedItem, ObjectComboItem).Object, RenmeLix.Analysis.ICVLayer)
                _lyrCurrent = aLayer
            Else
                aLayer = _lyrCurrent
            End If

            Return aLayer
        End Get
        Set(ByVal value As RenmeLix.Analysis.ICVLayer)
            ' Selects the combo item whose text equals the layer's component name, with
            ' _ignoreSelect raised so the form is not refreshed; callers refresh themselves.
            ' Without a matching item the selection stays as it is, and with several matching
            ' items the last one wins.
            For Each aObj As Object In tscboLandUseLayer.Items
                If TypeOf aObj Is ObjectComboItem AndAlso CType(aObj, ObjectComboItem).Text = _
                 CType(value, RenmeLix.Analysis.ICVAnalysisComponent).Name Then
                    _ignoreSelect = True
                    tscboLandUseLayer.SelectedItem = aObj
                    _ignoreSelect = False
                End If
            Next

        End Set
    End Property

    ''' <summary>
    ''' Nothing when no ObjectComboItem is selected in the layer combo; otherwise the attribute
    ''' collection held by the current layer's LandUseLayer.
    ''' </summary>
    Private ReadOnly Property CurrentLUAttributeCollection() As LandUseAttributeCollection
        Get
            Dim luattributecollection As LandUseAttributeCollection = Nothing

            If tscboLandUseLayer.SelectedItem IsNot Nothing AndAlso _
             TypeOf tscboLandUseLayer.SelectedItem Is ObjectComboItem Then

                luattributecollection = GetLandUseLayer(CurrentLayer).LUAttributeCollection
            End If

            Return luattributecollection
        End Get
    End Property

    ''' <summary>
    ''' Unlike CurrentLayer this reads the combo selection directly with no cached fallback, so it
    ''' needs an ObjectComboItem to be selected.
    ''' </summary>
    Private ReadOnly Property CurrentSketchStyleCollection() As Sketch.StyleCollection
        Get
            Return GetLandUseLayer(CType(CType(tscboLandUseLayer.SelectedItem, ObjectComboItem).Object, _
             RenmeLix.Analysis.ICVLayer)).SketchStyleCollection
        End Get
    End Property

    Private ReadOnly Property CurrentModelNames() As ArrayList
        Get
            Dim aNames As New ArrayList

            For Each aModel As LUDModelProperties In GetLandUseLayer(CurrentLayer).LUDModelPropList
                aNames.Add(aModel.Name)
            Next

            Return aNames
        End Get
    End Property

    ''' <summary>
    ''' Style names of the current layer in collection order, or an empty list when the layer has no
    ''' sketch style collection; the styles are copied into an ArrayList before being enumerated.
    ''' </summary>
    Private ReadOnly Property CurrentStyleNames() As ArrayList
        Get
            Dim aNames As New ArrayList

            If CurrentSketchStyleCollection IsNot Nothing Then
                For Each aStyle As Style In New ArrayList(CurrentSketchStyleCollection)
                    aNames.Add(aStyle.Name)
                Next
            End If

            Return aNames
        End Get
    End Property

    ''' <summary>
    ''' Union of model names and sketch style names for the current layer, model names first and
    ''' each name once; new, duplicated and imported models take names outside this set. For models
    ''' {A, B} and styles {B, C} the result is {A, B, C}.
    ''' </summary>
    Private ReadOnly Property CurrentUniqueNames() As ArrayList
        Get
            Dim aNames As New ArrayList(CurrentModelNames)

            For Each sName As String In CurrentStyleNames
                If Not aNames.Contains(sName) Then
                    aNames.Add(sName)
                End If
            Next

            Return aNames
        End Get
    End Property

    Private ReadOnly Property DataManager() As LUDDataManager
        Get
            Return _dataManager
        End Get
    End Property

    Private ReadOnly Property DecisionTool() As LUDDecisionTool
        Get
            Return _ludTool
        End Get
    End Property

    Private ReadOnly Property FormsManager() As RenmeLix.Analysis.ICVFormsManager
        Get
            Return _formsMgr
        End Get
    End Property

    ''' <summary>
    ''' Same as CurrentModelNames but for any layer, so callers can name a layer other than the
    ''' selected one.
    ''' </summary>
    Private Function GetModelNames(ByVal aLayer As RenmeLix.Analysis.ICVLayer) As ArrayList
        Dim aNames As New ArrayList

        For Each aModel As LUDModelProperties In GetLandUseLayer(aLayer).LUDModelPropList
            aNames.Add(aModel.Name)
        Next

        Return aNames
    End Function

    Private Function GetStyleNames(ByVal aLayer As RenmeLix.Analysis.ICVLayer) As ArrayList
        Dim aNames As New ArrayList

        If GetLandUseLayer(aLayer).SketchStyleCollection IsNot Nothing Then
            For Each aStyle As Style In New ArrayList(GetLandUseLayer(aLayer).SketchStyleCollection)
                aNames.Add(aStyle.Name)
            Next
        End If

        Return aNames
    End Function

    ''' <summary>
    ''' Returns a fresh copy of the layer's model names only; sketch style names are not included,
    ''' unlike CurrentUniqueNames.
    ''' </summary>
    Private Function GetUniqueModelNames(ByVal aLayer As RenmeLix.Analysis.ICVLayer) As ArrayList
        Return New ArrayList(GetModelNames(aLayer))
    End Function

    Private Property HasInitialized() As Boolean
        Get
            Return _isInitialized
        End Get
        Set(ByVal Value As Boolean)
            _isInitialized = Value
        End Set
    End Property

    Private Property LandUseLayerList() As LandUseLayerList
        Get
            Return _landUseLayerList
        End Get
        Set(ByVal Value As LandUseLayerList)
            _landUseLayerList = Value
        End Set
    End Property

    Private ReadOnly Property ViewedLayers() As List(Of ICVLayer)
        Get
            Return _viewedLayers
        End Get
    End Property
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Stores the forms manager and analysis before anything else, because Initialize, run after
    ''' the designer builds the controls, reads FormsManager to create the layer list and to load
    ''' unit defaults.
    ''' </summary>
    Public Sub New(ByVal formsmgr As RenmeLix.Analysis.ICVFormsManager)
        _formsMgr = formsmgr
        _analysis = formsmgr.Analysis
        ' The decision tool is fetched from the analysis tool collection by its fixed GUID and
        ' cast to LUDDecisionTool.
        _ludTool = CType(_analysis.Tools(New Guid("CE643A7F-4FC5-4b81-A6C8-CBE2926D3C8B")), LUDDecisionTool)
        '  This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Initialize()

        ' Both list view columns start in ascending mode for lstvwLUModels_ColumnClick.
        _sortAscending = New Boolean() {True, True}
    End Sub

    ''' <summary>
    ''' Sets up control defaults that do not depend on saved settings; the data manager and the
    ''' layer data are loaded later in OnLoad.
    ''' </summary>
    Private Sub Initialize()
        Dim ctrl As System.Windows.Forms.Control

        ' Only direct children of the form are visited, so controls placed inside tabs or group
        ' boxes keep their own back colors.
        For Each ctrl In Me.Controls
            If TypeOf ctrl Is TrackBar OrElse _
             TypeOf ctrl Is RadioButton OrElse _
             TypeOf ctrl Is Label OrElse _
             TypeOf ctrl Is CheckBox OrElse _
             TypeOf ctrl Is GroupBox Then

                ctrl.BackColor = Color.Transparent
            End If
        Next
        ' Provisional layer list so members have one before OnLoad replaces it with the loaded
        ' list.
        _landUseLayerList = New LandUseLayerList(FormsManager)

        ' The guard keeps chkbxPredefined_CheckedChanged from treating this default as a user
        ' change.
        _ignoreCheck = True
        chkbxPredefined.Checked = True
        _ignoreCheck = False

        tooltipLUD.SetToolTip(lblIndicatorName, LUDResourceLoader.LoadString("tip_Sort"))
        tooltipLUD.SetToolTip(lblSum_EntireLayer, LUDResourceLoader.LoadString("tip_Sort"))
        tooltipLUD.SetToolTip(lblSum_EachLU, LUDResourceLoader.LoadString("tip_Sort"))
        tooltipLUD.SetToolTip(lblMedian_EntireLayer, LUDResourceLoader.LoadString("tip_Sort"))
        tooltipLUD.SetToolTip(lblMedian_EachLU, LUDResourceLoader.LoadString("tip_Sort"))

        _toolTipTimer.Interval = 6000.0
        _toolTipTimer.AutoReset = False

        ' Starts with no tip on the model list; CheckListedModels sets it to the selected model's
        ' name.
        tooltipLUD.SetToolTip(lstvwLUModels, "")

        ' Model toolbar buttons stay disabled until CheckListedModels sees a selection.
        tsbtnCopy.Enabled = False
        tsbtnDelete.Enabled = False
        tsbtnDuplicate.Enabled = False
        tsbtnExport.Enabled = False
        tsbtnProperties.Enabled = False
        tsbtnRevert.Enabled = False

        chkbxStartEdit.Checked = True
        chkbxRetainChartSettings.Checked = True

        ' Unit defaults are loaded last, once the forms manager is stored.
        LoadDefaultSettings()
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Reads LUModelConfigurationSettings from the extension's configuration and applies each
    ''' configured unit name to the matching type-level default on LUDModelProperties. Each of the
    ''' four names is resolved through CVUnits.Instance and applied only when it resolves to a unit,
    ''' so an unknown name leaves that default as it was; any exception ends the reading quietly and
    ''' keeps whatever defaults were already set.
    ''' </summary>
    Private Sub LoadDefaultSettings()
        Dim configCol As RenmeLix.Analysis.ICVConfigCollection
        Dim configLUDef As LUModelConfigurationSettings

        ' Get default units from configuration
        If _formsMgr Is Nothing Then Return
        Try
            configCol = _formsMgr.Extension.ConfigurationSettingsCollection
            If configCol IsNot Nothing Then
                configLUDef = CType(configCol.GetItem(GetType(LUModelConfigurationSettings)), LUModelConfigurationSettings)
                If configLUDef IsNot Nothing Then
                    Dim aUnit As ICVUnit = Nothing
                    Dim sUnitName As String = configLUDef.DUPerAreaUnits
                    aUnit = CVUnits.Instance(sUnitName)
                    If aUnit IsNot Nothing Then
                        LUDModelProperties.DefaultDUPerAreaUnits = aUnit
                    End If

                    sUnitName = configLUDef.SpacePerEmployeeUnits
                    aUnit = CVUnits.Instance(sUnitName)
                    If aUnit IsNot Nothing Then
                        LUDModelProperties.DefaultSpacePerEEUnits = aUnit
                    End If

                    sUnitName = configLUDef.CommercialAreaPerFeatureUnits
                    aUnit = CVUnits.Instance(sUnitName)
                    If aUnit IsNot Nothing Then
                        LUDModelProperties.DefaultCommArea_Units = aUnit
                    End If

                    sUnitName = configLUDef.PerCommercialAreaUnits
                    aUnit = CVUnits.Instance(sUnitName)
                    If aUnit IsNot Nothing Then
                        LUDModelProperties.DefaultPerCommAreaUnits = aUnit
                    End If
                End If
            End If
        Catch
            'Just exit the 'try' logic and continue
        End Try

    End Sub

    ''' <summary>
    ''' Builds the grid style for the summary indicators: a label column plus four check box columns
    ''' in the order layer sum, land-use sum, layer average, land-use average. Each column
    ''' MappingName must equal a property name of the bound items and the style's own MappingName
    ''' must equal the bound list's type name, or the grid does not apply this style. On failure the
    ''' error is shown and the partly built style is still returned.
    ''' </summary>
    Private Function CreateTableStyle() As DataGridTableStyle
        Dim tabStyle As DataGridTableStyle = New DataGridTableStyle
        Dim axColumnStyle As DataGridBoolColumn
        Dim dcColumnStyle As DataGridBoolColumn
        Dim cxColumnStyle As DataGridLULayerBoolColumn
        Dim tcColumnStyle As DataGridLULayerBoolColumn

        Try

            'creates each column for the datagrid
            ' the mapping name should be set to be the
            ' property name of the bound collection
            _ludAttributeColumn = New DataGridLabelNameColumn(FormsManager)
            ' Column 0 holds the name; the click handler ignores it and the mouse-move handler
            ' shows tips only for it.
            _ludAttributeColumn.MappingName = "AttributeName"
            _ludAttributeColumn.HeaderText = ""
            _ludAttributeColumn.Width = 148

            axColumnStyle = New DataGridBoolColumn
            axColumnStyle.MappingName = "Summary_LayerSum"
            axColumnStyle.HeaderText = ""
            axColumnStyle.Width = 93
            ' AllowNull off keeps each box two-state, checked or clear, so clicks never cycle a
            ' cell into the null state a bool column can otherwise show.
            axColumnStyle.AllowNull = False

            ' The two land-use columns use DataGridLULayerBoolColumn rather than the plain bool
            ' column used for the layer columns.
            cxColumnStyle = New DataGridLULayerBoolColumn
            cxColumnStyle.MappingName = "Summary_LUsSum"
            cxColumnStyle.HeaderText = ""
            cxColumnStyle.Width = 93
            cxColumnStyle.AllowNull = False

            dcColumnStyle = New DataGridBoolColumn
            dcColumnStyle.MappingName = "Summary_LayerAvg"
            dcColumnStyle.HeaderText = ""
            dcColumnStyle.Width = 93
            dcColumnStyle.AllowNull = False

            tcColumnStyle = New DataGridLULayerBoolColumn
            tcColumnStyle.MappingName = "Summary_LUsAvg"
            tcColumnStyle.HeaderText = ""
            tcColumnStyle.Width = 93
            tcColumnStyle.AllowNull = False

            With tabStyle
                ' The grid's own headers are hidden; lblIndicatorName and the lblSum_ and
                ' lblMedian_ labels sort the bound list when clicked.
                .RowHeadersVisible = False
                .ColumnHeadersVisible = False
                .AllowSorting = True

                'adds the tablestyle for each column to the GridColumnStyle
                .GridColumnStyles.Add(_ludAttributeColumn)
                .GridColumnStyles.Add(axColumnStyle)
                .GridColumnStyles.Add(cxColumnStyle)
                .GridColumnStyles.Add(dcColumnStyle)
                .GridColumnStyles.Add(tcColumnStyle)
                .GridLineStyle = DataGridLineStyle.Solid
                .GridLineColor = Color.Gray
            End With

            'Sets the mapping name for the entire datagrid
            tabStyle.MappingName = "LandUseAttributeCollection"
        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_CreateTableStyle"), ex, ecv_ErrorLevel.Critical)
        End Try

        Return tabStyle
    End Function

    ''' <summary>
    ''' Opens the model table for all land use layers, starting at the current one, after giving
    ''' each layer not yet shown in the form its default models through AdjustDefaultModels. Returns
    ''' at once when there is no current layer or it is no longer part of the analysis. Attributes
    ''' are marked modified after the dialog closes, whatever its result.
    ''' </summary>
    Private Sub ShowLandUseModelsTable()
        Dim dlgTable As LUDModelTable
        Dim aStartingLayer As RenmeLix.Analysis.ICVLayer = Nothing

        Try
            aStartingLayer = CurrentLayer
            If aStartingLayer Is Nothing OrElse Not _formsMgr.Analysis.Layers.Contains(aStartingLayer) Then Return

            ' Layers already in ViewedLayers had their defaults adjusted when they were shown.
            For Each aLayer As ICVLayer In _landUseLayerList.GetLayers
                If Not ViewedLayers.Contains(aLayer) Then AdjustDefaultModels(aLayer)
            Next

            ' The table runs in wizard mode with the form's layer list and the loaded templates.
            dlgTable = New LUDModelTable(_formsMgr, ecv_LUApplicationMode.Wizard)
            dlgTable.LandUseLayerList = _landUseLayerList
            dlgTable.LandUseTemplates = _dataManager.LandUseTemplates
            dlgTable.StartingLayer = aStartingLayer

            dlgTable.ShowDialog(_formsMgr.AppWindow)
            _attributesModified = True

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_btnTableView_Click"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Edits the single selected model through ShowModelPropertiesDialog. On OK the old model
    ''' object is removed from the layer's list and the returned one added, the row takes the new
    ''' name as text and tag, the other models are synchronised with it, the summary is rebuilt and
    ''' the layer is flagged for a run and marked edited. With zero or several selected rows only
    ''' the toolbar state is refreshed.
    ''' </summary>
    Private Sub ShowModelProperties(ByVal isListView As Boolean)
        ' This occurs in response to tsbtnProperties_Click(), so this routine
        ' calls the one that provides a mode
        Dim myPrevModel As LUDModelProperties = Nothing
        Dim myLUModels As LUDModelPropertiesList = Nothing
        Dim myModel As LUDModelProperties = Nothing
        Dim myLandUseLayer As LandUseLayer = Nothing

        Dim sModelName As String = Nothing
        Dim lvwItem As ListViewItem = Nothing

        Try
            If lstvwLUModels.SelectedItems.Count = 1 Then

                myLandUseLayer = _landUseLayerList.GetLandUseLayer(CurrentLayer)

                ' turn off the event for clicking the listview item checkbox
                _ignoreModelCheck = True
                lvwItem = lstvwLUModels.SelectedItems(0)
                ' get the prior properties
                If CurrentLayer IsNot Nothing Then
                    sModelName = Convert.ToString(lvwItem.Tag)
                    myLUModels = myLandUseLayer.LUDModelPropList
                    ' The model is found by the name stored in the row's tag, which the form keeps
                    ' equal to the model name.
                    myPrevModel = myLUModels.GetLUDModelProperties(sModelName, CurrentLayer)

                    'opens the landuse model properties dialog and attempts to receive new
                    myModel = ShowModelPropertiesDialog(FormsManager, myPrevModel, ecv_LUDisplayMode.EditModel, GetModelNames(CurrentLayer), DataManager.LandUseTemplates, _landUseLayerList)

                    ' Nothing means the wizard was cancelled, failed, or the model's layer is no
                    ' longer in the analysis.
                    If myModel IsNot Nothing Then
                        myLUModels.Remove(myPrevModel)
                        lvwItem.SubItems(0).Text = myModel.Name
                        lvwItem.Tag = myModel.Name
                        myLUModels.Add(myModel)

                        ' The row's check box decides the new model's Checked state.
                        myModel.Checked = lvwItem.Checked
                        SyncLayerModels(myModel)
                        ShowCurrentSummaryIndicators()

                        UpdateRunStatus(True)
                        myLandUseLayer.Edited = True
                    ElseIf isListView Then
                        ' On cancel from the list view, the old model still takes the row's
                        ' current check state.
                        myPrevModel.Checked = lvwItem.Checked
                    End If
                End If
                _ignoreModelCheck = False
            End If
            ' Runs on every path through the try block so the toolbar matches the selection
            ' afterwards.
            CheckListedModels()

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.CreateString("err_Setup_tsbtnProperties_Click", CurrentLayer.Name), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the model wizard for a copy of inSettings and returns the edited model, or Nothing
    ''' when the layer is gone, the wizard is cancelled or an error occurs before OK. Items that are
    ''' not Visible are kept out of the wizard and added back afterwards, with the six density and
    ''' count parameter items taking their values from the wizard's matching properties.
    ''' _attributesModified is raised only when OK is pressed.
    ''' </summary>
    Public Function ShowModelPropertiesDialog(ByVal aFormsManager As RenmeLix.Analysis.ICVFormsManager, _
     ByVal inSettings As LUDModelProperties, ByVal theDisplayMode As ecv_LUDisplayMode, ByVal modelNames As ArrayList, _
     ByVal theTemplates As LUDModelPropertiesList, ByVal theLayerList As LandUseLayerList) As LUDModelProperties
        'This procedure causes an instance of the model wizard
        'to be displayed and passes information needed for the form to display.
        Dim numericNames As List(Of String) = Nothing
        Dim aModelPerFeature As ICVLUDModelItem = Nothing
        Dim modelProps As LUDModelProperties = Nothing
        Dim inModelProps As LUDModelProperties = Nothing
        Dim aWizard As LUDModelWizard = Nothing

        Try
            ' A model whose layer has been removed from the analysis cannot be edited.
            If inSettings.Layer Is Nothing OrElse Not aFormsManager.Analysis.Layers.Contains(inSettings.Layer) Then

                Return Nothing
            End If

            aWizard = New LUDModelWizard(aFormsManager)
            aWizard.ModelNames = modelNames
            ' The wizard edits an exported copy, so cancelling leaves inSettings untouched.
            inModelProps = inSettings.ExportToNewModel(inSettings.Name, inSettings.Layer)

            ' Remove the hidden items from the copy that is given to the wizard;
            ' they are put back into the resulting model afterwards.
            numericNames = New List(Of String)
            ' Names are gathered first and removed in a second loop so the collection is not
            ' changed while it is being enumerated.
            For Each aItem As ICVLUDModelItem In inModelProps.ModelPerFeatureCollection
                If Not aItem.Visible Then
                    numericNames.Add(aItem.Name)
                End If
            Next

            For Each sName As String In numericNames
                inModelProps.ModelPerFeatureCollection.RemoveItem(sName)
            Next

            ' Name and source are set on the copy explicitly, as every other ExportToNewModel
            ' caller in this form also sets ModelSource itself.
            inModelProps.Name = inSettings.Name
            inModelProps.ModelSource = inSettings.ModelSource

            aWizard.ModelProp = inModelProps
            aWizard.DisplayMode = theDisplayMode
            aWizard.LandUseTemplates = theTemplates
            aWizard.LandUseLayerList = theLayerList
            ' The wizard is modal and owned by the application window.
            If aWizard.ShowDialog(aFormsManager.AppWindow) = DialogResult.OK Then
                modelProps = aWizard.ModelProp

                ' Hidden items are read from the original model, since they were removed from the
                ' copy the wizard saw.
                For Each aItem As ICVLUDModelItem In inSettings.ModelPerFeatureCollection
                    If Not aItem.Visible Then
                        ' The item is fetched from inSettings by name; each recognised parameter
                        ' name takes its value from the matching wizard property, and an item with
                        ' any other name is added back with the value it had.
                        aModelPerFeature = inSettings.GetModelItem(aItem.Name)
                        If aItem.Name = LUDResourceLoader.LoadString("str_PARAM_ModelDUDensity") Then
                            aModelPerFeature.Value = aWizard.ModelProp.DUPerArea
                        ElseIf aItem.Name = LUDResourceLoader.LoadString("str_PARAM_ModelDUCount") Then
                            aModelPerFeature.Value = aWizard.ModelProp.DUPerFeature
                        ElseIf aItem.Name = LUDResourceLoader.LoadString("str_PARAM_ModelFAR") Then
                            aModelPerFeature.Value = aWizard.ModelProp.FAR
                        ElseIf aItem.Name = LUDResourceLoader.LoadString("str_PARAM_ModelFACount") Then
                            aModelPerFeature.Value = aWizard.ModelProp.ComAreaPerFeature
                        ElseIf aItem.Name = LUDResourceLoader.LoadString("str_PARAM_ModelEEDensity") Then
                            aModelPerFeature.Value = aWizard.ModelProp.SpacePerEE
                        ElseIf aItem.Name = LUDResourceLoader.LoadString("str_PARAM_ModelEECount") Then
                            aModelPerFeature.Value = aWizard.ModelProp.EEPerFeature
                        End If

                        ' Every hidden item goes back into the result's per-feature collection.
                        modelProps.ModelPerFeatureCollection.Add(aModelPerFeature)
                    End If
                Next
                _attributesModified = True

            Else
                modelProps = Nothing
            End If

        Catch ex As Exception
            CVError.ShowError(aFormsManager.AppWindow, LUDResourceLoader.LoadString("err_Properties_Show"), ex, ecv_ErrorLevel.Critical)
        End Try

        Return modelProps
    End Function
#End Region

#Region " Overrides "

    ''' <summary>
    ''' Sets up the form in a fixed order: mark initialized, force the grid's window, create the
    ''' data manager and load saved settings, take its layer list and category names, fill every
    ''' control, reset the toolbar and run button, and only then mark the form loaded. If any step
    ''' throws, the error is shown and the base OnLoad is not called, so the Load event is not
    ''' raised.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Try
            HasInitialized = True
            ' The grid sits on a tab not yet shown; Mono's DataGrid refuses a current cell (set
            ' when its bound list changes) until the grid has a window.
            Dim hGrid As IntPtr = dgSummaryIndicators.Handle

            ' The data manager needs the decision tool; LoadLandUseSettings must run before its
            ' layer list and categories are read.
            _dataManager = New LUDDataManager(FormsManager, DecisionTool)
            DataManager.LoadLandUseSettings()
            _landUseLayerList = DataManager.LandUseLayerList
            ' Category names present at load; ResetAnalysisCategories keeps them when the form
            ' closes.
            Categories = DataManager.Categories

            ' PopulateForm runs while _isLoaded is still False, so the check box handlers it
            ' triggers do not write back the values it loads.
            PopulateForm()
            VerifyControlSettings()

            _isLoaded = True
            MyBase.OnLoad(e)

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_OnLoad"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Removes categories created during this session that nothing depends on, before the base
    ''' close handling runs.
    ''' </summary>
    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        ResetAnalysisCategories()

        MyBase.OnClosed(e)
    End Sub

#End Region

#Region " Control Events "

    ''' <summary>
    ''' Saves and runs the current layer. When chart settings will not be kept the user must confirm
    ''' first, and answering No leaves everything untouched. The current layer is taken out of the
    ''' edited list and saved after the run, while other edited layers can be saved first on
    ''' request. The run is bracketed by DecisionToolStart and DecisionToolFinish on the analysis,
    ''' with a wait cursor in between.
    ''' </summary>
    Private Sub btnApplyChanges_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnApplyChanges.Click
        '-- Clicking 'Apply Changes' runs the land use engine.
        Dim aEditedLayers As ArrayList = Nothing
        Dim aLayer As ICVLayer = Nothing
        Dim aLUD As LandUseLayer = Nothing
        Dim dr As DialogResult

        Try
            aLayer = CurrentLayer
            aLUD = _landUseLayerList.GetLandUseLayer(aLayer)

            ' The confirmation defaults to No (Button2), so pressing Enter cancels the run.
            If aLUD.RetainChartSettings = False Then
                dr = System.Windows.Forms.MessageBox.Show(Me, "Chart settings will not be retained because" & vbLf & _
                        "of a setting on the Output tab." & vbLf & _
                        "Are you sure you want to proceed?", "Confirm Retain Chart Settings", _
                        MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)

                If dr = System.Windows.Forms.DialogResult.No Then Return
            End If

            aEditedLayers = _landUseLayerList.EditedLayers
            ' The current layer is saved separately after processing, so it is excluded from the
            ' prompt about other layers.
            If aEditedLayers.Contains(aLayer) Then aEditedLayers.Remove(aLayer)
            aLUD.Edited = False

            ' LastWorkingLayer is the layer SetCurrentLayer opens first on the next load; a
            ' current layer without models clears it.
            If aLUD.LUDModelPropList.Count > 0 Then
                _landUseLayerList.LastWorkingLayer = aLayer
            Else
                _landUseLayerList.LastWorkingLayer = Nothing
            End If

            ' The data manager is given the form's layer list before any layer is saved.
            DataManager.LandUseLayerList = _landUseLayerList

            If aEditedLayers.Count > 0 Then
                Dim ludList As String = ""

                For Each aEditedLayer As ICVLayer In aEditedLayers
                    ludList &= aEditedLayer.Name & Environment.NewLine
                Next

                Dim save As DialogResult = RenmeLix.BasicUI.MessageBox.Show(Me, _
                 LUDResourceLoader.CreateString("msg_msg_SaveOtherLayers", ludList, Environment.NewLine), _
                 LUDResourceLoader.LoadString("msg_title_SaveOtherLayers"), MessageBoxButtons.YesNo, _
                 MessageBoxIcon.Question, MessageBoxDefaultButton.Button1, Nothing, 0, True)

                ' When the current layer had no models, the first saved layer that has models
                ' becomes LastWorkingLayer instead.
                If save = System.Windows.Forms.DialogResult.Yes Then
                    For Each aEditedLayer As ICVLayer In aEditedLayers
                        If _landUseLayerList.GetLandUseLayer(aEditedLayer).LUDModelPropList.Count > 0 AndAlso _
                         _landUseLayerList.LastWorkingLayer Is Nothing Then
                            _landUseLayerList.LastWorkingLayer = aEditedLayer
                        End If
                        DataManager.SaveAnalysisSettings(aEditedLayer)
                    Next
                End If
            End If

            ' Start the process
            Me.Analysis.DecisionToolStart(LUDDecisionTool.ToolName)
            Me.Cursor = Cursors.WaitCursor

            ' ProcessLandUse closes the form before the engine runs; the run status and
            ' ShowPredefined are updated after it returns, and the current layer is then saved
            ' with ShowPredefined off.
            ProcessLandUse()
            UpdateRunStatus(False)
            aLUD.ShowPredefined = False

            DataManager.SaveAnalysisSettings(aLayer)
            Me.Cursor = Cursors.Default

            Me.Analysis.DecisionToolFinish(LUDDecisionTool.ToolName, True)

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            CVError.ShowError(Me, LUDResourceLoader.CreateString("err_Setup_btnApplyChanges_Click", _
             CurrentLayer.Name), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Closes the form without saving. If layers have unsaved edits, their names are listed and the
    ''' user must answer Yes to close, while No keeps the form open; with no edited layers the form
    ''' closes at once.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Dim aEditedLayers As ArrayList

        Try
            aEditedLayers = _landUseLayerList.EditedLayers

            If aEditedLayers.Count > 0 Then
                Dim ludList As String = ""

                For Each aEditedLayer As ICVLayer In aEditedLayers
                    ludList &= aEditedLayer.Name & Environment.NewLine
                Next

                Dim save As DialogResult = RenmeLix.BasicUI.MessageBox.Show(Me, _
                 LUDResourceLoader.CreateString("msg_msg_Cancel", ludList, Environment.NewLine), _
                 LUDResourceLoader.LoadString("msg_title_Cancel"), MessageBoxButtons.YesNo, _
                 MessageBoxIcon.Question, MessageBoxDefaultButton.Button1, Nothing, 0, True)

                If save = System.Windows.Forms.DialogResult.Yes Then
                    Me.Close()
                End If
            Else
                Me.Close()
            End If
        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_btnCancel_Click"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Saves only the current layer and clears its edited flag, leaving other edited layers as they
    ''' are; LastWorkingLayer follows the same rule as in btnApplyChanges.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click

        Try
            _landUseLayerList.GetLandUseLayer(CurrentLayer).Edited = False
            If _landUseLayerList.GetLandUseLayer(CurrentLayer).LUDModelPropList.Count > 0 Then
                _landUseLayerList.LastWorkingLayer = CurrentLayer
            Else
                _landUseLayerList.LastWorkingLayer = Nothing
            End If

            DataManager.LandUseLayerList = _landUseLayerList
            DataManager.SaveAnalysisSettings(CurrentLayer)

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.CreateString("err_Setup_btnSave_Click", _
             CurrentLayer.Name), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the help topic for the selected tab; the models topic is the fallback when none of
    ''' the three tabs matches.
    ''' </summary>
    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        Dim hmWorkingWithLUD As Integer = Working_with_the_Land_Use_Designer

        If tabctrlLUD.SelectedTab Is tabModels Then
            hmWorkingWithLUD = Working_with_the_Land_Use_Designer

        ElseIf tabctrlLUD.SelectedTab Is tabSummary Then
            hmWorkingWithLUD = Summary_Indicators_tab

        ElseIf tabctrlLUD.SelectedTab Is tabOutput Then
            hmWorkingWithLUD = Output_tab
        End If

        CVHtmlHelper.DisplayTopic(hmWorkingWithLUD)
    End Sub

    ''' <summary>
    ''' Saves the current layer, offers to save the other edited layers, then closes without
    ''' running. The current layer is removed from the edited list first so it is not offered again.
    ''' </summary>
    Private Sub btnSaveExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveExit.Click
        Dim aEditedLayers As ArrayList

        Try
            aEditedLayers = _landUseLayerList.EditedLayers

            If aEditedLayers.Contains(CurrentLayer) Then aEditedLayers.Remove(CurrentLayer)
            If _landUseLayerList.GetLandUseLayer(CurrentLayer).LUDModelPropList.Count > 0 Then
                _landUseLayerList.LastWorkingLayer = CurrentLayer
            Else
                _landUseLayerList.LastWorkingLayer = Nothing
            End If

            ' Saved before the data manager receives the layer list, and saved again after the
            ' other layers so its write is the last one made before closing.
            DataManager.SaveAnalysisSettings(CurrentLayer)
            DataManager.LandUseLayerList = _landUseLayerList

            If aEditedLayers.Count > 0 Then
                Dim ludList As String = ""

                For Each aLayer As ICVLayer In aEditedLayers
                    ludList &= aLayer.Name & Environment.NewLine
                Next

                Dim save As DialogResult = RenmeLix.BasicUI.MessageBox.Show(Me, _
                 LUDResourceLoader.CreateString("msg_msg_SaveOtherLayers", ludList, Environment.NewLine), _
                 LUDResourceLoader.LoadString("msg_title_SaveOtherLayers"), MessageBoxButtons.YesNo, _
                 MessageBoxIcon.Question, MessageBoxDefaultButton.Button1, Nothing, 0, True)

                If save = System.Windows.Forms.DialogResult.Yes Then
                    For Each aEditedLayer As ICVLayer In aEditedLayers
                        If _landUseLayerList.GetLandUseLayer(aEditedLayer).LUDModelPropList.Count > 0 AndAlso _
                         _landUseLayerList.LastWorkingLayer Is Nothing Then
                            _landUseLayerList.LastWorkingLayer = aEditedLayer
                        End If
                        DataManager.SaveAnalysisSettings(aEditedLayer)
                    Next
                End If
            End If

            DataManager.SaveAnalysisSettings(CurrentLayer)
            Me.Close()

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_btnSaveExit_Click"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    Private Sub tabctrlLUD_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabctrlLUD.SelectedIndexChanged
        If tabctrlLUD.SelectedTab IsNot Nothing AndAlso tabctrlLUD.Name <> "" Then
            If (tabctrlLUD.SelectedTab.Name = tabSummary.Name) Then
            End If
        End If
    End Sub

    'The layer tooltip displays the currently active landuse layer (used with truncated names)
    Private Sub tsLayer_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsLayer.MouseEnter
        ' The tip reads CurrentLayer, so it also shows the cached layer while the combo holds
        ' typed text.
        tooltipLUD.SetToolTip(Me.tsLayer, CurrentLayer.Name)
    End Sub

    Private Sub tsLayer_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsLayer.MouseLeave
        tooltipLUD.SetToolTip(Me.tsLayer, "")
    End Sub

    Private Sub tscboLandUseLayer_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles tscboLandUseLayer.Leave
        'programatically selects item in combobox box based on the text that was typed in when the
        '  user has typed text into the combo box instead of selecting from the combo-box list

        Try
            ' Typed text is trimmed and compared case-sensitively with each layer's component
            ' name; a match selects the combo item with the same text, which raises
            ' SelectedIndexChanged and refreshes the form.
            If (tscboLandUseLayer.Text.Trim <> "") Then
                'loops through the layers in the landuse layer list
                For Each aLayer As ICVLayer In Me._landUseLayerList.GetLayers
                    'checks if the current layer text is equal to text selected by user
                    If (tscboLandUseLayer.Text.Trim = CType(aLayer, RenmeLix.Analysis.ICVAnalysisComponent).Name) Then
                        'enumerates through all layers in the layer dropdown list
                        For Each layerCombo As ObjectComboItem In tscboLandUseLayer.Items
                            If layerCombo.Text = tscboLandUseLayer.Text.Trim Then
                                'if layer is found sets the selected item to the one found 
                                tscboLandUseLayer.SelectedItem = layerCombo
                                Return
                            End If
                        Next
                        ' A matching layer without a matching combo item ends the search.
                        Exit For
                    End If
                Next
            End If

            ' Unmatched or empty text is replaced by the current layer's name, so the combo does
            ' not keep text that names no layer once it loses focus.
            tscboLandUseLayer.Text = CurrentLayer.Name

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_tscboLandUseLayer_Leave"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the whole form for the newly chosen layer, unless the change came from code that
    ''' raised _ignoreSelect or cleared _isInitialized. The order matters: the model list, including
    ''' default models added by AdjustDefaultModels, must exist before the summary is rebuilt from
    ''' the checked models, and VerifyControlSettings then records the layer as viewed and resets
    ''' the toolbar and run button.
    ''' </summary>
    Private Sub tscboLandUseLayer_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
     Handles tscboLandUseLayer.SelectedIndexChanged
        Try

            If _isInitialized AndAlso Not _ignoreSelect Then
                ShowCurrentModels()
                _ignoreCheck = True
                ' The predefined box shows the layer's stored setting without triggering its own
                ' handler.
                chkbxPredefined.Checked = _landUseLayerList.GetLandUseLayer(CurrentLayer).ShowPredefined
                _ignoreCheck = False
                ShowCurrentSummaryIndicators()
                VerifyControlSettings()
                ' The start-edit caption includes the newly selected layer's name.
                chkbxStartEdit.Text = LUDResourceLoader.CreateString("str_pOutput_chkbxStartEdit", CurrentLayer.Name)
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_tscboLandUseLayer_SelectedIndexChanged"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Timer handler that clears the grid tip when tips are allowed, forgets the tip row and marks
    ''' the tip time as elapsed.
    ''' </summary>
    Private Sub _ToolTipTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        If _displayTip Then tooltipLUD.SetToolTip(dgSummaryIndicators, "")
        _tipRow = -1
        _tipElapsed = True
    End Sub

#Region "Plus button Events"
    Private Sub btnTableView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTableView.Click
        ShowLandUseModelsTable()
    End Sub

    ''' <summary>
    ''' Stores the new predefined setting on the current layer, adds or removes default models to
    ''' match, and re-evaluates whether Import Layer has any models to offer. The run flag is raised
    ''' only once the form has loaded.
    ''' </summary>
    Private Sub chkbxPredefined_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkbxPredefined.CheckedChanged
        Try

            If _isInitialized AndAlso Not _ignoreCheck AndAlso Not CurrentLayer Is Nothing Then
                _landUseLayerList.GetLandUseLayer(CurrentLayer).ShowPredefined = chkbxPredefined.Checked
                AdjustDefaultModels(CurrentLayer)
                mnuImportLayer.Enabled = LocateOtherLayerModels()
                If (Me._isLoaded = True) Then
                    UpdateRunStatus(True)
                End If
                ShowCurrentSummaryIndicators()
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_chkbxPredefined_CheckedChanged"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Symbolize is a single setting on the layer list, shared by every layer, and changes are
    ''' ignored until the form has loaded.
    ''' </summary>
    Private Sub chkbxSymbolize_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkbxSymbolize.CheckedChanged
        If _isLoaded Then
            _landUseLayerList.SymbolizeLayer = Me.chkbxSymbolize.Checked
        End If
    End Sub
#End Region

#Region "Summary Events"
    ''' <summary>
    ''' Sorts lstvwLUModels by the clicked column using the direction stored for that column, then
    ''' flips the stored direction; clicking column 0 three times sorts ascending, descending,
    ''' ascending.
    ''' </summary>
    Private Sub lstvwLUModels_ColumnClick(ByVal sender As Object, _
                ByVal e As System.Windows.Forms.ColumnClickEventArgs) _
                Handles lstvwLUModels.ColumnClick

        Try

            ' Set the ListViewItemSorter property to a new sorter
            ' object. Setting this property immediately sorts the 
            ' ListView using that object.
            If _sortAscending(e.Column) Then
                Me.lstvwLUModels.ListViewItemSorter = New ListViewItemSorter(e.Column, True)
            Else
                Me.lstvwLUModels.ListViewItemSorter = New ListViewItemSorter(e.Column, False)
            End If

            _sortAscending(e.Column) = Not _sortAscending(e.Column)

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_lstvwLUModels_ColumnClick"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' ItemCheck fires before the box changes, so the new state is read from e.NewValue. Holding
    ''' Ctrl applies that state to every row's model, including the clicked one, and to the other
    ''' rows' boxes, with _ignoreModelCheck stopping re-entry as those boxes change; without Ctrl
    ''' only the clicked row's model changes. The summary is rebuilt and the attributes marked
    ''' modified either way.
    ''' </summary>
    Private Sub lstvwLUModels_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lstvwLUModels.ItemCheck
        Try
            If _ignoreModelCheck Or _ignoreCheck Then Exit Sub

            Dim bChecked As Boolean = False
            Dim listItem As ListViewItem = Nothing
            Dim myLUModels As LUDModelPropertiesList = _landUseLayerList.GetLandUseLayer(CurrentLayer).LUDModelPropList
            bChecked = e.NewValue = CheckState.Checked

            If (Control.ModifierKeys And Keys.Control) = Keys.Control Then
                _ignoreModelCheck = True
                For Each anItem As ListViewItem In Me.lstvwLUModels.Items
                    listItem = anItem
                    ' The clicked row's own box is left to the list view, which applies e.NewValue
                    ' after this event.
                    If anItem.Index <> e.Index Then anItem.Checked = bChecked
                    myLUModels.GetLUDModelProperties(Convert.ToString(anItem.Tag), CurrentLayer).Checked = bChecked
                Next
                _ignoreModelCheck = False
            Else
                listItem = Me.lstvwLUModels.Items(e.Index)
                myLUModels.GetLUDModelProperties(Convert.ToString(listItem.Tag), CurrentLayer).Checked = bChecked
            End If

            ShowCurrentSummaryIndicators()
            If Me._isLoaded Then UpdateRunStatus(True)
            _attributesModified = True

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_lstvwLUModels_ItemCheck"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Delete works only while the toolbar's delete button is enabled, which CheckListedModels ties
    ''' to having a selection.
    ''' </summary>
    Private Sub lstvwLUModels_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstvwLUModels.KeyDown
        Dim aChar As Keys = e.KeyCode

        Select Case aChar
            Case Keys.Delete
                If tsbtnDelete.Enabled = True Then
                    DeleteModels()
                    _attributesModified = True
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Also runs on mouse hover so the tooltip and toolbar follow the selection.
    ''' </summary>
    Private Sub lstvwLUModels_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles lstvwLUModels.SelectedIndexChanged, lstvwLUModels.MouseHover
        CheckListedModels()
    End Sub

#End Region

#Region "Menu Commands"
    Private Sub mnuImportFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuImportFile.Click
        ImportLUModelFile()
    End Sub

    ''' <summary>
    ''' Copies models chosen from other layers into the current layer. Each chosen model that does
    ''' not already belong to the current layer is exported to it, keeps the original's source
    ''' model, and is initialised with the reserved item lists and the names now used on the layer.
    ''' SyncImportedModels then aligns model items across the layer and the summary and run status
    ''' are refreshed; cancelling the dialog changes nothing.
    ''' </summary>
    Private Sub mnuImportLayer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuImportLayer.Click
        Try
            Dim aLandUseLayer As LandUseLayer = Nothing
            Dim aModelNames As ArrayList = Nothing
            Dim aCurLayer As ICVLayer = Nothing
            Dim aModelSource As LUDModelProperties = Nothing
            Dim newLUDModelProps As LUDModelPropertiesList = Nothing
            Dim aNewModel As LUDModelProperties = Nothing
            Dim aSelectModelsDialog As SelectModelsDialog = Nothing

            aCurLayer = CurrentLayer
            aLandUseLayer = _landUseLayerList.GetLandUseLayer(aCurLayer)
            newLUDModelProps = New LUDModelPropertiesList(_formsMgr)

            aSelectModelsDialog = _
             New SelectModelsDialog(_formsMgr, _landUseLayerList, aCurLayer)

            If aSelectModelsDialog.ShowDialog(_formsMgr.AppWindow) <> DialogResult.OK Then
                Exit Sub
            End If

            newLUDModelProps = aSelectModelsDialog.ModelList
            If Not newLUDModelProps Is Nothing AndAlso newLUDModelProps.Count > 0 Then
                For Each aSourceModel As LUDModelProperties In newLUDModelProps

                    ' Models already on the current layer are skipped; a model with no layer is
                    ' still imported.
                    If aSourceModel.Layer Is Nothing OrElse aSourceModel.Layer IsNot aCurLayer Then

                        ' The original's source is kept so the copy points at the same source
                        ' model.
                        aModelSource = aSourceModel.ModelSource
                        aNewModel = aSourceModel.ExportToNewModel(aSourceModel.Name, aCurLayer)
                        aNewModel.ModelSource = aModelSource
                        aNewModel.Initialize(_formsMgr, DataManager.ReservedPerFeatureList, DataManager.ReservedPerHHList, DataManager.ReservedPerCAList, DataManager.ReservedPerEEList, CurrentUniqueNames)

                        aModelNames = New ArrayList
                        aModelNames.Add(aNewModel.Name)
                        If aNewModel.ModelSource IsNot Nothing Then
                            aModelNames.Add(aNewModel.ModelSource.Name)
                        Else
                            aModelNames.Add("")
                        End If

                        GetLandUseLayer(aCurLayer).LUDModelPropList.Add(aNewModel)
                        AddListViewItem(lstvwLUModels, aModelNames, aNewModel.Name)
                        aLandUseLayer.Edited = True
                    End If
                Next

                SyncImportedModels(newLUDModelProps)
                ShowCurrentSummaryIndicators()
                UpdateRunStatus(True)
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_mnuImportLayer_Click"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Adds chosen templates to the current layer as new models whose source is the template
    ''' itself. Nothing happens when there are no templates or the user selects none.
    ''' </summary>
    Private Sub mnuImportPredefined_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuImportPredefined.Click
        Try
            ' Import any already predefined models
            Dim aNewModel As LUDModelProperties = Nothing

            Dim newModelPropsList As LUDModelPropertiesList = Nothing
            If DataManager.LandUseTemplates.Count > 0 Then

                Dim aModelNames As ArrayList = Nothing
                Dim aLandUseLayer As LandUseLayer = _landUseLayerList.GetLandUseLayer(CurrentLayer)

                newModelPropsList = SelectModelsDialog.Show(FormsManager, DataManager.LandUseTemplates, LUDResourceLoader.LoadString("str_SelectTemplatesMessage"))

                If Not newModelPropsList Is Nothing AndAlso newModelPropsList.Count > 0 Then

                    For Each aModel As LUDModelProperties In newModelPropsList
                        ' The template's own ModelSource is cleared before export and the export's
                        ' source is then set to the template, so each imported model names its
                        ' template directly as source.
                        aModel.ModelSource = Nothing
                        aNewModel = aModel.ExportToNewModel(aModel.Name, CurrentLayer)
                        aNewModel.ModelSource = aModel
                        aNewModel.Initialize(FormsManager, DataManager.ReservedPerFeatureList, DataManager.ReservedPerHHList, DataManager.ReservedPerCAList, DataManager.ReservedPerEEList, CurrentUniqueNames)

                        aModelNames = New ArrayList
                        aModelNames.Add(aNewModel.Name)
                        If aNewModel.ModelSource IsNot Nothing Then
                            aModelNames.Add(aNewModel.ModelSource.Name)
                        Else
                            aModelNames.Add("")
                        End If

                        GetLandUseLayer(CurrentLayer).LUDModelPropList.Add(aNewModel)
                        AddListViewItem(lstvwLUModels, aModelNames, aNewModel.Name)

                        aLandUseLayer.Edited = True

                    Next

                    SyncImportedModels(newModelPropsList)
                    ShowCurrentSummaryIndicators()
                    UpdateRunStatus(True)
                End If
            End If
        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_mnuImportPredefined_Click"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the selected models to one other layer chosen by the user, after a confirmation
    ''' listing their names. Each copy keeps the original's source, or takes the original as source
    ''' when it had none, and is renamed if its name is already among the target layer's model
    ''' names; copying Office to a layer that already has Office gives Office2. The target layer is
    ''' marked edited and the current list view is unchanged.
    ''' </summary>
    Private Sub tsbtnCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbtnCopy.Click
        Try
            Dim modelIndex As Integer = 0
            Dim curModelPropsList As LUDModelPropertiesList = Nothing
            Dim copyModelPropsList As LUDModelPropertiesList = New LUDModelPropertiesList(FormsManager)
            Dim newLUDModel As LUDModelProperties = Nothing
            Dim prevModelSource As LUDModelProperties = Nothing
            Dim sModelName As String = Nothing
            Dim sModels As String = Nothing
            Dim toLayer As ICVLayer = Nothing

            curModelPropsList = GetLandUseLayer(CurrentLayer).LUDModelPropList

            sModels = ""
            For Each aListItem As ListViewItem In Me.lstvwLUModels.SelectedItems
                modelIndex += 1
                sModelName = Convert.ToString(aListItem.Tag)
                sModels &= sModelName
                copyModelPropsList.Add(curModelPropsList.GetLUDModelProperties(sModelName, CurrentLayer))
                ' Names are joined with line breaks, with none after the last one.
                If modelIndex < Me.lstvwLUModels.SelectedItems.Count Then sModels &= Environment.NewLine
            Next

            If copyModelPropsList.Count > 0 Then
                Dim ludModelMessage As String = LUDResourceLoader.CreateString("msg_msg_CopyLUModels", sModels, Environment.NewLine)

                Dim copy As DialogResult = RenmeLix.BasicUI.MessageBox.Show(Me, ludModelMessage, LUDResourceLoader.LoadString("msg_title_CopyLUModels"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1, Nothing, 0, True)

                If copy = System.Windows.Forms.DialogResult.Yes Then
                    Dim dlgLayerList As New List(Of ICVLayer)

                    ' The current layer is left out of the choice of targets.
                    For Each aLayer As ICVLayer In _landUseLayerList.GetLayers
                        If aLayer IsNot CurrentLayer Then dlgLayerList.Add(aLayer)
                    Next

                    toLayer = SelectLayersDialog.Show(FormsManager, dlgLayerList)
                    If toLayer IsNot Nothing Then
                        Dim aLandUseLayer As LandUseLayer = _landUseLayerList.GetLandUseLayer(toLayer)
                        For Each aModelAttr As LUDModelProperties In copyModelPropsList
                            prevModelSource = aModelAttr.ModelSource

                            newLUDModel = aModelAttr.ExportToNewModel(aModelAttr.Name, toLayer)

                            If prevModelSource IsNot Nothing Then
                                newLUDModel.ModelSource = prevModelSource
                            Else
                                newLUDModel.ModelSource = aModelAttr
                            End If

                            ' Initialisation and renaming use the target's model names; style
                            ' names on the target are not part of this uniqueness check.
                            newLUDModel.Initialize(FormsManager, DataManager.ReservedPerFeatureList, DataManager.ReservedPerHHList, DataManager.ReservedPerCAList, DataManager.ReservedPerEEList, GetUniqueModelNames(toLayer))
                            newLUDModel.Name = GetUniqueName(newLUDModel.Name, GetUniqueModelNames(toLayer))

                            GetLandUseLayer(toLayer).LUDModelPropList.Add(newLUDModel)
                            aLandUseLayer.Edited = True
                        Next

                        RenmeLix.BasicUI.MessageBox.Show(Me, LUDResourceLoader.CreateString("msg_msg_CopyLUModel", toLayer.Name), _
                         LUDResourceLoader.LoadString("msg_title_CopyLUModel"), MessageBoxButtons.OK, _
                         MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, Nothing, 0, True)
                    End If
                End If
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_tsbtnCopy_Click"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    Private Sub tsbtnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbtnDelete.Click
        DeleteModels()
    End Sub

    ''' <summary>
    ''' Duplicates the single selected model on the current layer under a name unique among the
    ''' layer's model and style names, so duplicating Office while Office exists gives Office2. The
    ''' copy's source is the original's source, or the original itself when it had none.
    ''' SetRunButton refreshes the button from the stored run flag, which this handler does not
    ''' change.
    ''' </summary>
    Private Sub tsbtnDuplicate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbtnDuplicate.Click
        Try

            If lstvwLUModels.SelectedItems.Count = 1 AndAlso _
             Not CurrentLayer Is Nothing Then

                Dim anAreaModel As LUDModelProperties = Nothing
                Dim aNewModel As LUDModelProperties = Nothing
                Dim aModelName As String = Nothing
                Dim aNewName As String = Nothing
                Dim aLandUseLayer As LandUseLayer = _landUseLayerList.GetLandUseLayer(CurrentLayer)

                aModelName = Convert.ToString(lstvwLUModels.SelectedItems(0).Tag)
                anAreaModel = aLandUseLayer.LUDModelPropList.GetLUDModelProperties(aModelName, CurrentLayer)
                aNewName = GetUniqueName(anAreaModel.Name, CurrentUniqueNames)

                aNewModel = anAreaModel.ExportToNewModel(aNewName, CurrentLayer)
                If aNewModel IsNot Nothing Then
                    If anAreaModel.ModelSource IsNot Nothing Then
                        aNewModel.ModelSource = anAreaModel.ModelSource
                    Else
                        aNewModel.ModelSource = anAreaModel
                    End If

                    ' An empty name keeps the copy out of the list.
                    If aNewModel.Name <> "" Then
                        Dim aModelNames As New ArrayList
                        aModelNames.Add(aNewModel.Name)
                        If aNewModel.ModelSource IsNot Nothing Then
                            aModelNames.Add(aNewModel.ModelSource.Name)
                        Else
                            aModelNames.Add("")
                        End If

                        GetLandUseLayer(CurrentLayer).LUDModelPropList.Add(aNewModel)
                        AddListViewItem(lstvwLUModels, aModelNames, aNewModel.Name)
                        ShowCurrentSummaryIndicators()
                        aLandUseLayer.Edited = True
                    End If

                    SetRunButton()
                End If
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.CreateString("err_Setup_tsbtnDuplicate_Click", CurrentLayer.Name), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    Private Sub tsbtnProperties_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbtnProperties.Click
        ' True makes a cancelled edit copy the row's check state back to the model.
        ShowModelProperties(True)
    End Sub

    Private Sub tsbtnExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbtnExport.Click
        ExportLUModels2File()
    End Sub

    ''' <summary>
    ''' Creates a model for the current layer: a blank model with a unique default name is passed to
    ''' the wizard in NewModel mode, and the result is renamed if needed, added, and used as the
    ''' source for SyncLayerModels so the existing models adopt its items. The toolbar and run flag
    ''' are refreshed even when the wizard is cancelled.
    ''' </summary>
    Private Sub tsbtnNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbtnNew.Click
        Try
            Dim aPrevModel As LUDModelProperties = Nothing
            Dim aNewModel As LUDModelProperties = Nothing

            If Not CurrentLayer Is Nothing Then
                Dim aLandUseLayer As LandUseLayer = _landUseLayerList.GetLandUseLayer(CurrentLayer)

                'opens the landuse model properties dialog and attempts to receive new
                aPrevModel = New LUDModelProperties(FormsManager, GetUniqueName("", CurrentUniqueNames), _
                 CurrentLayer, DataManager.ReservedPerFeatureList, DataManager.ReservedPerHHList, _
                 DataManager.ReservedPerCAList, DataManager.ReservedPerEEList, CurrentUniqueNames)

                aNewModel = ShowModelPropertiesDialog(FormsManager, aPrevModel, ecv_LUDisplayMode.NewModel, _
                 GetModelNames(CurrentLayer), DataManager.LandUseTemplates, _landUseLayerList)

                If aNewModel IsNot Nothing Then
                    ' The wizard is given model names only, so the returned name is checked again
                    ' against model and style names; a model named after an existing style Park
                    ' becomes Park2.
                    aNewModel.Name = GetUniqueName(aNewModel.Name, CurrentUniqueNames)

                    If aNewModel.Name <> "" Then
                        Dim aModelNames As New ArrayList
                        aModelNames.Add(aNewModel.Name)
                        If aNewModel.ModelSource IsNot Nothing Then
                            aModelNames.Add(aNewModel.ModelSource.Name)
                        Else
                            aModelNames.Add("")
                        End If

                        GetLandUseLayer(CurrentLayer).LUDModelPropList.Add(aNewModel)
                        AddListViewItem(lstvwLUModels, aModelNames, aNewModel.Name)
                        aLandUseLayer.Edited = True
                    End If

                    SyncLayerModels(aNewModel)
                    ShowCurrentSummaryIndicators()
                End If
            End If

            CheckListedModels()
            UpdateRunStatus(True)
        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.CreateString("err_Setup_tsbtnNew_Click", CurrentLayer.Name), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces each selected model that has a source and is not a default model with a fresh
    ''' export of its source under the same name, after the user confirms; rows that do not qualify
    ''' are ignored. A reverted model whose name equals its source's name, where the source is a
    ''' reserved template, becomes a default model again, so AdjustDefaultModels counts it as that
    ''' template's default.
    ''' </summary>
    Private Sub tsbtnRevert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbtnRevert.Click

        Try

            Dim aRevertList As New ArrayList
            Dim modelIndex As Integer = 0
            Dim aPrevModel As LUDModelProperties = Nothing
            Dim aNewModel As LUDModelProperties = Nothing
            Dim anLUDModelPropsList As LUDModelPropertiesList = Nothing
            Dim sModels As String = ""
            Dim aModelName As String = Nothing
            Dim aLandUseLayer As LandUseLayer = _landUseLayerList.GetLandUseLayer(CurrentLayer)

            anLUDModelPropsList = aLandUseLayer.LUDModelPropList

            For Each aListItem As ListViewItem In lstvwLUModels.SelectedItems
                aPrevModel = anLUDModelPropsList.GetLUDModelProperties(Convert.ToString(aListItem.Tag), CurrentLayer)
                ' Qualifying rows show a source name in column 1 and belong to non-default models;
                ' CheckListedModels enables Revert with the same test.
                If aListItem.SubItems(1).Text <> "" AndAlso Not aPrevModel.DefaultModel Then
                    modelIndex += 1
                    aModelName = Convert.ToString(aListItem.Tag)
                    sModels &= aModelName
                    aRevertList.Add(aPrevModel)
                    If modelIndex < lstvwLUModels.SelectedItems.Count Then sModels &= Environment.NewLine
                End If
            Next

            Dim revert As DialogResult = RenmeLix.BasicUI.MessageBox.Show(Me, _
             LUDResourceLoader.CreateString("msg_msg_RevertLUModel", sModels, Environment.NewLine), _
             LUDResourceLoader.LoadString("msg_title_RevertLUModel"), MessageBoxButtons.YesNo, _
             MessageBoxIcon.Question, MessageBoxDefaultButton.Button1, Nothing, 0, True)

            If revert = System.Windows.Forms.DialogResult.Yes Then
                For Each anRevertModel As LUDModelProperties In aRevertList
                    aPrevModel = anRevertModel
                    aNewModel = anRevertModel.ModelSource.ExportToNewModel(anRevertModel.Name, CurrentLayer)
                    If Not aNewModel Is Nothing Then

                        If DataManager.ReservedTemplateNames.Contains(aNewModel.ModelSource.Name) AndAlso _
                            aNewModel.Name = aNewModel.ModelSource.Name Then

                            aNewModel.DefaultModel = True

                        End If

                        ' The row's tag and source column are updated to the new model before the
                        ' old model leaves the list.
                        For Each aItem As ListViewItem In lstvwLUModels.SelectedItems
                            If Convert.ToString(aItem.Tag) = anRevertModel.Name Then
                                aItem.Tag = aNewModel.Name
                                If aNewModel.ModelSource IsNot Nothing Then
                                    aItem.SubItems(1).Text = aNewModel.ModelSource.Name
                                Else
                                    aItem.SubItems(1).Text = ""
                                End If
                            End If
                        Next
                        anLUDModelPropsList.Remove(anRevertModel)
                        anLUDModelPropsList.Add(aNewModel)
                        aLandUseLayer.Edited = True
                    End If

                Next

                SyncLayerModels(CType(aRevertList(0), LUDModelProperties))
                ShowCurrentSummaryIndicators()
                UpdateRunStatus(True)
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.CreateString("err_Setup_tsbtnRevert_Click", CurrentLayer.Name), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub
#End Region

#Region "Summary Tab Events"
    ''' <summary>
    ''' Toggles a summary check box cell from the mouse position. Only cell hits in columns 1 to 4
    ''' on bound rows count, and nothing happens while _ignoreCheck is raised. With Ctrl held the
    ''' clicked column is set on every row except the first selected one; otherwise only the clicked
    ''' row changes, and any change flags the layer for a run.
    ''' </summary>
    Private Sub dgSummaryIndicators_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles dgSummaryIndicators.Click
        Dim bNeedProcessing As Boolean = False
        Dim ptMouse As System.Drawing.Point = New System.Drawing.Point()
        Dim grdHitTestInfo As DataGrid.HitTestInfo = Nothing
        Dim aBindingManager As BindingManagerBase = Nothing
        Dim setCheck As Boolean = False
        Dim iRow As Integer = 0
        Dim iSelectedRow As Integer = -1

        Try
            'cursor/mouse coordinates on the summary datagrid
            ptMouse = dgSummaryIndicators.PointToClient(Control.MousePosition)

            'given mouse coordinates, hit-testing receives more information on mouse/row/column
            grdHitTestInfo = dgSummaryIndicators.HitTest(ptMouse)

            'determines the datasource and datamember for the databinding for the datagrid
            aBindingManager = Me.BindingContext(dgSummaryIndicators.DataSource, dgSummaryIndicators.DataMember)

            'verifies that the row level in question is < the count of the rows in the binding manager
            If Not _ignoreCheck AndAlso grdHitTestInfo.Row < aBindingManager.Count AndAlso _
             grdHitTestInfo.Type = DataGrid.HitTestType.Cell AndAlso _
             grdHitTestInfo.Column <> 0 Then

                ' The new value is the opposite of what the clicked cell holds now.
                setCheck = Not Convert.ToBoolean(dgSummaryIndicators(grdHitTestInfo.Row, grdHitTestInfo.Column))

                ' Check to see if ctrl-click occurs to toggle the column
                _ignoreCheck = True
                ' Example: with four rows, row 2 selected and an unchecked cell clicked in column
                ' 3, setCheck is True and rows 0, 1 and 3 get True in column 3 while row 2 is
                ' skipped and then selected again.
                If (Control.ModifierKeys And Keys.Control) = Keys.Control Then
                    iRow = 0
                    While iRow <= aBindingManager.Count - 1
                        If dgSummaryIndicators.IsSelected(iRow) Then
                            iSelectedRow = iRow
                            Exit While
                        End If
                        iRow = iRow + 1
                    End While

                    iRow = 0
                    While iRow <= aBindingManager.Count - 1
                        If iRow <> iSelectedRow Then
                            dgSummaryIndicators.Select(iRow)
                            dgSummaryIndicators(iRow, grdHitTestInfo.Column) = setCheck
                            dgSummaryIndicators.UnSelect(iRow)
                        End If
                        iRow = iRow + 1
                    End While

                    If iSelectedRow > -1 Then dgSummaryIndicators.Select(iSelectedRow)
                    dgSummaryIndicators.Refresh()
                Else
                    ' A click outside any row leaves _clickRow at the row recorded by the last
                    ' click or current-cell change.
                    If grdHitTestInfo.Row > -1 Then _clickRow = grdHitTestInfo.Row

                    ' Reselect in case the value in the grid for the row was deselected with the previous click
                    dgSummaryIndicators.Select(_clickRow)
                    dgSummaryIndicators(_clickRow, grdHitTestInfo.Column) = setCheck
                    dgSummaryIndicators.UnSelect(_clickRow)
                End If

                _landUseLayerList.GetLandUseLayer(CurrentLayer)
                bNeedProcessing = True
                UpdateRunStatus(bNeedProcessing)
                _ignoreCheck = False
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_dgSummaryIndicators_Click"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    Private Sub dgSummaryIndicators_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles dgSummaryIndicators.CurrentCellChanged
        ' Keeps _clickRow in step with keyboard and programmatic moves of the current cell.
        _clickRow = dgSummaryIndicators.CurrentRowIndex
        _afterCurrentCellChanged = True
    End Sub

    Private Sub dgSummaryIndicators_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgSummaryIndicators.Leave
        ' On leaving the grid the tip is cleared only when its timer has elapsed.
        dgSummaryIndicators.Refresh()
        If _tipElapsed Then
            _displayTip = True
            tooltipLUD.SetToolTip(dgSummaryIndicators, "")
        End If
    End Sub

    ''' <summary>
    ''' Shows a tip for attribute name cells in column 0 only. The cell's text is looked up in the
    ''' column's label name table: when the table maps it to the same text no tip is shown,
    ''' otherwise, including when the name is missing from the table, the cell's text becomes the
    ''' tip. Moving off those cells clears the tip once the timer has elapsed.
    ''' </summary>
    Private Sub dgSummaryIndicators_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgSummaryIndicators.MouseMove
        Dim ptMouse As System.Drawing.Point
        Dim grdHitTestInfo As DataGrid.HitTestInfo
        Dim labelNames As System.Collections.Hashtable = Nothing
        Dim aBindingManager As BindingManagerBase
        Dim aDisplayName As String = Nothing

        Try
            'cursor/mouse coordinates on the summary datagrid
            ptMouse = dgSummaryIndicators.PointToClient(Control.MousePosition)
            'given mouse coordinates, hit-testing receives more information on mouse/row/column
            grdHitTestInfo = dgSummaryIndicators.HitTest(ptMouse)
            'determines the datasource and datamember for the databinding for the datagrid
            aBindingManager = Me.BindingContext(dgSummaryIndicators.DataSource, dgSummaryIndicators.DataMember)
            'verifies that the row level in question is < the count of the rows in the binding manager
            If grdHitTestInfo.Row < aBindingManager.Count AndAlso grdHitTestInfo.Type = DataGrid.HitTestType.Cell _
             AndAlso grdHitTestInfo.Column = 0 Then

                'names attribute names in the datagrid
                labelNames = _ludAttributeColumn.LabelNames
                aDisplayName = Convert.ToString(dgSummaryIndicators(grdHitTestInfo.Row, grdHitTestInfo.Column))

                If aDisplayName = Convert.ToString(labelNames.Item(aDisplayName)) Then
                    tooltipLUD.SetToolTip(dgSummaryIndicators, "")
                Else
                    tooltipLUD.SetToolTip(dgSummaryIndicators, aDisplayName)
                End If
            ElseIf _displayTip = False Then
                _displayTip = True
                If _tipElapsed Then tooltipLUD.SetToolTip(dgSummaryIndicators, "")
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_dgSummaryIndicators_MouseMove"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    'This event handles click events fired to column headers titled "attribute name"
    'and calls a method to sort the attribute collection by attribute name
    Private Sub lblIndicatorName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblIndicatorName.Click
        ' The property names passed to SortLUAttributes are the bound item properties that
        ' CreateTableStyle also uses as column MappingName values.
        SortLUAttributes("AttributeName")
    End Sub

    'This event handles click events fired to column headers titled "median entire layer"
    'and calls a method to sort the attribute collection by median over the entire layer
    Private Sub lblMedian_EntireLayer_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles lblMedian_EntireLayer.Click
        SortLUAttributes("Summary_LayerAvg")
    End Sub

    'This event handles click events fired to column headers titled "sum entire layer"
    'and calls a method to sort the attribute collection by sum over the entire layer
    Private Sub lblSum_EntireLayer_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles lblSum_EntireLayer.Click
        SortLUAttributes("Summary_LayerSum")
    End Sub

    'This event handles click events fired to column headers titled "median each landuse"
    'and calls a method to sort the attribute collection by median for each landuse
    Private Sub lblMedian_EachLU_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles lblMedian_EachLU.Click
        SortLUAttributes("Summary_LUsAvg")
    End Sub

    'This event handles click events fired to column headers titled "sum each landuse"
    'and calls a method to sort the attribute collection by sum for each landuse
    Private Sub lblSum_EachLU_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles lblSum_EachLU.Click
        SortLUAttributes("Summary_LUsSum")
    End Sub
#End Region

#Region " Output Events "

    Private Sub chkbxRetainChartSettings_CheckedChanged(ByVal sender As Object, _
     ByVal e As System.EventArgs) Handles chkbxRetainChartSettings.CheckedChanged

        If _isLoaded Then
            ' Stored per layer and ignored until loaded, so PopulateForm's initial setting is not
            ' written back.
            _landUseLayerList.GetLandUseLayer(CurrentLayer).RetainChartSettings = chkbxRetainChartSettings.Checked
        End If
    End Sub

    Private Sub chkbxStartEdit_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkbxStartEdit.CheckedChanged

        If _isLoaded Then
            ' Stored per layer; StartEditSession itself reads the check box after a run.
            _landUseLayerList.GetLandUseLayer(CurrentLayer).StartEditSession = chkbxStartEdit.Checked
        End If
    End Sub

    ''' <summary>
    ''' Shows the tag of a single selected item as the list view tip and clears the tip otherwise.
    ''' </summary>
    Private Sub lstvwAttributesOut_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim theListView As ListView = CType(sender, ListView)
        Dim theItem As ListViewItem = Nothing

        If theListView.SelectedItems.Count = 1 Then
            theItem = theListView.SelectedItems(0)
            tooltipLUD.SetToolTip(theListView, Convert.ToString(theItem.Tag))
        Else
            tooltipLUD.SetToolTip(theListView, "")
        End If
    End Sub

#End Region

#End Region

#Region " Private Methods "

    Private Sub AdjustDefaultModels(ByVal modelLayer As ICVLayer)
        'Adds or removes the default models depending on whether predefined is checked or not.
        'Checks whether the models already exist or should just be loaded.
        'PRE:  Receives the layer
        'POST:  Models for the current layer are displayed in the listview
        Dim myLUS As LandUseLayer = Nothing
        Dim defExists As Boolean = False
        Dim aLUPropsList As LUDModelPropertiesList = Nothing
        Dim aNewModel As LUDModelProperties = Nothing
        Dim listViewDeletes As New ArrayList
        Dim listviewNames As ArrayList = Nothing

        If Not _isInitialized Then Return

        Try
            myLUS = _landUseLayerList.GetLandUseLayer(modelLayer)

            ' With predefined models on, each template without a matching default model on the
            ' layer gets one; a default model whose source has the template's name counts as
            ' present, so calling this again adds nothing new.
            If _landUseLayerList.GetLandUseLayer(modelLayer).ShowPredefined Then

                For Each aTemplate As LUDModelProperties In DataManager.LandUseTemplates
                    defExists = False

                    For Each aModelProperty As LUDModelProperties In myLUS.LUDModelPropList
                        If aModelProperty.DefaultModel AndAlso Not aModelProperty.ModelSource Is Nothing AndAlso _
                         aModelProperty.ModelSource.Name = aTemplate.Name Then

                            defExists = True
                            Exit For
                        End If
                    Next

                    ' A new default model is exported from the template, marked DefaultModel, and
                    ' given per-feature defaults: a dwelling unit or floor area field on the layer
                    ' when present, otherwise numbers chosen by template name.
                    If Not defExists Then
                        aTemplate.ModelSource = Nothing
                        aNewModel = aTemplate.ExportToNewModel(aTemplate.Name, modelLayer)
                        aNewModel.ModelSource = aTemplate
                        aNewModel.DefaultModel = True
                        aNewModel.Initialize(FormsManager, DataManager.ReservedPerFeatureList, DataManager.ReservedPerHHList, DataManager.ReservedPerCAList, DataManager.ReservedPerEEList, GetUniqueModelNames(modelLayer))
                        SetDefaultDUPerFeature(aNewModel, modelLayer)
                        SetDefaultComAreaPerFeature(aNewModel, modelLayer)
                        SetDefaultEmployeePerFeature(aNewModel)
                        ' New defaults start checked only while the layer reports no land use
                        ' models, so a layer that already has its own models gets the defaults
                        ' unchecked.
                        aNewModel.Checked = Not myLUS.LUDModelPropList.HasLUModels

                        ' Rows are added only when the layer is the one shown in the list view.
                        If modelLayer Is CurrentLayer Then
                            listviewNames = New ArrayList
                            listviewNames.Add(aNewModel.Name)
                            If aNewModel.ModelSource IsNot Nothing Then
                                listviewNames.Add(aNewModel.ModelSource.Name)
                            Else
                                listviewNames.Add("")
                            End If

                            AddListViewItem(lstvwLUModels, listviewNames, aNewModel.Name, aNewModel.Checked)
                        End If

                        GetLandUseLayer(modelLayer).LUDModelPropList.Add(aNewModel)

                    End If
                Next

            ElseIf Not myLUS.Processed Then

                ' With predefined off, default models are removed only from layers that have not
                ' been processed; a processed layer keeps its defaults.
                aLUPropsList = GetLandUseLayer(modelLayer).LUDModelPropList

                ' The list is copied before the loop because models are removed from it inside.
                For Each aLUModel As LUDModelProperties In New ArrayList(aLUPropsList)

                    If aLUModel.DefaultModel Then
                        If modelLayer Is CurrentLayer Then
                            For Each anItem As ListViewItem In lstvwLUModels.Items
                                If Convert.ToString(anItem.Tag) = aLUModel.Name Then
                                    listViewDeletes.Add(anItem)
                                End If
                            Next
                        End If

                        aLUPropsList.Remove(aLUModel)
                    End If

                    If modelLayer Is CurrentLayer Then
                        For Each anItem As ListViewItem In listViewDeletes
                            lstvwLUModels.Items.Remove(anItem)
                        Next
                    End If

                Next

            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_AdjustDefaultModels"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the model toolbar from the selection: one row enables every button and shows its name
    ''' as the tip, several rows disable Duplicate and Properties, none disables all. Revert is
    ''' enabled when at least one selected model has a source name in column 1 and is not a default
    ''' model.
    ''' </summary>
    Private Sub CheckListedModels()
        Dim itemSelected As Boolean = False
        Dim hasLUModels As Boolean = False
        Dim aModelPropList As LUDModelPropertiesList = Nothing
        Dim thisLUModel As LUDModelProperties = Nothing
        Dim aListItem As ListViewItem = Nothing

        Try

            If Me.lstvwLUModels.SelectedItems.Count = 1 Then
                aListItem = Me.lstvwLUModels.SelectedItems(0)
                tooltipLUD.SetToolTip(lstvwLUModels, Convert.ToString(aListItem.Tag))
                tooltipLUD.ShowAlways = True
                tsbtnCopy.Enabled = True
                tsbtnDelete.Enabled = True
                tsbtnDuplicate.Enabled = True
                tsbtnExport.Enabled = True
                tsbtnProperties.Enabled = True
                itemSelected = True

            ElseIf Me.lstvwLUModels.SelectedItems.Count > 1 Then
                tooltipLUD.SetToolTip(lstvwLUModels, "")
                tsbtnCopy.Enabled = True
                tsbtnDelete.Enabled = True
                tsbtnDuplicate.Enabled = False
                tsbtnExport.Enabled = True
                tsbtnProperties.Enabled = False
                itemSelected = True
            Else
                tooltipLUD.SetToolTip(lstvwLUModels, "")
                tooltipLUD.ShowAlways = False
                tsbtnCopy.Enabled = False
                tsbtnDelete.Enabled = False
                tsbtnDuplicate.Enabled = False
                tsbtnExport.Enabled = False
                tsbtnProperties.Enabled = False
                itemSelected = False
            End If

            If itemSelected Then
                aModelPropList = GetLandUseLayer(CurrentLayer).LUDModelPropList
                hasLUModels = False

                For Each listItem As ListViewItem In Me.lstvwLUModels.SelectedItems
                    aListItem = listItem
                    thisLUModel = aModelPropList.GetLUDModelProperties(Convert.ToString(listItem.Tag), CurrentLayer)

                    If listItem.SubItems(1).Text <> "" AndAlso Not thisLUModel.DefaultModel Then
                        hasLUModels = True
                    End If

                Next

                tsbtnRevert.Enabled = hasLUModels
            Else
                tsbtnRevert.Enabled = False
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_CheckListedModels"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the selected models of the current layer after a confirmation listing their names. A
    ''' Hashtable maps each model object to its row so both are removed together; the summary is
    ''' rebuilt, the layer flagged for a run and marked edited. Answering No leaves everything as it
    ''' was.
    ''' </summary>
    Private Sub DeleteModels()
        Try
            Dim aModelLists As New Hashtable
            Dim modelIndex As Integer = 0
            Dim myLUModels As LUDModelPropertiesList = Nothing
            Dim sModels As String = ""
            Dim aModelName As String = Nothing
            Dim aLandUseLayer As LandUseLayer = _landUseLayerList.GetLandUseLayer(CurrentLayer)

            myLUModels = aLandUseLayer.LUDModelPropList

            For Each aListItem As ListViewItem In lstvwLUModels.SelectedItems
                modelIndex += 1
                aModelName = Convert.ToString(aListItem.Tag)
                sModels &= aModelName
                aModelLists(myLUModels.GetLUDModelProperties(aModelName, CurrentLayer)) = aListItem
                If modelIndex < lstvwLUModels.SelectedItems.Count Then sModels &= Environment.NewLine
            Next

            Dim delete As DialogResult = RenmeLix.BasicUI.MessageBox.Show(Me, _
             LUDResourceLoader.CreateString("msg_msg_DeleteLUModel", sModels, Environment.NewLine, _
             CurrentLayer.Name), LUDResourceLoader.LoadString("msg_title_DeleteLUModel"), MessageBoxButtons.YesNo, _
             MessageBoxIcon.Question, MessageBoxDefaultButton.Button1, Nothing, 0, True)

            If delete = System.Windows.Forms.DialogResult.Yes Then
                For Each dModel As LUDModelProperties In aModelLists.Keys
                    myLUModels.Remove(dModel)
                    lstvwLUModels.Items.Remove(CType(aModelLists.Item(dModel), ListViewItem))
                Next

                lstvwLUModels.Refresh()
                ShowCurrentSummaryIndicators()
                UpdateRunStatus(True)
                aLandUseLayer.Edited = True
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.CreateString("err_Setup_DeleteModels", CurrentLayer.Name), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    Private Sub InitializeRunStatus()
        'Determines whether attribute parameters have changed or the attributes themselves 
        '  have changed.
        'This is done directly after reading the attributes from the layer.
        '   UpdateRunStatus will transpire when a change occurs in the UI
        'PRE:    Directly after attributes are read from a saved layer
        'POST:   Sets the run status to true or false
        Dim aItem As ICVLUDModelItem = Nothing
        Dim aStyle As Sketch.Style = Nothing
        Dim valueExists As Boolean = False
        Dim hasAttr As Boolean = False
        Dim aValue As String = Nothing
        Dim allChoices As List(Of String) = Nothing

        Try

            '-- Check whether any model items need processing
            For Each aLandUseLayer As LandUseLayer In _landUseLayerList
                hasAttr = False

                ' Check attributes first to be sure these exist
                For Each aModel As LUDModelProperties In aLandUseLayer.LUDModelPropList
                    For Each anAttrItem As ModelAttrItem In aModel.ModelPerFeatureCollection.GetSelected()
                        aItem = anAttrItem

                        ' Only selected per-feature items are checked for a missing attribute.
                        If Not aItem.AttributeExists Then
                            hasAttr = True
                            Exit For
                        End If
                    Next

                    If hasAttr Then Exit For
                Next

                If Not hasAttr Then
                    '-- Check the model items against the current sketch style
                    For Each aModelProperty As LUDModelProperties In aLandUseLayer.LUDModelPropList
                        ' Styles are matched to models by exact name.
                        aStyle = GetSketchStyle(aModelProperty.Name, aLandUseLayer.SketchStyleCollection)

                        If aStyle Is Nothing Then
                            hasAttr = True
                            Exit For
                        End If

                        ' Check the values sketched against the current sketch styles
                        For Each aSketchField As String In aStyle.FieldNames
                            If aStyle.IsFieldIncluded(aSketchField) Then
                                aValue = Convert.ToString(aStyle.GetFieldValue(aSketchField))

                                ' search each collection for named item and then check value
                                If aModelProperty.ModelPerFeatureCollection.ContainsFieldName(aSketchField) Then
                                    aItem = aModelProperty.ModelPerFeatureCollection.GetByFieldName(aSketchField)

                                    ' Per-feature items that are not Visible do not raise the flag
                                    ' here; DU, area and employee items have no such exception.
                                    If aItem.Visible AndAlso Not (aItem.IncludeInModel AndAlso aItem.Value = aValue) Then
                                        hasAttr = True
                                        Exit For
                                    End If

                                ElseIf aModelProperty.ModelPerDUCollection.ContainsFieldname(aSketchField) Then
                                    aItem = aModelProperty.ModelPerDUCollection.GetByFieldName(aSketchField)

                                    ' Example: a style field whose value is 12 matches an included
                                    ' item whose value is 12; an excluded item or a different
                                    ' value flags the layer.
                                    If Not (aItem.IncludeInModel AndAlso aItem.Value = aValue) Then
                                        hasAttr = True
                                        Exit For
                                    End If

                                ElseIf aModelProperty.ModelPerAreaCollection.ContainsFieldname(aSketchField) Then
                                    aItem = aModelProperty.ModelPerAreaCollection.GetByFieldName(aSketchField)

                                    If Not (aItem.IncludeInModel AndAlso aItem.Value = aValue) Then
                                        hasAttr = True
                                        Exit For
                                    End If

                                ElseIf aModelProperty.ModelPerEECollection.ContainsFieldname(aSketchField) Then
                                    aItem = aModelProperty.ModelPerEECollection.GetByFieldName(aSketchField)

                                    If Not (aItem.IncludeInModel AndAlso aItem.Value = aValue) Then
                                        hasAttr = True
                                        Exit For
                                    End If

                                Else  '-- a sketchstyle has different field values than the model item collections
                                    hasAttr = True
                                    Exit For
                                End If
                            End If
                        Next

                        ' Ensure that all selected model items are included in the
                        ' sketch style; otherwise it needs processing
                        If hasAttr Then Exit For

                        ' Names of the selected items across all four collections, each of which
                        ' needs a matching style field.
                        allChoices = New List(Of String)
                        For Each aSelectedModelPerFeature As ICVLUDModelItem In aModelProperty.ModelPerFeatureCollection.GetSelected()
                            aItem = aSelectedModelPerFeature
                            allChoices.Add(aSelectedModelPerFeature.Name)
                        Next

                        For Each aSelectedModelPerDU As ICVLUDModelItem In aModelProperty.ModelPerDUCollection.GetSelected()
                            aItem = aSelectedModelPerDU
                            allChoices.Add(aSelectedModelPerDU.Name)
                        Next

                        For Each aSelectedModelPerArea As ICVLUDModelItem In aModelProperty.ModelPerAreaCollection.GetSelected()
                            aItem = aSelectedModelPerArea
                            allChoices.Add(aSelectedModelPerArea.Name)
                        Next

                        For Each aSelectedModelPerEE As ICVLUDModelItem In aModelProperty.ModelPerEECollection.GetSelected()
                            aItem = aSelectedModelPerEE
                            allChoices.Add(aSelectedModelPerEE.Name)
                        Next

                        valueExists = False
                        '  compare the selected values from the model to the sketch style fields
                        For Each aName As String In allChoices
                            For Each aFieldName As String In aStyle.FieldNames
                                ' Example: the field Dwelling_Units matches the item name Dwelling
                                ' Units.
                                If aFieldName.Replace("_", " ") = aName Then
                                    valueExists = True
                                    Exit For
                                End If
                            Next

                            If Not valueExists Then
                                hasAttr = True
                                Exit For
                            End If
                        Next

                        If hasAttr Then Exit For
                    Next
                End If

                ' Stored per layer; only the current layer's flag reaches the run button below.
                aLandUseLayer.NeedsProcessing = hasAttr
            Next

            UpdateRunStatus(_landUseLayerList.GetLandUseLayer(CurrentLayer).NeedsProcessing)

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_InitializeRunStatus"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' True for the usage mode name and the six model parameter names read from resources;
    ''' ShowCurrentSummaryIndicators drops these from the summary.
    ''' </summary>
    Private Function isInvisibleAttribute(ByVal attributeName As String) As Boolean
        If attributeName = LUDResourceLoader.LoadString("str_PARAM_UsageMode") OrElse _
         attributeName = LUDResourceLoader.LoadString("str_PARAM_ModelDUDensity") OrElse _
         attributeName = LUDResourceLoader.LoadString("str_PARAM_ModelDUCount") OrElse _
         attributeName = LUDResourceLoader.LoadString("str_PARAM_ModelFAR") OrElse _
         attributeName = LUDResourceLoader.LoadString("str_PARAM_ModelFACount") OrElse _
         attributeName = LUDResourceLoader.LoadString("str_PARAM_ModelEEDensity") OrElse _
         attributeName = LUDResourceLoader.LoadString("str_PARAM_ModelEECount") Then Return True
        Return False
    End Function

    Private Sub PopulateForm()
        'fills the combo box with the layer names and ensures that
        '  the current layer's attributes are read on page setup
        Dim myLUS As LandUseLayer = Nothing
        Dim theLayer As RenmeLix.Analysis.ICVLayer = Nothing
        Try

            ' Selecting the first layer inside ListComponents does not refresh the form, since
            ' _isInitialized is cleared during that selection.
            ListComponents(_landUseLayerList.GetLayers, tscboLandUseLayer, True)
            ' SetCurrentLayer may then move the selection to the last working layer or the map's
            ' selected layer, again without a refresh.
            SetCurrentLayer()
            theLayer = CurrentLayer
            ' Run flags are computed for all layers before the current layer's controls are
            ' filled.
            InitializeRunStatus()
            myLUS = GetLandUseLayer(theLayer)

            _ignoreCheck = True
            ' Visibility of the predefined box depends on whether the layer was processed; the
            ' Checked value set here is replaced below by the layer's stored ShowPredefined.
            If myLUS.Processed Then
                chkbxPredefined.Checked = False
                chkbxPredefined.Visible = False
            Else
                chkbxPredefined.Checked = True
                chkbxPredefined.Visible = True
            End If
            _ignoreCheck = False

            chkbxSymbolize.Checked = _landUseLayerList.SymbolizeLayer
            _ignoreCheck = True
            chkbxPredefined.Checked = myLUS.ShowPredefined
            _ignoreCheck = False
            ShowCurrentModels()
            mnuImportLayer.Enabled = LocateOtherLayerModels()

            ' PopulateForm is called only from OnLoad, so the table style is added once.
            dgSummaryIndicators.TableStyles.Add(CreateTableStyle())

            ShowCurrentSummaryIndicators()

            chkbxStartEdit.Text = LUDResourceLoader.CreateString("str_pOutput_chkbxStartEdit", _
             theLayer.Name)
            ' These check box handlers ignore the change because _isLoaded is still False.
            chkbxStartEdit.Checked = myLUS.StartEditSession
            chkbxRetainChartSettings.Checked = myLUS.RetainChartSettings

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_PopulateForm"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    Private Sub ResetUnitsCombo(ByVal theAttrCombo As ComboBox, ByVal theUnitsCombo As ComboBox)
        'Selects the unit in the units combobox that matches the units of the
        'attribute selected in the attribute combobox; otherwise the default area unit
        Dim bUnitSelected As Boolean = False
        Dim idx As Integer = 0
        Dim sUnit As String = Nothing

        Try

            ' Units are read only when an ICVAttribute is selected; each item whose upper-cased
            ' text or plural name equals the attribute's trimmed units is selected, the last match
            ' winning.
            If theAttrCombo.SelectedIndex > -1 AndAlso TypeOf theAttrCombo.SelectedItem Is _
              ObjectComboItem AndAlso Not CType(theAttrCombo.SelectedItem, _
              ObjectComboItem).Object Is Nothing AndAlso TypeOf CType(theAttrCombo.SelectedItem, _
              ObjectComboItem).Object Is _
              RenmeLix.Analysis.ICVAttribute Then

                sUnit = CType(CType(theAttrCombo.SelectedItem, _
                 ObjectComboItem).Object, RenmeLix.Analysis.ICVAttribute).Units.Trim
                If sUnit <> "" Then
                    idx = 0
                    While idx <= theUnitsCombo.Items.Count - 1
                        If TypeOf theUnitsCombo.Items(idx) Is ObjectComboItem Then
                            If CType(theUnitsCombo.Items(idx), _
                             ObjectComboItem).Text.ToUpper = sUnit OrElse CType(CType(theUnitsCombo.Items(idx), _
                             ObjectComboItem).Object, RenmeLix.Analysis.ICVUnit).PluralName.ToUpper = sUnit Then

                                theUnitsCombo.SelectedIndex = idx
                                bUnitSelected = True
                            End If
                        End If
                        idx += 1
                    End While
                End If
            End If

            ' Otherwise the item named ACRE or with plural ACRES is selected, again the last such
            ' item.
            If Not bUnitSelected Then
                idx = 0
                While idx <= theUnitsCombo.Items.Count - 1
                    If TypeOf theUnitsCombo.Items(idx) Is ObjectComboItem Then
                        sUnit = CType(CType(theUnitsCombo.Items(idx), _
                         ObjectComboItem).Object, RenmeLix.Analysis.ICVUnit).PluralName.ToUpper
                        If CType((CType(theUnitsCombo.Items(idx), _
                         ObjectComboItem).Object), RenmeLix.Analysis.ICVAnalysisComponent).Name.ToUpper = _
                         _sDEFAULTAREAUNIT OrElse sUnit = _sDEFAULTAREAUNITS Then

                            theUnitsCombo.SelectedIndex = idx
                        End If
                    End If
                    idx += 1
                End While
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_ResetUnitsCombo"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the starting layer: the saved LastWorkingLayer, else the layer selected in the
    ''' ArcMap table of contents, taking the first ILayer when several items are selected. A
    ''' selection that is not an analysis layer, or no selection, leaves the combo on the first item
    ''' ListComponents chose.
    ''' </summary>
    Private Sub SetCurrentLayer()
        Dim aLayer As ILayer = Nothing
        Dim aMxDoc As IMxDocument

        If Not _landUseLayerList.LastWorkingLayer Is Nothing Then
            CurrentLayer = _landUseLayerList.LastWorkingLayer
        Else
            ' The analysis document object is cast to IMxDocument to reach the contents view
            ' selection.
            aMxDoc = CType(Analysis.Document.Document, IMxDocument)
            If TypeOf aMxDoc.CurrentContentsView.SelectedItem Is ILayer Then
                aLayer = CType(aMxDoc.CurrentContentsView.SelectedItem, ILayer)

            ElseIf TypeOf aMxDoc.CurrentContentsView.SelectedItem Is Array Then
                Dim aLayers As Array = CType(aMxDoc.CurrentContentsView.SelectedItem, Array)
                For i As Integer = 0 To aLayers.Length - 1
                    If TypeOf aLayers.GetValue(i) Is ILayer Then
                        aLayer = CType(aLayers.GetValue(i), ILayer)
                        Exit For
                    End If
                Next
            End If

            If Not aLayer Is Nothing Then
                ' The ArcGIS layer is mapped back to its analysis layer; Nothing leaves the
                ' selection unchanged.
                Dim aAnalysisLayer As RenmeLix.Analysis.ICVLayer = Analysis.Layers(aLayer)
                If Not aAnalysisLayer Is Nothing Then
                    CurrentLayer = aAnalysisLayer
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the commercial area per feature of a new default model: the layer's Floor Area field
    ''' when present, else 10000 for the _sTEMPLATE_COMMERCIALRETAIL, _GOVERNMENT, _INDUSTRIAL and
    ''' _OFFICE templates and 0 for the rest, stored as text.
    ''' </summary>
    Private Sub SetDefaultComAreaPerFeature(ByVal luModelProps As LUDModelProperties, ByVal modelLayer As ICVLayer)

        If Not modelLayer Is Nothing AndAlso Not modelLayer.Attributes(_sFN_FA) Is Nothing Then
            luModelProps.ComAreaPerFeature = _sFN_FA
            Return
        End If

        If luModelProps.Name = LUDDataManager._sTEMPLATE_COMMERCIALRETAIL OrElse _
         luModelProps.Name = LUDDataManager._sTEMPLATE_GOVERNMENT OrElse _
         luModelProps.Name = LUDDataManager._sTEMPLATE_INDUSTRIAL OrElse _
         luModelProps.Name = LUDDataManager._sTEMPLATE_OFFICE Then
            luModelProps.ComAreaPerFeature = "10000"
        Else
            luModelProps.ComAreaPerFeature = "0"
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for dwelling units: the Dwelling Units field when present, else 1 for the
    ''' residential, rural and mixed use template constants and 0 otherwise.
    ''' </summary>
    Private Sub SetDefaultDUPerFeature(ByVal luModelProps As LUDModelProperties, ByVal modelLayer As ICVLayer)

        If Not modelLayer Is Nothing AndAlso Not modelLayer.Attributes(_sFN_DU) Is Nothing Then
            luModelProps.DUPerFeature = _sFN_DU
            Return
        End If

        If luModelProps.Name = LUDDataManager._sTEMPLATE_RESHIGHDENSITY OrElse _
         luModelProps.Name = LUDDataManager._sTEMPLATE_RESMEDDENSITY OrElse _
         luModelProps.Name = LUDDataManager._sTEMPLATE_RESLOWDENSITY OrElse _
         luModelProps.Name = LUDDataManager._sTEMPLATE_RURAL OrElse _
         luModelProps.Name = LUDDataManager._sTEMPLATE_MIXEDUSE Then
            luModelProps.DUPerFeature = "1"
        Else
            luModelProps.DUPerFeature = "0"
        End If
    End Sub

    ''' <summary>
    ''' Employees per feature come from the template name alone, with no field lookup; the
    ''' industrial template gets 25, for example, and any template not listed gets 0.
    ''' </summary>
    Private Sub SetDefaultEmployeePerFeature(ByVal luModelProps As LUDModelProperties)
        If luModelProps.Name = LUDDataManager._sTEMPLATE_COMMERCIALRETAIL Then
            luModelProps.EEPerFeature = (13).ToString
        ElseIf luModelProps.Name = LUDDataManager._sTEMPLATE_INDUSTRIAL Then
            luModelProps.EEPerFeature = (25).ToString
        ElseIf luModelProps.Name = LUDDataManager._sTEMPLATE_GOVERNMENT OrElse luModelProps.Name = LUDDataManager._sTEMPLATE_OFFICE Then
            luModelProps.EEPerFeature = (28).ToString
        Else
            luModelProps.EEPerFeature = "0"
        End If
    End Sub

    ''' <summary>
    ''' A processed layer shows Apply Changes, enabled only when the layer needs processing; a layer
    ''' never processed shows Run, enabled regardless of the run flag. Width and Left change
    ''' together so the right edge stays at 282: 173 + 109 and 207 + 75.
    ''' </summary>
    Private Sub SetRunButton()
        Dim myLUDModels As LandUseLayer = Nothing

        myLUDModels = GetLandUseLayer(CurrentLayer)

        If myLUDModels.Processed Then
            btnApplyChanges.Text = "      Apply Changes"
            btnApplyChanges.Enabled = myLUDModels.NeedsProcessing
            btnApplyChanges.Width = 109
            btnApplyChanges.Left = 173
        Else
            btnApplyChanges.Text = "     Run"
            btnApplyChanges.Enabled = True
            btnApplyChanges.Width = 75
            btnApplyChanges.Left = 207
        End If
    End Sub

    Private Sub ShowCurrentModels()
        'fills the landuse model list with the current layer's landuse models
        Dim myLandUseLayer As LandUseLayer = Nothing
        Dim aModelPropertyList As ArrayList = Nothing

        Try

            myLandUseLayer = GetLandUseLayer(CurrentLayer)
            If myLandUseLayer IsNot Nothing Then
                ' The list is rebuilt from the layer's models with their stored check states.
                lstvwLUModels.Items.Clear()

                For Each aModelProperty As LUDModelProperties In myLandUseLayer.LUDModelPropList
                    aModelPropertyList = New ArrayList
                    aModelPropertyList.Add(aModelProperty.Name)
                    If aModelProperty.ModelSource IsNot Nothing Then
                        aModelPropertyList.Add(aModelProperty.ModelSource.Name)
                    Else
                        aModelPropertyList.Add("")
                    End If

                    AddListViewItem(lstvwLUModels, aModelPropertyList, aModelProperty.Name, aModelProperty.Checked)
                Next
            End If
            ' Default models are then added or removed for the predefined setting, which adds or
            ' removes their rows too.
            AdjustDefaultModels(CurrentLayer)

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_ShowCurrentModels"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the summary indicator list for the current layer and binds it to the grid. Wanted
    ''' names collect in aSummaryItems: total rows for areas, dwelling units and employees, existing
    ''' rows when the layer has existing values, then one row per included numeric item of the
    ''' checked models. Unwanted items, non-numeric attributes, LU Total rows, the dynamic area and
    ''' hidden parameters are removed, the per-land-use columns follow the model selection, and the
    ''' list is sorted by name.
    ''' </summary>
    Private Sub ShowCurrentSummaryIndicators()
        Dim hasAreas As Boolean = False
        Dim hasDUs As Boolean = False
        Dim hasEEs As Boolean = False
        Dim myLandUseLayer As LandUseLayer = Nothing
        Dim aIndicatorList As New LUDModelItemList
        Dim aRemoveList As New ArrayList
        Dim aSortDesc As ComponentModel.PropertyDescriptor = Nothing
        Dim aSummaryItems As New ArrayList
        Dim aFirstLUD As LUDModelProperties = Nothing
        Dim HasArea_LU As Boolean = False
        Dim HasDU_LU As Boolean = False
        Dim HasEE_LU As Boolean = False

        Try
            ' Nothing is shown until a layer is selected in the combo.
            If tscboLandUseLayer.SelectedItem Is Nothing OrElse Not TypeOf tscboLandUseLayer.SelectedItem Is ObjectComboItem Then
                Return
            End If
            ' Mono's DataGrid fails on a first row added to its bound empty list; it is bound again below.
            dgSummaryIndicators.SetDataBinding(Nothing, "")

            aFirstLUD = Nothing
            myLandUseLayer = _landUseLayerList.GetLandUseLayer(CurrentLayer)
            ' Existing values count when they are neither 0 nor empty; Density mode reads FAR, DU
            ' per area and space per employee, Count mode the per-feature values.
            Select Case myLandUseLayer.UsageMode
                Case ecv_LUUsageMode.Density
                    If myLandUseLayer.ExistingFAR <> "0" AndAlso myLandUseLayer.ExistingFAR <> "" Then
                        hasAreas = True
                    End If

                    If myLandUseLayer.ExistingDUPerArea <> "0" AndAlso myLandUseLayer.ExistingDUPerArea <> "" Then
                        hasDUs = True
                    End If

                    If myLandUseLayer.ExistingSpacePerEE <> "0" AndAlso myLandUseLayer.ExistingSpacePerEE <> "" Then
                        hasEEs = True
                    End If
                Case ecv_LUUsageMode.Count
                    If myLandUseLayer.ExistingCommArea <> "0" AndAlso myLandUseLayer.ExistingCommArea <> "" Then
                        hasAreas = True
                    End If

                    If myLandUseLayer.ExistingDUPerFeature <> "0" AndAlso myLandUseLayer.ExistingDUPerFeature <> "" Then
                        hasDUs = True
                    End If

                    If myLandUseLayer.ExistingEEPerFeature <> "0" AndAlso myLandUseLayer.ExistingEEPerFeature <> "" Then
                        hasEEs = True
                    End If
            End Select

            For Each aModel As LUDModelProperties In myLandUseLayer.LUDModelPropList
                ' Model flags accumulate over checked models: once one model has a value the flag
                ' stays on for later models.
                If aModel.Checked Then
                    Select Case aModel.UsageMode
                        Case ecv_LUUsageMode.Density
                            If aModel.FAR <> "0" AndAlso aModel.FAR <> "" Then
                                HasArea_LU = True
                            End If

                            If aModel.DUPerArea <> "0" AndAlso aModel.DUPerArea <> "" Then
                                HasDU_LU = True
                            End If

                            If aModel.SpacePerEE <> "0" AndAlso aModel.SpacePerEE <> "" Then
                                HasEE_LU = True
                            End If
                        Case ecv_LUUsageMode.Count
                            If aModel.ComAreaPerFeature <> "0" AndAlso aModel.ComAreaPerFeature <> "" Then
                                HasArea_LU = True
                            End If

                            If aModel.DUPerFeature <> "0" AndAlso aModel.DUPerFeature <> "" Then
                                HasDU_LU = True
                            End If

                            If aModel.EEPerFeature <> "0" AndAlso aModel.EEPerFeature <> "" Then
                                HasEE_LU = True
                            End If
                    End Select

                    ' Example: in Density mode with existing FAR 0.5 and a checked model whose FAR
                    ' is 0, hasAreas is True and both Total CA and Existing CA are added; with
                    ' existing FAR 0 and model FAR 1.2 only Total CA is added. With no checked
                    ' model no total row is added at all.
                    If hasAreas Or HasArea_LU Then
                        AddSummaryItem(LUDResourceLoader.LoadString("str_PARAM_TotalCA"), aSummaryItems)
                        If hasAreas Then AddSummaryItem(LUDResourceLoader.LoadString("str_PARAM_ExistingCA"), aSummaryItems)
                    End If

                    If hasDUs Or HasDU_LU Then
                        AddSummaryItem(LUDResourceLoader.LoadString("str_PARAM_TotalDU"), aSummaryItems)
                        If hasDUs Then AddSummaryItem(LUDResourceLoader.LoadString("str_PARAM_ExistingDU"), aSummaryItems)
                    End If

                    If hasEEs Or HasEE_LU Then
                        AddSummaryItem(LUDResourceLoader.LoadString("str_PARAM_TotalEE"), aSummaryItems)
                        If hasEEs Then AddSummaryItem(LUDResourceLoader.LoadString("str_PARAM_ExistingEE"), aSummaryItems)
                    End If

                End If
            Next

            ' Each included item name is taken once, from the first checked model that has it, and
            ' only Value or Number items qualify.
            For Each aLUD As LUDModelProperties In myLandUseLayer.LUDModelPropList.GetChecked()
                ' Use the first checked model
                If aFirstLUD Is Nothing Then aFirstLUD = aLUD

                For Each aLUDItem As ICVLUDModelItem In aLUD.GetAllItems
                    If aLUDItem.IncludeInModel AndAlso Not aIndicatorList.ContainsName(aLUDItem.Name) Then
                        '  include all possible models
                        If aLUDItem.ValueType = ecv_ValueType.Value OrElse aLUDItem.ValueType = ecv_ValueType.Number Then
                            aIndicatorList.Add(aLUDItem)
                        End If
                    End If
                Next
            Next

            For Each aLUDItem As ICVLUDModelItem In aIndicatorList
                ' Attribute items add their own name and attribute; meta items add their totals
                ' name and totals attribute.
                If TypeOf aLUDItem Is ModelAttrItem AndAlso aLUDItem.IncludeInModel Then AddSummaryItem(aLUDItem.Name, aLUDItem.Attribute, aSummaryItems)
                If TypeOf aLUDItem Is ModelMetaItem AndAlso aLUDItem.IncludeInModel Then AddSummaryItem(aLUDItem.TotalsName, aLUDItem.TotalsAttribute, aSummaryItems)
            Next

            ' Remove any items no longer needed
            For Each aSummaryAttr As LandUseAttributeItem In CurrentLUAttributeCollection
                ' Do not allow any non-numeric indicators
                If Not aSummaryItems.Contains(aSummaryAttr.AttributeName) OrElse (aSummaryAttr.Attribute IsNot Nothing AndAlso (aSummaryAttr.Attribute.DataType = RenmeLix.Analysis.ecv_FieldType.Blob OrElse _
                   aSummaryAttr.Attribute.DataType = RenmeLix.Analysis.ecv_FieldType.Date OrElse _
                   aSummaryAttr.Attribute.DataType = RenmeLix.Analysis.ecv_FieldType.Geometry OrElse _
                   aSummaryAttr.Attribute.DataType = RenmeLix.Analysis.ecv_FieldType.OID OrElse _
                   aSummaryAttr.Attribute.DataType = RenmeLix.Analysis.ecv_FieldType.String)) OrElse _
                   (aSummaryAttr.AttributeName.StartsWith("LU Total ") OrElse aSummaryAttr.AttributeName = LUDResourceLoader.LoadString("str_PARAM_DynamicArea") OrElse _
                    isInvisibleAttribute(aSummaryAttr.AttributeName)) Then aRemoveList.Add(aSummaryAttr)
            Next

            ' Removal runs after the scan so the collection is not changed while enumerated;
            ' anything missing from aSummaryItems goes, which empties the grid when no model is
            ' checked.
            For Each aSummaryAttr As LandUseAttributeItem In aRemoveList
                CurrentLUAttributeCollection.RemoveItem(aSummaryAttr.AttributeName)
            Next

            ' The per-land-use sum and median labels and every row's Enabled flag follow whether
            ' any model is selected.
            If _landUseLayerList.GetLandUseLayer(CurrentLayer).LUDModelPropList.GetSelectedLUDModels.Count > 0 Then
                lblSum_EachLU.Enabled = True
                lblMedian_EachLU.Enabled = True
                For Each aSummaryItem As LandUseAttributeItem In CurrentLUAttributeCollection
                    aSummaryItem.Enabled = True
                Next
            Else
                lblSum_EachLU.Enabled = False
                lblMedian_EachLU.Enabled = False
                For Each aSummaryItem As LandUseAttributeItem In CurrentLUAttributeCollection
                    aSummaryItem.Enabled = False
                Next
            End If

            ' ApplySort needs a PropertyDescriptor taken from an item, so the loop reads the first
            ' item and exits; an empty list is left unsorted.
            For Each aSummaryItem As LandUseAttributeItem In CurrentLUAttributeCollection
                aSortDesc = TypeDescriptor.GetProperties(aSummaryItem).Find("AttributeName", False)
                CurrentLUAttributeCollection.ApplySort(aSortDesc, ComponentModel.ListSortDirection.Ascending)
                Exit For
            Next

            ' Binding again after the unbind at the top shows the rebuilt list.
            dgSummaryIndicators.SetDataBinding(CurrentLUAttributeCollection, "")
            dgSummaryIndicators.Refresh()

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_ShowCurrentSummaryIndicators"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Sorts the bound list by the named property, flipping the collection's current direction:
    ''' after ShowCurrentSummaryIndicators sorts ascending, the first label click sorts descending.
    ''' The direction is shared by all labels, so a click on a different label also flips it; an
    ''' empty list is not sorted.
    ''' </summary>
    Private Sub SortLUAttributes(ByVal sPropertyName As String)
        Try
            For Each aSummaryAttr As LandUseAttributeItem In CurrentLUAttributeCollection
                Dim aSortDesc As ComponentModel.PropertyDescriptor = _
                 TypeDescriptor.GetProperties(aSummaryAttr).Find(sPropertyName, False)

                If CurrentLUAttributeCollection.SortDirection = ComponentModel.ListSortDirection.Ascending Then
                    CurrentLUAttributeCollection.ApplySort(aSortDesc, ComponentModel.ListSortDirection.Descending)
                Else
                    CurrentLUAttributeCollection.ApplySort(aSortDesc, ComponentModel.ListSortDirection.Ascending)
                End If
                Exit For
            Next

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_SortLUAttributes"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the model the others are synchronised with after an import: the first model in the
    ''' layer's list that is not itself in ModelOutList, when the layer holds more models than
    ''' ModelOutList, otherwise the first entry of ModelOutList. Example: a layer holding 5 models
    ''' after 2 imports searches its list; a layer holding 2 after 2 imports uses the first import.
    ''' </summary>
    Private Sub SyncImportedModels(ByVal ModelOutList As List(Of LUDModelProperties))
        Try
            Dim aFirstModel As LUDModelProperties = Nothing

            If _landUseLayerList.GetLandUseLayer(CurrentLayer).LUDModelPropList.Count > ModelOutList.Count Then
                For Each aLUD As LUDModelProperties In _landUseLayerList.GetLandUseLayer(CurrentLayer).LUDModelPropList
                    If Not ModelOutList.Contains(aLUD) Then
                        aFirstModel = aLUD
                        Exit For
                    End If
                Next
            End If

            If aFirstModel Is Nothing Then aFirstModel = ModelOutList(0)

            SyncLayerModels(aFirstModel)
            ShowCurrentSummaryIndicators()

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_SyncImportedModels"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Aligns every other model on the current layer with aSyncModel. For each of the four item
    ''' collections, items the target lacks are added or moved from its other collections by
    ''' SyncModelItems, and the target's shiftable items that the sync model lacks are removed. Then
    ''' the six density and count parameters are aligned and the three unit settings copied.
    ''' </summary>
    Private Sub SyncLayerModels(ByVal aSyncModel As LUDModelProperties)
        Dim toBeDeleted As ArrayList
        Dim numFlag As Boolean

        Try
            If Not aSyncModel Is Nothing Then
                For Each aTargetModel As LUDModelProperties In _landUseLayerList.GetLandUseLayer(CurrentLayer).LUDModelPropList
                    If aTargetModel IsNot aSyncModel Then
                        SyncModelItems(New ArrayList(aSyncModel.ModelPerFeatureCollection), _
                         aTargetModel.ModelPerFeatureCollection, aTargetModel)
                        SyncModelItems(New ArrayList(aSyncModel.ModelPerDUCollection), _
                         aTargetModel.ModelPerDUCollection, aTargetModel)
                        SyncModelItems(New ArrayList(aSyncModel.ModelPerAreaCollection), _
                         aTargetModel.ModelPerAreaCollection, aTargetModel)
                        SyncModelItems(New ArrayList(aSyncModel.ModelPerEECollection), _
                         aTargetModel.ModelPerEECollection, aTargetModel)

                        ' Remove any of the target items that may not be carried in the sync model
                        toBeDeleted = New ArrayList
                        ' Items are gathered first and removed in a second loop so no collection
                        ' changes while it is being enumerated.
                        For Each aModelItem As ICVLUDModelItem In aTargetModel.ModelPerFeatureCollection
                            If Not aSyncModel.ModelPerFeatureCollection.ContainsItem(aModelItem.Name) AndAlso aModelItem.CanShift Then toBeDeleted.Add(aModelItem)
                        Next
                        For Each aModelItem As ICVLUDModelItem In toBeDeleted
                            aTargetModel.ModelPerFeatureCollection.RemoveItem(aModelItem.Name)
                        Next

                        toBeDeleted.Clear()
                        For Each aModelItem As ICVLUDModelItem In aTargetModel.ModelPerDUCollection
                            If Not aSyncModel.ModelPerDUCollection.ContainsItem(aModelItem.Name) AndAlso aModelItem.CanShift Then toBeDeleted.Add(aModelItem)
                        Next
                        For Each aModelItem As ICVLUDModelItem In toBeDeleted
                            aTargetModel.ModelPerDUCollection.RemoveItem(aModelItem.Name)
                        Next

                        toBeDeleted.Clear()
                        For Each aModelItem As ICVLUDModelItem In aTargetModel.ModelPerAreaCollection
                            If Not aSyncModel.ModelPerAreaCollection.ContainsItem(aModelItem.Name) AndAlso aModelItem.CanShift Then toBeDeleted.Add(aModelItem)
                        Next
                        For Each aModelItem As ICVLUDModelItem In toBeDeleted
                            aTargetModel.ModelPerAreaCollection.RemoveItem(aModelItem.Name)
                        Next

                        toBeDeleted.Clear()
                        For Each aModelItem As ICVLUDModelItem In aTargetModel.ModelPerEECollection
                            If Not aSyncModel.ModelPerEECollection.ContainsItem(aModelItem.Name) AndAlso aModelItem.CanShift Then toBeDeleted.Add(aModelItem)
                        Next
                        For Each aModelItem As ICVLUDModelItem In toBeDeleted
                            aTargetModel.ModelPerEECollection.RemoveItem(aModelItem.Name)
                        Next

                        ' bring over what is present in the sync model
                        ' Ensure that the reference numbers are reset on the model for non numeric or there is an attribute match
                        numFlag = False
                        ' For each parameter: when the sync value names an attribute of the sync
                        ' model's layer, the target takes that field name; when the sync value is
                        ' numeric and the target's is not, the target gets a fixed number; when
                        ' both are numeric the target keeps its own. Example: sync 3 with target
                        ' Dwelling Units gives target 1; sync 3 with target 5 leaves 5.
                        numFlag = aSyncModel.IsNumeric(aSyncModel.DUPerFeature)

                        If Not numFlag AndAlso aSyncModel.DUPerFeature <> "" AndAlso Not aSyncModel.GetAttribute(aSyncModel.DUPerFeature, aSyncModel.Layer) Is Nothing Then
                            aTargetModel.DUPerFeature = aSyncModel.DUPerFeature
                        ElseIf numFlag AndAlso aSyncModel.DUPerFeature <> "" AndAlso Not aTargetModel.IsNumeric(aTargetModel.DUPerFeature) Then
                            aTargetModel.DUPerFeature = "1"
                        End If

                        numFlag = aSyncModel.IsNumeric(aSyncModel.ComAreaPerFeature)

                        If Not numFlag AndAlso aSyncModel.ComAreaPerFeature <> "" AndAlso Not aSyncModel.GetAttribute(aSyncModel.ComAreaPerFeature, aSyncModel.Layer) Is Nothing Then
                            aTargetModel.ComAreaPerFeature = aSyncModel.ComAreaPerFeature

                        ElseIf numFlag AndAlso aSyncModel.ComAreaPerFeature <> "" AndAlso Not aTargetModel.IsNumeric(aTargetModel.ComAreaPerFeature) Then
                            ' Fallbacks differ: commercial area, FAR and employees per feature
                            ' reset to 0, while dwelling units per feature, DU per area and space
                            ' per employee reset to 1.
                            aTargetModel.ComAreaPerFeature = "0"
                        End If

                        ' Units are copied whatever the values were.
                        aTargetModel.CommArea_Units = aSyncModel.CommArea_Units

                        numFlag = aSyncModel.IsNumeric(aSyncModel.DUPerArea)

                        If Not numFlag AndAlso aSyncModel.DUPerArea <> "" AndAlso Not aSyncModel.GetAttribute(aSyncModel.DUPerArea, aSyncModel.Layer) Is Nothing Then
                            aTargetModel.DUPerArea = aSyncModel.DUPerArea
                        ElseIf numFlag AndAlso aSyncModel.DUPerArea <> "" AndAlso Not aTargetModel.IsNumeric(aTargetModel.DUPerArea) Then
                            aTargetModel.DUPerArea = "1"
                        End If
                        aTargetModel.DUPerArea_Units = aSyncModel.DUPerArea_Units

                        numFlag = aSyncModel.IsNumeric(aSyncModel.FAR)

                        If Not numFlag AndAlso aSyncModel.FAR <> "" AndAlso Not aSyncModel.GetAttribute(aSyncModel.FAR, aSyncModel.Layer) Is Nothing Then
                            aTargetModel.FAR = aSyncModel.FAR
                        ElseIf numFlag AndAlso aSyncModel.FAR <> "" AndAlso Not aTargetModel.IsNumeric(aTargetModel.FAR) Then
                            aTargetModel.FAR = "0"
                        End If

                        numFlag = aSyncModel.IsNumeric(aSyncModel.EEPerFeature)

                        If Not numFlag AndAlso aSyncModel.EEPerFeature <> "" AndAlso Not aSyncModel.GetAttribute(aSyncModel.EEPerFeature, aSyncModel.Layer) Is Nothing Then
                            aTargetModel.EEPerFeature = aSyncModel.EEPerFeature
                        ElseIf numFlag AndAlso aSyncModel.EEPerFeature <> "" AndAlso Not aTargetModel.IsNumeric(aTargetModel.EEPerFeature) Then
                            aTargetModel.EEPerFeature = "0"
                        End If

                        numFlag = aSyncModel.IsNumeric(aSyncModel.SpacePerEE)

                        If Not numFlag AndAlso aSyncModel.SpacePerEE <> "" AndAlso Not aSyncModel.GetAttribute(aSyncModel.SpacePerEE, aSyncModel.Layer) Is Nothing Then
                            aTargetModel.SpacePerEE = aSyncModel.SpacePerEE
                        ElseIf numFlag AndAlso aSyncModel.SpacePerEE <> "" AndAlso Not aTargetModel.IsNumeric(aTargetModel.SpacePerEE) Then
                            aTargetModel.SpacePerEE = "1"
                        End If
                        aTargetModel.SpacePerEE_Units = aSyncModel.SpacePerEE_Units

                    End If
                Next
            End If
        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.CreateString("err_Setup_SyncLayerModels", aSyncModel.Name), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Adds to colTarget every sync item it lacks. The target model's other three collections are
    ''' searched in a fixed order; the first one holding the name gives up the item if it CanShift,
    ''' and a non-shiftable item there means nothing is added. An item found nowhere is created as a
    ''' new ModelAttrItem from the sync item, so a shiftable per-feature item that the sync model
    ''' keeps per employee moves to the target's per-employee collection.
    ''' </summary>
    Private Sub SyncModelItems(ByVal alSync As ArrayList, ByVal colTarget As ICVModelItemCollection, _
     ByVal TargetModel As LUDModelProperties)
        Dim aSettingsOut As ICVLUDModelItem = Nothing
        Dim aSettings2 As ICVModelItemCollection = Nothing
        Dim aSettings3 As ICVModelItemCollection = Nothing
        Dim aSettings4 As ICVModelItemCollection = Nothing

        Try
            ' The three collections other than colTarget are chosen by reference identity with the
            ' target model's own collections.
            If colTarget Is TargetModel.ModelPerFeatureCollection Then
                aSettings2 = TargetModel.ModelPerDUCollection
                aSettings3 = TargetModel.ModelPerAreaCollection
                aSettings4 = TargetModel.ModelPerEECollection
            ElseIf colTarget Is TargetModel.ModelPerDUCollection Then
                aSettings2 = TargetModel.ModelPerFeatureCollection
                aSettings3 = TargetModel.ModelPerAreaCollection
                aSettings4 = TargetModel.ModelPerEECollection
            ElseIf colTarget Is TargetModel.ModelPerAreaCollection Then
                aSettings2 = TargetModel.ModelPerFeatureCollection
                aSettings3 = TargetModel.ModelPerDUCollection
                aSettings4 = TargetModel.ModelPerEECollection
            ElseIf colTarget Is TargetModel.ModelPerEECollection Then
                aSettings2 = TargetModel.ModelPerFeatureCollection
                aSettings3 = TargetModel.ModelPerDUCollection
                aSettings4 = TargetModel.ModelPerAreaCollection
            End If

            For Each aSyncItem As ICVLUDModelItem In alSync
                aSettingsOut = Nothing

                If Not colTarget.ContainsItem(aSyncItem.Name) Then
                    If aSettings2.ContainsItem(aSyncItem.Name) Then
                        aSettingsOut = aSettings2.GetModelItem(aSyncItem.Name)
                        If aSettingsOut.CanShift Then
                            aSettings2.RemoveItem(aSyncItem.Name)
                        Else
                            aSettingsOut = Nothing
                        End If
                    ElseIf aSettings3.ContainsItem(aSyncItem.Name) Then
                        aSettingsOut = aSettings3.GetModelItem(aSyncItem.Name)
                        If aSettingsOut.CanShift Then
                            aSettings3.RemoveItem(aSyncItem.Name)
                        Else
                            aSettingsOut = Nothing
                        End If
                    ElseIf aSettings4.ContainsItem(aSyncItem.Name) Then
                        aSettingsOut = aSettings4.GetModelItem(aSyncItem.Name)
                        If aSettingsOut.CanShift Then
                            aSettings4.RemoveItem(aSyncItem.Name)
                        Else
                            aSettingsOut = Nothing
                        End If
                    Else
                        aSettingsOut = New ModelAttrItem(aSyncItem)
                    End If

                    If Not aSettingsOut Is Nothing Then
                        ' Formula-based and dynamic items take the sync item's IncludeInModel;
                        ' other moved items keep their own.
                        If aSettingsOut.IsFormulaBased Or aSettingsOut.IsDynamic Then
                            aSettingsOut.IncludeInModel = aSyncItem.IncludeInModel
                        End If

                        'Put the model item into the current collection
                        colTarget.Add(aSettingsOut)
                    End If
                End If
            Next
        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.CreateString("err_Setup_SyncModelItems"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the run flag on the current layer and refreshes the run button; does nothing when
    ''' there is no current layer.
    ''' </summary>
    Private Sub UpdateRunStatus(ByVal bNeedsProcessing As Boolean)
        ' This procedure sets the button caption and boolean value for
        ' 'running'...depending upon the value passed in
        If Not CurrentLayer Is Nothing Then
            _landUseLayerList.GetLandUseLayer(CurrentLayer).NeedsProcessing = bNeedsProcessing
            SetRunButton()
        End If
    End Sub

    ''' <summary>
    ''' Resets the model list selection and toolbar, re-evaluates Import Layer and the run button,
    ''' and records the current layer as viewed. A layer may be recorded more than once; the list is
    ''' only tested with Contains.
    ''' </summary>
    Private Sub VerifyControlSettings()
        Try
            mnuImportLayer.Enabled = LocateOtherLayerModels()

            lstvwLUModels.SelectedItems.Clear()
            tooltipLUD.SetToolTip(lstvwLUModels, "")

            tsbtnCopy.Enabled = False
            tsbtnDelete.Enabled = False
            tsbtnDuplicate.Enabled = False
            tsbtnExport.Enabled = False
            tsbtnProperties.Enabled = False
            tsbtnRevert.Enabled = False

            ViewedLayers.Add(CurrentLayer)
            SetRunButton()

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_VerifyControlSettings"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the land use engine on the current layer when it has at least one model. The form is
    ''' closed first, then the summary is rebuilt and LUDEngine processes the layer with the
    ''' symbolize setting and a flag that is True when attributes were modified or the layer was
    ''' never processed. The layer is then marked processed and an edit session started if
    ''' requested; the wait cursor pushed before the run is popped after it, and the error path pops
    ''' as well.
    ''' </summary>
    Private Sub ProcessLandUse()
        Dim theLayer As ICVLayer = Nothing
        Dim myLUD As LandUseLayer = Nothing

        Try
            theLayer = CurrentLayer
            myLUD = _landUseLayerList.GetLandUseLayer(theLayer)

            ' Returns before the form is closed when the layer has no models.
            If myLUD.LUDModelPropList.Count <= 0 Then Return

            Me.Close()
            WaitCursor.Push()

            ShowCurrentSummaryIndicators()

            Dim aLUDModel As New LUDEngine(FormsManager, _landUseLayerList, CurrentLayer)
            aLUDModel.ProcessLandUse(Nothing, Me, chkbxSymbolize.Checked, Me._attributesModified OrElse Not myLUD.Processed)

            myLUD.Processed = True
            SetRunButton()

            StartEditSession()
            WaitCursor.Pop()

        Catch ex As Exception
            WaitCursor.Pop()
            CVError.ShowError(Me, LUDResourceLoader.CreateString("err_Setup_ProcessLandUse", CurrentLayer.Name), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Starts editing the current layer when Start Edit is checked and the layer's ArcGIS layer is
    ''' a feature layer. A scenario map is put into editing first; then the layer is made the
    ''' current edit target through the IApplication taken from the document's parent.
    ''' </summary>
    Private Sub StartEditSession()
        Dim editLayer As Object = Nothing
        Dim theApplication As ESRI.ArcGIS.Framework.AppRef

        Try
            If chkbxStartEdit.Checked Then
                editLayer = CurrentLayer.GetArcLayer("")

                If TypeOf editLayer Is IFeatureLayer Then
                    theApplication = Analysis.Document.Document.Parent

                    If Analysis.ActiveMapIsScenario Then
                        ArcHelper.StartEditingScenario(Analysis.Scenarios(Analysis.ActiveMapName))
                    End If

                    ArcHelper.SetCurrentEditLayer(CType(theApplication, ESRI.ArcGIS.Framework.IApplication), CType(editLayer, IFeatureLayer))
                End If
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.CreateString("err_Setup_StartEditSession", CurrentLayer.Name), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

#Region " Control Images "
    ''' <summary>
    ''' Adds a row with the given tag and an unchecked box.
    ''' </summary>
    Private Sub AddListViewItem(ByVal theListView As ListView, ByVal alList As ArrayList, ByVal aTag As Object)
        AddListViewItem(theListView, alList, aTag, False)
    End Sub

    Private Sub AddListViewItem(ByVal theListView As ListView, ByVal alList As ArrayList)
        AddListViewItem(theListView, alList, Nothing, False)
    End Sub

    ''' <summary>
    ''' Builds a row with one extra subitem per entry of alList, adds it, then writes entry i into
    ''' subitem i, where subitem 0 is the row's own text. For {Office, Commercial} the row text is
    ''' Office, column 1 shows Commercial and a third subitem stays blank. The box is set with
    ''' _ignoreCheck raised, so the ItemCheck handler does not touch the model.
    ''' </summary>
    Private Sub AddListViewItem(ByVal theListView As ListView, ByVal alList As ArrayList, ByVal aTag As Object, _
     ByVal bChecked As Boolean)
        Dim aListItem As System.Windows.Forms.ListViewItem
        Dim idx As Integer = 0
        Dim sData As String

        'PRE:  Takes the parameter of the listview object
        '      Takes an arraylist of items to add to the listview object
        'POST: Adds items in the listview object
        Try
            aListItem = New System.Windows.Forms.ListViewItem

            For Each aItem As Object In alList
                sData = CStr(aItem)
                aListItem.SubItems.Add("")
            Next
            theListView.Items.AddRange(New System.Windows.Forms.ListViewItem() {aListItem})

            For idx = 0 To alList.Count - 1
                aListItem.SubItems(idx).Text = Convert.ToString(alList(idx))
            Next

            aListItem.Tag = aTag

            If theListView.CheckBoxes Then
                _ignoreCheck = True
                aListItem.Checked = bChecked
                _ignoreCheck = False
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.CreateString("err_Setup_AddListViewItem", theListView.Name), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Ensures the current attribute collection holds an item named sAttributeName, backed by the
    ''' layer attribute of that name when one exists and by the name alone otherwise, and records
    ''' the name in alSummaryItems so ShowCurrentSummaryIndicators keeps it.
    ''' </summary>
    Private Sub AddSummaryItem(ByVal sAttributeName As String, ByVal alSummaryItems As ArrayList)

        Dim aLandUseAttribute As LandUseAttributeItem = Nothing

        Try
            If Not CurrentLUAttributeCollection.ContainsItem(sAttributeName) Then
                If CurrentLayer.Attributes.Contains(sAttributeName) Then
                    aLandUseAttribute = New LandUseAttributeItem(FormsManager, CurrentLayer.Attributes(sAttributeName))
                Else
                    aLandUseAttribute = New LandUseAttributeItem(FormsManager, sAttributeName)
                End If

                If Not aLandUseAttribute Is Nothing Then
                    CurrentLUAttributeCollection.Add(aLandUseAttribute)
                    alSummaryItems.Add(aLandUseAttribute.AttributeName)
                End If
            Else
                alSummaryItems.Add(sAttributeName)
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.CreateString("err_Setup_AddSummaryItem", sAttributeName), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the other overload, except that a non-Nothing anAttribute, rather than the layer's
    ''' attribute list, decides whether an attribute-backed item is made.
    ''' </summary>
    Private Sub AddSummaryItem(ByVal sAttributeName As String, ByVal anAttribute As RenmeLix.Analysis.ICVAttribute, ByVal alSummaryItems As ArrayList)
        Try
            If Not CurrentLUAttributeCollection.ContainsItem(sAttributeName) Then
                Dim aLandUseAttribute As LandUseAttributeItem = Nothing
                If Not anAttribute Is Nothing Then
                    aLandUseAttribute = New LandUseAttributeItem(FormsManager, CurrentLayer.Attributes(sAttributeName))
                Else
                    aLandUseAttribute = New LandUseAttributeItem(FormsManager, sAttributeName)
                End If

                If Not aLandUseAttribute Is Nothing Then
                    CurrentLUAttributeCollection.Add(aLandUseAttribute)
                    alSummaryItems.Add(aLandUseAttribute.AttributeName)
                End If
            Else
                alSummaryItems.Add(sAttributeName)
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.CreateString("err_Setup_AddSummaryItem", sAttributeName), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' A MaxLength of 0 means no length limit.
    ''' </summary>
    Private Function AppendNumber(ByVal inString As String) As String
        ' Appends a number if there is no number yet...or increments it if it already exists
        Return AppendNumber(inString, 0)
    End Function

    Private Function AppendNumber(ByVal inString As String, ByVal MaxLength As Integer) As String
        ' This method finds the trailing integer, increments it by 1, and gives it back for existing strings;
        ' for strings without a trailing number it tacks on a 2.
        ' If a MaxLength is provided the name is truncated so that the number still fits.

        Dim AscendingNumerics As Integer = 0
        Dim DescendingNumerics As Integer = 0
        Dim ModifiedNumber As String = Nothing
        Dim CheckChar As String = Nothing

        Try

            '-- trim up the string
            inString = inString.Trim(" "c)
            ' Walks back from the end while the class's IsNumeric accepts the character;
            ' DescendingNumerics ends at the length of the prefix before the trailing digits.
            ' Plan9 gives prefix Plan and number 9, so the result is Plan10; an empty string keeps
            ' the seed 1 and becomes 2.
            DescendingNumerics = inString.Length
            AscendingNumerics = DescendingNumerics
            ModifiedNumber = "1"

            '-- Find the start of the trailing numerical set of the string
            While DescendingNumerics >= 1
                CheckChar = inString.Substring(DescendingNumerics - 1, 1)
                If IsNumeric(CheckChar) Then
                    ModifiedNumber = inString.Substring(inString.Length - (AscendingNumerics - DescendingNumerics + 1))
                    DescendingNumerics -= 1
                Else
                    Exit While
                End If
            End While

            '-- Increment the Number
            ModifiedNumber = (System.Numerics.BigInteger.Parse(ModifiedNumber) + 1).ToString("D")

            ' ModifiedNumber now holds the incremented value: "Zone12" gives "13", and a name
            ' without trailing digits gives "2".
            If MaxLength = 0 Then

                '-- Recreate the Name
                inString = inString.Substring(0, DescendingNumerics) & ModifiedNumber
            Else

                ' Example with MaxLength 50: a 48-character name without digits becomes the name
                ' plus 2, a 49-character name becomes 50 characters with 2 appended, and a
                ' 50-character name is cut to 49 before 2 is appended.
                inString = inString.Substring(0, DescendingNumerics)

                If MaxLength > (inString.Length + ModifiedNumber.Length) Then
                    '-- Put the new number onto the tail end of the name
                    inString &= ModifiedNumber

                Else
                    '-- Truncate the name down to the number of characters still allowed
                    ' then append the number
                    inString = inString.Substring(0, (MaxLength - ModifiedNumber.Length)) & ModifiedNumber

                End If
            End If


        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.CreateString("err_Setup_AppendNumber", inString), ex, ecv_ErrorLevel.Critical)
        End Try

        Return inString
    End Function

    ''' <summary>
    ''' Writes the selected models of the current layer to an XML file chosen by the user,
    ''' serialised as one LUDModelPropertiesList; the default file name comes from the layer name
    ''' passed through StringMod.ValidateName. The file is created once the dialog returns OK, so
    ''' when no selected model resolves it is closed with nothing written and the user is told there
    ''' was nothing to export.
    ''' </summary>
    Private Sub ExportLUModels2File()
        Dim selectedNum As Integer = 0
        Dim sModels As String = ""
        Dim modelItem As LUDModelProperties = Nothing
        Dim outPutList As LUDModelPropertiesList = Nothing
        Dim modelsFile As FileStream = Nothing
        Dim SaveLUDModels As XmlSerializer
        Dim saveDialog As SaveFileDialog

        Try

            saveDialog = New SaveFileDialog
            saveDialog.Filter = (LUDResourceLoader.LoadString("str_LUFileFilter"))
            saveDialog.FilterIndex = 0
            saveDialog.FileName = StringMod.ValidateName(LUDResourceLoader.CreateString("str_DefaultLUFileName", CurrentLayer.Name))

            If saveDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then

                WaitCursor.Push()
                modelsFile = CType(saveDialog.OpenFile, FileStream)
                SaveLUDModels = New XmlSerializer(GetType(LUDModelPropertiesList))
                outPutList = New LUDModelPropertiesList(FormsManager)

                For Each anItem As ListViewItem In lstvwLUModels.SelectedItems
                    modelItem = _landUseLayerList.GetLandUseLayer(CurrentLayer).LUDModelPropList.GetLUDModelProperties(Convert.ToString(anItem.Tag), CurrentLayer)

                    If Not modelItem Is Nothing Then
                        outPutList.Add(modelItem)

                        selectedNum += 1
                        sModels &= modelItem.Name
                        If selectedNum < lstvwLUModels.SelectedItems.Count Then sModels &= Environment.NewLine
                    End If
                Next

                If outPutList.Count > 0 Then
                    SaveLUDModels.Serialize(modelsFile, outPutList)
                    modelsFile.Close()

                    WaitCursor.Pop()

                    RenmeLix.BasicUI.MessageBox.Show(Me, LUDResourceLoader.CreateString("msg_msg_ModelsExported", sModels, _
                     Environment.NewLine), LUDResourceLoader.LoadString("msg_title_ModelsExported"), _
                     MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, Nothing, 0, True)

                Else
                    modelsFile.Close()
                    WaitCursor.Pop()
                    RenmeLix.BasicUI.MessageBox.Show(Me, LUDResourceLoader.CreateString("msg_msg_NoModels2Export", _
                     Environment.NewLine, CurrentLayer.Name), LUDResourceLoader.LoadString("msg_title_NoModels2Export"), _
                     MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, Nothing, 0, True)
                End If
            End If

        Catch ex As Exception
            If modelsFile IsNot Nothing Then modelsFile.Close()
            WaitCursor.Pop()
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_ExportLUModels2File"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the layer attribute named sAttributeName, or Nothing when the layer is missing or
    ''' not valid, the name is empty, the name parses as a number, or the layer has no such
    ''' attribute; 12 gives Nothing, while Dwelling Units gives that attribute when the layer
    ''' carries it.
    ''' </summary>
    Public Function GetNumericAttribute(ByVal sAttributeName As String, ByVal aLayer As ICVLayer) As ICVAttribute
        '  Receives a string for a field name (UID or DU or EE)
        '  Returns the ICVAttribute of the layer with that name when the name is not numeric
        Dim aLUPropAttribute As RenmeLix.Analysis.ICVAttribute = Nothing

        Try
            aLUPropAttribute = Nothing

            If Not aLayer Is Nothing AndAlso aLayer.IsValid AndAlso _
              sAttributeName <> "" AndAlso Not IsNumeric(sAttributeName) _
              AndAlso aLayer.Attributes.Contains(sAttributeName) Then
                aLUPropAttribute = aLayer.Attributes(sAttributeName)
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.CreateString("err_Setup_GetNumericAttribute", sAttributeName, aLayer.Name), ex, ecv_ErrorLevel.Critical)
        End Try

        Return aLUPropAttribute
    End Function

    ''' <summary>
    ''' Example: a name padded with spaces is trimmed, a blank name becomes the resource default,
    ''' and a 60-character name keeps its first 50.
    ''' </summary>
    Private Function GetBaseName(ByVal sName As String) As String
        ' This method handles empty strings provided for the name
        ' Returns a cut down name if too many characters
        sName = sName.Trim
        If sName = "" Then sName = LUDResourceLoader.LoadString("str_DefaultModelName")
        If sName.Length > 50 Then sName = sName.Substring(0, 50)

        Return sName
    End Function

    Private Function GetCurrentStyle(ByVal sStyleName As String) As Style
        Return GetSketchStyle(sStyleName, CurrentSketchStyleCollection)
    End Function

    Private Function GetLandUseLayer(ByVal aLayer As ICVLayer) As LandUseLayer
        Return _landUseLayerList.GetLandUseLayer(aLayer)
    End Function

    ''' <summary>
    ''' Returns the first style whose name matches exactly, case-sensitively, or Nothing when the
    ''' collection is Nothing or has no such style; the collection is copied into an ArrayList
    ''' before being enumerated.
    ''' </summary>
    Private Function GetSketchStyle(ByVal sStyleName As String, ByVal aStyleCollection As StyleCollection) As Style
        Dim aStyle As Style = Nothing

        Try
            If Not aStyleCollection Is Nothing Then
                For Each aStyleItem As Style In New ArrayList(aStyleCollection)
                    If aStyleItem.Name = sStyleName Then
                        aStyle = aStyleItem
                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.CreateString("err_Setup_GetStyle", sStyleName), ex, ecv_ErrorLevel.Critical)
        End Try

        Return aStyle
    End Function

    ''' <summary>
    ''' Double.TryParse sets its output to 0 when parsing fails, so the -1 start value is
    ''' overwritten and an unparsable string yields 0; parsing follows the current culture.
    ''' </summary>
    Public Function GetNumber(ByVal sValue As String) As Double
        ' If the sValue cannot be converted to a number return the TryParse result
        Dim dblValue As Double = -1.0

        Double.TryParse(sValue, dblValue)
        Return dblValue
    End Function

    ''' <summary>
    ''' Keeps SmallInteger, Single, Integer and Double attributes in their original order.
    ''' </summary>
    Private Function GetNumericFields(ByVal fields As ICollection) As ICollection
        'Reads in all attributes that are numeric
        ' PRE:  Current layer attributes
        ' POST:  Returns all numeric attributes from the current active layer
        Dim numfields As New ArrayList

        Try

            For Each aField As RenmeLix.Analysis.ICVAttribute In fields
                If aField.DataType = RenmeLix.Analysis.ecv_FieldType.SmallInteger Or _
                 aField.DataType = RenmeLix.Analysis.ecv_FieldType.Single Or _
                 aField.DataType = RenmeLix.Analysis.ecv_FieldType.Integer Or _
                 aField.DataType = RenmeLix.Analysis.ecv_FieldType.Double Then
                    numfields.Add(aField)
                End If
            Next

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_GetNumericFields"), ex, ecv_ErrorLevel.Critical)
        End Try

        Return numfields
    End Function

    ''' <summary>
    ''' Starts from the trimmed, length-limited base name and appends or increments a trailing
    ''' number, staying within 50 characters, until the name is not in alNames; Office with Office
    ''' and Office2 taken becomes Office3.
    ''' </summary>
    Private Function GetUniqueName(ByVal sStartName As String, ByVal alNames As ArrayList) As String
        Dim sNewName As String = ""

        sNewName = GetBaseName(sStartName)
        Do While alNames.Contains(sNewName)
            'Append or increment an integer at the end of the name (Results1)
            sNewName = AppendNumber(sNewName, 50)
        Loop

        Return sNewName
    End Function

    ''' <summary>
    ''' Imports models from an XML file such as ExportLUModels2File writes, read with DTD processing
    ''' prohibited and no resolver, deserialised as a LUDModelPropertiesList and initialised before
    ''' the user picks models. Each picked model is initialised, exported to the current layer when
    ''' it belongs to another layer or none while keeping its source, renamed away from reserved
    ''' template names, and added to the layer and list view. An empty file offers to pick another,
    ''' which starts the import again.
    ''' </summary>
    Private Sub ImportLUModelFile()
        Dim aLandUseLayer As LandUseLayer = Nothing
        Dim aModelNames As ArrayList = Nothing
        Dim modelsFile As FileStream = Nothing
        Dim aModelSource As LUDModelProperties = Nothing
        Dim newLUDModelProps As LUDModelPropertiesList = Nothing
        Dim aNewModelList As LUDModelPropertiesList = Nothing

        Try

            Dim openDialog As OpenFileDialog = New OpenFileDialog
            openDialog.Filter = (LUDResourceLoader.LoadString("str_LUFileFilter"))
            openDialog.FilterIndex = 0

            If openDialog.ShowDialog = DialogResult.OK Then
                Dim readModels As XmlSerializer = New XmlSerializer(GetType(LUDModelPropertiesList))
                aLandUseLayer = _landUseLayerList.GetLandUseLayer(CurrentLayer)

                modelsFile = CType(openDialog.OpenFile, FileStream)
                Dim readerSettings As New XmlReaderSettings
                readerSettings.DtdProcessing = DtdProcessing.Prohibit
                readerSettings.XmlResolver = Nothing
                newLUDModelProps = CType(readModels.Deserialize(XmlReader.Create(modelsFile, readerSettings)), LUDModelPropertiesList)
                modelsFile.Close()
                newLUDModelProps.Initialize(FormsManager)

                If newLUDModelProps.Count > 0 Then

                    aNewModelList = SelectModelsDialog.Show(FormsManager, newLUDModelProps, LUDResourceLoader.LoadString("str_SelectModelsMessage"))

                    If Not aNewModelList Is Nothing Then
                        For idx As Integer = 0 To aNewModelList.Count - 1
                            Dim aModel As LUDModelProperties = aNewModelList(idx)
                            aModel.Initialize(FormsManager, DataManager.ReservedPerFeatureList, DataManager.ReservedPerHHList, DataManager.ReservedPerCAList, DataManager.ReservedPerEEList, CurrentUniqueNames)

                            If aModel.Layer Is Nothing OrElse aModel.Layer IsNot CurrentLayer Then
                                aModelSource = aModel.ModelSource
                                aModel = aModel.ExportToNewModel(aModel.Name, CurrentLayer)
                                If Not aModelSource Is Nothing Then aModel.ModelSource = aModelSource
                            End If

                            ' Names are checked against the reserved template names, the list
                            ' passed here.
                            aModel.Name = GetUniqueName(aModel.Name, DataManager.ReservedTemplateNames)

                            aModelNames = New ArrayList
                            aModelNames.Add(aModel.Name)
                            If aModel.ModelSource IsNot Nothing Then
                                aModelNames.Add(aModel.ModelSource.Name)
                            Else
                                aModelNames.Add("")
                            End If

                            GetLandUseLayer(CurrentLayer).LUDModelPropList.Add(aModel)
                            AddListViewItem(lstvwLUModels, aModelNames, aModel.Name)
                            aLandUseLayer.Edited = True
                        Next

                        SyncImportedModels(aNewModelList)
                        ShowCurrentSummaryIndicators()
                        UpdateRunStatus(True)
                    End If
                Else
                    If (RenmeLix.BasicUI.MessageBox.Show(Me, LUDResourceLoader.CreateString("msg_msg_EmptyModelFile", Environment.NewLine), _
                     LUDResourceLoader.LoadString("msg_title_EmptyModelFile"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
                     MessageBoxDefaultButton.Button1, Nothing, 0, True) = System.Windows.Forms.DialogResult.Yes) Then

                        ImportLUModelFile()
                    End If
                End If
            End If

        Catch ex As Exception
            If modelsFile IsNot Nothing Then modelsFile.Close()
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_ImportLUModelFile"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Inside this class unqualified IsNumeric calls bind to this member rather than the Visual
    ''' Basic runtime function, so AppendNumber, GetNumericAttribute and ResetUsageCombo all test
    ''' with Double.TryParse under the current culture.
    ''' </summary>
    Public Function IsNumeric(ByVal sValue As String) As Boolean
        Dim dblValue As Double = -1.0

        '  verify whether or not the value entered for the UID, DU, or FAR is numeric
        Return Double.TryParse(sValue, dblValue)
    End Function

    Private Sub ListComponents(ByVal items As ICollection, ByVal cbo As ComboBox, ByVal bClear As Boolean)
        ListComponents(items, cbo, bClear, False)
    End Sub

    ''' <summary>
    ''' Fills a ComboBox with components: layers only when valid and feature classes, units by
    ''' singular or plural name, anything else by name, each wrapped in an ObjectComboItem. When the
    ''' combo ends up non-empty its first item is selected with _ignoreSelect raised.
    ''' </summary>
    Private Sub ListComponents(ByVal items As ICollection, ByVal cbo As ComboBox, _
     ByVal bClear As Boolean, ByVal bPluralUnits As Boolean)
        Dim aLayer As RenmeLix.Analysis.ICVLayer = Nothing
        Dim aUnit As RenmeLix.Analysis.ICVUnit = Nothing
        Try
            If bClear Then cbo.Items.Clear()

            For Each aComponent As RenmeLix.Analysis.ICVAnalysisComponent In items
                If aComponent.ComponentType = RenmeLix.Analysis.ecv_ComponentType.Layer Then
                    aLayer = CType(aComponent, RenmeLix.Analysis.ICVLayer)

                    If aLayer.IsValid And aLayer.SourceType = RenmeLix.Analysis.ecv_DatasetType.FeatureClass Then
                        cbo.Items.Add(New ObjectComboItem(aComponent, aComponent.Name))
                    End If
                ElseIf aComponent.ComponentType = RenmeLix.Analysis.ecv_ComponentType.Unit Then
                    aUnit = CType(aComponent, RenmeLix.Analysis.ICVUnit)
                    If Not bPluralUnits Then
                        cbo.Items.Add(New ObjectComboItem(aUnit, aUnit.Name))
                    Else
                        cbo.Items.Add(New ObjectComboItem(aUnit, aUnit.PluralName))
                    End If
                Else
                    cbo.Items.Add(New ObjectComboItem(aComponent, aComponent.Name))
                End If
            Next
            If cbo.Items.Count > 0 Then
                _ignoreSelect = True
                cbo.SelectedIndex = 0
                _ignoreSelect = False
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.CreateString("err_Setup_ListComponents", cbo.Name), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Tool strip version used for the layer combo: units have no special case, and the first item
    ''' is selected with _isInitialized cleared so tscboLandUseLayer_SelectedIndexChanged skips the
    ''' refresh; the previous state is restored afterwards.
    ''' </summary>
    Private Sub ListComponents(ByVal items As ICollection, ByVal cbo As ToolStripComboBox, ByVal bClear As Boolean)

        Dim aLayer As RenmeLix.Analysis.ICVLayer = Nothing

        Try
            If bClear Then cbo.Items.Clear()

            For Each aComponent As RenmeLix.Analysis.ICVAnalysisComponent In items
                If aComponent.ComponentType = RenmeLix.Analysis.ecv_ComponentType.Layer Then
                    aLayer = CType(aComponent, RenmeLix.Analysis.ICVLayer)

                    If aLayer.IsValid And aLayer.SourceType = RenmeLix.Analysis.ecv_DatasetType.FeatureClass Then
                        cbo.Items.Add(New ObjectComboItem(aComponent, aComponent.Name))
                    End If
                Else
                    cbo.Items.Add(New ObjectComboItem(aComponent, aComponent.Name))
                End If
            Next

            If cbo.Items.Count > 0 Then
                Dim intializeState As Boolean = Me._isInitialized

                Me._isInitialized = False
                cbo.SelectedIndex = 0
                Me._isInitialized = intializeState
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.CreateString("err_Setup_ListComponents", cbo.Name), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Ctrl-click support for a plain list view: the clicked item's new check state is copied to
    ''' every other item under _ignoreCheck; without Ctrl nothing is done.
    ''' </summary>
    Private Sub ListViewCheck(ByVal theListView As ListView, ByVal e As System.Windows.Forms.ItemCheckEventArgs)
        Dim bChecked As Boolean = False

        Try
            If _ignoreCheck Then Exit Sub

            If (Control.ModifierKeys And Keys.Control) = Keys.Control Then
                bChecked = e.NewValue = CheckState.Checked
                _ignoreCheck = True

                For Each anItem As System.Windows.Forms.ListViewItem In theListView.Items
                    If anItem.Index <> e.Index Then anItem.Checked = bChecked
                Next

                _ignoreCheck = False
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.CreateString("err_Setup_ListViewCheck", theListView.Name), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' True when any layer other than the current one has at least one model; this enables the
    ''' Import Layer menu.
    ''' </summary>
    Private Function LocateOtherLayerModels() As Boolean
        Dim modelsFound As Boolean = False

        Try

            For Each aLayer As RenmeLix.Analysis.ICVLayer In _landUseLayerList.GetLayers
                If Not aLayer Is CurrentLayer AndAlso _landUseLayerList.GetLandUseLayer(aLayer).LUDModelPropList.Count > 0 Then
                    modelsFound = True
                    Exit For
                End If
            Next

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.CreateString("err_Setup_LocateOtherLayerModels"), ex, ecv_ErrorLevel.Critical)
        End Try

        Return modelsFound
    End Function

    ''' <summary>
    ''' Collects first and removes afterwards so the categories collection is not changed while it
    ''' is enumerated; categories recorded at load, or with dependents, are kept.
    ''' </summary>
    Private Sub ResetAnalysisCategories()
        ' Remove the categories that were added and have no dependents
        Try
            Dim removeCategories As New ArrayList
            For Each aCategory As ICVCategory In Me.Analysis.Categories
                ' Categories present before this tool was opened are retained
                If Not Categories.Contains(CType(aCategory, ICVAnalysisComponent).Name) AndAlso _
                 CType(aCategory, ICVAnalysisComponent).Dependents.Count = 0 Then
                    removeCategories.Add(aCategory)
                End If
            Next

            For Each aCategory As ICVCategory In removeCategories
                Analysis.Categories.Remove(aCategory)
            Next

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_ResetAnalysisCategories"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    Private Sub ResetUsageCombo(ByVal theCombo As ComboBox, _
     ByVal aLayer As ICVLayer, ByVal sValue As String, ByVal sDefaultFieldNames As String(), ByVal sDefaultValue As String, _
     ByVal bSetDefaults As Boolean)
        'Fills the combo with the numeric attributes of the layer and selects the
        'attribute or value given, or a default.
        Dim theField As RenmeLix.Analysis.ICVAttribute = Nothing
        Dim theFields As ICollection = Nothing
        Dim missing As Boolean = False
        Dim exist As Boolean = False
        Dim idx As Integer = 0
        Dim sFieldName As String = ""

        Try
            theCombo.Items.Clear()
            ' The (none) entry goes first and stays, since ListComponents is told not to clear the
            ' combo.
            theCombo.Items.Add(_sNONE)

            If aLayer Is Nothing Then
                theCombo.Enabled = False
                Exit Sub
            Else
                theCombo.Enabled = True

                theFields = GetNumericFields(aLayer.Attributes)
                ListComponents(theFields, theCombo, False)

                If Not aLayer Is Nothing Then
                    ' A value naming a numeric field on the layer selects that field.
                    theField = GetNumericAttribute(sValue, aLayer)
                    If Not theField Is Nothing Then
                        idx = 0
                        While idx <= theCombo.Items.Count - 1
                            If TypeOf theCombo.Items(idx) Is ObjectComboItem AndAlso _
                             CType(theCombo.Items(idx), _
                             ObjectComboItem).Text = theField.Name Then

                                theCombo.SelectedIndex = idx
                            End If
                            idx += 1
                        End While
                    Else
                        missing = True
                    End If
                Else
                    missing = True
                End If

                ' Example: with default names {Dwelling Units, DU} and a layer that has only DU, a
                ' missing value selects DU, while a typed 2.5 is kept as text unless defaults are
                ' forced. When no default field exists, sDefaultValue is shown with nothing
                ' selected; with bSetDefaults True, a field selected above is replaced by the
                ' default field.
                If missing Or bSetDefaults Then
                    If IsNumeric(sValue) AndAlso GetNumber(sValue) > -1 And Not bSetDefaults Then
                        theCombo.SelectedIndex = -1
                        theCombo.Text = sValue
                    Else
                        idx = 0
                        sFieldName = ""

                        ' Default names are tried in array order and the first one present on the
                        ' layer wins.
                        While idx <= sDefaultFieldNames.GetUpperBound(0)
                            For Each aAttribute As Object In theFields
                                If CType(aAttribute, RenmeLix.Analysis.ICVAttribute).Name = sDefaultFieldNames(idx) Then
                                    exist = True
                                    sFieldName = sDefaultFieldNames(idx)
                                    Exit For
                                End If
                            Next
                            If exist Then Exit While
                            idx += 1
                        End While

                        If exist Then
                            idx = 0
                            While idx <= theCombo.Items.Count - 1
                                If TypeOf theCombo.Items(idx) Is ObjectComboItem AndAlso _
                                 CType(theCombo.Items(idx), ObjectComboItem).Text = sFieldName Then

                                    theCombo.SelectedIndex = idx
                                End If
                                idx += 1
                            End While
                        Else
                            theCombo.SelectedIndex = -1
                            theCombo.Text = sDefaultValue
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_ResetUsageCombo"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    Private Sub VerifyComboEdit(ByVal aLayer As ICVLayer, ByVal theCombo As ComboBox)
        ' Uses 0 as the value for empty text.
        VerifyComboEdit(aLayer, theCombo, 0)
    End Sub

    ''' <summary>
    ''' Sets the combo's tip and validation from its text: a layer attribute name becomes the tip,
    ''' (none) clears it, and anything else is forced to a non-negative number by VerifyComboNumeric
    ''' with dDefaultValue for empty text. Nothing happens without a layer.
    ''' </summary>
    Private Sub VerifyComboEdit(ByVal aLayer As ICVLayer, ByVal theCombo As ComboBox, _
     ByVal dDefaultValue As Double)
        ' Allows for decimal submission of the combo value
        If Not aLayer Is Nothing Then
            If aLayer.Attributes.Contains(theCombo.Text) Then
                tooltipLUD.SetToolTip(theCombo, theCombo.Text)
            ElseIf theCombo.Text = _sNONE Then
                tooltipLUD.SetToolTip(theCombo, "")
            Else
                tooltipLUD.SetToolTip(theCombo, "")
                VerifyComboNumeric(theCombo, True, dDefaultValue)
            End If
        End If
    End Sub

    Private Sub VerifyComboNumeric(ByVal ctl As ComboBox, ByVal bIgnoreEmpty As Boolean)
        VerifyComboNumeric(ctl, bIgnoreEmpty, 0)
    End Sub

    Private Sub VerifyComboNumeric(ByVal ctl As ComboBox)
        VerifyComboNumeric(ctl, True, 0)
    End Sub

    ''' <summary>
    ''' Only typed text is changed; when an ObjectComboItem is selected the combo is left alone. The
    ''' text is trimmed, a lone minus becomes 0, StringMod.ForceNumeric cleans it, a negative value
    ''' is made positive and a leading point gets a 0 in front, while empty text becomes the
    ''' default; .5 becomes 0.5 with the caret moved one place right.
    ''' </summary>
    Private Sub VerifyComboNumeric(ByVal ctl As ComboBox, ByVal bIgnoreEmpty As Boolean, _
      ByVal dDefaultValue As Double)
        Dim abSelectedItem As Boolean = False
        Dim startSel As Integer = 0

        'PRE:  Receives a combobox whose text was typed in by the user.
        'POST: Ensures that typed in text is a non-negative number.
        '      The '.' character may also be used as a decimal.
        Try
            If TypeOf ctl.SelectedItem Is ObjectComboItem Then abSelectedItem = True

            'turns off the change event handler until the change of text has been completed
            If Not abSelectedItem Then
                _ignoreComboEdit = True
                startSel = ctl.SelectionStart
                ctl.Text = ctl.Text.Trim

                If ctl.Text <> "" Then
                    If ctl.Text = "-" Then ctl.Text = "0"
                    ctl.Text = StringMod.ForceNumeric(ctl.Text, bIgnoreEmpty)

                    ' A value that is only a point is skipped here because it does not convert to
                    ' a number.
                    If ctl.Text <> "." AndAlso Convert.ToDouble(ctl.Text) < 0 Then ctl.Text = Convert.ToString(Convert.ToDouble(ctl.Text) * -1.0)

                    If ctl.Text.Substring(0, 1) = "." Then
                        ctl.Text = "0" & ctl.Text
                        ' The caret goes to the end when the text became shorter than its old
                        ' position.
                        If ctl.Text.Length < startSel Then ctl.SelectionStart = ctl.Text.Length Else If startSel >= 0 Then ctl.SelectionStart = startSel + 1
                    Else
                        If ctl.Text.Length < startSel Then ctl.SelectionStart = ctl.Text.Length Else If startSel >= 0 Then ctl.SelectionStart = startSel
                    End If
                Else 'sets the text to the default value if it is empty
                    ctl.Text = Convert.ToString(dDefaultValue)
                End If
                'turns on the changed event handler
                _ignoreComboEdit = False
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_Setup_VerifyComboNumeric"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

#End Region

End Class
