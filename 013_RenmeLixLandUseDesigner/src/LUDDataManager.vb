' Moves land-use designer state between the live objects and the nested Hashtable and ArrayList
' structure held in the decision tool's LayerHash. The live objects are land-use layers, their
' model property sets, attribute summaries and predefined templates. LoadLandUseSettings copies
' the analysis category names and builds ten predefined templates from hard-coded values. It then
' walks LayerHash and rebuilds each layer's models, attribute summaries and existing-buildings
' settings. SaveAnalysisSettings clears LayerHash and writes the same structure back: a few setup
' keys, plus one nested Hashtable per land-use layer keyed by its layer ID text. Each model is a
' LUDModelProperties with per-feature, per-dwelling-unit, per-floor-area and per-employee item
' collections, and the collection loaders resolve a name found in more than one of them by
' removing or renaming one side.
Imports RenmeLix.Analysis
Imports RenmeLix.BasicUI
Imports RenmeLix.Utility

''' <summary>Land Use Data Manager that directs the reading and writing of Land Use properties for the controller.</summary>
Public Class LUDDataManager

#Region "Member Data"

    ''' <summary>
    ''' Category names copied from the analysis by LoadAnalysisCategories and handed out through
    ''' Categories; nothing here clears it, so each load appends again.
    ''' </summary>
    Private _alCategories As New ArrayList
    ''' <summary>
    ''' Cache behind ReservedTemplateNames, filled on the first read that finds it empty and not
    ''' rebuilt afterwards, even when LandUseTemplates is replaced.
    ''' </summary>
    Private _alReservedNames As New ArrayList
    ''' <summary>
    ''' Taken from the forms manager once in the constructor and used for every attribute and layer
    ''' lookup made while loading.
    ''' </summary>
    Private _Analysis As ICVAnalysis = Nothing
    Private _FormsManager As ICVFormsManager = Nothing
    ''' <summary>
    ''' Per-layer land-use state that loading fills and saving reads; created in the two-argument
    ''' constructor and replaceable through the public property.
    ''' </summary>
    Private _LandUseLayerList As LandUseLayerList
    ''' <summary>
    ''' Stays Nothing until LoadLandUseTemplates runs, which replaces it with a fresh list each
    ''' time.
    ''' </summary>
    Private _LandUseTemplates As LUDModelPropertiesList = Nothing
    ''' <summary>
    ''' Owner of LayerHash, the Hashtable that holds every setting read and written by this class.
    ''' </summary>
    Private _LUDTool As LUDDecisionTool = Nothing
    ''' <summary>
    ''' Set from the argument of SaveAnalysisSettings at the start of each save.
    ''' </summary>
    Private _SaveLayer As ICVLayer = Nothing

    ''' <summary>
    ''' The four shared setup keys sit in LayerHash beside the per-layer keys, which are layer ID
    ''' texts; editing the text of one of these makes values saved under the old text unreadable.
    ''' </summary>
    Friend Shared _sSETUP_PREDEFINED As String = "Land-Use Designer Setup: Load Predefined Models by Default?"
    ''' <summary>
    ''' Its value is the ID text of the last working layer, matched back to a layer by text
    ''' comparison when loading.
    ''' </summary>
    Friend Shared _sSETUP_WORKINGLAYER As String = "Land-Use Designer Setup: Last Working Layer"
    ''' <summary>
    ''' Written as True/False text during each save, depending on whether any layer lists a model.
    ''' </summary>
    Friend Shared _sSETUP_STATUS As String = "Land-Use Designer Status: Does the analysis contain at least one saved land-use model?"
    ''' <summary>
    ''' Its value is the layer list's SymbolizeLayer setting, read back with Convert.ToBoolean.
    ''' </summary>
    Friend Shared _sSETUP_SYMBOLIZE_LAYER As String = "Land-Use Designer Setup: Symbolize Layer"

    ''' <summary>
    ''' Name of the reserved land-use name parameter; through that parameter it also becomes the
    ''' item name inside each template's per-feature collection.
    ''' </summary>
    Private Const _sLANDUSENAME As String = "LU Land Use Name"
    ''' <summary>
    ''' Every private key from here down names one field in the saved hashtables, and the loaders
    ''' compare incoming keys with the same text, so editing a value leaves data written with the
    ''' old text unread for that field.
    ''' </summary>
    Private _sLUATTRIBUTECOLLECTION As String = "Land-Use Attribute Collection"
    Private _sLUAC_ATTRIBUTEID As String = "Land-Use Attribute Collection Attribute ID"
    Private _sLUAC_ATTRIBUTENAME As String = "Land-Use Attribute Collection Attribute Name"
    Private _sLUAC_AVGLAYER As String = "Average Values Across Entire Layer"
    Private _sLUAC_AVGLUS As String = "Average Values Across Land Uses"
    Private _sLUAC_SUMLAYER As String = "Sum Values Across Entire Layer"
    Private _sLUAC_SUMLUS As String = "Sum Values Across Land Uses"
    ''' <summary>
    ''' The five BOOL keys are layer-level flags, always written as True/False text and restored
    ''' only when present.
    ''' </summary>
    Private _sBOOL_PROCESSED As String = "This Land Use Layer has been processed at least once"
    Private _sBOOL_NEEDSPROCESSING As String = "Does This Land-Use Layer Need Processing?"
    Private _sBOOL_RETAINCHARTSETTINGS As String = "Will Chart Settings be Retained When a Land Use is Processed?"
    Private _sBOOL_STARTEDITSESSION As String = "Start Edit Session After Window Closes?"
    Private _sBOOL_PREDEFINEDCHECKED As String = "Land-Use Layer: Are Predefined Models Active for this Layer?"
    ''' <summary>
    ''' Key for the ArrayList of model hashtables in each layer entry; LoadAnalysisSettings casts it
    ''' without a presence check, relying on SaveAnalysisSettings always writing it, even when
    ''' empty.
    ''' </summary>
    Private _sLUMODELPROPLIST As String = "Land-Use Model Properties List"
    Private _sLUMP_MODELCHECKED As String = "Land-Use Model Selected?"
    Private _sLUMP_COMMAREA As String = "Land-Use Model Commercial Area Count"
    Private _sLUMP_COMMAREAUNITS As String = "Land-Use Model Commercial Area Units"
    Private _sLUMP_DEFAULTMODEL As String = "Land-Use Model Default Model?"
    Private _sLUMP_DUPERAREA As String = "Land-Use Model Dwelling Units / Area Value"
    Private _sLUMP_DUPERAREAUNITS As String = "Land-Use Model Dwelling Units / Area Units"
    Private _sLUMP_DUPERFEATURE As String = "Land-Use Model Dwelling Units / Feature"
    Private _sLUMP_EEPERFEATURE As String = "Land-Use Model Employees / Feature"
    ''' <summary>
    ''' The existing-buildings keys are written at layer level by SaveAnalysisSettings, not inside a
    ''' model entry, despite the LUMP prefix.
    ''' </summary>
    Private _sLUMP_EXISTINGBUILDINGSATTRIBUTEID As String = "Land-Use Layer Existing Buildings Attribute ID"
    Private _sLUMP_EXISTINGBUILDINGSLAYERID As String = "Land-Use Model Existing Buildings Layer ID"
    Private _sLUMP_EXISTINGBUILDINGSSET As String = "Land-Use Model Existing Buildings set by user?"
    Private _sLUMP_EXISTINGCOMMAREA As String = "Land-Use Model Existing Commercial Area Value"
    Private _sLUMP_EXISTINGCOMMAREAUNITS As String = "Land-Use Model Existing Commercial Area Units"
    Private _sLUMP_EXISTINGDUPERAREA As String = "Land-Use Model Existing Dwelling-Units / Area"
    Private _sLUMP_EXISTINGDUPERAREAUNITS As String = "Land-Use Model Existing Dwelling-Units / Area Units"
    Private _sLUMP_EXISTINGDUPERFEATURE As String = "Land-Use Model Existing Dwelling-Units / Feature"
    Private _sLUMP_EXISTINGEEPERFEATURE As String = "Land-Use Model Existing Employees / Feature"
    Private _sLUMP_EXISTINGFAR As String = "Land-Use Model Existing Floor Area Ratio (FAR)"
    Private _sLUMP_EXISTINGSPACEPEREE As String = "Land-Use Model Existing Space / Employee"
    Private _sLUMP_EXISTINGSPACEPEREEUNITS As String = "Land-Use Model Existing Space / Employee Units"
    Private _sLUMP_EXISTINGUSAGEMETHOD As String = "Land-Use Model Existing Buildings Usage Specfied By..."
    Private _sLUMP_FAR As String = "Land-Use Model Floor Area Ratio (FAR)"
    ''' <summary>
    ''' The model name key is read by LoadAnalysisSettings to name the model;
    ''' LoadLUDModelPropertiesItem ignores it.
    ''' </summary>
    Private _sLUMP_MODELNAME As String = "Land-Use Model Name"
    ''' <summary>
    ''' The four collection keys each hold a hashtable of items keyed by item name, produced by the
    ''' GetHash functions below.
    ''' </summary>
    Private _sLUMP_MODELPERFEATURECOLLECTION As String = "Land-Use Model Attribute Collection"
    Private _sLUMP_MODELDESCRIPTION As String = "Land-Use Model Description"
    Private _sLUMP_MODELPERAREACOLLECTION As String = "Land-Use Model Per Area Collection"
    Private _sLUMP_MODELPEREECOLLECTION As String = "Land-Use Model Per Employee Collection"
    Private _sLUMP_MODELPERHHCOLLECTION As String = "Land-Use Model Per Household Collection"
    ''' <summary>
    ''' A template is restored only when both this key and the template name key below are present.
    ''' </summary>
    Private _sLUMP_MODELTEMPLATE As String = "Land-Use Model Template"
    Private _sLUMP_MODELTEMPLATENAME As String = "Land-Use Model Template Name"
    Private _sLUMP_PERCOMMAREAUNITS As String = "Land-Use Model 'Per Commercial Area' Units"
    Private _sLUMP_SHOWADVANCED As String = "Land-Use Model: Show Advanced Density Settings?"
    Private _sLUMP_SPACEPEREE As String = "Land-Use Model Commercial Space / Employee"
    Private _sLUMP_SPACEPEREEUNITS As String = "Land-Use Model Commercial Space / Employee Units"
    Private _sLUMP_USAGEMETHOD As String = "Land-Use Model Usage Specified By..."
    ''' <summary>
    ''' MAI keys describe one per-feature item inside a model's per-feature hashtable; the MMI keys
    ''' further down describe one item in a per-DU, per-area or per-employee hashtable.
    ''' </summary>
    Private _sMAI_ATTRIBUTEDECIMALS As String = "Model-Attribute-Item Attribute Decimals"
    Private _sMAI_ATTRIBUTEDESCRIPTION As String = "Model-Attribute-Item Attribute Description"
    Private _sMAI_ATTRIBUTEID As String = "Model-Attribute-Item Attribute ID"
    Private _sMAI_ATTRIBUTELENGTH As String = "Model-Attribute-Item Attribute Length"
    Private _sMAI_ATTRIBUTEUNITS As String = "Model-Attribute-Item Attribute Units"
    Private _sMAI_ATTRIBUTEVALUE As String = "Model-Attribute-Item Attribute Value"
    Private _sMAI_CANSHIFT As String = "Model-Attribute-Item: Shiftable to Different Item Type?"
    Private _sMAI_CATEGORY As String = "Model-Attribute-Item Attribute Category"
    Private _sMAI_INCLUDEINMODEL As String = "Include Model-Attribute-Item in Land-Use Model?"
    Private _sMAI_LAYERID As String = "Model-Attribute-Item Attribute Layer ID"
    Private _sMAI_NAME As String = "Model-Attribute-Item Name"
    Private _sMAI_REQUIRED As String = "Model-Attribute-Item Required for Model?"
    Private _sMAI_VALUETYPE As String = "Model-Attribute-Item Attribute Value Type"
    Private _sMMI_ATTRIBUTEDECIMALS As String = "Model-Meta-Item Attribute Decimals"
    Private _sMMI_ATTRIBUTEDESCRIPTION As String = "Model-Meta-Item Attribute Description"
    Private _sMMI_ATTRIBUTELENGTH As String = "Model-Meta-Item Attribute Length"
    Private _sMMI_ATTRIBUTEUNITS As String = "Model-Meta-Item Attribute Units"
    Private _sMMI_ATTRIBUTEVALUE As String = "Model-Meta-Item Attribute Value"
    Private _sMMI_CANSHIFT As String = "Model-Meta-Item: Shiftable to Different Item Type?"
    Private _sMMI_CATEGORY As String = "Model-Meta-Item Attribute Category"
    Private _sMMI_INCLUDEINMODEL As String = "Include Model-Meta-Item in Land-Use Model?"
    Private _sMMI_ISFORMULABASED As String = "Is the Model-Meta-Item Based Upon a Formula?"
    Private _sMMI_LAYERID As String = "Model-Meta-Item Layer ID"
    Private _sMMI_NAME As String = "Model-Meta-Item Name"
    ''' <summary>
    ''' When a totals attribute ID resolves on load, the live attribute's values override the five
    ''' descriptive totals fields that follow.
    ''' </summary>
    Private _sMMI_TOTALSATTRID As String = "Model-Meta-Item Totals Attribute ID"
    Private _sMMI_TOTALSCATEGORY As String = "Model-Meta-Item Totals Attribute Category"
    Private _sMMI_TOTALSDECIMALS As String = "Model-Meta-Item Totals Attribute Decimals"
    Private _sMMI_TOTALSDESCRIPTION As String = "Model-Meta-Item Totals Attribute Description"
    Private _sMMI_TOTALSNAME As String = "Model-Meta-Item Totals Attribute Name"
    Private _sMMI_TOTALSUNITS As String = "Model-Meta-Item Totals Attribute Units"
    Private _sMMI_VALUETYPE As String = "Model-Meta-Item Value Type"

    Public Shared MAX_NAME_LENGTH As Integer = 32

    ''' <summary>
    ''' Template names double as keys of the template value table in LoadLandUseTemplates, as the
    ''' template model names, and as the value stored in each template's land-use name item.
    ''' </summary>
    Public Shared _sTEMPLATE_COMMERCIALRETAIL As String = "LU Commercial"
    Public Shared _sTEMPLATE_GOVERNMENT As String = "LU Government"
    Public Shared _sTEMPLATE_INDUSTRIAL As String = "LU Industrial"
    Public Shared _sTEMPLATE_MIXEDUSE As String = "LU Mixed Use"
    Public Shared _sTEMPLATE_OFFICE As String = "LU Office"
    Public Shared _sTEMPLATE_PARKSREC As String = "LU Parks and Rec"
    Public Shared _sTEMPLATE_RESHIGHDENSITY As String = "LU Res High Density"
    Public Shared _sTEMPLATE_RESLOWDENSITY As String = "LU Res Low Density"
    Public Shared _sTEMPLATE_RESMEDDENSITY As String = "LU Res Med Density"
    Public Shared _sTEMPLATE_RURAL As String = "LU Rural"

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Leaves the forms manager, analysis, decision tool and layer list unset; the loading and
    ''' saving methods dereference these, so they need the two-argument constructor.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal FormsManager As ICVFormsManager, ByVal aDecisionTool As LUDDecisionTool)
        Me.New()
        _FormsManager = FormsManager
        ' The analysis is read once here and kept in _Analysis for all later lookups.
        _Analysis = _FormsManager.Analysis
        _LUDTool = aDecisionTool
        ' Built after the field assignment above because the FormsManager property it reads
        ' returns that field.
        _LandUseLayerList = New LandUseLayerList(Me.FormsManager)
    End Sub

#End Region

#Region "Properties"

    ''' <summary>Land Use Categories collection.</summary>
    Public ReadOnly Property Categories() As ArrayList
        Get
            ' Returns the live list, so a caller that adds to it changes this manager's copy.
            Return _alCategories
        End Get
    End Property

    ''' <summary>Landuse Layer list contained in the designer analysis.</summary>
    Public Property LandUseLayerList() As LandUseLayerList
        Get
            Return _LandUseLayerList
        End Get
        Set(ByVal Value As LandUseLayerList)
            _LandUseLayerList = Value
        End Set
    End Property

    ''' <summary>All available land-use model prototypes.</summary>
    Public Property LandUseTemplates() As LUDModelPropertiesList
        Get
            Return _LandUseTemplates
        End Get
        Set(ByVal Value As LUDModelPropertiesList)
            _LandUseTemplates = Value
        End Set
    End Property

    ''' <summary>
    ''' Filled lazily by ReservedPerFeatureList; all four reserved lists hold the same
    ''' AttributeParams instances that LoadLandUseTemplates uses as hashtable keys.
    ''' </summary>
    Private _ReservedMiscList As New AttributeParamsList

    ''' <summary>
    ''' Each AttributeParams below is built, with its category and description loaded from
    ''' resources, every time an instance is constructed, before the constructor body runs.
    ''' </summary>
    Private _PARAM_MISC_LANDUSENAME As AttributeParams = New AttributeParams(_sLANDUSENAME, ecv_ValueType.String, "", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_MISC_LANDUSENAME_Description"), 0, "", False, 50, True)
    Private _PARAM_MISC_LBCSFUNCTION As AttributeParams = New AttributeParams("LU LBCS Function", ecv_ValueType.String, "", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_MISC_LBCS_FUNCTION_Description"), 0, "", False, 5)
    Private _PARAM_MISC_LBCSACTIVITY As AttributeParams = New AttributeParams("LU LBCS Activity", ecv_ValueType.String, "", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_MISC_LBCS_ACTIVITY_Description"), 0, "", False, 5)
    ''' <summary>
    ''' The density, FAR and employee-space parameters are in no reserved list; LoadLandUseTemplates
    ''' uses them only as lookup keys to fill a template's DUPerArea, FAR and SpacePerEE.
    ''' </summary>
    Private _PARAM_MISC_DUPERACRE As AttributeParams = New AttributeParams("LU Dwelling Density", ecv_ValueType.Number, "du / acre", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_MISC_DUPERACRE_Description"), 2, "", False)
    Private _PARAM_MISC_FAR As AttributeParams = New AttributeParams("LU FAR", ecv_ValueType.Number, "far", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_MISC_FAR_Description"), 2, "", False)
    Private _PARAM_MISC_SQFTPEREE As AttributeParams = New AttributeParams("LU Employee Density", ecv_ValueType.Number, "sq ft / ee", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_PERAREA_SQFTPEREE_Description"), 2, "", False)

    ''' <summary>Collection of reserved miscellaneous attribute parameters.</summary>
    Public ReadOnly Property ReservedPerFeatureList() As AttributeParamsList
        Get
            ' Filled on the first read that finds the list empty; later reads return the same list
            ' with the same three entries in the order land-use name, LBCS function, LBCS
            ' activity.
            If _ReservedMiscList.Count = 0 Then
                _ReservedMiscList.Add(_PARAM_MISC_LANDUSENAME)
                _ReservedMiscList.Add(_PARAM_MISC_LBCSFUNCTION)
                _ReservedMiscList.Add(_PARAM_MISC_LBCSACTIVITY)
            End If
            Return _ReservedMiscList
        End Get
    End Property

    Private _ReservedPerCAList As New AttributeParamsList

    Private _PARAM_PERAREA_TAXPERSQFT As AttributeParams = New AttributeParams("LU Com Tax Rate", ecv_ValueType.Number, "dollars / sq ft", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_PERAREA_TAXPERSQFT_Description"), 2, "", False, 50, False, "LU Com Taxes", "dollars", 0)

    ''' <summary>Collection of reserved per floor area attribute parameters.</summary>
    Public ReadOnly Property ReservedPerCAList() As AttributeParamsList
        Get
            ' Lazily filled with the single per-floor-area tax parameter on the first read.
            If _ReservedPerCAList.Count = 0 Then
                _ReservedPerCAList.Add(_PARAM_PERAREA_TAXPERSQFT)
            End If
            Return _ReservedPerCAList
        End Get
    End Property

    Private _ReservedPerEEList As New AttributeParamsList

    Private _PARAM_PEREE_H2OPERDAYPEREE As AttributeParams = New AttributeParams("LU EE Water Use", ecv_ValueType.Number, "gallons / day / ee", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_PERAREA_H2OPERDAYPEREE_Description"), 2, "", False, 50, False, "LU Com Water Use", "gallons / day", 0)
    Private _PARAM_PEREE_VTDPEREE As AttributeParams = New AttributeParams("LU EE VTD", ecv_ValueType.Number, "vtd / ee", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_PERAREA_VTDPEREE_Description"), 2, "", False, 50, False, "LU Com VTD", "vtd", 0)
    Private _PARAM_PEREE_WWPERDAYPEREE As AttributeParams = New AttributeParams("LU EE Waste Water", ecv_ValueType.Number, "gallons / day / ee", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_PERAREA_WWPERDAYPEREE_Description"), 2, "", False, 50, False, "LU Com Waste Water", "gallons / day", 0)

    ''' <summary>Collection of reserved per employee attribute parameters.</summary>
    Public ReadOnly Property ReservedPerEEList() As AttributeParamsList
        Get
            ' Lazily filled on first read with the water, trips and waste-water parameters, in
            ' that order.
            If _ReservedPerEEList.Count = 0 Then
                _ReservedPerEEList.Add(_PARAM_PEREE_H2OPERDAYPEREE)
                _ReservedPerEEList.Add(_PARAM_PEREE_VTDPEREE)
                _ReservedPerEEList.Add(_PARAM_PEREE_WWPERDAYPEREE)
            End If
            Return _ReservedPerEEList
        End Get
    End Property

    Private _ReservedPerHHList As New AttributeParamsList

    Private _PARAM_PERHH_PERSONSPERDU As AttributeParams = New AttributeParams("LU Residents per DU", ecv_ValueType.Number, "residents / du", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_PERHH_PERSONSPERDU_Description"), 2, "", False, 50, False, "LU Residents", "residents", 0)
    Private _PARAM_PERHH_STUDENTSPERDU As AttributeParams = New AttributeParams("LU Children per DU", ecv_ValueType.Number, "children / du", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_PERHH_STUDENTSPERDU_Description"), 2, "", False, 50, False, "LU Children", "school children", 0)
    Private _PARAM_PERHH_H2OPERDAYPERDU As AttributeParams = New AttributeParams("LU Water Use per DU", ecv_ValueType.Number, "gallons / day / du", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_PERHH_H2OPERDAYPERDU_Description"), 2, "", False, 50, False, "LU Res Water Use", "gallons / day", 0)
    Private _PARAM_PERHH_TAXPERDU As AttributeParams = New AttributeParams("LU Tax Rate per DU", ecv_ValueType.Number, "dollars / du", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_PERHH_TAXPERDU_Description"), 2, "", False, 50, False, "LU Res Taxes", "dollars", 0)
    Private _PARAM_PERHH_VTDPERDU As AttributeParams = New AttributeParams("LU VTD per DU", ecv_ValueType.Number, "vtd / du", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_PERHH_VTDPERDU_Description"), 2, "", False, 50, False, "LU Res VTD", "vtd", 0)
    Private _PARAM_PERHH_WWPERDAYPERDU As AttributeParams = New AttributeParams("LU Waste Water per DU", ecv_ValueType.Number, "gallons / day / du", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_PERHH_WWPERDAYPERDU_Description"), 2, "", False, 50, False, "LU Res Waste Water", "gallons", 0)

    ''' <summary>Collection of reserved per household attribute parameters.</summary>
    Public ReadOnly Property ReservedPerHHList() As AttributeParamsList
        Get
            ' Lazily filled on first read with the six per-dwelling-unit parameters in the order
            ' shown.
            If _ReservedPerHHList.Count = 0 Then
                _ReservedPerHHList.Add(_PARAM_PERHH_PERSONSPERDU)
                _ReservedPerHHList.Add(_PARAM_PERHH_STUDENTSPERDU)
                _ReservedPerHHList.Add(_PARAM_PERHH_H2OPERDAYPERDU)
                _ReservedPerHHList.Add(_PARAM_PERHH_TAXPERDU)
                _ReservedPerHHList.Add(_PARAM_PERHH_VTDPERDU)
                _ReservedPerHHList.Add(_PARAM_PERHH_WWPERDAYPERDU)
            End If
            Return _ReservedPerHHList
        End Get
    End Property

    ''' <summary>Collection of reserved land-use model names.</summary>
    Public ReadOnly Property ReservedTemplateNames() As ArrayList
        Get
            ' Built on the first read that finds the cache empty, so LoadLandUseTemplates must
            ' have run first; while LandUseTemplates is Nothing the For Each throws. An empty
            ' template list leaves the cache empty, so the next read tries again, and a repeated
            ' template name is stored once.
            If _alReservedNames.Count <= 0 Then
                For Each aLUProp As LUDModelProperties In LandUseTemplates
                    If Not _alReservedNames.Contains(aLUProp.Name) Then _alReservedNames.Add(aLUProp.Name)
                Next
            End If
            Return _alReservedNames
        End Get
    End Property

#End Region

#Region "Property Procedures"

    Private ReadOnly Property Analysis() As ICVAnalysis
        Get
            Return _Analysis
        End Get
    End Property

    Private ReadOnly Property DecisionTool() As LUDDecisionTool
        Get
            Return _LUDTool
        End Get
    End Property

    Private ReadOnly Property FormsManager() As ICVFormsManager
        Get
            Return _FormsManager
        End Get
    End Property

    Private Function GetLandUseLayer(ByVal aLayer As ICVLayer) As LandUseLayer
        ' Maps an analysis layer to its land-use state through the shared layer list.
        Return LandUseLayerList.GetLandUseLayer(aLayer)
    End Function

    Private Function GetModelNames(ByVal aLayer As ICVLayer) As ArrayList
        Dim alNames As New ArrayList
        ' Names come in the order of the layer's model list, and the result is a new list the
        ' caller may change freely.
        For Each lup As LUDModelProperties In GetLandUseLayer(aLayer).LUDModelPropList
            alNames.Add(lup.Name)
        Next
        Return alNames
    End Function

    Private Function GetUniqueModelNames(ByVal aLayer As ICVLayer) As ArrayList
        ' Returns another new ArrayList with the same names in the same order.
        Return New ArrayList(GetModelNames(aLayer))
    End Function

    Private Property SaveLayer() As ICVLayer
        Get
            Return _SaveLayer
        End Get
        Set(ByVal Value As ICVLayer)
            _SaveLayer = Value
        End Set
    End Property

#End Region

#Region "Methods - Public"

#Region "Loading"

    ''' <summary>Load all land use settings from the decision tool into the land use environment.</summary>
    Public Sub LoadLandUseSettings()
        ' Runs in this order: category names, then the ten predefined templates, then the saved
        ' per-layer settings. LoadAnalysisCategories has no error handler, so an exception there
        ' reaches the caller and the other two steps do not run; those two report their own
        ' errors.
        Me.LoadAnalysisCategories()
        Me.LoadLandUseTemplates()
        Me.LoadAnalysisSettings()
    End Sub

#End Region

#Region "Saving"

    ''' <summary>
    ''' Rebuilds the contents of DecisionTool.LayerHash from the current state: setup keys first,
    ''' then one nested Hashtable per land-use layer keyed by its layer ID text. The same LayerHash
    ''' object is reused, so any holder of a reference sees the new contents.
    ''' </summary>
    Public Sub SaveAnalysisSettings(ByVal aSaveLayer As ICVLayer)
        Try
            Dim bHasModels As Boolean = False
            Dim htLayer As Hashtable = Nothing
            Dim alLayerProps As ArrayList = Nothing
            Dim htLayerAttrItems As Hashtable = Nothing
            Dim htLUMP As Hashtable = Nothing
            Dim alLUMP As ArrayList = Nothing

            ' clear the hash table in preparation for a save
            DecisionTool.LayerHash.Clear()
            ' Stored as the property value rather than text; the loader reads it with
            ' Convert.ToBoolean, which accepts either a Boolean or True/False text.
            DecisionTool.LayerHash(_sSETUP_PREDEFINED) = LandUseLayerList.PredefinedChecked

            SaveLayer = aSaveLayer
            ' Stored as the layer ID text; the loader finds the layer again by comparing each
            ' layer's ID.ToString() with it, so both sides use the same Guid format.
            If Not LandUseLayerList.LastWorkingLayer Is Nothing Then DecisionTool.LayerHash(_sSETUP_WORKINGLAYER) = LandUseLayerList.LastWorkingLayer.ID.ToString()

            bHasModels = False
            ' bHasModels becomes True as soon as one layer lists at least one model, and the scan
            ' stops there.
            For Each aLayer As ICVLayer In LandUseLayerList.GetLayers()
                If LandUseLayerList.GetLandUseLayer(aLayer).LUDModelPropList.Count > 0 Then
                    bHasModels = True
                    Exit For
                End If
            Next

            ' Written as True/False text.
            DecisionTool.LayerHash(_sSETUP_STATUS) = bHasModels.ToString()
            DecisionTool.LayerHash(_sSETUP_SYMBOLIZE_LAYER) = LandUseLayerList.SymbolizeLayer

            ' Entries whose Layer is Nothing are skipped and get no key, so their settings are not
            ' saved.
            For Each aLandUseLayer As LandUseLayer In LandUseLayerList
                If Not aLandUseLayer.Layer Is Nothing Then
                    htLayer = New Hashtable

                    alLUMP = New ArrayList
                    For Each aModelProperty As LUDModelProperties In aLandUseLayer.LUDModelPropList
                        ' Default models are written only when checked, and every other model is
                        ' written whatever its checked state; e.g. a default model with Checked
                        ' False is omitted, while a user model with Checked False is written with
                        ' its flag.
                        If Not aModelProperty.DefaultModel OrElse aModelProperty.Checked Then
                            htLUMP = New Hashtable
                            ' Each model gets its own fresh Hashtable because
                            ' SaveLUDModelProperties uses Add, which throws on a key already
                            ' present.
                            SaveLUDModelProperties(htLUMP, aModelProperty)
                            alLUMP.Add(htLUMP)
                        End If
                    Next
                    htLayer.Add(_sLUMODELPROPLIST, alLUMP)

                    alLayerProps = New ArrayList
                    For Each aItem As LandUseAttributeItem In aLandUseLayer.LUAttributeCollection
                        htLayerAttrItems = New Hashtable
                        ' The attribute ID is recorded only for items bound to an attribute; the
                        ' name and the four summary flags are always written as text, which the
                        ' loader parses without checking for the keys.
                        If Not aItem.Attribute() Is Nothing Then htLayerAttrItems.Add(_sLUAC_ATTRIBUTEID, aItem.Attribute().ID.ToString())
                        htLayerAttrItems.Add(_sLUAC_ATTRIBUTENAME, aItem.AttributeName)
                        htLayerAttrItems.Add(_sLUAC_AVGLAYER, aItem.Summary_LayerAvg.ToString())
                        htLayerAttrItems.Add(_sLUAC_AVGLUS, aItem.Summary_LUsAvg.ToString())
                        htLayerAttrItems.Add(_sLUAC_SUMLAYER, aItem.Summary_LayerSum.ToString())
                        htLayerAttrItems.Add(_sLUAC_SUMLUS, aItem.Summary_LUsSum.ToString())
                        alLayerProps.Add(htLayerAttrItems)
                    Next
                    htLayer.Add(_sLUATTRIBUTECOLLECTION, alLayerProps)

                    ' The set flag and buildings layer ID are written only when a buildings layer
                    ' is chosen, and the attribute ID and usage mode only when an attribute is
                    ' chosen as well; the loader reads usage mode and the existing-value keys only
                    ' inside its buildings-layer branch.
                    If Not aLandUseLayer.ExistingBuildingsLayer Is Nothing Then
                        Dim bSetFlag As Boolean = True
                        htLayer.Add(_sLUMP_EXISTINGBUILDINGSSET, bSetFlag.ToString())
                        htLayer.Add(_sLUMP_EXISTINGBUILDINGSLAYERID, aLandUseLayer.ExistingBuildingsLayer.ID.ToString())
                        If Not aLandUseLayer.ExistingBuildingsAttribute Is Nothing Then
                            htLayer.Add(_sLUMP_EXISTINGBUILDINGSATTRIBUTEID, aLandUseLayer.ExistingBuildingsAttribute.ID.ToString())
                            ' The usage mode enum is stored as its integer text and cast back on
                            ' load.
                            htLayer.Add(_sLUMP_EXISTINGUSAGEMETHOD, Convert.ToInt32(aLandUseLayer.UsageMode).ToString())
                        End If
                    End If
                    ' Existing values are written only when non-empty and their units only when
                    ' set, so on load an absent key leaves the land-use layer's current value.
                    If aLandUseLayer.ExistingCommArea <> "" Then htLayer.Add(_sLUMP_EXISTINGCOMMAREA, aLandUseLayer.ExistingCommArea)
                    If Not aLandUseLayer.ExistingCommArea_Units Is Nothing Then htLayer.Add(_sLUMP_EXISTINGCOMMAREAUNITS, aLandUseLayer.ExistingCommArea_Units.Name)
                    If aLandUseLayer.ExistingDUPerFeature <> "" Then htLayer.Add(_sLUMP_EXISTINGDUPERFEATURE, aLandUseLayer.ExistingDUPerFeature)
                    If aLandUseLayer.ExistingEEPerFeature <> "" Then htLayer.Add(_sLUMP_EXISTINGEEPERFEATURE, aLandUseLayer.ExistingEEPerFeature)
                    If aLandUseLayer.ExistingDUPerArea <> "" Then htLayer.Add(_sLUMP_EXISTINGDUPERAREA, aLandUseLayer.ExistingDUPerArea)
                    If Not aLandUseLayer.ExistingDUPerArea_Units Is Nothing Then htLayer.Add(_sLUMP_EXISTINGDUPERAREAUNITS, aLandUseLayer.ExistingDUPerArea_Units.Name)
                    If aLandUseLayer.ExistingFAR <> "" Then htLayer.Add(_sLUMP_EXISTINGFAR, aLandUseLayer.ExistingFAR)
                    If aLandUseLayer.ExistingSpacePerEE <> "" Then htLayer.Add(_sLUMP_EXISTINGSPACEPEREE, aLandUseLayer.ExistingSpacePerEE)
                    If Not aLandUseLayer.ExistingSpacePerEE_Units Is Nothing Then htLayer.Add(_sLUMP_EXISTINGSPACEPEREEUNITS, aLandUseLayer.ExistingSpacePerEE_Units.Name)

                    ' Always written as True/False text and read back with Boolean.Parse when the
                    ' key is present.
                    htLayer.Add(_sBOOL_STARTEDITSESSION, aLandUseLayer.StartEditSession.ToString())
                    htLayer.Add(_sBOOL_PROCESSED, aLandUseLayer.Processed.ToString())
                    htLayer.Add(_sBOOL_NEEDSPROCESSING, aLandUseLayer.NeedsProcessing.ToString())
                    htLayer.Add(_sBOOL_RETAINCHARTSETTINGS, aLandUseLayer.RetainChartSettings.ToString())
                    htLayer.Add(_sBOOL_PREDEFINEDCHECKED, aLandUseLayer.ShowPredefined.ToString())

                    ' The indexer is used rather than Add, so a second land-use layer with the
                    ' same layer ID overwrites the first entry.
                    DecisionTool.LayerHash(aLandUseLayer.Layer.ID.ToString()) = htLayer
                End If
            Next

        Catch Exc As Exception
            ' After a failure LayerHash keeps only what was written before it, since it was
            ' cleared at the start.
            CVError.ShowError(FormsManager.AppWindow, LUDResourceLoader.LoadString("err_DataManager_SaveAnalysisSettings"), Exc, ecv_ErrorLevel.Critical)
        End Try
    End Sub

#End Region

#End Region

#Region "Methods - Private"

    Private Sub AddTemplatePerFeatureItem(ByVal aParam As AttributeParams, ByVal htValues As Hashtable, ByVal theCollection As ModelPerFeatureCollection)
        Try
            Dim PerItem As ModelAttrItem = Nothing
            Dim sModelValue As String = ""
            If aParam.ValueType <> ecv_ValueType.Boolean Then
                Select Case aParam.ValueType
                    Case ecv_ValueType.Number
                        ' E.g. the Integer 750 becomes "750" and the Double 2.2 becomes "2.2"; the
                        ' text uses the current culture's number format.
                        sModelValue = Convert.ToDouble(htValues(aParam)).ToString()
                    Case ecv_ValueType.String, ecv_ValueType.Number
                        sModelValue = Convert.ToString(htValues(aParam))
                End Select
                ' An item already present under the parameter's name has only its Value replaced;
                ' otherwise a new item built from the parameter is added.
                If theCollection.ContainsItem(aParam.Name) Then
                    PerItem = theCollection.GetItem(aParam.Name)
                    PerItem.Value = sModelValue
                Else
                    PerItem = New ModelAttrItem(aParam)
                    PerItem.Value = sModelValue
                    theCollection.Add(PerItem)
                End If
            End If
        Catch Exc As Exception
            ' The error text names the parameter whose value could not be converted or stored.
            CVError.ShowError(FormsManager.AppWindow, LUDResourceLoader.CreateString("err_DataManager_AddTemplatePerFeatureItem", aParam.Name), Exc, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Same conversion and update-or-add rule as AddTemplatePerFeatureItem, applied to a per-DU,
    ''' per-area or per-employee collection holding ModelMetaItem items.
    ''' </summary>
    Private Sub AddTemplateMetaItem(ByVal aParam As AttributeParams, ByVal htValues As Hashtable, ByVal theCollection As ModelMetaCollection)
        Try
            Dim MetaItem As ModelMetaItem = Nothing
            Dim sModelValue As String = ""
            If aParam.ValueType <> ecv_ValueType.Boolean Then
                Select Case aParam.ValueType
                    Case ecv_ValueType.Number
                        sModelValue = Convert.ToDouble(htValues(aParam)).ToString()
                    Case ecv_ValueType.String, ecv_ValueType.Number
                        sModelValue = Convert.ToString(htValues(aParam))
                End Select
                If theCollection.ContainsItem(aParam.Name) Then
                    MetaItem = theCollection.GetItem(aParam.Name)
                    MetaItem.Value = sModelValue
                Else
                    MetaItem = New ModelMetaItem(aParam)
                    MetaItem.Value = sModelValue
                    theCollection.Add(MetaItem)
                End If
            End If
        Catch Exc As Exception
            CVError.ShowError(FormsManager.AppWindow, LUDResourceLoader.CreateString("err_DataManager_AddTemplateMetaItem", aParam.Name), Exc, ecv_ErrorLevel.Critical)
        End Try
    End Sub

#Region "Loading"

#Region "ModelPerFeatureCollection"

    Private Sub LoadModelPerFeatureCollection(ByVal htLUModelPerFeatureCollection As Hashtable, ByVal aModelProp As LUDModelProperties)
        ' Loads with no layer, so entries saved with an attribute ID produce no item and the other
        ' named entries become unbound items.
        Me.LoadModelPerFeatureCollection(htLUModelPerFeatureCollection, aModelProp, Nothing)
    End Sub

    ''' <summary>Convert a model per feature collection hash table into model property values.</summary>
    Private Sub LoadModelPerFeatureCollection(ByVal htLUModelPerFeatureCollection As Hashtable, ByVal aModelProp As LUDModelProperties, ByVal aLayer As ICVLayer)
        Try
            Dim aModelPerFeatureItem As ModelAttrItem = Nothing
            Dim PerItem As ModelAttrItem = Nothing
            ' Items are merged into the model's existing per-feature collection rather than into a
            ' new one, so items already there are updated in place.
            Dim Collection As ModelPerFeatureCollection = aModelProp.ModelPerFeatureCollection
            Dim attrID As ICVAttribute = Nothing

            ' An empty hashtable changes nothing.
            If htLUModelPerFeatureCollection.Count > 0 Then
                Dim bCanShift As Boolean = False
                Dim bIncludeInModel As Boolean = False
                Dim bRequired As Boolean = False
                Dim iDecimals As Integer = 0
                Dim iLength As Integer = 0
                Dim htItem As Hashtable = Nothing
                Dim VType As ecv_ValueType = Nothing
                Dim sAttrId As String = Nothing
                Dim sLayerId As String = Nothing
                Dim sDefaultValue As String = Nothing
                Dim sDesc As String = Nothing
                Dim sName As String = Nothing
                Dim sUnits As String = Nothing
                Dim sCategory As String = Nothing

                ' Each key is an item name, and each value is the hashtable
                ' GetHash_ModelPerFeatureCollection wrote for that item.
                For Each sName In htLUModelPerFeatureCollection.Keys
                    htItem = CType(htLUModelPerFeatureCollection(sName), Hashtable)
                    ' Defaults are reset for every item, so a field missing from one entry gets
                    ' these values rather than the previous item's: not included, shiftable, not
                    ' required, length 50, 2 decimals, Number type, empty text fields.
                    bIncludeInModel = False
                    bCanShift = True
                    bRequired = False
                    iLength = 50
                    iDecimals = 2
                    sDesc = ""
                    sAttrId = ""
                    sDefaultValue = ""
                    sLayerId = ""
                    sUnits = ""
                    sCategory = ""
                    VType = ecv_ValueType.Number

                    ' Unknown keys are ignored, and a malformed boolean or integer throws and ends
                    ' the whole collection through the outer handler, keeping the items loaded
                    ' before it.
                    For Each sID As String In htItem.Keys
                        If sID = _sMAI_ATTRIBUTEID Then
                            sAttrId = Convert.ToString(htItem(_sMAI_ATTRIBUTEID))
                        ElseIf sID = _sMAI_LAYERID Then
                            sLayerId = Convert.ToString(htItem(_sMAI_LAYERID))
                        ElseIf sID = _sMAI_ATTRIBUTEVALUE Then
                            sDefaultValue = Convert.ToString(htItem(_sMAI_ATTRIBUTEVALUE))
                        ElseIf sID = _sMAI_INCLUDEINMODEL Then
                            ' Boolean.Parse accepts the True/False text written by the save side,
                            ' case ignored.
                            bIncludeInModel = Boolean.Parse(Convert.ToString(htItem(_sMAI_INCLUDEINMODEL)))
                        ElseIf sID = _sMAI_VALUETYPE Then
                            ' The value type is stored as the enum's integer text and cast back;
                            ' the cast does not check that the number is a defined member.
                            VType = CType(Integer.Parse(Convert.ToString(htItem(_sMAI_VALUETYPE))), ecv_ValueType)
                        ElseIf sID = _sMAI_ATTRIBUTEUNITS Then
                            sUnits = Convert.ToString(htItem(_sMAI_ATTRIBUTEUNITS))
                        ElseIf sID = _sMAI_CATEGORY Then
                            sCategory = Convert.ToString(htItem(_sMAI_CATEGORY))
                        ElseIf sID = _sMAI_CANSHIFT Then
                            bCanShift = Boolean.Parse(Convert.ToString(htItem(_sMAI_CANSHIFT)))
                        ElseIf sID = _sMAI_ATTRIBUTELENGTH Then
                            iLength = Integer.Parse(Convert.ToString(htItem(_sMAI_ATTRIBUTELENGTH)))
                            ' Lengths outside 0..255 fall back to 50; e.g. 300 becomes 50, while 0
                            ' and 255 are kept.
                            If iLength < 0 OrElse iLength > 255 Then iLength = 50
                        ElseIf sID = _sMAI_ATTRIBUTEDECIMALS Then
                            iDecimals = Integer.Parse(Convert.ToString(htItem(_sMAI_ATTRIBUTEDECIMALS)))
                            ' Negative decimal counts fall back to 2; there is no upper bound.
                            If iDecimals < 0 Then iDecimals = 2
                        ElseIf sID = _sMAI_ATTRIBUTEDESCRIPTION Then
                            sDesc = Convert.ToString(htItem(_sMAI_ATTRIBUTEDESCRIPTION))
                        ElseIf sID = _sMAI_REQUIRED Then
                            bRequired = Boolean.Parse(Convert.ToString(htItem(_sMAI_REQUIRED)))
                        End If
                    Next

                    aModelPerFeatureItem = Nothing
                    ' Boolean items are never created; for the rest the first matching case below
                    ' decides what kind of item, if any, is built.
                    If Not VType = ecv_ValueType.Boolean Then
                        If sAttrId <> "" Then
                            ' GetByID gives Nothing for an attribute no longer in the analysis. A
                            ' found attribute yields an attribute-bound item only when aLayer is
                            ' given and the attribute lies on it; found on another layer, or with
                            ' no aLayer, it yields no item.
                            attrID = Analysis.Attributes.GetByID(New Guid(sAttrId))
                            If Not attrID Is Nothing AndAlso Not aLayer Is Nothing AndAlso attrID.Layer Is aLayer Then
                                aModelPerFeatureItem = New ModelAttrItem(attrID, bIncludeInModel, sDefaultValue, bCanShift, bRequired)
                            ElseIf attrID Is Nothing AndAlso sName <> "" AndAlso Not aLayer Is Nothing AndAlso aLayer.ID = New Guid(sLayerId) Then
                                aModelPerFeatureItem = New ModelAttrItem(sName, aLayer, VType, bIncludeInModel, sDefaultValue, sUnits, sCategory, bCanShift, iLength, iDecimals, sDesc, bRequired)
                            End If
                        ElseIf sName <> "" AndAlso Not aLayer Is Nothing AndAlso sLayerId <> "" AndAlso aLayer.ID = New Guid(sLayerId) Then
                            aModelPerFeatureItem = New ModelAttrItem(sName, aLayer, VType, bIncludeInModel, sDefaultValue, sUnits, sCategory, bCanShift, iLength, iDecimals, sDesc, bRequired)
                        ElseIf sName <> "" Then
                            aModelPerFeatureItem = New ModelAttrItem(sName, VType, bIncludeInModel, sDefaultValue, sUnits, sCategory, bCanShift, iLength, iDecimals, sDesc, bRequired)
                        End If
                    End If

                    ' The name's membership in all four collections is recorded before the new
                    ' item is added, then each meta collection holding the name is resolved
                    ' against the per-feature one.
                    If Not aModelPerFeatureItem Is Nothing Then
                        Dim aMetaItem As ICVLUDModelItem = Nothing
                        Dim bIsModelPerFeature As Boolean = False
                        Dim bIsModelPerAC As Boolean = False
                        Dim bIsModelPerHH As Boolean = False
                        Dim bIsModelPerEE As Boolean = False

                        If Collection.ContainsItem(aModelPerFeatureItem.Name) Then bIsModelPerFeature = True
                        If aModelProp.ModelPerDUCollection.ContainsItem(aModelPerFeatureItem.Name) Then bIsModelPerHH = True
                        If aModelProp.ModelPerAreaCollection.ContainsItem(aModelPerFeatureItem.Name) Then bIsModelPerAC = True
                        If aModelProp.ModelPerEECollection.ContainsItem(aModelPerFeatureItem.Name) Then bIsModelPerEE = True

                        ' if item already exists in the collection, get it and set its value
                        If bIsModelPerFeature Then
                            PerItem = Collection.GetItem(aModelPerFeatureItem.Name)
                            ' Same value type: the existing item keeps its place and takes the
                            ' loaded include flag and value. Different type: the loaded item is
                            ' added only after ResetName returns True, and is dropped otherwise.
                            If PerItem.ValueType = aModelPerFeatureItem.ValueType Then
                                PerItem.IncludeInModel = aModelPerFeatureItem.IncludeInModel
                                PerItem.Value = aModelPerFeatureItem.Value
                            Else
                                ' reset the name of the per item in this collection and add the new value to it
                                If aModelPerFeatureItem.ResetName() Then Collection.Add(aModelPerFeatureItem)
                            End If
                        Else
                            Collection.Add(aModelPerFeatureItem)
                        End If

                        ' A per-DU item of the same name that can shift and has the same type
                        ' gives way and is removed. Otherwise the per-DU item is renamed; if that
                        ' fails, the name is removed from the per-feature, per-area and
                        ' per-employee collections, so it stays only in per-DU.
                        If bIsModelPerHH Then
                            aMetaItem = aModelProp.ModelPerDUCollection.GetItem(aModelPerFeatureItem.Name)
                            If aMetaItem.CanShift AndAlso aMetaItem.ValueType = aModelPerFeatureItem.ValueType Then
                                aModelProp.ModelPerDUCollection.RemoveItem(aModelPerFeatureItem.Name)
                            Else
                                If Not aMetaItem.ResetName() Then
                                    If Collection.ContainsItem(aModelPerFeatureItem.Name) Then Collection.RemoveItem(aModelPerFeatureItem.Name)
                                    If aModelProp.ModelPerAreaCollection.ContainsItem(aModelPerFeatureItem.Name) Then aModelProp.ModelPerAreaCollection.RemoveItem(aModelPerFeatureItem.Name)
                                    If aModelProp.ModelPerEECollection.ContainsItem(aModelPerFeatureItem.Name) Then aModelProp.ModelPerEECollection.RemoveItem(aModelPerFeatureItem.Name)
                                End If
                            End If
                        End If

                        ' The same rule for per-area; ContainsItem is checked again because the
                        ' per-DU step may already have removed the name here.
                        If bIsModelPerAC AndAlso aModelProp.ModelPerAreaCollection.ContainsItem(aModelPerFeatureItem.Name) Then
                            aMetaItem = aModelProp.ModelPerAreaCollection.GetItem(aModelPerFeatureItem.Name)
                            If aMetaItem.CanShift AndAlso aMetaItem.ValueType = aModelPerFeatureItem.ValueType Then
                                aModelProp.ModelPerAreaCollection.RemoveItem(aModelPerFeatureItem.Name)
                            Else
                                If Not aMetaItem.ResetName() Then
                                    If Collection.ContainsItem(aModelPerFeatureItem.Name) Then Collection.RemoveItem(aModelPerFeatureItem.Name)
                                    If aModelProp.ModelPerDUCollection.ContainsItem(aModelPerFeatureItem.Name) Then aModelProp.ModelPerDUCollection.RemoveItem(aModelPerFeatureItem.Name)
                                    If aModelProp.ModelPerEECollection.ContainsItem(aModelPerFeatureItem.Name) Then aModelProp.ModelPerEECollection.RemoveItem(aModelPerFeatureItem.Name)
                                End If
                            End If
                        End If

                        ' The same rule for per-employee, again rechecking membership after the
                        ' two steps above.
                        If bIsModelPerEE AndAlso aModelProp.ModelPerEECollection.ContainsItem(aModelPerFeatureItem.Name) Then
                            aMetaItem = aModelProp.ModelPerEECollection.GetItem(aModelPerFeatureItem.Name)
                            If aMetaItem.CanShift AndAlso aMetaItem.ValueType = aModelPerFeatureItem.ValueType Then
                                aModelProp.ModelPerEECollection.RemoveItem(aModelPerFeatureItem.Name)
                            Else
                                If Not aMetaItem.ResetName() Then
                                    If Collection.ContainsItem(aModelPerFeatureItem.Name) Then Collection.RemoveItem(aModelPerFeatureItem.Name)
                                    If aModelProp.ModelPerDUCollection.ContainsItem(aModelPerFeatureItem.Name) Then aModelProp.ModelPerDUCollection.RemoveItem(aModelPerFeatureItem.Name)
                                    If aModelProp.ModelPerAreaCollection.ContainsItem(aModelPerFeatureItem.Name) Then aModelProp.ModelPerAreaCollection.RemoveItem(aModelPerFeatureItem.Name)
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Catch Exc As Exception
            ' The whole collection stops at the first failing item; items handled before it stay
            ' in the model.
            CVError.ShowError(FormsManager.AppWindow, LUDResourceLoader.CreateString("err_DataManager_LoadModelPerFeatureCollection"), Exc, ecv_ErrorLevel.Critical)
        End Try
    End Sub

#End Region

#Region "ModelMetaCollection"

    Private Sub LoadModelMetaCollection(ByVal htLUModelMetaCollection As Hashtable, ByVal aModelProp As LUDModelProperties, ByVal CollectionType As ecv_LUItemType)
        ' Loads with no layer, so every named non-Boolean entry becomes an unbound ModelMetaItem.
        Me.LoadModelMetaCollection(htLUModelMetaCollection, aModelProp, CollectionType, Nothing)
    End Sub

    ''' <summary>Convert a model meta collection hash table into model property values.</summary>
    Private Sub LoadModelMetaCollection(ByVal htLUModelMetaCollection As Hashtable, ByVal aModelProp As LUDModelProperties, ByVal CollectionType As ecv_LUItemType, ByVal aLayer As ICVLayer)
        Dim aMetaItem As ICVLUDModelItem = Nothing
        Dim Collection As ModelMetaCollection = Nothing
        Dim aDifferentCollection As ModelMetaCollection = Nothing
        Dim bCanShift As Boolean = False
        Dim bFormulaBased As Boolean = False
        Dim bIncludeInModel As Boolean = False
        Dim htItem As Hashtable = Nothing
        Dim iDecimals As Integer = 0
        Dim iLength As Integer = 0
        Dim iTotalsDecimals As Integer = 0
        Dim TotalsAttr As ICVAttribute = Nothing
        Dim VType As ecv_ValueType = Nothing
        Dim sLayerId As String = Nothing
        Dim sDefaultValue As String = Nothing
        Dim sDesc As String = Nothing
        Dim sUnits As String = Nothing
        Dim sCategory As String = Nothing
        Dim sTotalsAttrID As String = Nothing
        Dim sTotalsName As String = Nothing
        Dim sTotalsCategory As String = Nothing
        Dim sTotalsDesc As String = Nothing
        Dim sTotalsUnits As String = Nothing
        Dim aPerItem As ICVLUDModelItem = Nothing
        Dim bIsModelPerFeature As Boolean = False
        Dim bIsModelPerAC As Boolean = False
        Dim bIsModelPerHH As Boolean = False
        Dim bIsModelPerEE As Boolean = False

        Try
            If htLUModelMetaCollection.Count > 0 Then

                ' Selects the target collection; the three callers in LoadLUDModelPropertiesItem
                ' pass only per-DU, per-floor-area or per-employee, and any other type leaves
                ' Collection Nothing so the first Add throws into the handler.
                Select Case CollectionType
                    Case ecv_LUItemType.PerDwellingUnit
                        Collection = aModelProp.ModelPerDUCollection
                    Case ecv_LUItemType.PerFloorArea
                        Collection = aModelProp.ModelPerAreaCollection
                    Case ecv_LUItemType.PerEmployee
                        Collection = aModelProp.ModelPerEECollection
                    Case Else
                        Collection = Nothing
                End Select

                For Each sName As String In htLUModelMetaCollection.Keys
                    htItem = CType(htLUModelMetaCollection(sName), Hashtable)
                    ' Per-item defaults are reset each pass as in the per-feature loader, with
                    ' totals decimals also defaulting to 2 and no totals attribute.
                    bIncludeInModel = False
                    bFormulaBased = False
                    bCanShift = True
                    iDecimals = 2
                    iLength = 50
                    iTotalsDecimals = 2
                    TotalsAttr = Nothing
                    VType = ecv_ValueType.Number
                    sDesc = ""
                    sUnits = ""
                    sDefaultValue = ""
                    sCategory = ""
                    sLayerId = ""
                    sTotalsAttrID = ""
                    sTotalsCategory = ""
                    sTotalsDesc = ""
                    sTotalsName = ""
                    sTotalsUnits = ""

                    ' As in the per-feature loader, unknown keys are ignored and a malformed
                    ' boolean or integer ends the collection through the handler.
                    For Each sID As String In htItem.Keys
                        If sID = _sMMI_LAYERID Then
                            sLayerId = Convert.ToString(htItem(_sMMI_LAYERID))
                        ElseIf sID = _sMMI_VALUETYPE Then
                            VType = CType(Integer.Parse(Convert.ToString(htItem(_sMMI_VALUETYPE))), ecv_ValueType)
                        ElseIf sID = _sMMI_ISFORMULABASED Then
                            bFormulaBased = Boolean.Parse(Convert.ToString(htItem(_sMMI_ISFORMULABASED)))
                        ElseIf sID = _sMMI_INCLUDEINMODEL Then
                            bIncludeInModel = Boolean.Parse(Convert.ToString(htItem(_sMMI_INCLUDEINMODEL)))
                        ElseIf sID = _sMMI_ATTRIBUTEVALUE Then
                            sDefaultValue = Convert.ToString(htItem(_sMMI_ATTRIBUTEVALUE))
                        ElseIf sID = _sMMI_ATTRIBUTEUNITS Then
                            sUnits = Convert.ToString(htItem(_sMMI_ATTRIBUTEUNITS))
                        ElseIf sID = _sMMI_CATEGORY Then
                            sCategory = Convert.ToString(htItem(_sMMI_CATEGORY))
                        ElseIf sID = _sMMI_CANSHIFT Then
                            bCanShift = Boolean.Parse(Convert.ToString(htItem(_sMMI_CANSHIFT)))
                        ElseIf sID = _sMMI_ATTRIBUTELENGTH Then
                            iLength = Integer.Parse(Convert.ToString(htItem(_sMMI_ATTRIBUTELENGTH)))
                            ' Same bounds as the per-feature loader: a length outside 0..255
                            ' becomes 50.
                            If iLength < 0 OrElse iLength > 255 Then iLength = 50
                        ElseIf sID = _sMMI_ATTRIBUTEDECIMALS Then
                            iDecimals = Integer.Parse(Convert.ToString(htItem(_sMMI_ATTRIBUTEDECIMALS)))
                            ' Negative decimal counts become 2.
                            If iDecimals < 0 Then iDecimals = 2
                        ElseIf sID = _sMMI_ATTRIBUTEDESCRIPTION Then
                            sDesc = Convert.ToString(htItem(_sMMI_ATTRIBUTEDESCRIPTION))
                        ElseIf sID = _sMMI_TOTALSATTRID Then
                            If htItem.ContainsKey(_sMMI_TOTALSATTRID) Then
                                sTotalsAttrID = Convert.ToString(htItem(_sMMI_TOTALSATTRID))
                                ' An empty totals ID leaves TotalsAttr Nothing; a non-empty one
                                ' that is not a valid Guid throws and ends the collection.
                                If sTotalsAttrID <> "" Then TotalsAttr = _Analysis.Attributes.GetByID(New Guid(sTotalsAttrID))
                            End If
                        ElseIf sID = _sMMI_TOTALSNAME Then
                            sTotalsName = Convert.ToString(htItem(_sMMI_TOTALSNAME))
                        ElseIf sID = _sMMI_TOTALSCATEGORY Then
                            sTotalsCategory = Convert.ToString(htItem(_sMMI_TOTALSCATEGORY))
                        ElseIf sID = _sMMI_TOTALSDECIMALS Then
                            ' Totals decimals get no range check, unlike the item's own decimals.
                            iTotalsDecimals = Integer.Parse(Convert.ToString(htItem(_sMMI_TOTALSDECIMALS)))
                        ElseIf sID = _sMMI_TOTALSDESCRIPTION Then
                            sTotalsDesc = Convert.ToString(htItem(_sMMI_TOTALSDESCRIPTION))
                        ElseIf sID = _sMMI_TOTALSUNITS Then
                            sTotalsUnits = Convert.ToString(htItem(_sMMI_TOTALSUNITS))
                        End If
                    Next

                    ' Applied after the key loop so that a live totals attribute always wins over
                    ' the saved totals name, category, decimals, description and units, whatever
                    ' order the keys came in.
                    If Not TotalsAttr Is Nothing Then
                        sTotalsName = TotalsAttr.Name
                        sTotalsCategory = TotalsAttr.Category
                        iTotalsDecimals = TotalsAttr.Decimals
                        sTotalsDesc = TotalsAttr.Description
                        sTotalsUnits = TotalsAttr.Units
                    End If

                    aMetaItem = Nothing
                    ' Boolean items are skipped; a name with a saved layer ID matching aLayer
                    ' gives a layer-bound item and any other name an unbound one. The save side
                    ' writes a layer ID only for items bound to an attribute.
                    If Not VType = ecv_ValueType.Boolean Then
                        If sName <> "" AndAlso Not aLayer Is Nothing AndAlso sLayerId <> "" AndAlso aLayer.ID = New Guid(sLayerId) Then
                            aMetaItem = New ModelMetaItem(sName, aLayer, VType, bFormulaBased, bIncludeInModel, sDefaultValue, sUnits, sCategory, bCanShift, iLength, iDecimals, sDesc, sTotalsName, sTotalsUnits, iTotalsDecimals, sTotalsCategory, sTotalsDesc)
                        ElseIf sName <> "" Then
                            aMetaItem = New ModelMetaItem(sName, VType, bFormulaBased, bIncludeInModel, sDefaultValue, sUnits, sCategory, bCanShift, iLength, iDecimals, sDesc, sTotalsName, sTotalsUnits, iTotalsDecimals, sTotalsCategory, sTotalsDesc)
                        End If
                    End If

                    If Not aMetaItem Is Nothing Then
                        ' These flags are declared outside the loop, so they are cleared here
                        ' before each item's membership checks.
                        bIsModelPerFeature = False
                        bIsModelPerAC = False
                        bIsModelPerHH = False
                        bIsModelPerEE = False

                        If aModelProp.ModelPerFeatureCollection.ContainsItem(aMetaItem.Name) Then bIsModelPerFeature = True
                        If aModelProp.ModelPerDUCollection.ContainsItem(aMetaItem.Name) Then bIsModelPerHH = True
                        If aModelProp.ModelPerAreaCollection.ContainsItem(aMetaItem.Name) Then bIsModelPerAC = True
                        If aModelProp.ModelPerEECollection.ContainsItem(aMetaItem.Name) Then bIsModelPerEE = True

                        ' if item already exists in the collection, get it and set its value
                        If (bIsModelPerHH AndAlso CollectionType = ecv_LUItemType.PerDwellingUnit) OrElse (bIsModelPerAC AndAlso CollectionType = ecv_LUItemType.PerFloorArea) OrElse (bIsModelPerEE AndAlso CollectionType = ecv_LUItemType.PerEmployee) Then
                            ' The name is already in the target collection: with a matching type
                            ' the existing item takes the loaded include flag and value; otherwise
                            ' the loaded item is added after ResetName returns True, or dropped
                            ' when it returns False.
                            aPerItem = Collection.GetItem(aMetaItem.Name)
                            If Not aPerItem Is Nothing AndAlso aPerItem.ValueType = aMetaItem.ValueType Then
                                aPerItem.IncludeInModel = aMetaItem.IncludeInModel
                                aPerItem.Value = aMetaItem.Value
                            Else
                                ' reset the name of the per item in this collection and add the new value to it
                                If aMetaItem.ResetName() Then Collection.Add(aMetaItem)
                            End If
                        Else
                            ' Not yet in the target collection, so the loaded item is simply
                            ' added.
                            Collection.Add(aMetaItem)
                        End If

                        ' If item is also in the respective unit collection, remove it from there.
                        If Not bIsModelPerFeature = False Then
                            aPerItem = aModelProp.ModelPerFeatureCollection.GetItem(aMetaItem.Name)
                            If Not aPerItem Is Nothing Then
                                ' if item is similar type for both collections, remove from unit-specific collection
                                If aPerItem.CanShift AndAlso aPerItem.ValueType = aMetaItem.ValueType Then
                                    aModelProp.ModelPerFeatureCollection.RemoveItem(aMetaItem.Name)
                                Else
                                    ' item in per-feature collection must be of a different type so re-set name so both items can fit
                                    If Not aPerItem.ResetName() Then
                                        If aModelProp.ModelPerDUCollection.ContainsItem(aMetaItem.Name) Then aModelProp.ModelPerDUCollection.RemoveItem(aMetaItem.Name)
                                        If aModelProp.ModelPerAreaCollection.ContainsItem(aMetaItem.Name) Then aModelProp.ModelPerAreaCollection.RemoveItem(aMetaItem.Name)
                                        If aModelProp.ModelPerEECollection.ContainsItem(aMetaItem.Name) Then aModelProp.ModelPerEECollection.RemoveItem(aMetaItem.Name)
                                    End If
                                End If
                            End If
                        End If

                        ' Entered only when the name also sits in a meta collection other than the
                        ' target; e.g. loading per-floor-area with the name also in per-DU matches
                        ' the second clause.
                        If (aModelProp.ModelPerAreaCollection.ContainsItem(aMetaItem.Name) AndAlso (CollectionType = ecv_LUItemType.PerDwellingUnit OrElse CollectionType = ecv_LUItemType.PerEmployee)) OrElse _
                            (aModelProp.ModelPerDUCollection.ContainsItem(aMetaItem.Name) AndAlso (CollectionType = ecv_LUItemType.PerFloorArea OrElse CollectionType = ecv_LUItemType.PerEmployee)) OrElse _
                            (aModelProp.ModelPerEECollection.ContainsItem(aMetaItem.Name) AndAlso (CollectionType = ecv_LUItemType.PerDwellingUnit OrElse CollectionType = ecv_LUItemType.PerFloorArea)) Then

                            If aModelProp.ModelPerFeatureCollection.ContainsItem(aMetaItem.Name) Then bIsModelPerFeature = True
                            If aModelProp.ModelPerDUCollection.ContainsItem(aMetaItem.Name) Then bIsModelPerHH = True
                            If aModelProp.ModelPerAreaCollection.ContainsItem(aMetaItem.Name) Then bIsModelPerAC = True
                            If aModelProp.ModelPerEECollection.ContainsItem(aMetaItem.Name) Then bIsModelPerEE = True

                            ' If item is also in a different unit collection, remove it from that collection (value will be stored in the current selected collection)
                            Dim bDoLoop As Boolean = True
                            ' Each pass picks one other meta collection still flagged, in a fixed
                            ' order for each target type, clears its flag and resolves the name
                            ' there; the loop ends on the first pass that finds none. E.g. loading
                            ' per-floor-area with the name in per-DU and per-employee: pass one
                            ' handles per-DU, pass two per-employee, pass three stops.
                            While bDoLoop
                                aDifferentCollection = Nothing
                                Select Case CollectionType
                                    Case ecv_LUItemType.PerDwellingUnit
                                        If bIsModelPerAC Then
                                            aDifferentCollection = aModelProp.ModelPerAreaCollection
                                            bIsModelPerAC = False
                                        ElseIf bIsModelPerEE Then
                                            aDifferentCollection = aModelProp.ModelPerEECollection
                                            bIsModelPerEE = False
                                        End If
                                    Case ecv_LUItemType.PerFloorArea
                                        If bIsModelPerHH Then
                                            aDifferentCollection = aModelProp.ModelPerDUCollection
                                            bIsModelPerHH = False
                                        ElseIf bIsModelPerEE Then
                                            aDifferentCollection = aModelProp.ModelPerEECollection
                                            bIsModelPerEE = False
                                        End If
                                    Case ecv_LUItemType.PerEmployee
                                        If bIsModelPerAC Then
                                            aDifferentCollection = aModelProp.ModelPerAreaCollection
                                            bIsModelPerAC = False
                                        ElseIf bIsModelPerHH Then
                                            aDifferentCollection = aModelProp.ModelPerDUCollection
                                            bIsModelPerHH = False
                                        End If
                                End Select

                                If Not aDifferentCollection Is Nothing Then
                                    aPerItem = aDifferentCollection.GetItem(aMetaItem.Name)
                                    ' A shiftable item of the same type in the other collection is
                                    ' removed so the value lives only in the target. Otherwise
                                    ' that item is renamed; if renaming fails, the name is removed
                                    ' from the per-feature collection and from each meta
                                    ' collection except the one being examined, the target
                                    ' included.
                                    If aPerItem.CanShift AndAlso aPerItem.ValueType = aMetaItem.ValueType Then
                                        aDifferentCollection.RemoveItem(aMetaItem.Name)
                                    Else
                                        ' item is of a different type so re-set name so both items can fit
                                        If Not aPerItem.ResetName() Then
                                            If aModelProp.ModelPerFeatureCollection.ContainsItem(aMetaItem.Name) Then aModelProp.ModelPerFeatureCollection.RemoveItem(aMetaItem.Name)
                                            If Not aDifferentCollection Is aModelProp.ModelPerDUCollection AndAlso aModelProp.ModelPerDUCollection.ContainsItem(aMetaItem.Name) Then aModelProp.ModelPerDUCollection.RemoveItem(aMetaItem.Name)
                                            If Not aDifferentCollection Is aModelProp.ModelPerAreaCollection AndAlso aModelProp.ModelPerAreaCollection.ContainsItem(aMetaItem.Name) Then aModelProp.ModelPerAreaCollection.RemoveItem(aMetaItem.Name)
                                            If Not aDifferentCollection Is aModelProp.ModelPerEECollection AndAlso aModelProp.ModelPerEECollection.ContainsItem(aMetaItem.Name) Then aModelProp.ModelPerEECollection.RemoveItem(aMetaItem.Name)
                                        End If
                                    End If
                                Else
                                    bDoLoop = False
                                End If
                            End While
                        End If
                    End If
                Next
            End If
        Catch Exc As Exception
            ' A failure ends this collection only; the caller goes on with the model's remaining
            ' keys.
            CVError.ShowError(FormsManager.AppWindow, LUDResourceLoader.LoadString("err_DataManager_LoadModelMetaCollection"), Exc, ecv_ErrorLevel.Critical)
        End Try
    End Sub

#End Region

    Private Sub LoadLUDModelPropertiesItem(ByVal sLUMP_ModelName As String, ByVal aLUMPItem As LUDModelProperties, ByVal htLUModelPropItem As Hashtable)
        ' Reads a model with no layer, as for a nested template, so items saved with an attribute
        ' ID are dropped and the rest become unbound items.
        Me.LoadLUDModelPropertiesItem(sLUMP_ModelName, aLUMPItem, htLUModelPropItem, Nothing)
    End Sub

    ''' <summary>Convert a land use model properties hash table into model property values.</summary>
    Private Sub LoadLUDModelPropertiesItem(ByVal sLUMP_ModelName As String, ByVal aLUMPItem As LUDModelProperties, ByVal htLUModelPropItem As Hashtable, ByVal aLayer As ICVLayer)
        Try
            Dim newTemplate As LUDModelProperties = Nothing
            Dim htPerFeatureCollection As Hashtable = Nothing
            Dim htMetaCollection As Hashtable = Nothing
            Dim htModelSource As Hashtable = Nothing
            Dim sSourceName As String = Nothing
            Dim bDefaultModel As String = Nothing
            ' Keys are applied in Hashtable enumeration order, which is not defined, so the four
            ' item collections may load in any order and each cross-collection check sees whatever
            ' earlier loads left. Unknown keys, including the model name key, are ignored.
            For Each sID As String In htLUModelPropItem.Keys
                If sID = _sLUMP_MODELCHECKED Then
                    ' Convert.ToBoolean accepts the True/False text written by
                    ' SaveLUDModelProperties.
                    aLUMPItem.Checked = Convert.ToBoolean(htLUModelPropItem(_sLUMP_MODELCHECKED))
                ElseIf sID = _sLUMP_MODELDESCRIPTION Then
                    aLUMPItem.Description = Convert.ToString(htLUModelPropItem(_sLUMP_MODELDESCRIPTION))
                ElseIf sID = _sLUMP_MODELPERFEATURECOLLECTION Then
                    htPerFeatureCollection = CType(htLUModelPropItem(_sLUMP_MODELPERFEATURECOLLECTION), Hashtable)
                    LoadModelPerFeatureCollection(htPerFeatureCollection, aLUMPItem, aLayer)
                ElseIf sID = _sLUMP_MODELPERHHCOLLECTION Then
                    htMetaCollection = CType(htLUModelPropItem(_sLUMP_MODELPERHHCOLLECTION), Hashtable)
                    LoadModelMetaCollection(htMetaCollection, aLUMPItem, ecv_LUItemType.PerDwellingUnit, aLayer)
                ElseIf sID = _sLUMP_MODELPERAREACOLLECTION Then
                    htMetaCollection = CType(htLUModelPropItem(_sLUMP_MODELPERAREACOLLECTION), Hashtable)
                    LoadModelMetaCollection(htMetaCollection, aLUMPItem, ecv_LUItemType.PerFloorArea, aLayer)
                ElseIf sID = _sLUMP_MODELPEREECOLLECTION Then
                    htMetaCollection = CType(htLUModelPropItem(_sLUMP_MODELPEREECOLLECTION), Hashtable)
                    LoadModelMetaCollection(htMetaCollection, aLUMPItem, ecv_LUItemType.PerEmployee, aLayer)
                ElseIf sID = _sLUMP_MODELTEMPLATE Then
                    sSourceName = ""
                    ' The nested template is read only when a non-blank template name is stored
                    ' beside it; it is loaded recursively with no layer into a fresh
                    ' LUDModelProperties built with the reserved lists, then attached as
                    ' ModelSource.
                    If htLUModelPropItem.ContainsKey(_sLUMP_MODELTEMPLATENAME) Then sSourceName = Convert.ToString(htLUModelPropItem(_sLUMP_MODELTEMPLATENAME)).Trim()
                    If sSourceName <> "" Then
                        htModelSource = CType(htLUModelPropItem(_sLUMP_MODELTEMPLATE), Hashtable)
                        newTemplate = New LUDModelProperties(FormsManager, sSourceName, ReservedPerFeatureList, ReservedPerHHList, ReservedPerCAList, ReservedPerEEList)
                        LoadLUDModelPropertiesItem(sSourceName, newTemplate, htModelSource)
                        aLUMPItem.ModelSource = newTemplate
                    End If
                ElseIf sID = _sLUMP_COMMAREA Then
                    aLUMPItem.ComAreaPerFeature = Convert.ToString(htLUModelPropItem(_sLUMP_COMMAREA))
                ElseIf sID = _sLUMP_COMMAREAUNITS Then
                    ' Units are saved by name and looked up again through CVUnits.Instance; the
                    ' same holds for the other unit keys below.
                    aLUMPItem.CommArea_Units = CVUnits.Instance(Convert.ToString(htLUModelPropItem(_sLUMP_COMMAREAUNITS)))
                ElseIf sID = _sLUMP_DEFAULTMODEL Then
                    bDefaultModel = Convert.ToString(htLUModelPropItem(_sLUMP_DEFAULTMODEL))
                    ' Boolean.Parse throws on text other than True/False, which ends this model
                    ' through the handler with the properties set so far kept.
                    aLUMPItem.DefaultModel = Boolean.Parse(bDefaultModel)
                ElseIf sID = _sLUMP_DUPERAREAUNITS Then
                    aLUMPItem.DUPerArea_Units = CVUnits.Instance(Convert.ToString(htLUModelPropItem(_sLUMP_DUPERAREAUNITS)))
                ElseIf sID = _sLUMP_DUPERAREA Then
                    aLUMPItem.DUPerArea = Convert.ToString(htLUModelPropItem(_sLUMP_DUPERAREA))
                ElseIf sID = _sLUMP_DUPERFEATURE Then
                    aLUMPItem.DUPerFeature = Convert.ToString(htLUModelPropItem(_sLUMP_DUPERFEATURE))
                ElseIf sID = _sLUMP_FAR Then
                    aLUMPItem.FAR = Convert.ToString(htLUModelPropItem(_sLUMP_FAR))
                ElseIf sID = _sLUMP_PERCOMMAREAUNITS Then
                    aLUMPItem.PerCommArea_Units = CVUnits.Instance(Convert.ToString(htLUModelPropItem(_sLUMP_PERCOMMAREAUNITS)))
                ElseIf sID = _sLUMP_USAGEMETHOD Then
                    ' Stored as the enum's integer text and cast back without checking that the
                    ' number is a defined member.
                    aLUMPItem.UsageMode = CType(Integer.Parse(Convert.ToString(htLUModelPropItem(_sLUMP_USAGEMETHOD))), ecv_LUUsageMode)
                ElseIf sID = _sLUMP_EEPERFEATURE Then
                    aLUMPItem.EEPerFeature = Convert.ToString(htLUModelPropItem(_sLUMP_EEPERFEATURE))
                ElseIf sID = _sLUMP_SPACEPEREE Then
                    aLUMPItem.SpacePerEE = Convert.ToString(htLUModelPropItem(_sLUMP_SPACEPEREE))
                ElseIf sID = _sLUMP_SPACEPEREEUNITS Then
                    aLUMPItem.SpacePerEE_Units = CVUnits.Instance(Convert.ToString(htLUModelPropItem(_sLUMP_SPACEPEREEUNITS)))
                End If
            Next

        Catch Exc As Exception
            ' The error text names the model being read, or the template name for a nested
            ' template.
            CVError.ShowError(FormsManager.AppWindow, LUDResourceLoader.CreateString("err_DataManager_LoadLUDModelPropertiesItem", sLUMP_ModelName), Exc, ecv_ErrorLevel.Critical)
        End Try
    End Sub

#End Region

#Region "Saving"

    ''' <summary>Convert a given model per feature collection into a hash table.</summary>
    Public Function GetHash_ModelPerFeatureCollection(ByVal aCollection As ModelPerFeatureCollection) As Hashtable
        ' Builds one nested Hashtable per written item, keyed by item name, with the MAI keys that
        ' LoadModelPerFeatureCollection reads back.
        Dim tempHash As Hashtable = Nothing
        Dim retHash As Hashtable = New Hashtable
        Try
            For Each aPerFeatureItem As ModelAttrItem In aCollection
                ' Write out all items that can be shifted OR are included in model by default
                If aPerFeatureItem.IncludeInModel OrElse Not aPerFeatureItem.CanShift Then
                    tempHash = New Hashtable
                    ' The attribute ID and its layer ID are always written together, which the
                    ' loader relies on when it parses the layer ID of an attribute it cannot find.
                    If Not aPerFeatureItem.Attribute Is Nothing Then
                        tempHash.Add(_sMAI_ATTRIBUTEID, aPerFeatureItem.Attribute.ID.ToString())
                        tempHash.Add(_sMAI_LAYERID, aPerFeatureItem.Attribute.Layer.ID.ToString())
                    End If
                    tempHash.Add(_sMAI_ATTRIBUTEVALUE, aPerFeatureItem.Value)
                    tempHash.Add(_sMAI_INCLUDEINMODEL, aPerFeatureItem.IncludeInModel.ToString())
                    tempHash.Add(_sMAI_VALUETYPE, Convert.ToInt32(aPerFeatureItem.ValueType).ToString())
                    tempHash.Add(_sMAI_CANSHIFT, aPerFeatureItem.CanShift.ToString())
                    tempHash.Add(_sMAI_ATTRIBUTEUNITS, aPerFeatureItem.Units)
                    tempHash.Add(_sMAI_CATEGORY, aPerFeatureItem.Category)
                    tempHash.Add(_sMAI_ATTRIBUTELENGTH, aPerFeatureItem.Length.ToString())
                    tempHash.Add(_sMAI_ATTRIBUTEDECIMALS, aPerFeatureItem.Decimals.ToString())
                    tempHash.Add(_sMAI_ATTRIBUTEDESCRIPTION, aPerFeatureItem.Description)
                    ' Stored as the Boolean itself; the loader's
                    ' Boolean.Parse(Convert.ToString(...)) accepts it.
                    tempHash.Add(_sMAI_REQUIRED, aPerFeatureItem.Required)
                    ' The indexer keeps only the last item when two share a name.
                    retHash(aPerFeatureItem.Name) = tempHash
                End If
            Next
        Catch Exc As Exception
            CVError.ShowError(FormsManager.AppWindow, LUDResourceLoader.LoadString("err_DataManager_GetHash_ModelPerFeatureCollection"), Exc, ecv_ErrorLevel.Critical)
        End Try
        ' On failure the items written so far are still returned.
        Return retHash
    End Function

    ''' <summary>Convert a given model meta collection into a hash table.</summary>
    Public Function GetHash_ModelMetaCollection(ByVal aCollection As ModelMetaCollection) As Hashtable
        ' Same shape with the MMI keys; the layer ID is written only for items bound to an
        ' attribute, and the totals fields are written as the item holds them.
        Dim tempHash As Hashtable = Nothing
        Dim retHash As Hashtable = New Hashtable
        Try
            For Each aMetaItem As ModelMetaItem In aCollection
                ' Write out all items that can be shifted OR are included in model by default
                If aMetaItem.IncludeInModel OrElse Not aMetaItem.CanShift Then
                    tempHash = New Hashtable
                    If Not aMetaItem.Attribute Is Nothing Then
                        tempHash.Add(_sMMI_LAYERID, aMetaItem.Attribute.Layer.ID.ToString())
                    End If
                    tempHash.Add(_sMMI_ATTRIBUTEVALUE, aMetaItem.Value)
                    tempHash.Add(_sMMI_ISFORMULABASED, aMetaItem.IsFormulaBased.ToString())
                    tempHash.Add(_sMMI_INCLUDEINMODEL, aMetaItem.IncludeInModel.ToString())
                    tempHash.Add(_sMMI_VALUETYPE, Convert.ToInt32(aMetaItem.ValueType).ToString())
                    tempHash.Add(_sMMI_CANSHIFT, aMetaItem.CanShift.ToString())
                    tempHash.Add(_sMMI_ATTRIBUTEUNITS, aMetaItem.Units)
                    tempHash.Add(_sMMI_CATEGORY, aMetaItem.Category)
                    tempHash.Add(_sMMI_ATTRIBUTELENGTH, aMetaItem.Length.ToString())
                    tempHash.Add(_sMMI_ATTRIBUTEDECIMALS, aMetaItem.Decimals.ToString())
                    tempHash.Add(_sMMI_ATTRIBUTEDESCRIPTION, aMetaItem.Description)
                    tempHash.Add(_sMMI_TOTALSATTRID, aMetaItem.TotalsAttributeID)
                    tempHash.Add(_sMMI_TOTALSCATEGORY, aMetaItem.TotalsCategory)
                    ' Stored as the property value; the loader converts it with
                    ' Integer.Parse(Convert.ToString(...)).
                    tempHash.Add(_sMMI_TOTALSDECIMALS, aMetaItem.TotalsDecimals)
                    tempHash.Add(_sMMI_TOTALSDESCRIPTION, aMetaItem.TotalsDescription)
                    tempHash.Add(_sMMI_TOTALSNAME, aMetaItem.TotalsName)
                    tempHash.Add(_sMMI_TOTALSUNITS, aMetaItem.TotalsUnits)
                    ' Add throws on a repeated name, which ends the method through the handler and
                    ' returns the items written so far.
                    retHash.Add(aMetaItem.Name, tempHash)
                End If
            Next
        Catch Exc As Exception
            CVError.ShowError(FormsManager.AppWindow, LUDResourceLoader.LoadString("err_DataManager_GetHash_ModelMetaCollection"), Exc, ecv_ErrorLevel.Critical)
        End Try
        Return retHash
    End Function

    ''' <summary>Save a given land use model prototype.</summary>
    Public Sub SaveLUDModelProperties(ByVal htOut As Hashtable, ByVal anItem As LUDModelProperties)
        ' Writes into the caller's hashtable with Add, so htOut must not already hold these keys;
        ' both callers here pass a new Hashtable.
        Try
            htOut.Add(_sLUMP_MODELNAME, anItem.Name)
            htOut.Add(_sLUMP_MODELCHECKED, anItem.Checked.ToString())
            ' An empty description is not written, and the loader then leaves the model's
            ' description as it is.
            If anItem.Description <> "" Then htOut.Add(_sLUMP_MODELDESCRIPTION, anItem.Description)
            ' Each collection is written through its GetHash function, so the
            ' shiftable-and-excluded filter applies to all four.
            htOut.Add(_sLUMP_MODELPERFEATURECOLLECTION, GetHash_ModelPerFeatureCollection(anItem.ModelPerFeatureCollection))
            htOut.Add(_sLUMP_MODELPERHHCOLLECTION, GetHash_ModelMetaCollection(anItem.ModelPerDUCollection))
            htOut.Add(_sLUMP_MODELPERAREACOLLECTION, GetHash_ModelMetaCollection(anItem.ModelPerAreaCollection))
            htOut.Add(_sLUMP_MODELPEREECOLLECTION, GetHash_ModelMetaCollection(anItem.ModelPerEECollection))

            ' A template with a non-empty name is written recursively into its own hashtable, with
            ' its name under a separate key; the loader needs both keys to restore it.
            If Not anItem.ModelSource Is Nothing AndAlso anItem.ModelSource.Name <> "" Then
                htOut.Add(_sLUMP_MODELTEMPLATENAME, anItem.ModelSource.Name)
                Dim htModelSource As New Hashtable
                SaveLUDModelProperties(htModelSource, anItem.ModelSource)
                htOut.Add(_sLUMP_MODELTEMPLATE, htModelSource)
            End If

            ' The usage mode goes out as the enum's integer text; the numeric text fields are
            ' written even when empty, unlike the unit names, which are written only when set.
            htOut.Add(_sLUMP_USAGEMETHOD, Convert.ToInt32(anItem.UsageMode).ToString())
            htOut.Add(_sLUMP_COMMAREA, anItem.ComAreaPerFeature)
            If Not anItem.CommArea_Units Is Nothing Then htOut.Add(_sLUMP_COMMAREAUNITS, anItem.CommArea_Units.Name)
            htOut.Add(_sLUMP_DUPERAREA, anItem.DUPerArea)
            If Not anItem.DUPerArea_Units Is Nothing Then htOut.Add(_sLUMP_DUPERAREAUNITS, anItem.DUPerArea_Units.Name)
            htOut.Add(_sLUMP_DUPERFEATURE, anItem.DUPerFeature)
            htOut.Add(_sLUMP_EEPERFEATURE, anItem.EEPerFeature)
            htOut.Add(_sLUMP_FAR, anItem.FAR)
            If Not anItem.PerCommArea_Units Is Nothing Then htOut.Add(_sLUMP_PERCOMMAREAUNITS, anItem.PerCommArea_Units.Name)
            htOut.Add(_sLUMP_SPACEPEREE, anItem.SpacePerEE)
            If Not anItem.SpacePerEE_Units Is Nothing Then htOut.Add(_sLUMP_SPACEPEREEUNITS, anItem.SpacePerEE_Units.Name)
            htOut.Add(_sLUMP_DEFAULTMODEL, anItem.DefaultModel.ToString())

        Catch Exc As Exception
            CVError.ShowError(FormsManager.AppWindow, LUDResourceLoader.CreateString("err_DataManager_SaveLUDModelProperties", anItem.Name), Exc, ecv_ErrorLevel.Critical)
        End Try
    End Sub

#End Region

    ''' <summary>Append a number to a given string.</summary>
    Private Function AppendNumber(ByVal inString As String) As String
        ' Calls the two-argument form with MaxLength 0, which means no length limit.
        Return AppendNumber(inString, 0)
    End Function

#Region "Utilities"

    ''' <summary>Append a number to a given string.</summary>
    Private Function AppendNumber(ByVal inString As String, ByVal MaxLength As Integer) As String
        Dim nPos As Integer = 0
        Dim nStrLEN As Integer = 0
        Dim sNum As String = "1"
        Try
            ' Only spaces are trimmed from the ends before the trailing digits are found.
            inString = inString.Trim(" "c)
            nStrLEN = inString.Length
            nPos = nStrLEN
            ' Walks back from the end while characters are numeric, leaving sNum as the whole
            ' trailing digit run and nPos as the length of the text before it. E.g. "Lot12" gives
            ' sNum "12" and nPos 3; since the run is parsed as a number, "Lot09" becomes "Lot10"
            ' and "Lot007" becomes "Lot8".
            Do While nPos >= 1
                If IsNumeric(inString.Substring(nPos - 1, 1)) Then
                    sNum = inString.Substring(inString.Length - (nStrLEN - nPos + 1))
                Else
                    Exit Do
                End If
                nPos -= 1
            Loop

            ' Worked numbers: "Office" has no trailing digits, so sNum stays "1" and the result is
            ' "Office2". "Office9" gives "Office10", and an all-digit "123" gives "124".
            sNum = (System.Numerics.BigInteger.Parse(sNum) + 1).ToString("D")
            ' With MaxLength 0 the whole prefix is kept; otherwise the prefix is cut so prefix
            ' plus number fit. E.g. a 50-character name without digits and MaxLength 50: 50 is not
            ' greater than 51, so 49 characters are kept and "2" added, giving 50.
            If MaxLength = 0 Then
                inString = inString.Substring(0, nPos) & sNum
            Else
                inString = inString.Substring(0, nPos)
                If MaxLength > inString.Length + sNum.Length Then
                    inString = inString & sNum
                Else
                    inString = inString.Substring(0, MaxLength - sNum.Length) & sNum
                End If
            End If

        Catch Exc As Exception
            ' On failure the string as processed so far is returned.
            CVError.ShowError(FormsManager.AppWindow, LUDResourceLoader.CreateString("err_Setup_AppendNumber", inString), Exc, ecv_ErrorLevel.Critical)
        End Try
        Return inString
    End Function

    ''' <summary>Returns the base name of the given string.</summary>
    Private Function GetBaseName(ByVal sName As String) As String
        ' Trims, puts the resource default name in place of an empty result, and caps the result
        ' at 50 characters; e.g. a blank name becomes the default model name.
        sName = sName.Trim()
        If sName = "" Then sName = LUDResourceLoader.LoadString("str_DefaultModelName")
        If sName.Length > 50 Then sName = sName.Substring(0, 50)
        Return sName
    End Function

    ''' <summary>Returns a unique name by appending a number to the basename heading.</summary>
    Private Function GetUniqueName(ByVal sStartName As String, ByVal alNames As ArrayList) As String
        Dim sBaseName As String = ""
        sBaseName = GetBaseName(sStartName)
        ' Keeps raising the trailing number until the name is not in alNames, with the
        ' 50-character cap; e.g. with "Office" and "Office2" taken, "Office" becomes "Office2" and
        ' then "Office3". alNames is only read here.
        While alNames.Contains(sBaseName)
            sBaseName = AppendNumber(sBaseName, 50)
        End While
        Return sBaseName
    End Function

#End Region

#End Region

#Region "Methods - Private"

#Region "Loading"

    ''' <summary>Load the land use settings stored in the decision tool for each layer.</summary>
    Private Sub LoadAnalysisSettings()
        Try
            Dim aLandUseLayer As LandUseLayer = Nothing
            Dim aLayer As ICVLayer = Nothing
            Dim aAttrItem As LandUseAttributeItem = Nothing
            Dim aModelProp As LUDModelProperties = Nothing
            Dim alNames As ArrayList = Nothing
            Dim anAttribute As ICVAttribute = Nothing
            Dim htLayer As Hashtable = Nothing
            Dim sAttrID As String = Nothing
            Dim sAttrName As String = Nothing
            Dim sModelName As String = Nothing

            ' Every key other than the predefined and working-layer keys is matched against
            ' analysis layer IDs by text; keys matching no layer, such as the status and symbolize
            ' keys or a layer removed since the save, are skipped.
            For Each sKey As String In DecisionTool.LayerHash.Keys
                If Not sKey = _sSETUP_PREDEFINED AndAlso Not sKey = _sSETUP_WORKINGLAYER Then
                    aLayer = Nothing
                    For Each aCandidate As ICVLayer In Analysis.Layers
                        If aCandidate.ID.ToString() = sKey Then
                            aLayer = aCandidate
                            Exit For
                        End If
                    Next

                    If Not aLayer Is Nothing Then
                        aLandUseLayer = GetLandUseLayer(aLayer)
                        ' The value under a layer key is the hashtable SaveAnalysisSettings built
                        ' for that layer.
                        htLayer = CType(DecisionTool.LayerHash(sKey), Hashtable)

                        ' alNames starts with the names of models the land-use layer already
                        ' holds, so a saved name that repeats one of them, or repeats a name
                        ' loaded earlier in this loop, is passed through GetUniqueName.
                        alNames = New ArrayList
                        For Each sName As String In GetUniqueModelNames(aLayer)
                            alNames.Add(sName)
                        Next

                        ' Cast without a key check; SaveAnalysisSettings always writes this list,
                        ' even when it is empty.
                        For Each htModel As Hashtable In CType(htLayer(_sLUMODELPROPLIST), ArrayList)
                            If htModel.ContainsKey(_sLUMP_MODELNAME) Then
                                sModelName = Convert.ToString(htModel(_sLUMP_MODELNAME))
                            Else
                                sModelName = ""
                            End If
                            ' Entries without a name are skipped. E.g. with "Office" already
                            ' present, a saved "Office" is loaded as "Office2".
                            If sModelName <> "" Then
                                If alNames.Contains(sModelName) Then
                                    sModelName = GetUniqueName(sModelName, alNames)
                                Else
                                    alNames.Add(sModelName)
                                End If
                                ' The model gets the layer, the reserved lists and a fresh copy of
                                ' the layer's current model names, then is filled from the saved
                                ' hashtable with the layer, so attribute-bound items can be
                                ' matched to this layer.
                                aModelProp = New LUDModelProperties(FormsManager, sModelName, aLayer, ReservedPerFeatureList, ReservedPerHHList, ReservedPerCAList, ReservedPerEEList, GetUniqueModelNames(aLayer))
                                LoadLUDModelPropertiesItem(sModelName, aModelProp, htModel, aLayer)
                                GetLandUseLayer(aLayer).LUDModelPropList.Add(aModelProp)
                            End If
                        Next

                        ' Also cast without a key check; every saved layer entry carries this
                        ' list.
                        For Each htAttr As Hashtable In CType(htLayer(_sLUATTRIBUTECOLLECTION), ArrayList)
                            sAttrID = ""
                            sAttrName = ""
                            anAttribute = Nothing
                            ' A saved attribute ID wins when it still resolves; the saved name is
                            ' used only when it does not, and an entry with neither is skipped.
                            If htAttr.ContainsKey(_sLUAC_ATTRIBUTEID) Then
                                sAttrID = Convert.ToString(htAttr(_sLUAC_ATTRIBUTEID))
                                anAttribute = Analysis.Attributes.GetByID(New Guid(sAttrID))
                            End If
                            If htAttr.ContainsKey(_sLUAC_ATTRIBUTENAME) Then
                                sAttrName = Convert.ToString(htAttr(_sLUAC_ATTRIBUTENAME)).Trim()
                            End If
                            If anAttribute Is Nothing AndAlso sAttrName <> "" Then
                                aAttrItem = New LandUseAttributeItem(FormsManager, sAttrName)
                            ElseIf Not anAttribute Is Nothing Then
                                aAttrItem = New LandUseAttributeItem(FormsManager, anAttribute)
                            Else
                                aAttrItem = Nothing
                            End If
                            If Not aAttrItem Is Nothing Then
                                ' The four summary flags are parsed without key checks, matching
                                ' SaveAnalysisSettings, which always writes them.
                                aAttrItem.Summary_LayerAvg = Boolean.Parse(Convert.ToString(htAttr(_sLUAC_AVGLAYER)))
                                aAttrItem.Summary_LUsAvg = Boolean.Parse(Convert.ToString(htAttr(_sLUAC_AVGLUS)))
                                aAttrItem.Summary_LayerSum = Boolean.Parse(Convert.ToString(htAttr(_sLUAC_SUMLAYER)))
                                aAttrItem.Summary_LUsSum = Boolean.Parse(Convert.ToString(htAttr(_sLUAC_SUMLUS)))
                                ' Removing by name first makes the loaded item replace any
                                ' existing item of the same name instead of sitting beside it.
                                aLandUseLayer.LUAttributeCollection.RemoveItem(aAttrItem.AttributeName)
                                aLandUseLayer.LUAttributeCollection.Add(aAttrItem)
                            End If
                        Next

                        ' Reset so that a layer entry without the key ends with False rather than
                        ' a value from before the load.
                        aLandUseLayer.ExistingBuildingsSet = False
                        If htLayer.ContainsKey(_sLUMP_EXISTINGBUILDINGSSET) Then
                            aLandUseLayer.ExistingBuildingsSet = Boolean.Parse(Convert.ToString(htLayer(_sLUMP_EXISTINGBUILDINGSSET)))
                        End If
                        ' Usage mode and the existing-value fields are read only inside this
                        ' branch, that is, only when a buildings layer ID was saved. If that ID no
                        ' longer matches a layer, ExistingBuildingsLayer keeps its current value
                        ' while the other fields are still read.
                        If htLayer.ContainsKey(_sLUMP_EXISTINGBUILDINGSLAYERID) Then
                            Dim gLayerID As New Guid(Convert.ToString(htLayer(_sLUMP_EXISTINGBUILDINGSLAYERID)))
                            For Each aBuildingsLayer As ICVLayer In Analysis.Layers
                                If aBuildingsLayer.ID = gLayerID Then
                                    aLandUseLayer.ExistingBuildingsLayer = aBuildingsLayer
                                    Exit For
                                End If
                            Next
                            If htLayer.ContainsKey(_sLUMP_EXISTINGUSAGEMETHOD) Then
                                aLandUseLayer.UsageMode = CType(Integer.Parse(Convert.ToString(htLayer(_sLUMP_EXISTINGUSAGEMETHOD))), ecv_LUUsageMode)
                            End If
                            If htLayer.ContainsKey(_sLUMP_EXISTINGCOMMAREA) Then
                                aLandUseLayer.ExistingCommArea = Convert.ToString(htLayer(_sLUMP_EXISTINGCOMMAREA))
                            End If
                            If htLayer.ContainsKey(_sLUMP_EXISTINGCOMMAREAUNITS) Then
                                aLandUseLayer.ExistingCommArea_Units = CVUnits.Instance(Convert.ToString(htLayer(_sLUMP_EXISTINGCOMMAREAUNITS)))
                            End If
                            If htLayer.ContainsKey(_sLUMP_EXISTINGDUPERFEATURE) Then
                                aLandUseLayer.ExistingDUPerFeature = Convert.ToString(htLayer(_sLUMP_EXISTINGDUPERFEATURE))
                            End If
                            If htLayer.ContainsKey(_sLUMP_EXISTINGEEPERFEATURE) Then
                                aLandUseLayer.ExistingEEPerFeature = Convert.ToString(htLayer(_sLUMP_EXISTINGEEPERFEATURE))
                            End If
                            If htLayer.ContainsKey(_sLUMP_EXISTINGDUPERAREA) Then
                                aLandUseLayer.ExistingDUPerArea = Convert.ToString(htLayer(_sLUMP_EXISTINGDUPERAREA))
                            End If
                            If htLayer.ContainsKey(_sLUMP_EXISTINGDUPERAREAUNITS) Then
                                aLandUseLayer.ExistingDUPerArea_Units = CVUnits.Instance(Convert.ToString(htLayer(_sLUMP_EXISTINGDUPERAREAUNITS)))
                            End If
                            If htLayer.ContainsKey(_sLUMP_EXISTINGFAR) Then
                                aLandUseLayer.ExistingFAR = Convert.ToString(htLayer(_sLUMP_EXISTINGFAR))
                            End If
                            If htLayer.ContainsKey(_sLUMP_EXISTINGSPACEPEREE) Then
                                aLandUseLayer.ExistingSpacePerEE = Convert.ToString(htLayer(_sLUMP_EXISTINGSPACEPEREE))
                            End If
                            If htLayer.ContainsKey(_sLUMP_EXISTINGSPACEPEREEUNITS) Then
                                aLandUseLayer.ExistingSpacePerEE_Units = CVUnits.Instance(Convert.ToString(htLayer(_sLUMP_EXISTINGSPACEPEREEUNITS)))
                            End If
                        End If
                        ' Read whether or not a buildings layer was restored; an attribute no
                        ' longer in the analysis is ignored and the current value kept.
                        If htLayer.ContainsKey(_sLUMP_EXISTINGBUILDINGSATTRIBUTEID) Then
                            Dim gAttrID As New Guid(Convert.ToString(htLayer(_sLUMP_EXISTINGBUILDINGSATTRIBUTEID)))
                            If Analysis.Attributes.Contains(gAttrID) Then
                                aLandUseLayer.ExistingBuildingsAttribute = Analysis.Attributes.GetByID(gAttrID)
                                ' When a buildings layer was restored, the attribute is kept only
                                ' if it belongs to that buildings layer. Otherwise it is cleared.
                                If Not aLandUseLayer.ExistingBuildingsLayer Is Nothing AndAlso Not aLandUseLayer.ExistingBuildingsAttribute.Layer Is aLandUseLayer.ExistingBuildingsLayer Then
                                    aLandUseLayer.ExistingBuildingsAttribute = Nothing
                                End If
                            End If
                        End If
                        ' Each flag is read only when present, so a missing key leaves the layer's
                        ' current value.
                        If htLayer.ContainsKey(_sBOOL_STARTEDITSESSION) Then
                            aLandUseLayer.StartEditSession = Boolean.Parse(Convert.ToString(htLayer(_sBOOL_STARTEDITSESSION)))
                        End If
                        If htLayer.ContainsKey(_sBOOL_PROCESSED) Then
                            aLandUseLayer.Processed = Boolean.Parse(Convert.ToString(htLayer(_sBOOL_PROCESSED)))
                        End If
                        If htLayer.ContainsKey(_sBOOL_NEEDSPROCESSING) Then
                            aLandUseLayer.NeedsProcessing = Boolean.Parse(Convert.ToString(htLayer(_sBOOL_NEEDSPROCESSING)))
                        End If
                        If htLayer.ContainsKey(_sBOOL_RETAINCHARTSETTINGS) Then
                            aLandUseLayer.RetainChartSettings = Boolean.Parse(Convert.ToString(htLayer(_sBOOL_RETAINCHARTSETTINGS)))
                        End If
                        If htLayer.ContainsKey(_sBOOL_PREDEFINEDCHECKED) Then
                            aLandUseLayer.ShowPredefined = Boolean.Parse(Convert.ToString(htLayer(_sBOOL_PREDEFINEDCHECKED)))
                        End If
                    End If
                End If
            Next

            ' Global settings are read after the per-layer loop; Convert.ToBoolean accepts either
            ' a stored Boolean or True/False text.
            If DecisionTool.LayerHash.ContainsKey(_sSETUP_PREDEFINED) Then
                LandUseLayerList.PredefinedChecked = Convert.ToBoolean(DecisionTool.LayerHash(_sSETUP_PREDEFINED))
            End If
            If DecisionTool.LayerHash.ContainsKey(_sSETUP_SYMBOLIZE_LAYER) Then
                LandUseLayerList.SymbolizeLayer = Convert.ToBoolean(DecisionTool.LayerHash(_sSETUP_SYMBOLIZE_LAYER))
            End If
            ' The working layer is matched by ID text; if no layer matches, LastWorkingLayer keeps
            ' its current value.
            If DecisionTool.LayerHash.ContainsKey(_sSETUP_WORKINGLAYER) Then
                Dim sWorkingLayerID As String = Nothing
                sWorkingLayerID = Convert.ToString(DecisionTool.LayerHash(_sSETUP_WORKINGLAYER))
                For Each aWorkingLayer As ICVLayer In Analysis.Layers
                    If aWorkingLayer.ID.ToString() = sWorkingLayerID Then
                        LandUseLayerList.LastWorkingLayer = aWorkingLayer
                        Exit For
                    End If
                Next
            End If

        Catch Exc As Exception
            CVError.ShowError(FormsManager.AppWindow, LUDResourceLoader.LoadString("err_DataManager_LoadAnalysisSettings"), Exc, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>Build the predefined land-use model prototypes.</summary>
    Private Sub LoadLandUseTemplates()
        Dim aTemplate As LUDModelProperties = Nothing
        ' Maps each template name to a Hashtable of values keyed by the AttributeParams field
        ' objects, so later lookups must use those same fields.
        Dim htTemplates As New Hashtable
        Dim htValues As Hashtable = Nothing
        Try
            ' A new template list replaces any earlier one on each call.
            _LandUseTemplates = New LUDModelPropertiesList(FormsManager)
            htTemplates.Add(_sTEMPLATE_COMMERCIALRETAIL, New Hashtable)
            htTemplates.Add(_sTEMPLATE_GOVERNMENT, New Hashtable)
            htTemplates.Add(_sTEMPLATE_INDUSTRIAL, New Hashtable)
            htTemplates.Add(_sTEMPLATE_MIXEDUSE, New Hashtable)
            htTemplates.Add(_sTEMPLATE_OFFICE, New Hashtable)
            htTemplates.Add(_sTEMPLATE_PARKSREC, New Hashtable)
            htTemplates.Add(_sTEMPLATE_RESHIGHDENSITY, New Hashtable)
            htTemplates.Add(_sTEMPLATE_RESLOWDENSITY, New Hashtable)
            htTemplates.Add(_sTEMPLATE_RESMEDDENSITY, New Hashtable)
            htTemplates.Add(_sTEMPLATE_RURAL, New Hashtable)

            ' First pass fills each template's values; the land-use name value is the template
            ' name itself, and the rest are Integer or Double literals or LBCS code strings.
            For Each sTemplate As String In htTemplates.Keys
                htValues = CType(htTemplates(sTemplate), Hashtable)
                htValues.Add(_PARAM_MISC_LANDUSENAME, sTemplate)
                If sTemplate = _sTEMPLATE_COMMERCIALRETAIL Then
                    htValues.Add(_PARAM_MISC_DUPERACRE, 0)
                    htValues.Add(_PARAM_MISC_FAR, 0.25)
                    htValues.Add(_PARAM_MISC_SQFTPEREE, 750)
                    htValues.Add(_PARAM_MISC_LBCSFUNCTION, "2100")
                    htValues.Add(_PARAM_MISC_LBCSACTIVITY, "2100")
                    htValues.Add(_PARAM_PERHH_PERSONSPERDU, 0)
                    htValues.Add(_PARAM_PERHH_STUDENTSPERDU, 0)
                    htValues.Add(_PARAM_PERHH_H2OPERDAYPERDU, 0)
                    htValues.Add(_PARAM_PERHH_TAXPERDU, 0)
                    htValues.Add(_PARAM_PERHH_VTDPERDU, 0)
                    htValues.Add(_PARAM_PERHH_WWPERDAYPERDU, 0)
                    htValues.Add(_PARAM_PERAREA_TAXPERSQFT, 1)
                    htValues.Add(_PARAM_PEREE_H2OPERDAYPEREE, 25)
                    htValues.Add(_PARAM_PEREE_VTDPEREE, 40)
                    htValues.Add(_PARAM_PEREE_WWPERDAYPEREE, 20)
                ElseIf sTemplate = _sTEMPLATE_GOVERNMENT Then
                    htValues.Add(_PARAM_MISC_DUPERACRE, 0)
                    htValues.Add(_PARAM_MISC_FAR, 0.3)
                    htValues.Add(_PARAM_MISC_SQFTPEREE, 350)
                    htValues.Add(_PARAM_MISC_LBCSFUNCTION, "6200")
                    htValues.Add(_PARAM_MISC_LBCSACTIVITY, "4000")
                    htValues.Add(_PARAM_PERHH_PERSONSPERDU, 0)
                    htValues.Add(_PARAM_PERHH_STUDENTSPERDU, 0)
                    htValues.Add(_PARAM_PERHH_H2OPERDAYPERDU, 0)
                    htValues.Add(_PARAM_PERHH_TAXPERDU, 0)
                    htValues.Add(_PARAM_PERHH_VTDPERDU, 0)
                    htValues.Add(_PARAM_PERHH_WWPERDAYPERDU, 0)
                    htValues.Add(_PARAM_PERAREA_TAXPERSQFT, 1)
                    htValues.Add(_PARAM_PEREE_H2OPERDAYPEREE, 25)
                    htValues.Add(_PARAM_PEREE_VTDPEREE, 12)
                    htValues.Add(_PARAM_PEREE_WWPERDAYPEREE, 20)
                ElseIf sTemplate = _sTEMPLATE_INDUSTRIAL Then
                    htValues.Add(_PARAM_MISC_DUPERACRE, 0)
                    htValues.Add(_PARAM_MISC_FAR, 0.2)
                    htValues.Add(_PARAM_MISC_SQFTPEREE, 400)
                    htValues.Add(_PARAM_MISC_LBCSFUNCTION, "3000")
                    htValues.Add(_PARAM_MISC_LBCSACTIVITY, "3000")
                    htValues.Add(_PARAM_PERHH_PERSONSPERDU, 0)
                    htValues.Add(_PARAM_PERHH_STUDENTSPERDU, 0)
                    htValues.Add(_PARAM_PERHH_H2OPERDAYPERDU, 0)
                    htValues.Add(_PARAM_PERHH_TAXPERDU, 0)
                    htValues.Add(_PARAM_PERHH_VTDPERDU, 0)
                    htValues.Add(_PARAM_PERHH_WWPERDAYPERDU, 0)
                    htValues.Add(_PARAM_PERAREA_TAXPERSQFT, 1)
                    htValues.Add(_PARAM_PEREE_H2OPERDAYPEREE, 45)
                    htValues.Add(_PARAM_PEREE_VTDPEREE, 2)
                    htValues.Add(_PARAM_PEREE_WWPERDAYPEREE, 35)
                ElseIf sTemplate = _sTEMPLATE_MIXEDUSE Then
                    ' Mixed use is the only template with both dwelling and employee values set: 5
                    ' du per acre, FAR 0.5, 650 square feet per employee and nonzero per-employee
                    ' rates.
                    htValues.Add(_PARAM_MISC_DUPERACRE, 5)
                    htValues.Add(_PARAM_MISC_FAR, 0.5)
                    htValues.Add(_PARAM_MISC_SQFTPEREE, 650)
                    htValues.Add(_PARAM_MISC_LBCSFUNCTION, "9990")
                    htValues.Add(_PARAM_MISC_LBCSACTIVITY, "9990")
                    htValues.Add(_PARAM_PERHH_PERSONSPERDU, 2.2)
                    htValues.Add(_PARAM_PERHH_STUDENTSPERDU, 0.3)
                    htValues.Add(_PARAM_PERHH_H2OPERDAYPERDU, 300)
                    htValues.Add(_PARAM_PERHH_TAXPERDU, 2500)
                    htValues.Add(_PARAM_PERHH_VTDPERDU, 8)
                    htValues.Add(_PARAM_PERHH_WWPERDAYPERDU, 200)
                    htValues.Add(_PARAM_PERAREA_TAXPERSQFT, 1)
                    htValues.Add(_PARAM_PEREE_H2OPERDAYPEREE, 25)
                    htValues.Add(_PARAM_PEREE_VTDPEREE, 20)
                    htValues.Add(_PARAM_PEREE_WWPERDAYPEREE, 20)
                ElseIf sTemplate = _sTEMPLATE_OFFICE Then
                    htValues.Add(_PARAM_MISC_DUPERACRE, 0)
                    htValues.Add(_PARAM_MISC_FAR, 0.3)
                    htValues.Add(_PARAM_MISC_SQFTPEREE, 350)
                    htValues.Add(_PARAM_MISC_LBCSFUNCTION, "2400")
                    htValues.Add(_PARAM_MISC_LBCSACTIVITY, "2300")
                    htValues.Add(_PARAM_PERHH_PERSONSPERDU, 0)
                    htValues.Add(_PARAM_PERHH_STUDENTSPERDU, 0)
                    htValues.Add(_PARAM_PERHH_H2OPERDAYPERDU, 0)
                    htValues.Add(_PARAM_PERHH_TAXPERDU, 0)
                    htValues.Add(_PARAM_PERHH_VTDPERDU, 0)
                    htValues.Add(_PARAM_PERHH_WWPERDAYPERDU, 0)
                    htValues.Add(_PARAM_PERAREA_TAXPERSQFT, 1)
                    htValues.Add(_PARAM_PEREE_H2OPERDAYPEREE, 25)
                    htValues.Add(_PARAM_PEREE_VTDPEREE, 3)
                    htValues.Add(_PARAM_PEREE_WWPERDAYPEREE, 20)
                ElseIf sTemplate = _sTEMPLATE_PARKSREC Then
                    htValues.Add(_PARAM_MISC_DUPERACRE, 0)
                    htValues.Add(_PARAM_MISC_FAR, 0)
                    htValues.Add(_PARAM_MISC_SQFTPEREE, 0)
                    htValues.Add(_PARAM_MISC_LBCSFUNCTION, "5500")
                    htValues.Add(_PARAM_MISC_LBCSACTIVITY, "7000")
                    htValues.Add(_PARAM_PERHH_PERSONSPERDU, 0)
                    htValues.Add(_PARAM_PERHH_STUDENTSPERDU, 0)
                    htValues.Add(_PARAM_PERHH_H2OPERDAYPERDU, 0)
                    htValues.Add(_PARAM_PERHH_TAXPERDU, 0)
                    htValues.Add(_PARAM_PERHH_VTDPERDU, 0)
                    htValues.Add(_PARAM_PERHH_WWPERDAYPERDU, 0)
                    htValues.Add(_PARAM_PERAREA_TAXPERSQFT, 0)
                    htValues.Add(_PARAM_PEREE_H2OPERDAYPEREE, 0)
                    htValues.Add(_PARAM_PEREE_VTDPEREE, 0)
                    htValues.Add(_PARAM_PEREE_WWPERDAYPEREE, 0)
                ElseIf sTemplate = _sTEMPLATE_RESHIGHDENSITY Then
                    htValues.Add(_PARAM_MISC_DUPERACRE, 13)
                    htValues.Add(_PARAM_MISC_FAR, 0)
                    htValues.Add(_PARAM_MISC_SQFTPEREE, 0)
                    htValues.Add(_PARAM_MISC_LBCSFUNCTION, "1100")
                    htValues.Add(_PARAM_MISC_LBCSACTIVITY, "1100")
                    htValues.Add(_PARAM_PERHH_PERSONSPERDU, 2.2)
                    htValues.Add(_PARAM_PERHH_STUDENTSPERDU, 0.2)
                    htValues.Add(_PARAM_PERHH_H2OPERDAYPERDU, 250)
                    htValues.Add(_PARAM_PERHH_TAXPERDU, 2500)
                    htValues.Add(_PARAM_PERHH_VTDPERDU, 8)
                    htValues.Add(_PARAM_PERHH_WWPERDAYPERDU, 150)
                    htValues.Add(_PARAM_PERAREA_TAXPERSQFT, 0)
                    htValues.Add(_PARAM_PEREE_H2OPERDAYPEREE, 0)
                    htValues.Add(_PARAM_PEREE_VTDPEREE, 0)
                    htValues.Add(_PARAM_PEREE_WWPERDAYPEREE, 0)
                ElseIf sTemplate = _sTEMPLATE_RESLOWDENSITY Then
                    htValues.Add(_PARAM_MISC_DUPERACRE, 1.5)
                    htValues.Add(_PARAM_MISC_FAR, 0)
                    htValues.Add(_PARAM_MISC_SQFTPEREE, 0)
                    htValues.Add(_PARAM_MISC_LBCSFUNCTION, "1100")
                    htValues.Add(_PARAM_MISC_LBCSACTIVITY, "1100")
                    htValues.Add(_PARAM_PERHH_PERSONSPERDU, 2.8)
                    htValues.Add(_PARAM_PERHH_STUDENTSPERDU, 0.7)
                    htValues.Add(_PARAM_PERHH_H2OPERDAYPERDU, 450)
                    htValues.Add(_PARAM_PERHH_TAXPERDU, 5000)
                    htValues.Add(_PARAM_PERHH_VTDPERDU, 10)
                    htValues.Add(_PARAM_PERHH_WWPERDAYPERDU, 300)
                    htValues.Add(_PARAM_PERAREA_TAXPERSQFT, 0)
                    htValues.Add(_PARAM_PEREE_H2OPERDAYPEREE, 0)
                    htValues.Add(_PARAM_PEREE_VTDPEREE, 0)
                    htValues.Add(_PARAM_PEREE_WWPERDAYPEREE, 0)
                ElseIf sTemplate = _sTEMPLATE_RESMEDDENSITY Then
                    htValues.Add(_PARAM_MISC_DUPERACRE, 4)
                    htValues.Add(_PARAM_MISC_FAR, 0)
                    htValues.Add(_PARAM_MISC_SQFTPEREE, 0)
                    htValues.Add(_PARAM_MISC_LBCSFUNCTION, "1100")
                    htValues.Add(_PARAM_MISC_LBCSACTIVITY, "1100")
                    htValues.Add(_PARAM_PERHH_PERSONSPERDU, 2.8)
                    htValues.Add(_PARAM_PERHH_STUDENTSPERDU, 0.6)
                    htValues.Add(_PARAM_PERHH_H2OPERDAYPERDU, 300)
                    htValues.Add(_PARAM_PERHH_TAXPERDU, 3000)
                    htValues.Add(_PARAM_PERHH_VTDPERDU, 10)
                    htValues.Add(_PARAM_PERHH_WWPERDAYPERDU, 200)
                    htValues.Add(_PARAM_PERAREA_TAXPERSQFT, 0)
                    htValues.Add(_PARAM_PEREE_H2OPERDAYPEREE, 0)
                    htValues.Add(_PARAM_PEREE_VTDPEREE, 0)
                    htValues.Add(_PARAM_PEREE_WWPERDAYPEREE, 0)
                ElseIf sTemplate = _sTEMPLATE_RURAL Then
                    htValues.Add(_PARAM_MISC_DUPERACRE, 0.2)
                    htValues.Add(_PARAM_MISC_FAR, 0)
                    htValues.Add(_PARAM_MISC_SQFTPEREE, 0)
                    htValues.Add(_PARAM_MISC_LBCSFUNCTION, "1100")
                    htValues.Add(_PARAM_MISC_LBCSACTIVITY, "1100")
                    htValues.Add(_PARAM_PERHH_PERSONSPERDU, 2.8)
                    htValues.Add(_PARAM_PERHH_STUDENTSPERDU, 0.7)
                    htValues.Add(_PARAM_PERHH_H2OPERDAYPERDU, 0)
                    htValues.Add(_PARAM_PERHH_TAXPERDU, 10000)
                    htValues.Add(_PARAM_PERHH_VTDPERDU, 10)
                    htValues.Add(_PARAM_PERHH_WWPERDAYPERDU, 0)
                    htValues.Add(_PARAM_PERAREA_TAXPERSQFT, 0)
                    htValues.Add(_PARAM_PEREE_H2OPERDAYPEREE, 0)
                    htValues.Add(_PARAM_PEREE_VTDPEREE, 0)
                    htValues.Add(_PARAM_PEREE_WWPERDAYPEREE, 0)
                End If
            Next

            ' Second pass builds one LUDModelProperties per template. Hashtable order is not
            ' defined, so the templates go into LandUseTemplates in no particular order.
            For Each sTemplate As String In htTemplates.Keys
                htValues = CType(htTemplates(sTemplate), Hashtable)
                aTemplate = New LUDModelProperties(FormsManager, sTemplate, ReservedPerFeatureList, ReservedPerHHList, ReservedPerCAList, ReservedPerEEList)
                ' Density, FAR and space per employee become text properties with fixed units Acre
                ' and sq feet; e.g. Mixed Use gets DUPerArea "5", FAR "0.5" and SpacePerEE "650".
                aTemplate.DUPerArea = Convert.ToDouble(htValues(_PARAM_MISC_DUPERACRE)).ToString()
                aTemplate.DUPerArea_Units = CVUnits.Instance("Acre")
                aTemplate.FAR = Convert.ToDouble(htValues(_PARAM_MISC_FAR)).ToString()
                aTemplate.SpacePerEE = Convert.ToDouble(htValues(_PARAM_MISC_SQFTPEREE)).ToString()
                aTemplate.SpacePerEE_Units = CVUnits.Instance("sq feet")
                ' Three per-feature, six per-DU, one per-area and three per-employee items are set
                ' from the same value table, each through the update-or-add helpers.
                AddTemplatePerFeatureItem(_PARAM_MISC_LANDUSENAME, htValues, aTemplate.ModelPerFeatureCollection)
                AddTemplatePerFeatureItem(_PARAM_MISC_LBCSFUNCTION, htValues, aTemplate.ModelPerFeatureCollection)
                AddTemplatePerFeatureItem(_PARAM_MISC_LBCSACTIVITY, htValues, aTemplate.ModelPerFeatureCollection)
                AddTemplateMetaItem(_PARAM_PERHH_PERSONSPERDU, htValues, aTemplate.ModelPerDUCollection)
                AddTemplateMetaItem(_PARAM_PERHH_STUDENTSPERDU, htValues, aTemplate.ModelPerDUCollection)
                AddTemplateMetaItem(_PARAM_PERHH_H2OPERDAYPERDU, htValues, aTemplate.ModelPerDUCollection)
                AddTemplateMetaItem(_PARAM_PERHH_TAXPERDU, htValues, aTemplate.ModelPerDUCollection)
                AddTemplateMetaItem(_PARAM_PERHH_VTDPERDU, htValues, aTemplate.ModelPerDUCollection)
                AddTemplateMetaItem(_PARAM_PERHH_WWPERDAYPERDU, htValues, aTemplate.ModelPerDUCollection)
                AddTemplateMetaItem(_PARAM_PERAREA_TAXPERSQFT, htValues, aTemplate.ModelPerAreaCollection)
                AddTemplateMetaItem(_PARAM_PEREE_H2OPERDAYPEREE, htValues, aTemplate.ModelPerEECollection)
                AddTemplateMetaItem(_PARAM_PEREE_VTDPEREE, htValues, aTemplate.ModelPerEECollection)
                AddTemplateMetaItem(_PARAM_PEREE_WWPERDAYPEREE, htValues, aTemplate.ModelPerEECollection)
                ' The template keeps the reserved lists it was built with; LandUseTemplates is the
                ' source ReservedTemplateNames reads.
                LandUseTemplates.Add(aTemplate)
            Next

        Catch Exc As Exception
            CVError.ShowError(FormsManager.AppWindow, LUDResourceLoader.LoadString("err_DataManager_LoadLandUseTemplates"), Exc, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>Load all analysis categories and put in the class variables.</summary>
    Private Sub LoadAnalysisCategories()
        ' Adds each category name to Categories; nothing clears the list first, so a second call
        ' repeats every name, and there is no error handler here.
        For Each aCategory As ICVCategory In Analysis.Categories
            Categories.Add(aCategory.Name)
        Next
    End Sub

#End Region

#End Region

End Class
