Imports System.Collections.Generic
Imports RenmeLix.Analysis
Imports RenmeLix.Sketch

''' <summary>Metadata used to define an attribute that Land Use Designer maintains (e.g. by adding the attribute if necessary,
''' or by recomputing the value for attributes that are formula-based).</summary>
''' <remarks>Land Use Designer code requires a number of pairs of attributes to maintain.  For example, there
''' is the number of housing units, and the total number of housing units per model run.  However, the code
''' that defines the models being run through Land Use Designer does not require that the metadata in this
''' class be included in a configuration.  In fact, this class is used for both the attributes that
''' are used by the Land Use Designer model and those that are used to summarize results.</remarks>
Public Class AttributeParams
    ''' <summary>
    ''' Read-only once built. Every overload funnels into the full constructor, which trims
    ''' strings and range-checks the length and totals decimals.
    ''' </summary>
    Private _bCanShift As Boolean
    Private _bRequired As Boolean
    Private _iDecimals As Integer
    Private _iLength As Integer
    Private _iTotalsDecimals As Integer
    Private _sCategory As String
    Private _sDescription As String
    Private _sFormulaString As String
    Private _sName As String
    Private _sTotalsName As String
    Private _sTotalsUnits As String
    Private _sUnits As String
    Private _valueType As ecv_ValueType

    ''' <summary>Defines the metadata for an attribute with mostly default values.</summary>
    Public Sub New()
        _sName = ""
        _valueType = ecv_ValueType.Number
        _sUnits = ""
        _sDescription = ""
        _iDecimals = 2
        _sFormulaString = ""
        _sCategory = ""
        _bCanShift = False
        _bRequired = False
        _iLength = 50
        _sTotalsName = ""
        _iTotalsDecimals = 0
        _sTotalsUnits = ""
    End Sub

    ''' <summary>Defines the metadata for an attribute with mostly default values (plus totals).</summary>
    Public Sub New(ByVal sName As String, ByVal aValueType As ecv_ValueType, ByVal sUnits As String, _
                   ByVal sCategory As String, ByVal sDescription As String, ByVal iDecimals As Integer, _
                   ByVal sFormulaString As String, ByVal bCanShift As Boolean, ByVal iLength As Integer, _
                   ByVal bRequired As Boolean, ByVal sTotalsName As String, ByVal sTotalsUnits As String)
        ' This overload and the shorter ones below only fill in defaults before delegating:
        ' decimals 2, no formula, no shift, length 50, not required, no totals name or units,
        ' and totals decimals 0.
        Me.New(sName, aValueType, sUnits, sCategory, sDescription, iDecimals, sFormulaString, bCanShift, _
               iLength, bRequired, sTotalsName, sTotalsUnits, 0)
    End Sub

    ''' <summary>Defines the metadata for an attribute with mostly default values (plus totals).</summary>
    Public Sub New(ByVal sName As String, ByVal aValueType As ecv_ValueType, ByVal sUnits As String, _
                   ByVal sCategory As String, ByVal sDescription As String, ByVal iDecimals As Integer, _
                   ByVal sFormulaString As String, ByVal bCanShift As Boolean, ByVal iLength As Integer, _
                   ByVal bRequired As Boolean, ByVal sTotalsName As String)
        Me.New(sName, aValueType, sUnits, sCategory, sDescription, iDecimals, sFormulaString, bCanShift, _
               iLength, bRequired, sTotalsName, "", 0)
    End Sub

    ''' <summary>Defines the metadata for an attribute with mostly default values (minus totals).</summary>
    Public Sub New(ByVal sName As String, ByVal aValueType As ecv_ValueType, ByVal sUnits As String, _
                   ByVal sCategory As String, ByVal sDescription As String, ByVal iDecimals As Integer, _
                   ByVal sFormulaString As String, ByVal bCanShift As Boolean, ByVal iLength As Integer, _
                   ByVal bRequired As Boolean)
        Me.New(sName, aValueType, sUnits, sCategory, sDescription, iDecimals, sFormulaString, bCanShift, _
               iLength, bRequired, "", "", 0)
    End Sub

    ''' <summary>Defines the metadata for an attribute with mostly default values (minus required, totals).</summary>
    Public Sub New(ByVal sName As String, ByVal aValueType As ecv_ValueType, ByVal sUnits As String, _
                   ByVal sCategory As String, ByVal sDescription As String, ByVal iDecimals As Integer, _
                   ByVal sFormulaString As String, ByVal bCanShift As Boolean, ByVal iLength As Integer)
        Me.New(sName, aValueType, sUnits, sCategory, sDescription, iDecimals, sFormulaString, bCanShift, _
               iLength, False, "", "", 0)
    End Sub

    ''' <summary>Defines the metadata for an attribute with mostly default values (minus required, totals, length).</summary>
    Public Sub New(ByVal sName As String, ByVal aValueType As ecv_ValueType, ByVal sUnits As String, _
                   ByVal sCategory As String, ByVal sDescription As String, ByVal iDecimals As Integer, _
                   ByVal sFormulaString As String, ByVal bCanShift As Boolean)
        Me.New(sName, aValueType, sUnits, sCategory, sDescription, iDecimals, sFormulaString, bCanShift, _
               50, False, "", "", 0)
    End Sub

    ''' <summary>Defines the metadata for an attribute with mostly default values (minus required, totals, length, shift).</summary>
    Public Sub New(ByVal sName As String, ByVal aValueType As ecv_ValueType, ByVal sUnits As String, _
                   ByVal sCategory As String, ByVal sDescription As String, ByVal iDecimals As Integer, _
                   ByVal sFormulaString As String)
        Me.New(sName, aValueType, sUnits, sCategory, sDescription, iDecimals, sFormulaString, False, _
               50, False, "", "", 0)
    End Sub

    ''' <summary>Defines the metadata for an attribute with mostly default values (minus required, totals, length, shift, 
    ''' formula-based).</summary>
    Public Sub New(ByVal sName As String, ByVal aValueType As ecv_ValueType, ByVal sUnits As String, _
                   ByVal sCategory As String, ByVal sDescription As String, ByVal iDecimals As Integer)
        Me.New(sName, aValueType, sUnits, sCategory, sDescription, iDecimals, "", False, _
               50, False, "", "", 0)
    End Sub

    ''' <summary>Defines the metadata for an attribute with mostly default values (minus required, totals, length, shift, 
    ''' formula-based, decimals).</summary>
    Public Sub New(ByVal sName As String, ByVal aValueType As ecv_ValueType, ByVal sUnits As String, _
                   ByVal sCategory As String, ByVal sDescription As String)
        Me.New(sName, aValueType, sUnits, sCategory, sDescription, 2, "", False, _
                50, False, "", "", 0)
    End Sub

    ''' <summary>Defines the metadata for an attribute with mostly default values (minus required, totals, length, shift, 
    ''' formula-based, decimals, description).</summary>
    Public Sub New(ByVal sName As String, ByVal aValueType As ecv_ValueType, ByVal sUnits As String, _
                   ByVal sCategory As String)
        Me.New(sName, aValueType, sUnits, sCategory, "", 2, "", False, _
                50, False, "", "", 0)
    End Sub

    ''' <summary>Defines the metadata for an attribute with mostly default values (minus required, totals, length, shift, 
    ''' formula-based, decimals, description, category).</summary>
    Public Sub New(ByVal sName As String, ByVal aValueType As ecv_ValueType, ByVal sUnits As String)
        Me.New(sName, aValueType, sUnits, "", "", 2, "", False, _
                50, False, "", "", 0)
    End Sub

    ''' <summary>Defines the metadata for an attribute.</summary>
    Public Sub New(ByVal sName As String, ByVal aValueType As ecv_ValueType, ByVal sUnits As String, _
                   ByVal sCategory As String, ByVal sDescription As String, ByVal iDecimals As Integer, _
                   ByVal sFormulaString As String, ByVal bCanShift As Boolean, ByVal iLength As Integer, _
                   ByVal bRequired As Boolean, ByVal sTotalsName As String, ByVal sTotalsUnits As String, _
                   ByVal iTotalsDecimals As Integer)
        ' Runs the parameterless constructor first, so its defaults (totals decimals 0, length
        ' 50) remain whenever an argument is rejected below.
        MyClass.New()
        ' Every string argument is trimmed, so none may be Nothing, because Trim on Nothing
        ' throws. Stored names, units and formulas never carry surrounding spaces.
        _sName = sName.Trim()
        _valueType = aValueType
        _sUnits = sUnits.Trim()
        _sDescription = sDescription.Trim()
        _iDecimals = iDecimals
        _sFormulaString = sFormulaString.Trim()
        _sCategory = sCategory.Trim()
        _bCanShift = bCanShift
        _sTotalsName = sTotalsName.Trim()
        _sTotalsUnits = sTotalsUnits.Trim()
        ' A negative totals-decimals value is ignored and the default of 0 stays.
        If (iTotalsDecimals >= 0) Then
            _iTotalsDecimals = iTotalsDecimals
        End If
        ' The length must be 1 to 255. For example 0, -5 or 300 becomes 50, while 255 is kept
        ' as given.
        If iLength < 256 AndAlso iLength > 0 Then
            _iLength = iLength
        Else
            _iLength = 50
        End If
        _bRequired = bRequired
    End Sub

    ''' <summary>The attribute name.</summary>
    Public ReadOnly Property Name() As String
        Get
            Return _sName
        End Get
    End Property

    ''' <summary>The attribute category (used to group similar attributes together).</summary>
    Public ReadOnly Property Category() As String
        Get
            Return _sCategory
        End Get
    End Property

    ''' <summary>The low-level field type for the attribute.</summary>
    Public ReadOnly Property DataType() As ecv_FieldType
        Get
            ' Long maps to an integer field and Boolean to a boolean field. Any other value
            ' type falls through to the Double default.
            Dim ecvFieldTypeToUse As ecv_FieldType = ecv_FieldType.Double
            Select Case _valueType
                Case ecv_ValueType.Boolean
                    ecvFieldTypeToUse = ecv_FieldType.SmallInteger
                Case ecv_ValueType.Number
                    ecvFieldTypeToUse = ecv_FieldType.Double
                Case ecv_ValueType.Number
                    ecvFieldTypeToUse = ecv_FieldType.Integer
            End Select
            Return ecvFieldTypeToUse
        End Get
    End Property

    ''' <summary>The attribute description.</summary>
    Public ReadOnly Property Description() As String
        Get
            Return _sDescription
        End Get
    End Property

    ''' <summary>The high-level attribute type.</summary>
    Public ReadOnly Property ValueType() As ecv_ValueType
        Get
            Return _valueType
        End Get
    End Property

    ''' <summary>The attribute units.</summary>
    Public ReadOnly Property Units() As String
        Get
            Return _sUnits
        End Get
    End Property

    ''' <summary>The number of decimals (applies only to decimal-based attributes).</summary>
    Public ReadOnly Property Decimals() As Integer
        Get
            Return _iDecimals
        End Get
    End Property

    ''' <summary>The attribute formula (as it is calculated using LandUse designer, not as it is used to display
    ''' chart information).</summary>
    Public ReadOnly Property FormulaString() As String
        Get
            Return _sFormulaString
        End Get
    End Property

    ''' <summary>Whether the attribute is formula-based.</summary>
    Public ReadOnly Property IsFormulaBased() As Boolean
        Get
            ' Because the constructor trims the formula, a formula made only of spaces counts
            ' as not formula-based.
            Return FormulaString <> ""
        End Get
    End Property

    ''' <summary>Whether the attribute can be shifted through the shift sketch properties command.</summary>
    Public ReadOnly Property CanShift() As Boolean
        Get
            Return _bCanShift
        End Get
    End Property

    ''' <summary>The maximum length of the attribute.</summary>
    Public ReadOnly Property Length() As Integer
        Get
            Return _iLength
        End Get
    End Property

    ''' <summary>Whether the attribute is required.  Note that this required status may conflict with a column tag, in
    ''' which case a couple of default functionality messages may be confusing.</summary>
    Public ReadOnly Property Required() As Boolean
        Get
            Return _bRequired
        End Get
    End Property

    ''' <summary>The number of decimals for total-related items (applies to integer and double value types, is necessary only
    ''' if longs and doubles are both possible).</summary>
    Public ReadOnly Property TotalsDecimals() As Integer
        Get
            Return _iTotalsDecimals
        End Get
    End Property

    ''' <summary>The attribute name used for total-based attributes.</summary>
    Public ReadOnly Property TotalsName() As String
        Get
            Return _sTotalsName
        End Get
    End Property

    ''' <summary>The units for total-based attributes (if they total differently from the source attribute).</summary>
    Public ReadOnly Property TotalsUnits() As String
        Get
            Return _sTotalsUnits
        End Get
    End Property

End Class

''' <summary>A collection of AttributeParams objects, which represent RenmeLix attributes.</summary>
Public Class AttributeParamsList
    Inherits List(Of AttributeParams)
    ''' <summary>Creates an empty attribute params list.</summary>
    Public Sub New()
    End Sub

    ''' <summary>Determines whether the list contains an attribute param of a particular name.</summary>
    ''' <param name="sName">The candidate name.</param>
    Public Function ContainsParamName(ByVal sName As String) As Boolean
        ' Compares against the trimmed stored names without trimming sName, so a candidate
        ' with surrounding spaces never matches. The search stops at the first hit.
        Dim bFoundParamInList As Boolean = False
        For Each anAttributeParams As AttributeParams In Me
            If anAttributeParams.Name = sName Then
                bFoundParamInList = True
                Exit For
            End If
        Next
        Return bFoundParamInList
    End Function

    ''' <summary>Gets the AttributeParams object of a particular name.</summary>
    ''' <param name="sName">The candidate name.</param>
    Public Function GetByParamName(ByVal sName As String) As AttributeParams
        ' Returns the first entry with that name, or Nothing if none matches. Later duplicates
        ' of the same name are never returned.
        Dim foundAttributeParams As AttributeParams = Nothing
        For Each anAttributeParams As AttributeParams In Me
            If anAttributeParams.Name = sName Then
                foundAttributeParams = anAttributeParams
                Exit For
            End If
        Next
        Return foundAttributeParams
    End Function

End Class

'''<summary>Represents an LU designer attribute calculation.</summary>
Public Class LandUseAttributeItem
    ''' <summary>
    ''' Holds either an attribute object or just its name, and the object can be resolved later
    ''' from a layer. Each of the four summary charts is kept both as an object and as its Guid,
    ''' and the paired setters keep the two in step.
    ''' </summary>
    Private _Analysis As ICVAnalysis
    Private _Attribute As ICVAttribute = Nothing
    Private _bAvgLayer As Boolean = False
    Private _bAvgLUs As Boolean = False
    Private _bEnabled As Boolean = True
    Private _bSumLayer As Boolean = True
    Private _bSumLUs As Boolean = False
    Private _formsManager As ICVFormsManager
    Private _gdLayerSumChart As Guid
    Private _gdLUsSumChart As Guid
    Private _gdLayerMedianChart As Guid
    Private _gdLUsMedianChart As Guid
    Private _LayerSumChart As ICVChart
    Private _LUsSumChart As ICVChart
    Private _LayerMedianChart As ICVChart
    Private _LUsMedianChart As ICVChart
    Private _sAttributeName As String = ""


    ''' <summary>Defines the attribute that will later be used as an LU designer attribute calculation.
    ''' Note that the attribute is set when joined with a layer (setattribute()).</summary>
    Public Sub New()
    End Sub

    ''' <summary>Defines the attribute that will later be used as an LU designer attribute calculation.
    ''' Note that the attribute is set when joined with a layer (setattribute()).</summary>
    ''' <param name="FormsMgr">The current forms manager in the Land Use designer model.</param>
    ''' <param name="anAttribute">The attribute to be used as an attribute calculation.</param>
    Public Sub New(ByVal FormsMgr As ICVFormsManager, ByVal anAttribute As ICVAttribute)
        ' FormsMgr must not be Nothing, because its Analysis is read immediately. Only these
        ' two constructors set Analysis, which the chart ID setters need.
        Me.New()
        _formsManager = FormsMgr
        _Analysis = _formsManager.Analysis
        _Attribute = anAttribute
    End Sub

    ''' <summary>Defines the attribute that will later be used as an LU designer attribute calculation.
    ''' Note that the attribute is set when joined with a layer (setattribute()).</summary>
    ''' <param name="FormsMgr">The current forms manager in the Land Use designer model.</param>
    ''' <param name="sAttributeName">The name of the attribute to be used as an attribute calculation.</param>
    Public Sub New(ByVal FormsMgr As ICVFormsManager, ByVal sAttributeName As String)
        Me.New()
        _formsManager = FormsMgr
        _Analysis = _formsManager.Analysis
        _sAttributeName = sAttributeName
    End Sub

    Private ReadOnly Property Analysis() As ICVAnalysis
        Get
            Return _Analysis
        End Get
    End Property

    Private ReadOnly Property FormsManager() As ICVFormsManager
        Get
            Return _formsManager
        End Get
    End Property

    ''' <summary>Gets the attribute that will later be used as an LU designer attribute calculation.  Note that
    ''' the attribute is set when joined with a layer (setattribute()).</summary>
    Public Function Attribute() As ICVAttribute
        ' Passes no layer, so this returns only an attribute already set by the constructor,
        ' by SetAttribute or by an earlier call that was given a layer.
        Return Attribute(Nothing)
    End Function

    ''' <summary>Gets the attribute that will later be used as an LU designer attribute calculation.  Note that
    ''' the attribute is set when joined with a layer (setattribute()).</summary>
    Public Function Attribute(ByVal aLayer As ICVLayer) As ICVAttribute
        ' The attribute is looked up by name only while none is set and a layer is given. Once
        ' found, it is cached and later layers are ignored. If the layer lacks that name,
        ' Nothing is returned and a later call can try again.
        If _Attribute Is Nothing AndAlso aLayer IsNot Nothing Then
            If aLayer.Attributes.Contains(_sAttributeName) Then
                _Attribute = aLayer.Attributes(_sAttributeName)
            End If
        End If
        Return _Attribute
    End Function

    ''' <summary>Gets the attribute name selected to be used as an LU designer attribute calculation.</summary>
    Public ReadOnly Property AttributeName() As String
        Get
            Dim sNameToReturn As String = Nothing
            ' Prefers the name of the resolved attribute. Until one is resolved, the name
            ' passed to the name-based constructor is returned instead.
            If Attribute() IsNot Nothing Then
                sNameToReturn = Attribute().Name
            Else
                sNameToReturn = _sAttributeName
            End If
            Return sNameToReturn
        End Get
    End Property

    ''' <summary>Determines whether all items are set for the attribute (an average or summary option for the layer
    ''' or all LUs).</summary>
    Public ReadOnly Property Checked() As Boolean
        Get
            Dim bOptionSet As Boolean = False
            ' The layer average and layer sum options count whatever Enabled is, while the
            ' per-LU options count only while Enabled. Because _bSumLayer starts True, a new
            ' item reports Checked until the layer sum is turned off.
            If Summary_LayerAvg() OrElse Summary_LayerSum() Then
                bOptionSet = True
            Else
                If Enabled AndAlso Summary_LUsAvg Then
                    bOptionSet = True
                ElseIf Enabled AndAlso Summary_LUsSum Then
                    bOptionSet = True
                End If
            End If
            Return bOptionSet
        End Get
    End Property

    ''' <summary>Gets or sets whether a configuration is enabled.</summary>
    Public Property Enabled() As Boolean
        Get
            Return _bEnabled
        End Get
        Set(ByVal value As Boolean)
            _bEnabled = value
        End Set
    End Property

    ''' <summary>Gets or set the layer summary median chart.</summary>
    Public Property LayerMedianChart() As ICVChart
        Get
            Return _LayerMedianChart
        End Get
        Set(ByVal aChart As ICVChart)
            ' Keeps the chart and its ID in step. Nothing resets the ID to Guid.Empty, and any
            ' other chart stores that chart's own ID. To clear a chart, assign Nothing here
            ' rather than going through the ID property.
            _LayerMedianChart = aChart
            If (_LayerMedianChart Is Nothing) Then
                _gdLayerMedianChart = Guid.Empty
            Else
                _gdLayerMedianChart = aChart.ID
            End If
        End Set
    End Property

    ''' <summary>Gets or set the layer summary median chart ID.</summary>
    Public Property LayerMedianChartID() As Guid
        Get
            Return _gdLayerMedianChart
        End Get
        Set(ByVal aIDt As Guid)
            ' Needs Analysis, so it fails after the parameterless constructor. If the analysis
            ' returns no chart for this ID, both the stored ID and the chart stay unchanged.
            ' Otherwise the chart setter stores the chart and its ID together.
            Dim aChart As ICVChart = Analysis.Charts(aIDt)
            If Not (aChart Is Nothing) Then
                _gdLayerMedianChart = aIDt
                LayerMedianChart = Analysis.Charts(aIDt)
            End If
        End Set
    End Property

    ''' <summary>Gets or set the layer summary sum chart.</summary>
    Public Property LayerSumChart() As ICVChart
        Get
            Return _LayerSumChart
        End Get
        Set(ByVal aChart As ICVChart)
            _LayerSumChart = aChart
            If (_LayerSumChart Is Nothing) Then
                _gdLayerSumChart = Guid.Empty
            Else
                _gdLayerSumChart = aChart.ID
            End If
        End Set
    End Property

    ''' <summary>Gets or set the layer summary sum chart ID.</summary>
    Public Property LayerSumChartID() As Guid
        Get
            Return _gdLayerSumChart
        End Get
        Set(ByVal aIDt As Guid)
            ' Same rule as LayerMedianChartID: an ID with no chart in the analysis leaves the
            ' ID and chart unchanged, and Analysis must be set.
            Dim aChart As ICVChart = Analysis.Charts(aIDt)
            If Not (aChart Is Nothing) Then
                _gdLayerSumChart = aIDt
                LayerSumChart = Analysis.Charts(aIDt)
            End If
        End Set
    End Property

    ''' <summary>Gets or set the lus summary median chart.</summary>
    Public Property LUsMedianChart() As ICVChart
        Get
            Return _LUsMedianChart
        End Get
        Set(ByVal aChart As ICVChart)
            _LUsMedianChart = aChart
            If (_LUsMedianChart Is Nothing) Then
                _gdLUsMedianChart = Guid.Empty
            Else
                _gdLUsMedianChart = aChart.ID
            End If
        End Set
    End Property

    ''' <summary>Gets or set the lus summary median chart ID.</summary>
    Public Property LUsMedianChartID() As Guid
        Get
            Return _gdLUsMedianChart
        End Get
        Set(ByVal aIDt As Guid)
            ' Same rule as LayerMedianChartID: an ID with no chart in the analysis leaves the
            ' ID and chart unchanged, and Analysis must be set.
            Dim aChart As ICVChart = Analysis.Charts(aIDt)
            If Not (aChart Is Nothing) Then
                _gdLUsMedianChart = aIDt
                LUsMedianChart = Analysis.Charts(aIDt)
            End If
        End Set
    End Property

    ''' <summary>Gets or set the lus summary sum chart.</summary>
    Public Property LUsSumChart() As ICVChart
        Get
            Return _LUsSumChart
        End Get
        Set(ByVal aChart As ICVChart)
            _LUsSumChart = aChart
            If (_LUsSumChart Is Nothing) Then
                _gdLUsSumChart = Guid.Empty
            Else
                _gdLUsSumChart = aChart.ID
            End If
        End Set
    End Property

    ''' <summary>Gets or set the lus summary sum chart ID.</summary>
    Public Property LUsSumChartID() As Guid
        Get
            Return _gdLUsSumChart
        End Get
        Set(ByVal aIDt As Guid)
            ' Same rule as LayerMedianChartID: an ID with no chart in the analysis leaves the
            ' ID and chart unchanged, and Analysis must be set.
            Dim aChart As ICVChart = Analysis.Charts(aIDt)
            If Not (aChart Is Nothing) Then
                _gdLUsSumChart = aIDt
                LUsSumChart = Analysis.Charts(aIDt)
            End If
        End Set
    End Property

    ''' <summary>Gets or set whether the attribute should be summarized for the layer average.</summary>
    Public Property Summary_LayerAvg() As Boolean
        Get
            Return _bAvgLayer
        End Get
        Set(ByVal value As Boolean)
            _bAvgLayer = value
        End Set
    End Property

    ''' <summary>Gets or set whether the attribute should be summarized for the layer total.</summary>
    Public Property Summary_LayerSum() As Boolean
        Get
            Return _bSumLayer
        End Get
        Set(ByVal value As Boolean)
            _bSumLayer = value
        End Set
    End Property

    ''' <summary>Gets or set whether the attribute should be summarized by LU (average).</summary>
    Public Property Summary_LUsAvg() As Boolean
        Get
            Return _bAvgLUs
        End Get
        Set(ByVal value As Boolean)
            _bAvgLUs = value
        End Set
    End Property

    ''' <summary>Gets or set whether the attribute should be summarized by LU (total).</summary>
    Public Property Summary_LUsSum() As Boolean
        Get
            Return _bSumLUs
        End Get
        Set(ByVal value As Boolean)
            _bSumLUs = value
        End Set
    End Property

    ''' <summary>Sets the attribute that will be used as the LU designer attribute calculation, if its name
    ''' matches the attribute name already defined.</summary>
    Public Function SetAttribute(ByVal anAttribute As ICVAttribute) As Boolean
        Dim bReturn As Boolean = False
        ' Only an attribute whose name equals the current AttributeName is accepted, so this
        ' cannot switch the item to a differently named attribute. Passing Nothing throws on
        ' .Name. Returns True only when the attribute was stored.
        If anAttribute.Name = AttributeName Then
            _Attribute = anAttribute
            bReturn = True
        End If
        Return bReturn
    End Function
End Class

'''<summary>Represents metadata about a particular layer and its relationship to Land Use designer.</summary>
Public Class LandUseLayer
    ''' <summary>
    ''' Most of the state is plain flags and strings set by callers. The sketch tool, sketch
    ''' styles, attribute collection and default units are created lazily on first read and then
    ''' cached.
    ''' </summary>
    Private _alOutAssumptions As New ArrayList
    Private _alOutAttributes As New ArrayList
    Private _alOutCharts As New ArrayList
    Private _alOutIndicators As New ArrayList
    Private _Analysis As ICVAnalysis = Nothing
    Private _attrExistingBuildings As ICVAttribute = Nothing
    Private _bEB_Set As Boolean = False
    Private _bEdited As Boolean = False
    Private _bNeedsProcessing As Boolean = True
    Private _bRetainChartSettings As Boolean = True
    Private _bProcessed As Boolean = False
    Private _bShowPredefined As Boolean = True
    Private _bStartEditSession As Boolean = True
    Private _colSketchStyles As StyleCollection
    Private _EBLayerID As Guid = Guid.Empty
    Private _ExistingBuildingsLayer As ICVLayer = Nothing
    Private _formsManager As ICVFormsManager = Nothing
    Private _Layer As ICVLayer = Nothing
    Private _listLUDModelProps As LUDModelPropertiesList
    Private _LUAttributes As LandUseAttributeCollection = Nothing
    Private _LUStyleTemplate As LandUseModelSource = Nothing
    Private _sExistingCommArea As String = ""
    Private _sExistingDUPerArea As String
    Private _sExistingDUPerFeature As String = ""
    Private _sExistingEEPerFeature As String = ""
    Private _sExistingFAR As String
    Private _sExistingSpacePerEE As String
    Private _SketchTool As SketchDecisionTool
    Private _Units_ExistingCommArea As ICVUnit = Nothing
    Private _Units_ExistingDUPerArea As ICVUnit
    Private _Units_ExistingSpacePerEE As ICVUnit
    Private _UsageMode As ecv_LUUsageMode = ecv_LUUsageMode.Count

    ''' <summary>Represents metadata about a particular layer and its relationship to Land Use designer.</summary>
    Public Sub New()
    End Sub

    ''' <summary>Represents metadata about a particular layer and its relationship to Land Use designer.</summary>
    ''' <param name="FormsMgr">The current forms manager in the Land Use designer model.</param>
    ''' <param name="aLayer">The layer for which metadata will be recorded.</param>
    ''' <param name="aLUTemplate">The Land Use designer template to be used with the new layer.</param>
    ''' <param name="LUAttributes">The collection of Land Use designer attributes to be used with the new layer.</param>
    ''' <param name="bRetainChartSettings">Whether to show an informational dialog box about how chart settings
    ''' will be auto-applied to defined LU designer charts.</param>
    ''' <param name="bStartEditSession">Whether the editing workspace for the layer is considered to be open.</param>
    Public Sub New(ByVal FormsMgr As ICVFormsManager, ByVal aLayer As ICVLayer, _
                   ByVal aLUTemplate As LandUseModelSource, ByVal LUAttributes As LandUseAttributeCollection, _
                   ByVal bRetainChartSettings As Boolean, ByVal bStartEditSession As Boolean)
        ' The shorter overloads pass True for chart settings, edit session and predefined
        ' items, and Nothing for any template or attributes they do not take.
        Me.New(FormsMgr, aLayer, aLUTemplate, LUAttributes, bRetainChartSettings, bStartEditSession, True)
    End Sub

    ''' <summary>Represents metadata about a particular layer and its relationship to Land Use designer.</summary>
    ''' <param name="FormsMgr">The current forms manager in the Land Use designer model.</param>
    ''' <param name="aLayer">The layer for which metadata will be recorded.</param>
    ''' <param name="aLUTemplate">The Land Use designer template to be used with the new layer.</param>
    ''' <param name="LUAttributes">The collection of Land Use designer attributes to be used with the new layer.</param>
    ''' <param name="bRetainChartSettings">Whether to show an informational dialog box about how chart settings
    ''' will be auto-applied to defined LU designer charts.</param>
    Public Sub New(ByVal FormsMgr As ICVFormsManager, ByVal aLayer As ICVLayer, _
                   ByVal aLUTemplate As LandUseModelSource, ByVal LUAttributes As LandUseAttributeCollection, _
                   ByVal bRetainChartSettings As Boolean)
        Me.New(FormsMgr, aLayer, aLUTemplate, LUAttributes, bRetainChartSettings, True, True)
    End Sub

    ''' <summary>Represents metadata about a particular layer and its relationship to Land Use designer.</summary>
    ''' <param name="FormsMgr">The current forms manager in the Land Use designer model.</param>
    ''' <param name="aLayer">The layer for which metadata will be recorded.</param>
    ''' <param name="aLUTemplate">The Land Use designer template to be used with the new layer.</param>
    ''' <param name="LUAttributes">The collection of Land Use designer attributes to be used with the new layer.</param>
    Public Sub New(ByVal FormsMgr As ICVFormsManager, ByVal aLayer As ICVLayer, ByVal aLUTemplate As LandUseModelSource,
                    ByVal LUAttributes As LandUseAttributeCollection)
        Me.New(FormsMgr, aLayer, aLUTemplate, LUAttributes, True, True, True)
    End Sub

    ''' <summary>Represents metadata about a particular layer and its relationship to Land Use designer.</summary>
    ''' <param name="FormsMgr">The current forms manager in the Land Use designer model.</param>
    ''' <param name="aLayer">The layer for which metadata will be recorded.</param>
    ''' <param name="aLUTemplate">The Land Use designer template to be used with the new layer.</param>
    Public Sub New(ByVal FormsMgr As ICVFormsManager, ByVal aLayer As ICVLayer, _
        ByVal aLUTemplate As LandUseModelSource)
        Me.New(FormsMgr, aLayer, aLUTemplate, Nothing, True, True, True)
    End Sub

    ''' <summary>Represents metadata about a particular layer and its relationship to Land Use designer.</summary>
    ''' <param name="FormsMgr">The current forms manager in the Land Use designer model.</param>
    ''' <param name="aLayer">The layer for which metadata will be recorded.</param>
    Public Sub New(ByVal FormsMgr As ICVFormsManager, ByVal aLayer As ICVLayer)
        Me.New(FormsMgr, aLayer, Nothing, Nothing, True, True, True)
    End Sub

    ''' <summary>Represents metadata about a particular layer and its relationship to Land Use designer.</summary>
    ''' <param name="FormsMgr">The current forms manager in the Land Use designer model.</param>
    ''' <param name="aLayer">The layer for which metadata will be recorded.</param>
    ''' <param name="aLUTemplate">The Land Use designer template to be used with the new layer.</param>
    ''' <param name="LUAttributes">The collection of Land Use designer attributes to be used with the new layer.</param>
    ''' <param name="bRetainChartSettings">Whether to show an informational dialog box about how chart settings
    ''' will be auto-applied to defined LU designer charts.</param>
    ''' <param name="bStartEditSession">Whether the editing workspace for the layer is considered to be open.</param>
    ''' <param name="bShowPredefined">Whether to show predefined LU designer charts, assumptions, and attributes.</param>
    Public Sub New(ByVal FormsMgr As ICVFormsManager, ByVal aLayer As ICVLayer, _
                   ByVal aLUTemplate As LandUseModelSource, ByVal LUAttributes As LandUseAttributeCollection, _
                   ByVal bRetainChartSettings As Boolean, ByVal bStartEditSession As Boolean, ByVal bShowPredefined As Boolean)
        ' FormsMgr must not be Nothing, because its Analysis is read immediately. The
        ' parameterless constructor leaves Analysis, Layer and LUDModelPropList as Nothing.
        Me.New()
        _formsManager = FormsMgr
        _Analysis = _formsManager.Analysis
        _Layer = aLayer
        _LUStyleTemplate = aLUTemplate
        _LUAttributes = LUAttributes
        _bRetainChartSettings = bRetainChartSettings
        _bShowPredefined = bShowPredefined
        _bStartEditSession = bStartEditSession
        _listLUDModelProps = New LUDModelPropertiesList(FormsMgr)
    End Sub
    Public Sub Initialize()
        ' Writing the current ID back through the setter resolves the existing-buildings layer
        ' object from the analysis layers when only its ID has been stored so far.
        Dim sTemp As String = ExistingBuildingsLayerID
        ExistingBuildingsLayerID = sTemp
    End Sub

    Private ReadOnly Property Analysis() As ICVAnalysis
        Get
            Return _Analysis
        End Get
    End Property

    Private ReadOnly Property FormsManager() As ICVFormsManager
        Get
            Return _formsManager
        End Get
    End Property
    ''' <summary>Indicates whether the layer has an LU designer template.</summary>
    Public ReadOnly Property HasTemplate() As Boolean
        Get
            Dim bReturn As Boolean = False
            If _LUStyleTemplate Is Nothing Then
                bReturn = False
            Else
                bReturn = True
            End If
            Return bReturn
        End Get
    End Property

    ''' <summary>Gets the layer to which the LU designer metadata is attached.</summary>
    Public ReadOnly Property Layer() As ICVLayer
        Get
            Return _Layer
        End Get
    End Property

    ''' <summary>Gets a collection of LU designer attributes.</summary>
    Public ReadOnly Property LUAttributeCollection() As LandUseAttributeCollection
        Get
            ' Rebuilds the collection when none exists or when it belongs to a different layer
            ' object (compared by reference). So a collection passed in for another layer is
            ' replaced on first read.
            If _LUAttributes Is Nothing OrElse _LUAttributes.Layer IsNot Layer Then
                _LUAttributes = New LandUseAttributeCollection(_formsManager, Layer)
            End If
            Return _LUAttributes
        End Get
    End Property

    Public ReadOnly Property LUDModelPropList() As LUDModelPropertiesList
        Get
            Return _listLUDModelProps
        End Get
    End Property

    ''' <summary>Gets the arraylist of output assumptions defined in LU designer.</summary>
    Public ReadOnly Property Output_Assumptions() As ArrayList
        Get
            Return _alOutAssumptions
        End Get
    End Property

    ''' <summary>Gets the arraylist of output attributes defined in LU designer.</summary>
    Public ReadOnly Property Output_Attributes() As ArrayList
        Get
            Return _alOutAttributes
        End Get
    End Property

    ''' <summary>Gets the arraylist of output charts defined in LU designer.</summary>
    Public ReadOnly Property Output_Charts() As ArrayList
        Get
            Return _alOutCharts
        End Get
    End Property

    ''' <summary>Gets the arraylist of output indicators defined in LU designer.</summary>
    Public ReadOnly Property Output_Indicators() As ArrayList
        Get
            Return _alOutIndicators
        End Get
    End Property

    ''' <summary>Gets the collection of sketch styles in place for the layer, if applicable.</summary>
    Public ReadOnly Property SketchStyleCollection() As StyleCollection
        Get
            ' Styles are fetched once and cached, so later changes to the layer's styles are
            ' not seen here. With no layer, Nothing is returned and the fetch is retried on
            ' the next read.
            If _colSketchStyles Is Nothing AndAlso Not Layer Is Nothing Then
                _colSketchStyles = SketchTool.StyleManager.GetStyles(Layer)
            End If
            Return _colSketchStyles
        End Get
    End Property

    Private ReadOnly Property SketchTool() As SketchDecisionTool
        Get
            ' Needs Analysis. The tool is fetched once per LandUseLayer and then reused.
            If _SketchTool Is Nothing Then
                _SketchTool = SketchDecisionTool.GetSketchTool(Analysis)
            End If
            Return _SketchTool
        End Get
    End Property

    ''' <summary>Gets or sets whether the layer has been edited.</summary>
    Public Property Edited() As Boolean
        Get
            Return _bEdited
        End Get
        Set(ByVal value As Boolean)
            _bEdited = value
        End Set
    End Property

    ''' <summary>The LU designer template to be used with the layer.</summary>
    Public Property LUStyleTemplate() As LandUseModelSource
        Get
            Return _LUStyleTemplate
        End Get
        Set(ByVal value As LandUseModelSource)
            _LUStyleTemplate = value
        End Set
    End Property

    ''' <summary>Gets or sets whether the layer needs to be reprocessed within LU designer.</summary>
    Public Property NeedsProcessing() As Boolean
        Get
            Return _bNeedsProcessing
        End Get
        Set(ByVal value As Boolean)
            _bNeedsProcessing = value
        End Set
    End Property

    ''' <summary>Gets or sets whether the layer has been processed in LU designer.</summary>
    Public Property Processed() As Boolean
        Get
            Return _bProcessed
        End Get
        Set(ByVal value As Boolean)
            _bProcessed = value
        End Set
    End Property

    ''' <summary>Gets or sets whether to show an informational dialog box about how chart settings
    ''' will be auto-applied to defined LU designer charts.</summary>
    Public Property RetainChartSettings() As Boolean
        Get
            Return _bRetainChartSettings
        End Get
        Set(ByVal value As Boolean)
            _bRetainChartSettings = value
        End Set
    End Property

    ''' <summary>Gets or sets whether the predefined LU designer items will be shown in the layer.</summary>
    Public Property ShowPredefined() As Boolean
        Get
            Return _bShowPredefined
        End Get
        Set(ByVal value As Boolean)
            _bShowPredefined = value
        End Set
    End Property

    ''' <summary>Gets or sets whether the editing workspace for the layer is considered to be open.</summary>
    Public Property StartEditSession() As Boolean
        Get
            Return _bStartEditSession
        End Get
        Set(ByVal value As Boolean)
            _bStartEditSession = value
        End Set
    End Property

    ''' <summary>Gets or sets the associated existing buildings attribute.</summary>
    Public Property ExistingBuildingsAttribute() As ICVAttribute
        Get
            Return _attrExistingBuildings
        End Get
        Set(ByVal aVal As ICVAttribute)
            _attrExistingBuildings = aVal
        End Set
    End Property

    ''' <summary>Gets or sets the associated existing buildings layer.  This only applies to point and line layers.</summary>
    Public Property ExistingBuildingsLayer() As ICVLayer
        Get
            Return _ExistingBuildingsLayer
        End Get
        Set(ByVal aVal As ICVLayer)
            _ExistingBuildingsLayer = aVal
        End Set
    End Property

    ''' <summary>Gets or sets the associated existing buildings layer.  This only applies to point and line layers.</summary>
    ''' <seealso cref="ExistingBuildingsLayer" />
    Public Property ExistingBuildingsLayerID() As String
        Get
            ' With a layer object held, its live ID is returned and also cached in _EBLayerID,
            ' so the ID survives if the object is later cleared. With no object, the stored ID
            ' is returned as is.
            Dim sGdLayerID As String = ""
            If Not (_ExistingBuildingsLayer Is Nothing) Then
                sGdLayerID = _ExistingBuildingsLayer.ID.ToString
                _EBLayerID = _ExistingBuildingsLayer.ID
            Else
                sGdLayerID = _EBLayerID.ToString()
            End If
            Return (sGdLayerID)
        End Get
        Set(ByVal aValue As String)
            ' Trim throws if the value is Nothing. A string that is not a valid GUID is
            ' swallowed by the empty Catch, and gdLayer keeps its initial Guid.Empty, so the
            ' stored ID is cleared rather than left as before.
            Dim lname As String = aValue.Trim
            Dim gdLayer As Guid = Nothing
            Try
                gdLayer = New Guid(lname)
            Catch Ex As Exception
            End Try
            ' The stored ID is replaced before any lookup, so even when no layer with that ID
            ' is found below, the new ID is kept and is what the getter returns afterwards.
            _EBLayerID = gdLayer
            If Not (_ExistingBuildingsLayer Is Nothing) AndAlso Not (_EBLayerID = Guid.Empty) Then
                If Not (_ExistingBuildingsLayer.ID.Equals(_EBLayerID)) Then
                    _ExistingBuildingsLayer = Nothing
                End If
            End If
            ' Looks up the layer object by ID only when none is held and the ID is not empty;
            ' with no Analysis the object stays Nothing. The first analysis layer whose ID
            ' matches wins.
            If _ExistingBuildingsLayer Is Nothing AndAlso Not (_EBLayerID = Guid.Empty) Then
                If Not Analysis Is Nothing Then
                    For Each aLayer As ICVLayer In Analysis.Layers
                        If aLayer.ID.Equals(_EBLayerID) Then
                            _ExistingBuildingsLayer = aLayer
                            Exit For
                        End If
                    Next
                End If
            End If

        End Set
    End Property

    Public Property ExistingBuildingsSet() As Boolean
        Get
            Return _bEB_Set
        End Get
        Set(ByVal aVal As Boolean)
            _bEB_Set = aVal
        End Set
    End Property

    ''' <summary>Gets or sets the existing commercial area for the layer.</summary>
    Public Property ExistingCommArea() As String
        Get
            Return _sExistingCommArea
        End Get
        Set(ByVal Value As String)
            ' Trim throws on Nothing, and values are stored trimmed. Any text is accepted,
            ' with no numeric check.
            _sExistingCommArea = Value.Trim
        End Set
    End Property

    ''' <summary>Gets or sets the existing commercial area units for the layer.</summary>
    ''' <seealso cref="ExistingCommArea_UnitString" />
    Public Property ExistingCommArea_Units() As ICVUnit
        Get
            ' An unset unit is replaced by the "sq feet" unit on first read. That unit is
            ' stored, so later reads return the same object until it is set again.
            If _Units_ExistingCommArea Is Nothing Then
                _Units_ExistingCommArea = CVUnits.Instance.Item("sq feet")
            End If
            Return _Units_ExistingCommArea
        End Get
        Set(ByVal Value As ICVUnit)
            _Units_ExistingCommArea = Value
        End Set
    End Property

    ''' <summary>Gets or sets the existing commercial area units for the layer.</summary>
    ''' <seealso cref="ExistingCommArea_Units" />
    Public Property ExistingCommArea_UnitString() As String
        Get
            Dim sUnitName As String = ""
            If Not ExistingCommArea_Units Is Nothing Then
                sUnitName = ExistingCommArea_Units.Name
            End If
            Return sUnitName
        End Get
        Set(ByVal Value As String)
            ' Trim throws on Nothing. A blank string is ignored and the current unit is kept,
            ' while any other name is passed straight to CVUnits.Instance.
            If Not Value.Trim = "" Then
                ExistingCommArea_Units = CVUnits.Instance(Value)
            End If
        End Set
    End Property

    ''' <summary>Gets or sets the existing residential area per dwelling units.</summary>
    Public Property ExistingDUPerArea() As String
        Get
            ' _sExistingDUPerArea has no initial value, so this returns Nothing until it is
            ' first set. The commercial-area and per-feature strings start as "" instead.
            Return _sExistingDUPerArea
        End Get
        Set(ByVal Value As String)
            _sExistingDUPerArea = Value.Trim
        End Set
    End Property

    ''' <summary>Gets or sets the existing residential area per dwelling unit units.</summary>
    ''' <seealso cref="ExistingDUPerArea_UnitString" />
    Public Property ExistingDUPerArea_Units() As ICVUnit
        Get
            ' An unset unit is replaced by the "acres" unit on first read and stored for later
            ' reads.
            If _Units_ExistingDUPerArea Is Nothing Then
                _Units_ExistingDUPerArea = CVUnits.Instance.Item("acres")
            End If
            Return _Units_ExistingDUPerArea
        End Get
        Set(ByVal Value As ICVUnit)
            _Units_ExistingDUPerArea = Value
        End Set
    End Property

    ''' <summary>Gets or sets the existing residential area per dwelling unit units.</summary>
    ''' <seealso cref="ExistingDUPerArea_Units" />
    Public Property ExistingDUPerArea_UnitString() As String
        Get
            Dim sUnitName As String = ""
            If Not ExistingDUPerArea_Units Is Nothing Then
                sUnitName = ExistingDUPerArea_Units.Name
            End If
            Return sUnitName
        End Get
        Set(ByVal Value As String)
            ' Trim throws on Nothing. A blank string is ignored and the current unit is kept.
            If Not Value.Trim = "" Then
                ExistingDUPerArea_Units = CVUnits.Instance(Value)
            End If
        End Set
    End Property

    ''' <summary>Gets or sets the existing dwelling units per feature for the layer.</summary>
    Public Property ExistingDUPerFeature() As String
        Get
            Return _sExistingDUPerFeature
        End Get
        Set(ByVal Value As String)
            _sExistingDUPerFeature = Value.Trim
        End Set
    End Property

    ''' <summary>Gets or sets the existing employment equivalents per feature for the layer.</summary>
    Public Property ExistingEEPerFeature() As String
        Get
            Return _sExistingEEPerFeature
        End Get
        Set(ByVal Value As String)
            _sExistingEEPerFeature = Value.Trim
        End Set
    End Property

    ''' <summary>Gets or sets the FAR for the layer.</summary>
    Public Property ExistingFAR() As String
        Get
            ' Returns Nothing until set, because _sExistingFAR has no initial value.
            Return _sExistingFAR
        End Get
        Set(ByVal Value As String)
            _sExistingFAR = Value.Trim
        End Set
    End Property

    ''' <summary>Gets or sets the existing space per employment equivalent for the layer.</summary>
    Public Property ExistingSpacePerEE() As String
        Get
            ' Returns Nothing until set, because _sExistingSpacePerEE has no initial value.
            Return _sExistingSpacePerEE
        End Get
        Set(ByVal Value As String)
            _sExistingSpacePerEE = Value.Trim
        End Set
    End Property

    ''' <summary>Gets or sets the existing space per employment equivalent units for the layer.</summary>
    ''' <seealso cref="SpacePerEE_UnitString" />
    Public Property ExistingSpacePerEE_Units() As ICVUnit
        Get
            ' An unset unit is replaced by the "sq feet" unit on first read and stored for
            ' later reads.
            If _Units_ExistingSpacePerEE Is Nothing Then
                _Units_ExistingSpacePerEE = CVUnits.Instance.Item("sq feet")
            End If
            Return _Units_ExistingSpacePerEE
        End Get
        Set(ByVal Value As ICVUnit)
            _Units_ExistingSpacePerEE = Value
        End Set
    End Property

    ''' <summary>Gets or sets the existing space per employment equivalents unit units for the layer.</summary>
    ''' <seealso cref="ExistingSpacePerEE_Units" />
    Public Property SpacePerEE_UnitString() As String
        Get
            Dim sUnitName As String = ""
            If Not ExistingSpacePerEE_Units Is Nothing Then
                sUnitName = ExistingSpacePerEE_Units.Name
            End If
            Return sUnitName
        End Get
        Set(ByVal Value As String)
            ' Trim throws on Nothing. A blank string is ignored and the current unit is kept.
            If Not Value.Trim = "" Then
                ExistingSpacePerEE_Units = CVUnits.Instance(Value)
            End If
        End Set
    End Property

    ''' <summary>Gets or sets how Land Use designer is being used: originally from underlying attributes, starting
    ''' from an LU designer template, not recorded, or unknown.</summary>
    Public Property UsageMode() As ecv_LUUsageMode
        Get
            Return _UsageMode
        End Get
        Set(ByVal value As ecv_LUUsageMode)
            _UsageMode = value
        End Set
    End Property

End Class

'''<summary>A collection of LandUseLayer objects, which represent Land Use Designer-related metadata about a particular
''' layer and its relationship to Land Use designer.  This collection starts with all polygon layers, and can include 
''' both polygon and line layers after all attribute columns are in place.  When entering the model, polygon layers
''' will be automatically added.</summary>
Public Class LandUseLayerList
    Inherits List(Of LandUseLayer)
    Private _bPredefinedChecked As Boolean
    Private _formsManager As ICVFormsManager
    Private _LastWorkingLayer As ICVLayer
    Private _symbolizeLayer As Boolean
    Private _Analysis As ICVAnalysis

    ''' <summary>Creates a collection of LandUseLayer objects, which represent Land Use Designer-related metadata about a particular
    ''' layer and its relationship to Land Use designer.  This collection starts with all polygon layers, and can include 
    ''' both polygon and line layers after all attribute columns are in place.  When entering the model, polygon layers
    ''' will be automatically added.</summary>
    Public Sub New(ByVal FormsMgr As ICVFormsManager)
        _formsManager = FormsMgr
        _Analysis = _formsManager.Analysis
        _LastWorkingLayer = Nothing

        ' Only valid dynamic layers with line or polygon geometry get an entry. Each entry is
        ' built with no template or attributes and with all of its flags True. FormsMgr must
        ' not be Nothing.
        For Each aLayer As ICVLayer In _Analysis.Layers.DynamicLayers
            If aLayer.IsValid Then
                Select Case aLayer.GeometryType
                    Case ecv_GeometryType.Polyline, ecv_GeometryType.Polygon
                        Add(New LandUseLayer(_formsManager, aLayer))
                    Case Else
                        'Other geometry types are not used by Land Use designer
                End Select
            End If
        Next
        _symbolizeLayer = True
    End Sub

    Private ReadOnly Property Analysis() As ICVAnalysis
        Get
            Return _Analysis
        End Get
    End Property

    Private ReadOnly Property FormsManager() As ICVFormsManager
        Get
            Return _formsManager
        End Get
    End Property

    ''' <summary>Gets or sets whether a predefined LU designer item is checked.</summary>
    Public Property PredefinedChecked() As Boolean
        Get
            Return _bPredefinedChecked
        End Get
        Set(ByVal value As Boolean)
            _bPredefinedChecked = value
        End Set
    End Property

    ''' <summary>Gets an array list of the layers that have been edited.</summary>
    Public ReadOnly Property EditedLayers() As ArrayList
        Get
            Dim alLayers As New ArrayList
            ' Returns the ICVLayer objects rather than the LandUseLayer entries, in a new list
            ' on every read, so changing that list does not affect this collection.
            For Each aLULayer As LandUseLayer In Me
                If aLULayer.Edited Then
                    alLayers.Add(aLULayer.Layer)
                End If
            Next
            Return alLayers
        End Get
    End Property

    ''' <summary>Gets or sets the most recently used layer.</summary>
    Public Property LastWorkingLayer() As ICVLayer
        Get
            Return _LastWorkingLayer
        End Get
        Set(ByVal aValue As ICVLayer)
            _LastWorkingLayer = aValue
        End Set
    End Property

    ''' <summary>Gets or sets whether the layer should be symbolized again.</summary>
    Public Property SymbolizeLayer() As Boolean
        Get
            Return _symbolizeLayer
        End Get
        Set(ByVal value As Boolean)
            _symbolizeLayer = value
        End Set
    End Property

    ''' <summary>Gets the LandUseLayer representation of a layer.</summary>
    ''' <param name="aLayer">An analysis layer.</param>
    Public Function GetLandUseLayer(ByVal aLayer As ICVLayer) As LandUseLayer
        Dim aLULayer As LandUseLayer = Nothing
        ' Matches by object reference, not by ID. Returns Nothing when the layer has no entry.
        For Each anLULayer As LandUseLayer In Me
            If anLULayer.Layer Is aLayer Then
                aLULayer = anLULayer
                Exit For
            End If
        Next
        Return aLULayer
    End Function

    ''' <summary>Gets the collection of LandUseLayers.</summary>
    Public Function GetLayers() As ArrayList
        Dim alLayers As New ArrayList
        For Each anLULayer As LandUseLayer In Me
            ' Entries whose layer is no longer in the analysis are left out of the result but
            ' are not removed from this list.
            If _Analysis.Layers.Contains(anLULayer.Layer) Then
                alLayers.Add(anLULayer.Layer)
            End If
        Next
        Return alLayers
    End Function

End Class

'''<summary>Represents a model.</summary>
Public Class LandUseModelSource
    Private _sName As String

    ''' <summary>Represents a model.</summary>
    ''' <param name="sName">The model's name.</param>
    Public Sub New(ByVal sName As String)
        ' The name is stored as given, without trimming, unlike AttributeParams names.
        _sName = sName
    End Sub

    ''' <summary>Gets the model's name.</summary>
    Public ReadOnly Property Name() As String
        Get
            Return _sName
        End Get
    End Property

End Class

'''<summary>Lists LUDModelItems.</summary>
Public Class LUDModelItemList
    Inherits List(Of ICVLUDModelItem)

    '''<summary>Creates a LUDModelItemList.</summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>Determines whether the list contains a LUDModelItem with a given name.</summary>
    ''' <param name="sAttributeName">A name to search for.</param>
    Public Function ContainsName(ByVal sAttributeName As String) As Boolean
        Dim bContainsName As Boolean = False
        For Each item As ICVLUDModelItem In Me
            ' Only the candidate is trimmed, and item names are compared as stored. A Nothing
            ' candidate throws.
            If item.Name = sAttributeName.Trim Then
                bContainsName = True
                Exit For
            End If
        Next
        Return bContainsName
    End Function

    '''<summary>Determines whether the list contains a LUDModelItem with a given total name (and passes the other checks set
    ''' forth in the method).</summary>
    ''' <param name="sAttributeName">A total name to search for.</param>
    Public Function ContainsTotalsName(ByVal sAttributeName As String) As Boolean
        Dim bNameInList As Boolean = False
        For Each item As ICVLUDModelItem In Me
            ' Counts only ModelMetaItem entries that are included in the model. Other item
            ' types with the same totals name are ignored.
            If TypeOf item Is ModelMetaItem AndAlso item.IncludeInModel AndAlso _
            item.TotalsName = sAttributeName.Trim Then
                bNameInList = True
                Exit For
            End If
        Next
        Return bNameInList
    End Function

End Class
