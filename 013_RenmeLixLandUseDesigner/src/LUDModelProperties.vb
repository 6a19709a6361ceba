Imports RenmeLix.ArcGIS
Imports RenmeLix.BasicUI
Imports RenmeLix.Utility
Imports CVAnalysis = RenmeLix.Analysis
Imports System.Collections.Generic
Imports System.Text.RegularExpressions

''' <summary>
''' The live objects (layer, analysis, forms manager and unit objects) are marked XmlIgnore, so a
''' serialized model carries them only as LayerID and the unit name strings. LayerID is resolved
''' again through Initialize, and the unit names through their string setters.
''' </summary>
Public Class LUDModelProperties

#Region " CONSTRUCTORS "
    ''' <summary>
    ''' Takes the fixed system units, not the user-configured defaults.
    ''' </summary>
    Public Sub New()
        Me.New(False)
    End Sub

    ''' <summary>
    ''' useConfig picks the unit set: True takes the shared Default units, and False takes the
    ''' system units, where the commercial-area unit starts as Nothing. The string parameters start
    ''' at the same initial values either way. They go through the property setters, so the same
    ''' trimming and (none) handling apply as for later edits.
    ''' </summary>
    Public Sub New(ByVal useConfig As Boolean)
        If useConfig Then
            Me.DUPerArea = _initDUPerArea
            Me.DUPerArea_Units = _defaultDUPerAreaUnits
            Me.FAR = _initFAR
            Me.ComAreaPerFeature = _initCAPerFeat
            Me.CommArea_Units = _defaultCAPerFeatUnits
            Me.DUPerFeature = _initDUPerFeat
            Me.EEPerFeature = _initEEPerFeat
            Me.SpacePerEE = _initSpcPerEmp
            Me._spacePerEmployeeUnits = _defaultSpcPerEmpUnits
            Me._perCommercialAreaUnits = _defaultPerCAUnits
        Else
            Me.DUPerArea = _initDUPerArea
            Me.DUPerArea_Units = _initDUPerAreaUnits
            Me.FAR = _initFAR
            Me.ComAreaPerFeature = _initCAPerFeat
            Me.CommArea_Units = _initCAPerFeatUnits
            Me.DUPerFeature = _initDUPerFeat
            Me.EEPerFeature = _initEEPerFeat
            Me.SpacePerEE = _initSpcPerEmp
            Me._spacePerEmployeeUnits = _initSpcPerEmpUnits
            Me._perCommercialAreaUnits = _initPerCAUnits
        End If
        Me.Checked = False
    End Sub

    ''' <summary>
    ''' Behaves like the template overload with no template, so the model is seeded with the
    ''' user-configured units.
    ''' </summary>
    Public Sub New(ByVal aFormsMgr As CVAnalysis.ICVFormsManager, ByVal sModelName As String, _
                    ByVal aLayer As CVAnalysis.ICVLayer, _
                    ByVal aReservedPerFeatureList As AttributeParamsList, _
                    ByVal aReservedPerHHList As AttributeParamsList, _
                    ByVal aReservedPerAreaList As AttributeParamsList, _
                    ByVal aReservedPerEEList As AttributeParamsList, _
                    ByVal alUniqueNames As ArrayList)
        Me.New(aFormsMgr, sModelName, aLayer, aReservedPerFeatureList, aReservedPerHHList, _
               aReservedPerAreaList, aReservedPerEEList, alUniqueNames, Nothing)

    End Sub

    Public Sub New(ByVal aFormsMgr As CVAnalysis.ICVFormsManager, ByVal sModelName As String, _
                    ByVal aLayer As CVAnalysis.ICVLayer, _
                    ByVal aReservedPerFeatureList As AttributeParamsList, _
                    ByVal aReservedPerHHList As AttributeParamsList, _
                    ByVal aReservedPerAreaList As AttributeParamsList, _
                    ByVal aReservedPerEEList As AttributeParamsList, _
                    ByVal alUniqueNames As ArrayList, _
                    ByVal LUMTemplate As LUDModelProperties)
        ' With no template the user-configured units apply, and with a template the system units
        ' apply. aFormsMgr must not be Nothing, because its Analysis is read at once.
        Me.New(LUMTemplate Is Nothing)

        Me._formsManager = aFormsMgr
        Me._analysis = Me._formsManager.Analysis
        ' The name is only cleaned here. A check against the unique-name list happens only in
        ' ValidateName, which Initialize runs.
        Me._modelName = LUDModelProperties.GetCleanName(sModelName)
        Me._layer = aLayer
        Me._modelSource = LUMTemplate

        Me._reservedPerDUList = aReservedPerHHList
        Me._reservedPerAreaList = aReservedPerAreaList
        Me._reservedPerEmployeeList = aReservedPerEEList
        Me._reservedPerFeatureList = aReservedPerFeatureList
        ' A Nothing list keeps the empty list from the field initializer, so ValidateName can
        ' still run later.
        If Not alUniqueNames Is Nothing Then
            Me._alUniqueNames = alUniqueNames
        End If

        ' With _layer already set, each meta item is bound to the layer. The per-feature
        ' population runs last because its reserved-attribute check reads the meta items through
        ' ReservedAttributes and GetAllItems.
        Me.PopulateMetaCollection(Me._reservedPerDUList, Me._perDUStyles)
        Me.PopulateMetaCollection(Me._reservedPerAreaList, Me._perAreaStyles)
        Me.PopulateMetaCollection(Me._reservedPerEmployeeList, Me._perEmployeeStyles)
        Me.PopulatePerFeatureCollection(Me._reservedPerFeatureList)

    End Sub

    ''' <summary>
    ''' Builds a layer-less template with the given (cleaned) name; ExportToTemplate uses it as the
    ''' target for included items.
    ''' </summary>
    Public Sub New(ByVal aFormsMgr As CVAnalysis.ICVFormsManager, ByVal sTemplateName As String, _
                    ByVal aReservedPerFeatureList As AttributeParamsList, _
                    ByVal aReservedPerHHList As AttributeParamsList, _
                    ByVal aReservedPerAreaList As AttributeParamsList, _
                    ByVal aReservedPerEEList As AttributeParamsList)
        ' Templates always start from the system units.
        Me.New(False)

        Me._formsManager = aFormsMgr
        Me._analysis = Me._formsManager.Analysis
        Me._modelName = LUDModelProperties.GetCleanName(sTemplateName)
        ' _layer stays Nothing and _layerID stays empty, so Layer resolves only if some analysis
        ' layer has an empty ID. Otherwise the population methods below build items from the
        ' parameter lists alone.
        Me._isTemplate = True

        Me._reservedPerDUList = aReservedPerHHList
        Me._reservedPerAreaList = aReservedPerAreaList
        Me._reservedPerEmployeeList = aReservedPerEEList
        Me._reservedPerFeatureList = aReservedPerFeatureList

        Me.PopulateMetaCollection(Me._reservedPerDUList, Me._perDUStyles)
        Me.PopulateMetaCollection(Me._reservedPerAreaList, Me._perAreaStyles)
        Me.PopulateMetaCollection(Me._reservedPerEmployeeList, Me._perEmployeeStyles)
        Me.PopulatePerFeatureCollection(Me._reservedPerFeatureList)

    End Sub

    ''' <summary>
    ''' Attaches the runtime objects again to a model whose scalar fields and collections may
    ''' already be filled, then completes whatever is missing. Each collection is populated only
    ''' while it is empty, so a repeated call adds no duplicate items. The same lists and unique
    ''' names are passed down the ModelSource chain.
    ''' </summary>
    Public Sub Initialize(ByVal aFormsMgr As CVAnalysis.ICVFormsManager, _
                    ByVal aReservedPerFeatureList As AttributeParamsList, _
                    ByVal aReservedPerHHList As AttributeParamsList, _
                    ByVal aReservedPerAreaList As AttributeParamsList, _
                    ByVal aReservedPerEEList As AttributeParamsList, _
                    ByVal alUniqueNames As ArrayList)

        Me._formsManager = aFormsMgr
        Me._analysis = Me._formsManager.Analysis

        Me._reservedPerFeatureList = aReservedPerFeatureList
        Me._reservedPerDUList = aReservedPerHHList
        Me._reservedPerAreaList = aReservedPerAreaList
        Me._reservedPerEmployeeList = aReservedPerEEList
        If Not alUniqueNames Is Nothing Then
            Me._alUniqueNames = alUniqueNames
        End If

        ' Reading LayerID and writing it back makes the setter parse the ID and look for the layer
        ' in the analysis that is now attached. A cached layer whose ID matches is kept. Example:
        ' a model holding only a stored ID finds its layer here, and one whose ID matches no layer
        ' keeps _layer as Nothing and is handled as a template below.
        Dim sTempID As String = Nothing
        sTempID = Me.LayerID
        Me.LayerID = sTempID

        If Me._perDUStyles.Count <= 0 Then
            Me.PopulateMetaCollection(Me._reservedPerDUList, Me._perDUStyles)
        End If
        If Me._perAreaStyles.Count <= 0 Then
            Me.PopulateMetaCollection(Me._reservedPerAreaList, Me._perAreaStyles)
        End If
        If Me._perEmployeeStyles.Count <= 0 Then
            Me.PopulateMetaCollection(Me._reservedPerEmployeeList, Me._perEmployeeStyles)
        End If

        ' Layer is read after the lookup above, so the template flag reflects whether the stored
        ' ID resolved to a layer.
        If Me.Layer Is Nothing Then 'Template mode
            Me._isTemplate = True
            If Me._perFeatureStyles.Count <= 0 Then
                Me.PopulatePerFeatureCollection(Me._reservedPerFeatureList)
            End If

        Else

            Me._isTemplate = False

            If Me._perFeatureStyles.Count <= 0 Then
                Me.PopulatePerFeatureCollection(Me._reservedPerFeatureList)
            End If
            ' Only layer-bound models are renamed to avoid a clash with the unique-name list;
            ' templates keep their name.
            Me.ValidateName()

        End If

        ' The unique names passed down are Me._alUniqueNames, so a Nothing argument still hands
        ' the template the list kept from an earlier call.
        If Not Me.ModelSource Is Nothing Then
            Me.ModelSource.Initialize(Me._formsManager, aReservedPerFeatureList, _
                            aReservedPerHHList, aReservedPerAreaList, aReservedPerEEList, _
                            Me._alUniqueNames)
        End If

    End Sub

#End Region 'CONSTRUCTORS

#Region " MODEL PROPERTIES "
    ''' <summary>
    ''' Setting the name also writes it into the required per-feature item named by _LANDUSENAME, so
    ''' that item's value follows the model name. This setter only trims the value; the GetCleanName
    ''' rules are applied in the constructors, not here.
    ''' </summary>
    Public Property [Name]() As String
        Get
            Return Me._modelName
        End Get
        Set(ByVal Value As String)

            Me._modelName = Value.Trim

            For Each param As ICVLUDModelItem In Me._perFeatureStyles
                If param.Required Then
                    If param.Name = LUDModelProperties._LANDUSENAME Then
                        param.Value = Me._modelName
                    End If

                End If
            Next

        End Set
    End Property

    Public Property [Checked]() As Boolean
        Get
            Return Me._isChecked
        End Get
        Set(ByVal Value As Boolean)
            Me._isChecked = Value
        End Set
    End Property

    Public Property [DefaultModel]() As Boolean
        Get
            Return Me._isDefault
        End Get
        Set(ByVal Value As Boolean)
            Me._isDefault = Value
        End Set
    End Property

    Public Property [Description]() As String
        Get
            Return Me._description
        End Get
        Set(ByVal Value As String)
            Me._description = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter prefers the bound layer and, as a side effect, copies that layer's ID into
    ''' _layerID. Without a layer it returns the stored ID, which is the empty GUID text if none was
    ''' set.
    ''' </summary>
    Public Property [LayerID]() As String
        Get
            Dim sID As String = ""
            If Not Me._layer Is Nothing Then
                sID = Me._layer.ID.ToString
                Me._layerID = Me._layer.ID
            Else
                sID = Me._layerID.ToString
            End If
            Return sID
        End Get

        Set(ByVal Value As String)

            ' Any text that the Guid constructor rejects, such as an empty string or a plain name,
            ' is swallowed and stored as Guid.Empty.
            Value = Value.Trim

            Dim tempID As New System.Guid
            tempID = System.Guid.Empty

            Try

                tempID = New Guid(Value)

            Catch

            End Try

            Me._layerID = tempID


            ' A cached layer with a different ID is dropped, and the setter returns without
            ' searching; the next Layer read looks for the new ID. An empty ID leaves any cached
            ' layer in place.
            If (Not Me._layer Is Nothing) _
                            AndAlso (Not (Me._layerID.Equals(Guid.Empty))) Then

                If Not Me._layer.ID.Equals(Me._layerID) Then
                    Me._layer = Nothing
                    Return
                End If

            End If

            ' The search runs only when no layer is cached, the ID is not empty and an analysis is
            ' attached. Before that, the ID is only stored.
            If (Me._layer Is Nothing) _
                            AndAlso (Not (Me._layerID.Equals(Guid.Empty))) _
                                AndAlso Not (Me.Analysis Is Nothing) Then

                For Each curLayer As CVAnalysis.ICVLayer In Me.Analysis.Layers
                    If curLayer.ID.Equals(Me._layerID) Then
                        Me._layer = curLayer
                        Return
                    End If
                Next

            End If

        End Set

    End Property

    Public ReadOnly Property [ModelPerAreaCollection]() As ModelMetaCollection
        Get
            Return Me._perAreaStyles
        End Get
    End Property

    Public ReadOnly Property [ModelPerFeatureCollection]() As ModelPerFeatureCollection
        Get
            Return Me._perFeatureStyles
        End Get
    End Property

    Public ReadOnly Property [ModelPerEECollection]() As ModelMetaCollection
        Get
            Return Me._perEmployeeStyles
        End Get
    End Property

    Public ReadOnly Property [ModelPerDUCollection]() As ModelMetaCollection
        Get
            Return Me._perDUStyles
        End Get
    End Property

    Public Property [ModelSource]() As LUDModelProperties
        Get
            Return Me._modelSource
        End Get
        Set(ByVal Value As LUDModelProperties)
            Me._modelSource = Value
        End Set
    End Property

#End Region 'MODEL PROPERTIES

#Region " LUD MODEL DATA "
    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property [Layer]() As CVAnalysis.ICVLayer
        Get
            ' Lazy lookup: while no layer is cached, each read scans Analysis.Layers for the
            ' stored ID and caches the first layer that matches. Analysis must be attached first,
            ' because the scan reads its Layers.
            If (Me._layer Is Nothing) _
                        AndAlso Not (Me._layerID.ToString.Trim = "") Then

                For Each curLayer As CVAnalysis.ICVLayer In Me.Analysis.Layers
                    If curLayer.ID = Me._layerID Then
                        Me._layer = curLayer
                        Exit For
                    End If
                Next

            End If
            Return Me._layer
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property [Analysis]() As CVAnalysis.ICVAnalysis
        Get
            Return Me._analysis
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property [FormsManager]() As CVAnalysis.ICVFormsManager
        Get
            Return Me._formsManager
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Private ReadOnly Property [IsTemplate]() As Boolean
        Get
            Return Me._isTemplate
        End Get
    End Property

    ''' <summary>
    ''' Rebuilt on every read. It first gathers the totals attribute of each item in all four
    ''' collections. It then adds the layer attributes named by the scalar parameters and by the
    ''' resource-named total and existing parameters. GetAttribute gives Nothing for numeric
    ''' constants, blank names, a missing or invalid layer and absent attributes, and those entries
    ''' are skipped; duplicates are kept. Example: FAR = "0" adds nothing, while FAR naming a layer
    ''' attribute adds that attribute.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property [ReservedAttributes]() As List(Of CVAnalysis.ICVAttribute)
        Get

            Dim arReservedAttributes As New List(Of CVAnalysis.ICVAttribute)
            Dim ArrayOfReservedAttributes As New ArrayList

            For Each Item As ICVLUDModelItem In Me.GetAllItems
                If Not Item.TotalsAttribute Is Nothing Then
                    arReservedAttributes.Add(Item.TotalsAttribute)
                End If
            Next
            ArrayOfReservedAttributes.Add(Me.GetAttribute(ComAreaPerFeature, Me.Layer))
            ArrayOfReservedAttributes.Add(Me.GetAttribute(DUPerArea, Me.Layer))
            ArrayOfReservedAttributes.Add(Me.GetAttribute(DUPerFeature, Me.Layer))
            ArrayOfReservedAttributes.Add(Me.GetAttribute(EEPerFeature, Me.Layer))
            ArrayOfReservedAttributes.Add(Me.GetAttribute(FAR, Me.Layer))
            ArrayOfReservedAttributes.Add(Me.GetAttribute(SpacePerEE, Me.Layer))
            ArrayOfReservedAttributes.Add(Me.GetAttribute(LUDResourceLoader.LoadString("str_PARAM_TotalCA"), Me.Layer))
            ArrayOfReservedAttributes.Add(Me.GetAttribute(LUDResourceLoader.LoadString("str_PARAM_TotalDU"), Me.Layer))
            ArrayOfReservedAttributes.Add(Me.GetAttribute(LUDResourceLoader.LoadString("str_PARAM_TotalEE"), Me.Layer))
            ArrayOfReservedAttributes.Add(Me.GetAttribute(LUDResourceLoader.LoadString("str_PARAM_ExistingCA"), Me.Layer))
            ArrayOfReservedAttributes.Add(Me.GetAttribute(LUDResourceLoader.LoadString("str_PARAM_ExistingDU"), Me.Layer))
            ArrayOfReservedAttributes.Add(Me.GetAttribute(LUDResourceLoader.LoadString("str_PARAM_ExistingEE"), Me.Layer))

            For Each Attribute As CVAnalysis.ICVAttribute In ArrayOfReservedAttributes
                If Not Attribute Is Nothing Then
                    arReservedAttributes.Add(Attribute)
                End If
            Next

            Return arReservedAttributes

        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property [ReservedPerAreaList]() As AttributeParamsList
        Get
            Return Me._reservedPerAreaList
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property [ReservedPerEEList]() As AttributeParamsList
        Get
            Return Me._reservedPerEmployeeList
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property [ReservedPerFeatureList]() As AttributeParamsList
        Get
            Return Me._reservedPerFeatureList
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property [ReservedPerHHList]() As AttributeParamsList
        Get
            Return Me._reservedPerDUList
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property [UniqueNames]() As ArrayList
        Get
            Return Me._alUniqueNames
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property [UniqueItemNames]() As ArrayList
        Get
            ' Names come from the per-feature, per-DU and per-area collections, in that order;
            ' names repeated across them stay repeated.
            Dim AllItemNames As New ArrayList
            AllItemNames.AddRange(Me._perFeatureStyles.GetItemNames)
            AllItemNames.AddRange(Me._perDUStyles.GetItemNames)
            AllItemNames.AddRange(Me._perAreaStyles.GetItemNames)
            Return AllItemNames
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public Property [UsageMode]() As ecv_LUUsageMode
        Get
            Return Me._usageMode
        End Get
        Set(ByVal Value As ecv_LUUsageMode)
            Me._usageMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Text form of UsageMode, so the mode can be serialized even though UsageMode itself is
    ''' XmlIgnore.
    ''' </summary>
    Public Property [UsageModeString]() As String
        Get
            Return Me.UsageMode.ToString
        End Get
        Set(ByVal Value As String)

            ' Only the exact names of Count and Density are recognized; any other text leaves the
            ' current mode unchanged.
            If Value = ecv_LUUsageMode.Count.ToString Then
                Me._usageMode = ecv_LUUsageMode.Count
            ElseIf Value = ecv_LUUsageMode.Density.ToString Then
                Me._usageMode = ecv_LUUsageMode.Density
            End If

        End Set
    End Property

#End Region 'LUD MODEL DATA

#Region " PER FEATURE PARAMETERS "
    ''' <summary>
    ''' Each scalar parameter holds either a layer attribute name or a numeric constant.
    ''' </summary>
    Public Property [ComAreaPerFeature]() As String
        Get
            Return Me._sComAreaPerFeature
        End Get
        Set(ByVal Value As String)
            ' The value is trimmed before the check, so " (none) " and "   " both store the
            ' initial value "0" instead of blank text.
            Value = Value.Trim
            If Value = _NONE Or Value = "" Then
                Value = _initCAPerFeat
            End If
            Me._sComAreaPerFeature = Value
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public Property [CommArea_Units]() As CVAnalysis.ICVUnit
        Get
            Return Me._commercialAreaUnits
        End Get
        Set(ByVal Value As CVAnalysis.ICVUnit)
            Me._commercialAreaUnits = Value
        End Set
    End Property

    ''' <summary>
    ''' The unit may be Nothing, which is the system default for commercial area; the string form
    ''' then reads as empty.
    ''' </summary>
    Public Property [CommArea_UnitString]() As String
        Get
            Dim sUnit As String = ""
            If Not Me.CommArea_Units Is Nothing Then
                sUnit = Me.CommArea_Units.Name
            End If
            Return sUnit
        End Get
        Set(ByVal Value As String)
            ' A blank string is ignored rather than clearing the unit; any other name is looked up
            ' through CVUnits.Instance.
            If Not Value.Trim = "" Then
                Me.CommArea_Units = CVAnalysis.CVUnits.Instance(Value)
            End If
        End Set
    End Property

    Public Property [DUPerArea]() As String
        Get
            Return Me._sDUPerArea
        End Get
        Set(ByVal Value As String)
            Value = Value.Trim
            If Value = _NONE Or Value = "" Then
                Value = _initDUPerArea
            End If
            Me._sDUPerArea = Value
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public Property [DUPerArea_Units]() As CVAnalysis.ICVUnit
        Get
            ' Falls back lazily to the system DU-per-area unit, so after construction this getter
            ' returns Nothing only if that shared unit is itself Nothing.
            If Me._duPerAreaUnits Is Nothing Then
                Me._duPerAreaUnits = _initDUPerAreaUnits
            End If
            Return Me._duPerAreaUnits
        End Get
        Set(ByVal Value As CVAnalysis.ICVUnit)
            Me._duPerAreaUnits = Value
        End Set
    End Property

    Public Property [DUPerArea_UnitString]() As String
        Get
            Dim sUnit As String = ""
            If Not Me.DUPerArea_Units Is Nothing Then
                sUnit = Me.DUPerArea_Units.Name
            End If
            Return sUnit
        End Get
        Set(ByVal Value As String)
            If Not Value.Trim = "" Then
                Me.DUPerArea_Units = CVAnalysis.CVUnits.Instance(Value)
            End If
        End Set
    End Property

    Public Property [DUPerFeature]() As String
        Get
            Return Me._sDUPerFeature
        End Get
        Set(ByVal Value As String)
            Value = Value.Trim
            If Value = _NONE Or Value = "" Then
                Value = _initDUPerFeat
            End If
            Me._sDUPerFeature = Value
        End Set
    End Property

    Public Property [EEPerFeature]() As String
        Get
            Return Me._sEmployeesPerFeature
        End Get
        Set(ByVal Value As String)
            Value = Value.Trim
            If Value = _NONE Or Value = "" Then
                Value = _initEEPerFeat
            End If
            Me._sEmployeesPerFeature = Value
        End Set
    End Property

    Public Property [FAR]() As String
        Get
            Return Me._sFAR
        End Get
        Set(ByVal Value As String)
            Value = Value.Trim
            If Value = _NONE Or Value = "" Then
                Value = _initFAR
            End If
            Me._sFAR = Value
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public Property [PerCommArea_Units]() As CVAnalysis.ICVUnit
        Get
            Return Me._perCommercialAreaUnits
        End Get
        Set(ByVal Value As CVAnalysis.ICVUnit)
            Me._perCommercialAreaUnits = Value
        End Set
    End Property

    Public Property [PerCommArea_UnitString]() As String
        Get
            Dim sUnit As String = ""
            If Not Me.PerCommArea_Units Is Nothing Then
                sUnit = Me.PerCommArea_Units.Name
            End If
            Return sUnit
        End Get
        Set(ByVal Value As String)
            If Not Value.Trim = "" Then
                Me.PerCommArea_Units = CVAnalysis.CVUnits.Instance(Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same rule as the other scalar setters: a blank or (none) value stores the initial value.
    ''' </summary>
    Public Property [SpacePerEE]() As String
        Get
            Return Me._sSpacePerEmployee
        End Get
        Set(ByVal Value As String)
            Value = Value.Trim
            If Value = _NONE Or Value = "" Then
                Me._sSpacePerEmployee = _initSpcPerEmp
            Else
                Me._sSpacePerEmployee = Value
            End If
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public Property [SpacePerEE_Units]() As CVAnalysis.ICVUnit
        Get
            Return Me._spacePerEmployeeUnits
        End Get
        Set(ByVal Value As CVAnalysis.ICVUnit)
            Me._spacePerEmployeeUnits = Value
        End Set
    End Property

    ''' <summary>
    ''' An empty return means no unit is set; a blank value written back is ignored, so the unit is
    ''' not cleared through this property.
    ''' </summary>
    Public Property [SpacePerEE_UnitString]() As String
        Get
            Dim sUnit As String = ""
            If Not Me.SpacePerEE_Units Is Nothing Then
                sUnit = Me.SpacePerEE_Units.Name
            End If
            Return sUnit
        End Get
        Set(ByVal Value As String)
            If Not Value.Trim = "" Then
                Me.SpacePerEE_Units = CVAnalysis.CVUnits.Instance(Value)
            End If
        End Set
    End Property


    ''' <summary>
    ''' The Default units are shared by all instances. A change affects only models created
    ''' afterwards with configuration enabled, not models that already exist.
    ''' </summary>
    Public Shared Property [DefaultDUPerAreaUnits]() As CVAnalysis.ICVUnit
        Get
            Return _defaultDUPerAreaUnits
        End Get
        Set(ByVal Value As CVAnalysis.ICVUnit)
            _defaultDUPerAreaUnits = Value
        End Set
    End Property

    Public Shared Property [DefaultCommArea_Units]() As CVAnalysis.ICVUnit
        Get
            Return _defaultCAPerFeatUnits
        End Get
        Set(ByVal Value As CVAnalysis.ICVUnit)
            _defaultCAPerFeatUnits = Value
        End Set
    End Property

    Public Shared Property [DefaultSpacePerEEUnits]() As CVAnalysis.ICVUnit
        Get
            Return _defaultSpcPerEmpUnits
        End Get
        Set(ByVal Value As CVAnalysis.ICVUnit)
            _defaultSpcPerEmpUnits = Value
        End Set
    End Property

    Public Shared Property [DefaultPerCommAreaUnits]() As CVAnalysis.ICVUnit
        Get
            Return _defaultPerCAUnits
        End Get
        Set(ByVal Value As CVAnalysis.ICVUnit)
            _defaultPerCAUnits = Value
        End Set
    End Property


    ''' <summary>
    ''' The System units are the fixed values that models take when configuration is off, and when
    ''' they are built from a template.
    ''' </summary>
    Public Shared ReadOnly Property [SystemDUPerAreaUnits]() As CVAnalysis.ICVUnit
        Get
            Return _initDUPerAreaUnits
        End Get
    End Property

    ''' <summary>
    ''' Looked up by name on each read, while the commercial-area initial field itself holds
    ''' Nothing.
    ''' </summary>
    Public Shared ReadOnly Property [SystemCommArea_Units]() As CVAnalysis.ICVUnit
        Get
            Return CVAnalysis.CVUnits.Instance("sq feet")
        End Get
    End Property

    Public Shared ReadOnly Property [SystemSpacePerEEUnits]() As CVAnalysis.ICVUnit
        Get
            Return _initSpcPerEmpUnits
        End Get
    End Property

    Public Shared ReadOnly Property [SystemPerCommAreaUnits]() As CVAnalysis.ICVUnit
        Get
            Return _initPerCAUnits
        End Get
    End Property

#End Region 'PER FEATURE PARAMETERS

#Region " METHODS "
    ''' <summary>
    ''' Unbounded form, used where no length limit applies.
    ''' </summary>
    Private Function AppendNumber(ByVal inString As String) As String
        Return Me.AppendNumber(inString, 0)
    End Function

    ''' <summary>
    ''' Example: "Model12" becomes "Model13", and "Model" becomes "Model2" because rs starts at
    ''' "1" and is then incremented. "Model 007" becomes "Model 8", since zero padding is lost.
    ''' An all-digit "123" becomes "124". MaxLength 0 means no limit.
    ''' </summary>
    Private Function AppendNumber(ByVal inString As String, ByVal MaxLength As Integer) As String
        'Takes inString, looks for numerales at end of string & incr by one.
        'If no numerals at end, sets to "1".
        Dim i As Integer = 0
        Dim len As Integer = 0
        Dim s As String = Nothing
        Dim rs As String = "1"
        inString = inString.Trim(New Char() {Microsoft.VisualBasic.ChrW(32)})
        len = inString.Length
        ' Walks back from the last character while each single character parses as a number. rs
        ' ends as the longest all-digit suffix, and i ends as the length of the prefix before it,
        ' which is 0 when the whole string is digits.
        Dim q As Integer = len
        'Look for numerals at end of inString. Set to value of end numerals.
        For i = (q) To 1 Step -1
            s = inString.Substring(i - 1, 1)
            If Not Me.IsNumeric(s) Then
                Exit For
            Else
                rs = inString.Substring(inString.Length() - (len - i + 1))
            End If
        Next
        'Increment value of rs by one.
        rs = (System.Numerics.BigInteger.Parse(rs) + 1).ToString("D")
        'If max length is 0, then inString is not constrained.
        If MaxLength = 0 Then
            ' rs was parsed as a BigInteger, so a suffix of any length increments without
            ' overflow: "Plan99999999999999999999" becomes "Plan100000000000000000000".
            inString = inString.Substring(0, i) + rs
        Else 'Truncate inString so that appended number can fit with in the max length
            ' Only the prefix is cut, never the number. Example: with MaxLength 50, a 50-character
            ' prefix and rs "2", the sum 51 is not under 50, so the prefix is cut to 49 characters
            ' and the result is exactly 50.
            inString = inString.Substring(0, i)
            If (MaxLength > (inString.Length + rs.Length)) Then
                inString = (inString + rs)
            Else
                inString = inString.Substring(0, (MaxLength - rs.Length)) + rs
            End If
        End If

        Return inString
    End Function

    ''' <summary>
    ''' Copies a sketch style's field values, as strings, and its inclusion flags into this model,
    ''' then replaces ModelSource with an exported copy. Each field goes to the first collection, in
    ''' the order per-feature, per-DU, per-area, per-EE, that has an item with that field name; a
    ''' field found in none of them becomes a new per-feature item. Returns False with no change
    ''' when no layer is bound. If anything throws, it returns False after a debug-level message,
    ''' and the fields already applied stay applied.
    ''' </summary>
    Public Function ApplyStyleValues(ByVal aStyle As Sketch.Style) As Boolean

        Dim CurrentItem As ModelAttrItem = Nothing
        Dim ItemValueType As CVAnalysis.ecv_ValueType = New CVAnalysis.ecv_ValueType
        Dim bReturnValue As Boolean = False
        Dim bIncludeInLUD As Boolean = False
        Dim sTypeName As String = Nothing

        Try

            If Not Me.Layer Is Nothing Then
                For Each fieldname As String In aStyle.FieldNames
                    bIncludeInLUD = aStyle.IsFieldIncluded(fieldname)
                    If Me._perFeatureStyles.ContainsFieldName(fieldname) Then
                        CurrentItem = Me._perFeatureStyles.GetByFieldName(fieldname)
                        CurrentItem.Value = Convert.ToString(aStyle.GetFieldValue(fieldname))
                        CurrentItem.IncludeInModel = bIncludeInLUD
                    ElseIf Me._perDUStyles.ContainsFieldname(fieldname) Then
                        Dim mi As ModelMetaItem = Me._perDUStyles.GetByFieldName(fieldname)
                        mi.Value = Convert.ToString(aStyle.GetFieldValue(fieldname))
                        mi.IncludeInModel = bIncludeInLUD
                    ElseIf Me._perAreaStyles.ContainsFieldname(fieldname) Then
                        Dim mi As ModelMetaItem = Me._perAreaStyles.GetByFieldName(fieldname)
                        mi.Value = Convert.ToString(aStyle.GetFieldValue(fieldname))
                        mi.IncludeInModel = bIncludeInLUD
                    ElseIf Me._perEmployeeStyles.ContainsFieldname(fieldname) Then
                        Dim mi As ModelMetaItem = Me._perEmployeeStyles.GetByFieldName(fieldname)
                        mi.Value = Convert.ToString(aStyle.GetFieldValue(fieldname))
                        mi.IncludeInModel = bIncludeInLUD
                    Else
                        ' The item type comes from the XmlPersist type name of the value; a type
                        ' name outside the listed cases keeps the enum's default value.
                        sTypeName = Sketch.XmlPersist.GetTypeName(aStyle.GetFieldValue(fieldname))
                        ItemValueType = New CVAnalysis.ecv_ValueType
                        Select Case sTypeName
                            Case "double", "float", "int", "short", "long", "uint", "ulong", "ushort"
                                ItemValueType = CVAnalysis.ecv_ValueType.Number
                            Case "string"
                                ItemValueType = CVAnalysis.ecv_ValueType.String
                            Case "bool"
                                ItemValueType = CVAnalysis.ecv_ValueType.Boolean
                        End Select
                        CurrentItem = New ModelAttrItem(fieldname, Me.Layer, ItemValueType, bIncludeInLUD)
                        CurrentItem.Value = Convert.ToString(aStyle.GetFieldValue(fieldname))
                        Me._perFeatureStyles.Add(CurrentItem)
                    End If
                Next
                ' The export is bound to this model's layer, so ModelSource becomes a layer-bound
                ' model whose own ModelSource is a template.
                Me.ModelSource = Me.ExportToNewModel("Sketch Style: " & aStyle.Name, Me.Layer)
                bReturnValue = True
            End If

        Catch e As Exception
            CVError.ShowError(Me._formsManager.AppWindow, LUDResourceLoader.LoadString("err_LUDModelProperties_ApplyStyleValues"), _
                            e, ecv_ErrorLevel.Debug)
        End Try

        Return bReturnValue

    End Function

    ''' <summary>
    ''' Returns a model bound to aLayer that carries this model's items, scalar parameters and
    ''' units. Its ModelSource is a template made from this model's included items.
    ''' </summary>
    Public Function ExportToNewModel(ByVal sModelName As String, ByVal aLayer As CVAnalysis.ICVLayer) As LUDModelProperties
        Dim NewModel As LUDModelProperties = Nothing
        Dim LUMTemplate As LUDModelProperties = Nothing
        Try
            ' Passing the template to the constructor also makes the new model start from the
            ' system units. The copies below override those units wherever this model has a unit
            ' set.
            LUMTemplate = Me.ExportToTemplate
            NewModel = New LUDModelProperties(Me._formsManager, sModelName, aLayer, _
                    Me._reservedPerFeatureList, Me._reservedPerDUList, _
                    Me._reservedPerAreaList, Me._reservedPerEmployeeList, Me._alUniqueNames, LUMTemplate)

            ' The new model already holds items from its own layer scan and reserved lists. These
            ' calls overwrite the value and include flag of items with the same name, and add
            ' copies of the others bound to the new collection's layer.
            Me.PopulateItems(NewModel.ModelPerFeatureCollection, Me._perFeatureStyles, False)
            Me.PopulateItems(NewModel.ModelPerDUCollection, Me._perDUStyles, False)
            Me.PopulateItems(NewModel.ModelPerAreaCollection, Me._perAreaStyles, False)
            Me.PopulateItems(NewModel.ModelPerEECollection, Me._perEmployeeStyles, False)

            ' Pruning removes an item that the new model placed in a category where this model
            ' lacks it but another category of this model has it. Example: if this model keeps X
            ' only as a per-DU item, an X in the new per-feature collection is removed, so X stays
            ' in one category.
            Me.RemoveOldItems(NewModel.ModelPerFeatureCollection, Me._perFeatureStyles)
            Me.RemoveOldItems(NewModel.ModelPerDUCollection, Me._perDUStyles, ecv_LUItemType.PerDwellingUnit)
            Me.RemoveOldItems(NewModel.ModelPerAreaCollection, Me._perAreaStyles, ecv_LUItemType.PerFloorArea)
            Me.RemoveOldItems(NewModel.ModelPerEECollection, Me._perEmployeeStyles, ecv_LUItemType.PerEmployee)

            NewModel.ComAreaPerFeature = Me.ComAreaPerFeature
            If Not Me.CommArea_Units Is Nothing Then
                ' Units are looked up again by name instead of assigning the unit object.
                NewModel.CommArea_Units = CVAnalysis.CVUnits.Instance(Me.CommArea_Units.Name)
            End If

            NewModel.DefaultModel = Me.DefaultModel
            NewModel.Description = Me.Description
            NewModel.DUPerArea = Me.DUPerArea
            If Not Me.DUPerArea_Units Is Nothing Then
                NewModel.DUPerArea_Units = CVAnalysis.CVUnits.Instance(Me.DUPerArea_Units.Name)
            End If
            NewModel.DUPerFeature = Me.DUPerFeature
            NewModel.EEPerFeature = Me.EEPerFeature
            NewModel.FAR = Me.FAR

            If Not Me.PerCommArea_Units Is Nothing Then
                NewModel.PerCommArea_Units = CVAnalysis.CVUnits.Instance(Me.PerCommArea_Units.Name)
            End If

            NewModel.SpacePerEE = Me.SpacePerEE
            If Not Me.SpacePerEE_Units Is Nothing Then
                NewModel.SpacePerEE_Units = CVAnalysis.CVUnits.Instance(Me.SpacePerEE_Units.Name)
            End If

            ' Only polygon layers keep this model's usage mode; every other geometry type is set
            ' to Count.
            If aLayer.GeometryType <> CVAnalysis.ecv_GeometryType.Polygon Then
                NewModel.UsageMode = ecv_LUUsageMode.Count
            Else
                NewModel.UsageMode = Me.UsageMode
            End If

            'Remove any reserved attributes found in the model paramters
            Me.RemoveReservedAttributes(NewModel)

        Catch e As Exception
            ' After this debug-level message, NewModel is still returned partly built, or as
            ' Nothing if the failure came before it was assigned.
            CVError.ShowError(Me._formsManager.AppWindow, _
                    LUDResourceLoader.CreateString("err_LUDModelProperties_ExportToNewModel", _
                    New String() {Me.Name}), _
                    e, ecv_ErrorLevel.Debug)
        End Try

        Return NewModel

    End Function

    ''' <summary>
    ''' Builds a layer-less copy with the same name, the system units overridden by this model's
    ''' units, and only the items whose IncludeInModel is set. Unlike ExportToNewModel, it does not
    ''' copy ComAreaPerFeature, CommArea_Units, DefaultModel or UsageMode, so the template keeps its
    ''' own initial values for those.
    ''' </summary>
    Public Function ExportToTemplate() As LUDModelProperties
        Dim MetaModel As LUDModelProperties = Nothing
        Try
            MetaModel = New LUDModelProperties(Me._formsManager, Me.Name, Me._reservedPerFeatureList, _
                    Me._reservedPerDUList, Me._reservedPerAreaList, Me._reservedPerEmployeeList)

            Me.PopulateItems(MetaModel.ModelPerFeatureCollection, Me._perFeatureStyles, True)
            Me.PopulateItems(MetaModel.ModelPerDUCollection, Me._perDUStyles, True)
            Me.PopulateItems(MetaModel.ModelPerAreaCollection, Me._perAreaStyles, True)
            Me.PopulateItems(MetaModel.ModelPerEECollection, Me._perEmployeeStyles, True)

            MetaModel.Description = Me.Description
            MetaModel.DUPerArea = Me.DUPerArea
            If Not Me.DUPerArea_Units Is Nothing Then
                MetaModel.DUPerArea_Units = CVAnalysis.CVUnits.Instance(Me.DUPerArea_Units.Name)
            End If
            MetaModel.DUPerFeature = Me.DUPerFeature
            MetaModel.EEPerFeature = Me.EEPerFeature
            MetaModel.FAR = Me.FAR

            If Not Me.PerCommArea_Units Is Nothing Then
                MetaModel.PerCommArea_Units = CVAnalysis.CVUnits.Instance(Me.PerCommArea_Units.Name)
            End If
            MetaModel.SpacePerEE = Me.SpacePerEE
            If Not Me.SpacePerEE_Units Is Nothing Then
                MetaModel.SpacePerEE_Units = CVAnalysis.CVUnits.Instance(Me.SpacePerEE_Units.Name)
            End If

        Catch e As Exception
            CVError.ShowError(Me._formsManager.AppWindow, _
                    LUDResourceLoader.CreateString("err_LUDModelProperties_ExportToTemplate", New String() {Me.Name}), _
                    e, ecv_ErrorLevel.Debug)
        End Try

        Return MetaModel

    End Function

    ''' <summary>
    ''' The order is per-feature, per-DU, per-area, per-EE; ReservedAttributes relies on this list
    ''' for the totals attributes.
    ''' </summary>
    Public Function GetAllItems() As List(Of ICVLUDModelItem)
        Dim AllItems As New List(Of ICVLUDModelItem)
        For Each Item As ICVLUDModelItem In Me._perFeatureStyles
            AllItems.Add(Item)
        Next
        For Each Item As ICVLUDModelItem In Me._perDUStyles
            AllItems.Add(Item)
        Next
        For Each Item As ICVLUDModelItem In Me._perAreaStyles
            AllItems.Add(Item)
        Next
        For Each Item As ICVLUDModelItem In Me._perEmployeeStyles
            AllItems.Add(Item)
        Next
        Return AllItems
    End Function

    ''' <summary>
    ''' Numeric text such as "0" or "2.5" returns Nothing. So do a blank name, a Nothing or invalid
    ''' layer, and a name the layer's attributes do not contain.
    ''' </summary>
    Public Function GetAttribute(ByVal sAttributeName As String, ByVal aLayer As CVAnalysis.ICVLayer) As CVAnalysis.ICVAttribute

        Dim curAttribute As CVAnalysis.ICVAttribute = Nothing
        'could be a constant if it is numeric, if its constant we don't need to return the attribute
        'the user will just need to enter the constant in the callout
        curAttribute = Nothing
        If Not aLayer Is Nothing Then
            If aLayer.IsValid Then
                If Not (sAttributeName = "") Then
                    'make sure attribute is not a constant
                    If Not (Me.IsNumeric(sAttributeName)) Then
                        If aLayer.Attributes.Contains(sAttributeName) Then
                            curAttribute = aLayer.Attributes(sAttributeName)
                        End If
                    End If
                End If
            End If
        End If
        Return curAttribute

    End Function

    ''' <summary>
    ''' Used only by ValidateName. Its 50-character cap matches the MaxLength that ValidateName
    ''' passes to AppendNumber, so numbered names stay within 50 characters.
    ''' </summary>
    Private Function GetBaseName(ByVal sName As String) As String
        sName = sName.Trim()
        If sName = "" Then
            sName = LUDResourceLoader.LoadString("str_DefaultModelName")
        End If
        If sName.Length > 50 Then
            sName = sName.Substring(0, 50)
        End If

        Return sName
    End Function

    ''' <summary>
    ''' Trims the name, falls back to a fixed default name when it is blank, and cuts it to
    ''' LUDDataManager.MAX_NAME_LENGTH.
    ''' </summary>
    Private Shared Function GetCleanName(ByVal Name As String) As String

        Name = Name.Trim()

        If Name = "" Then
            Name = "New Land Use Model"
        End If

        If Name.Length > LUDDataManager.MAX_NAME_LENGTH Then
            Name = Name.Substring(0, LUDDataManager.MAX_NAME_LENGTH)
        End If

        ' Replace invalid chars with underscore character.
        Name = Regex.Replace(Name, "[^0-9a-zA-Z\!\@\#\$\%\^\&\*\-_\=\+\\\|\<\>\/\?\`\~\. ]", "_")

        ' Truncation comes before replacement, and each rejected character becomes exactly one
        ' underscore, so the length limit still holds. Example: "Mixed-Use (A)" becomes "Mixed-Use
        ' _A_", because parentheses are outside the allowed set while the hyphen and the space are
        ' inside it.
        Return Name

    End Function

    ''' <summary>
    ''' Searches per-feature, then per-DU, per-area and per-EE, and returns the first hit. A blank
    ''' name or no match gives Nothing. On a hit, that collection's GetModelItem runs twice.
    ''' </summary>
    Public Function GetModelItem(ByVal sName As String) As ICVLUDModelItem
        Dim curItem As ICVLUDModelItem = Nothing
        Dim bFound As Boolean = False

        sName = sName.Trim
        If Not sName = "" Then
            If (Not Me._perFeatureStyles.GetModelItem(sName) Is Nothing) Then
                curItem = Me._perFeatureStyles.GetModelItem(sName)
                bFound = True
            End If
            If Not bFound Then
                If (Not Me._perDUStyles.GetModelItem(sName) Is Nothing) Then
                    curItem = Me._perDUStyles.GetModelItem(sName)
                    bFound = True
                End If
            End If
            If Not bFound Then
                If (Not Me._perAreaStyles.GetModelItem(sName) Is Nothing) Then
                    curItem = Me._perAreaStyles.GetModelItem(sName)
                    bFound = True
                End If
            End If
            If Not bFound Then
                If (Not Me._perEmployeeStyles.GetModelItem(sName) Is Nothing) Then
                    curItem = Me._perEmployeeStyles.GetModelItem(sName)
                    bFound = True
                End If
            End If
        End If

        Return curItem
    End Function

    ''' <summary>
    ''' Returns the distinct names from all four reserved lists, in the order per-area, per-EE,
    ''' per-feature, per-DU. The lists are merged into a new scratch list, so the fields are not
    ''' modified.
    ''' </summary>
    Public Function GetReservedItemNames() As ArrayList
        Dim aNames As New ArrayList

        'add the reserved feature param names to available names - so they aren't added
        'to the list since they are reserved.
        Dim copyReservedParams As New AttributeParamsList
        copyReservedParams.AddRange(Me._reservedPerAreaList)
        copyReservedParams.AddRange(Me._reservedPerEmployeeList)
        copyReservedParams.AddRange(Me._reservedPerFeatureList)
        copyReservedParams.AddRange(Me._reservedPerDUList)
        For Each param As AttributeParams In copyReservedParams
            If Not aNames.Contains(param.Name) Then
                aNames.Add(param.Name)
            End If
        Next
        Return aNames
    End Function

    ''' <summary>
    ''' Same collection order as GetAllItems, limited to what each collection reports as selected.
    ''' </summary>
    Public Function GetSelectedItems() As List(Of ICVLUDModelItem)
        Dim SelectedItems As New List(Of ICVLUDModelItem)
        For Each Item As ICVLUDModelItem In Me._perFeatureStyles.GetSelected
            SelectedItems.Add(Item)
        Next
        For Each Item As ICVLUDModelItem In Me._perDUStyles.GetSelected
            SelectedItems.Add(Item)
        Next
        For Each Item As ICVLUDModelItem In Me._perAreaStyles.GetSelected
            SelectedItems.Add(Item)
        Next
        For Each Item As ICVLUDModelItem In Me._perEmployeeStyles.GetSelected
            SelectedItems.Add(Item)
        Next
        Return SelectedItems

    End Function

    ''' <summary>
    ''' Double.TryParse sets its output to 0 when parsing fails, so text that does not parse returns
    ''' 0, not the -1 set at the start. Parsing uses the current culture. Example: "2.5" gives 2.5
    ''' where the decimal separator is a period, and "abc" gives 0.
    ''' </summary>
    Public Function GetNumber(ByVal sValue As String) As Double
        Dim dReturn As Double = -1
        Double.TryParse(sValue, dReturn)
        Return dReturn
    End Function

    ''' <summary>
    ''' Uses the same culture-sensitive parse as GetNumber. It decides whether a parameter string is
    ''' a constant or an attribute name, and AppendNumber applies it to single characters, where
    ''' digits pass and letters and spaces do not.
    ''' </summary>
    Public Function IsNumeric(ByVal sValue As String) As Boolean
        Dim number As Double = -1
        Return Double.TryParse(sValue, number)
    End Function

    ''' <summary>
    ''' With bIsTemplate False every source item is copied; with True only items whose
    ''' IncludeInModel is set. A target item with the same name keeps its identity and takes the
    ''' source's value and include flag. Otherwise a new ModelAttrItem is built from the source item
    ''' and bound to the target collection's layer.
    ''' </summary>
    Private Sub PopulateItems(ByVal aNewCollection As ICVModelItemCollection, _
                    ByVal aPerFeatureCollection As ModelPerFeatureCollection, _
                    ByVal bIsTemplate As Boolean)
        Dim CurrentItem As ICVLUDModelItem = Nothing
        For Each Item As ICVLUDModelItem In aPerFeatureCollection
            If Not bIsTemplate OrElse (bIsTemplate AndAlso Item.IncludeInModel) Then
                If aNewCollection.ContainsItem(Item.Name) Then
                    CurrentItem = aNewCollection.GetModelItem(Item.Name)
                    CurrentItem.Value = Item.Value
                    CurrentItem.IncludeInModel = Item.IncludeInModel
                Else
                    CurrentItem = New ModelAttrItem(Item, aNewCollection.Layer)
                    aNewCollection.Add(CurrentItem)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same merge as the per-feature overload, applied to a meta collection as the source.
    ''' </summary>
    Private Sub PopulateItems(ByVal aNewCollection As ICVModelItemCollection, _
                    ByVal aMetaCollection As ModelMetaCollection, _
                    ByVal bIsTemplate As Boolean)
        Dim CurrentItem As ICVLUDModelItem = Nothing
        For Each Item As ICVLUDModelItem In aMetaCollection
            If Not bIsTemplate OrElse (bIsTemplate AndAlso Item.IncludeInModel) Then
                If aNewCollection.ContainsItem(Item.Name) Then
                    CurrentItem = aNewCollection.GetModelItem(Item.Name)
                    CurrentItem.Value = Item.Value
                    CurrentItem.IncludeInModel = Item.IncludeInModel
                Else
                    CurrentItem = New ModelAttrItem(Item, aNewCollection.Layer)
                    aNewCollection.Add(CurrentItem)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Without a layer, it adds one unbound item per reserved parameter. With a layer, it adds the
    ''' layer attributes that qualify as model items, then the reserved per-feature parameters bound
    ''' to the layer.
    ''' </summary>
    Private Sub PopulatePerFeatureCollection(ByVal aList As AttributeParamsList)
        Try
            Dim CurrentItem As ModelAttrItem = Nothing
            Dim bIsValid As Boolean = False

            If Me.Layer Is Nothing Then
                'Template mode
                For Each param As AttributeParams In aList
                    CurrentItem = New ModelAttrItem(param)
                    Me._perFeatureStyles.Add(CurrentItem)
                Next
            Else
                'Analyze each attribute to see it should be included as a per feature param.
                For Each attribute As CVAnalysis.ICVAttribute In Me.Layer.Attributes
                    ' An attribute qualifies only if it passes each nested check below and is
                    ' either boolean or of type Double, Integer, SmallInteger or Single. Text and
                    ' other field types never become per-feature items.
                    If Not attribute.FieldProps.Required Then 'Is not a required field (Name, Scenario Name, ID, etc)
                        If Not attribute.FieldName = CVAnalysis.AnalysisWorkspace.ScenarioFieldName Then 'Is not the Scenario Name
                            If Not Me._reservedPerFeatureList.ContainsParamName(attribute.Name) Then 'Is not a reserved Per Feature param
                                If Not Me._reservedPerDUList.ContainsParamName(attribute.Name) Then  'Is not a reserved Per DU param
                                    If Not Me._reservedPerAreaList.ContainsParamName(attribute.Name) Then 'Is not a reserved Per Area param
                                        If Not Me._reservedPerEmployeeList.ContainsParamName(attribute.Name) Then 'Is not a reserved Per Employee param
                                            ' ReservedAttributes is rebuilt for each attribute
                                            ' tested, so its totals part includes items added
                                            ' earlier in this same loop.
                                            If Not Me.ReservedAttributes.Contains(attribute) Then 'Is not an automatically reserved attribute (TotalDU, TotalCA, etc)
                                                bIsValid = False
                                                If attribute.IsBoolean Then
                                                    bIsValid = True
                                                Else
                                                    Select Case attribute.DataType
                                                        Case CVAnalysis.ecv_FieldType.Double, _
                                                            CVAnalysis.ecv_FieldType.Integer, _
                                                            CVAnalysis.ecv_FieldType.SmallInteger, _
                                                            CVAnalysis.ecv_FieldType.Single
                                                            bIsValid = True
                                                    End Select
                                                End If
                                                'Valid attribute candidate
                                                If bIsValid Then 'Is numeric or boolean
                                                    'If there is not already an attribute in the ItemList by this name, then add it.
                                                    If Not Me._perFeatureStyles.ContainsItem(attribute.Name) Then
                                                        CurrentItem = New ModelAttrItem(attribute)
                                                        'If It is one of the smart attributes then it should be invisible
                                                        If attribute.Name = LUDResourceLoader.LoadString("str_PARAM_UsageMode") _
                                                                OrElse attribute.Name = LUDResourceLoader.LoadString("str_PARAM_ModelDUDensity") _
                                                                OrElse attribute.Name = LUDResourceLoader.LoadString("str_PARAM_ModelDUCount") _
                                                                OrElse attribute.Name = LUDResourceLoader.LoadString("str_PARAM_ModelFAR") _
                                                                OrElse attribute.Name = LUDResourceLoader.LoadString("str_PARAM_ModelFACount") _
                                                                OrElse attribute.Name = LUDResourceLoader.LoadString("str_PARAM_ModelEEDensity") _
                                                                OrElse attribute.Name = LUDResourceLoader.LoadString("str_PARAM_ModelEECount") _
                                                                OrElse attribute.Name = LUDResourceLoader.LoadString("str_PARAM_DynamicArea") Then
                                                            ' These resource-named attributes stay in the model
                                                            ' but are hidden: they are not shown, yet they are
                                                            ' always included.
                                                            CurrentItem.Visible = False
                                                            CurrentItem.IncludeInModel = True
                                                        End If
                                                        Me._perFeatureStyles.Add(CurrentItem)
                                                    End If 'Is not an the items list
                                                End If 'Is numeric or boolean
                                            End If 'Is not an automatically reserved attribute (TotalDU, TotalCA, etc)
                                        End If 'Is not a reserved Per Employee param
                                    End If  'Is not a reserved Per Area param
                                End If  'Is not a reserved Per DU param
                            End If 'Is not a reserved Per Feature param
                        End If 'Is not the Scenario Name
                    End If 'Is not a required field (Name, Scenario Name, ID, etc)
                Next

                'Add the Reserved Per Feature Params
                For Each param As AttributeParams In aList
                    ' These cannot collide with the scanned items, because attributes named in the
                    ' reserved per-feature list were skipped above.
                    CurrentItem = New ModelAttrItem(param, Me.Layer)
                    Me._perFeatureStyles.Add(CurrentItem)
                Next
            End If

        Catch e As Exception
            ' A failure shows a debug-level message and leaves the items added up to that point.
            CVError.ShowError(Me._formsManager.AppWindow, _
                    LUDResourceLoader.CreateString("err_LUDModelProperties_PopulatePerFeatureCollection", _
                    New String() {Me.Name}), _
                    e, ecv_ErrorLevel.Debug)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one ModelMetaItem per parameter, bound to the layer when one resolves, without checking
    ''' for items that are already present. That is why Initialize calls it only on empty
    ''' collections.
    ''' </summary>
    Private Sub PopulateMetaCollection(ByVal aList As AttributeParamsList, _
                    ByVal aCollection As ModelMetaCollection)
        Try

            If Not Me.Layer Is Nothing Then
                For Each param As AttributeParams In aList
                    aCollection.Add(New ModelMetaItem(param, Me.Layer))
                Next
            Else
                For Each Param As AttributeParams In aList
                    aCollection.Add(New ModelMetaItem(Param))
                Next
            End If

        Catch e As Exception
            CVError.ShowError(Me._formsManager.AppWindow, _
                    LUDResourceLoader.CreateString("err_LUDModelProperties_PopulateMetaCollection", _
                    New String() {Me.Name}), _
                    e, ecv_ErrorLevel.Debug)
        End Try
    End Sub

    ''' <summary>
    ''' Names are gathered first and removed after the loop, so the collection is not changed while
    ''' it is being enumerated.
    ''' </summary>
    Private Sub RemoveOldItems(ByVal aNewCollection As ModelPerFeatureCollection, _
                    ByVal aCurrentCollection As ModelPerFeatureCollection)
        'Looks for items in the NewCollection that no longer exist in the Editable Collection.
        'If found, the removed item is flagged for removal.
        Dim aTempList As New ArrayList
        For Each Item As ICVLUDModelItem In aNewCollection
            If Not aCurrentCollection.ContainsItem(Item.Name) Then
                'Item does not currently exist.  Do not remove if it is total have been added to the model.
                If Me._perDUStyles.ContainsItem(Item.Name) _
                                       OrElse Me._perAreaStyles.ContainsItem(Item.Name) _
                                       OrElse Me._perEmployeeStyles.ContainsItem(Item.Name) Then
                    aTempList.Add(Item.Name)
                End If
            End If
        Next

        'Remove the invalid items from the NewCollection
        For Each ItemName As String In aTempList
            aNewCollection.RemoveItem(ItemName)
        Next

    End Sub

    ''' <summary>
    ''' Same pruning for a meta collection. An item is removed when this model lacks it in the
    ''' matching category but holds it as a per-feature item or in one of the two other meta
    ''' categories.
    ''' </summary>
    Private Sub RemoveOldItems(ByVal aNewCollection As ModelMetaCollection, _
                    ByVal aCurrentCollection As ModelMetaCollection, _
                    ByVal ItemType As ecv_LUItemType)
        'Looks for items in the NewCollection that no longer exist in the Editable Collection.
        Dim aTempList As New ArrayList
        Dim aCollection As ModelPerFeatureCollection = Me._perFeatureStyles
        Dim SiblingCollection As ModelMetaCollection = Nothing
        Dim SiblingCollection2 As ModelMetaCollection = Nothing
        ' ItemType names the category of both collections and picks the two other meta collections
        ' as siblings. Any other type returns with nothing removed. Example: for PerFloorArea, the
        ' siblings are the per-DU and per-EE collections.
        Select Case ItemType
            Case ecv_LUItemType.PerDwellingUnit
                SiblingCollection = Me._perAreaStyles
                SiblingCollection2 = Me._perEmployeeStyles
            Case ecv_LUItemType.PerFloorArea
                SiblingCollection = Me._perDUStyles
                SiblingCollection2 = Me._perEmployeeStyles
            Case ecv_LUItemType.PerEmployee
                SiblingCollection = Me._perDUStyles
                SiblingCollection2 = Me._perAreaStyles
            Case Else
                Return
        End Select

        For Each Item As ICVLUDModelItem In aNewCollection
            If Not aCurrentCollection.ContainsItem(Item.Name) Then
                'Item does not currently exist.  Do not remove if it is total have been added to the model.
                If aCollection.ContainsItem(Item.Name) _
                                       OrElse SiblingCollection.ContainsItem(Item.Name) _
                                       OrElse SiblingCollection2.ContainsItem(Item.Name) Then
                    aTempList.Add(Item.Name)
                End If
            End If
        Next

        'Remove the invalid items from the NewCollection
        For Each ItemName As String In aTempList
            aNewCollection.RemoveItem(ItemName)
        Next

    End Sub

    ''' <summary>
    ''' Removes from aModel's per-feature collection every item whose name matches a reserved
    ''' attribute or whose bound attribute is itself reserved. Items are gathered first and removed
    ''' afterwards.
    ''' </summary>
    Private Sub RemoveReservedAttributes(ByVal aModel As LUDModelProperties)

        ' The reserved set is computed on aModel, from its own layer, parameters and items, not
        ' from this model.
        Dim ReservedAttributes As List(Of CVAnalysis.ICVAttribute) = aModel.ReservedAttributes
        Dim ListOfNames As New ArrayList
        Dim ListOfItemsToRemove As New ArrayList

        For Each Attribute As CVAnalysis.ICVAttribute In ReservedAttributes
            ListOfNames.Add(Attribute.Name)
        Next

        For Each Item As ModelAttrItem In aModel.ModelPerFeatureCollection
            'If the name is in the list of reserved attribute names or if the item is linked
            'to an attribute that is in the list of reserved attributes, then it should be removed.
            If ListOfNames.Contains(Item.Name) OrElse _
                        Not Item.Attribute Is Nothing AndAlso ReservedAttributes.Contains(Item.Attribute) Then
                ListOfItemsToRemove.Add(Item)
            End If
        Next

        For Each Item As ModelAttrItem In ListOfItemsToRemove
            aModel.ModelPerFeatureCollection.RemoveItem(Item.Name)
        Next

    End Sub

    ''' <summary>
    ''' Sets the name only when the current name is blank, and returns whether it did. The name is
    ''' neither cleaned nor checked for uniqueness, and it is not written into the land-use-name
    ''' item.
    ''' </summary>
    Public Function SetModelName(ByVal sName As String) As Boolean
        Dim bRetVal As Boolean = False

        If Me._modelName.Trim = "" Then
            Me._modelName = sName
            bRetVal = True
        End If

        Return bRetVal
    End Function

    ''' <summary>
    ''' Example: with "Model" and "Model2" in the unique list, "Model" becomes "Model2", then
    ''' "Model3", which is free. The result is assigned through Name, so the required land-use-name
    ''' item is updated too.
    ''' </summary>
    Private Sub ValidateName()
        Dim sUniqueName As String = ""
        sUniqueName = GetBaseName(Me.Name)
        Do While Me._alUniqueNames.Contains(sUniqueName)
            sUniqueName = AppendNumber(sUniqueName, 50)
        Loop
        Me.Name = sUniqueName
    End Sub

#End Region 'METHODS

#Region " PRIVATE VARIABLES "
    ''' <summary>
    ''' Name of the required per-feature item that the Name setter keeps equal to the model name.
    ''' </summary>
    Private Const _LANDUSENAME As String = "Land Use Name"
    ''' <summary>
    ''' Placeholder text that the scalar setters treat like a blank value.
    ''' </summary>
    Private Const _NONE As String = "(none)"

    ''' <summary>
    ''' The fixed system initial values. The string parameters start as "0", which GetAttribute
    ''' treats as a constant rather than an attribute name.
    ''' </summary>
    Private Shared _initDUPerArea As String = "0"
    Private Shared _initDUPerAreaUnits As CVAnalysis.ICVUnit = CVAnalysis.CVUnits.Instance("acres")
    Private Shared _initFAR As String = "0"
    Private Shared _initCAPerFeat As String = "0"
    ''' <summary>
    ''' Nothing: a model created without configuration has no commercial-area unit.
    ''' </summary>
    Private Shared _initCAPerFeatUnits As CVAnalysis.ICVUnit = Nothing
    Private Shared _initDUPerFeat As String = "0"
    Private Shared _initEEPerFeat As String = "0"
    Private Shared _initSpcPerEmp As String = "0"
    Private Shared _initSpcPerEmpUnits As CVAnalysis.ICVUnit = CVAnalysis.CVUnits.Instance("sq feet")
    Private Shared _initPerCAUnits As CVAnalysis.ICVUnit = CVAnalysis.CVUnits.Instance("sq feet")

    'User configured defaults for new model creation
    Private Shared _defaultDUPerAreaUnits As CVAnalysis.ICVUnit = _initDUPerAreaUnits
    ''' <summary>
    ''' These shared defaults start equal to the system values and change only through the Default
    ''' properties.
    ''' </summary>
    Private Shared _defaultCAPerFeatUnits As CVAnalysis.ICVUnit = _initCAPerFeatUnits
    Private Shared _defaultSpcPerEmpUnits As CVAnalysis.ICVUnit = _initSpcPerEmpUnits
    Private Shared _defaultPerCAUnits As CVAnalysis.ICVUnit = _initPerCAUnits

    ''' <summary>
    ''' Starts as an empty list so ValidateName works when no names are supplied; the constructors
    ''' and Initialize replace it only with a list that is not Nothing.
    ''' </summary>
    Private _alUniqueNames As ArrayList = New ArrayList
    Private _analysis As CVAnalysis.ICVAnalysis
    Private _commercialAreaUnits As CVAnalysis.ICVUnit 'Not used for shapefile-based project
    Private _description As String
    Private _duPerAreaUnits As CVAnalysis.ICVUnit
    Private _ebLayerID As Guid
    Private _isChecked As Boolean
    Private _isDefault As Boolean
    Private _isTemplate As Boolean = False
    Private _formsManager As CVAnalysis.ICVFormsManager
    ''' <summary>
    ''' _layer caches the resolved layer, and _layerID keeps its ID for lookup and serialization.
    ''' The LayerID and Layer properties keep the two in step.
    ''' </summary>
    Private _layer As CVAnalysis.ICVLayer = Nothing
    Private _layerID As Guid
    Private _modelName As String
    ''' <summary>
    ''' Set from the template argument of the constructor, replaced by ApplyStyleValues, and
    ''' initialized along with this model by Initialize.
    ''' </summary>
    Private _modelSource As LUDModelProperties = Nothing
    Private _perAreaStyles As ModelMetaCollection = New ModelMetaCollection
    Private _perCommercialAreaUnits As CVAnalysis.ICVUnit 'Not used for shapefile-based project
    Private _perDUStyles As ModelMetaCollection = New ModelMetaCollection
    Private _perEmployeeStyles As ModelMetaCollection = New ModelMetaCollection
    ''' <summary>
    ''' Each collection starts empty. The constructors fill them, and Initialize fills only those
    ''' still empty.
    ''' </summary>
    Private _perFeatureStyles As ModelPerFeatureCollection = New ModelPerFeatureCollection
    Private _reservedPerAreaList As AttributeParamsList = New AttributeParamsList
    Private _reservedPerDUList As AttributeParamsList = New AttributeParamsList
    Private _reservedPerEmployeeList As AttributeParamsList = New AttributeParamsList
    Private _reservedPerFeatureList As AttributeParamsList = New AttributeParamsList
    Private _sComAreaPerFeature As String
    Private _sDUPerArea As String
    Private _sDUPerFeature As String
    Private _sEmployeesPerFeature As String
    Private _sFAR As String
    Private _sketchStyle As Sketch.Style
    Private _spacePerEmployeeUnits As CVAnalysis.ICVUnit
    Private _sSpacePerEmployee As String
    ''' <summary>
    ''' Density unless set otherwise; ExportToNewModel sets Count for any layer that is not a
    ''' polygon layer.
    ''' </summary>
    Private _usageMode As ecv_LUUsageMode = ecv_LUUsageMode.Density

#End Region 'PRIVATE VARIABLES
End Class
