' Defines the analysis elements: an abstract CVElement base that holds identity, naming, category,
' description and units, plus assumption, indicator and attribute kinds built on it. Per-scenario
' values for assumptions and indicators are not kept on the objects. They live in the shared
' CVValues singleton, keyed by element and scenario, and are exposed through Value and through a
' Hashtable-shaped Values property used for XML serialization. Categories, ranges, layers and
' links are resolved by ID through singletons (CVCategories, CVRanges, CVLayers, CVLinks), often
' lazily on first read. Most public setters and the constructors go through the same private
' write-only P-properties, so truncation and normalization rules apply on both paths.
Imports RenmeLix.CV2.Interop
Imports RenmeLix.CV2.GisServices.ISO19111
Imports RenmeLix.CV2.GisServices.OGC
Imports RenmeLix.CV2.Interop.ScenarioAnalysis
Imports RenmeLix.CV2.Interop.ScenarioAnalysis.Enums
Imports RenmeLix.CV2.Interop.ScenarioAnalysis.Interfaces
Imports RenmeLix.CV2.GisServices.ISO19107
Imports RenmeLix.CV2.GisServices.ISO19107.Interfaces
Imports System.Runtime.InteropServices
Imports SILC = RenmeLix.CV2.SpatialInterop.CoordinateSystemLinearUnitCode

''' <summary>
''' Base for every element kind. The concrete kind is held in _Type, which each subclass constructor
''' sets, and subclasses override Update to do their per-scenario work.
''' </summary>
Public MustInherit Class CVElement : Implements ICVElement
    ''' <summary>
    ''' The full constructor assigns a fresh Guid here; the parameterless constructor leaves it for
    ''' the serializer to fill through ID.
    ''' </summary>
    Protected _ID As Guid
    Protected _Type As ecv_ElementType
    'Name = _BaseName(IndexName)
    Protected _BaseName As String
    ''' <summary>
    ''' PIndexName limits this to 30 characters. An empty value means there is no index, and Name
    ''' then shows the base name alone.
    ''' </summary>
    Protected _IndexName As String
    ''' <summary>
    ''' Refers to an entry in the CVCategories singleton; the category name is looked up again on
    ''' every read of Category.
    ''' </summary>
    Protected _CategoryID As Guid
    Protected _Description As String
    Protected _Units As String
    '---------------------------- SERIALIZE/BIND PROPERTIES ----------------------------------

    <XMLSerialize(-1)> _
    Public Property ID() As Guid Implements ICVElement.ID
        Get
            Return _ID
        End Get
        Set(ByVal Value As Guid)
            Me.PID = Value
        End Set
    End Property
    Private WriteOnly Property PID() As Guid
        Set(ByVal Value As Guid)
            _ID = Value
        End Set
    End Property
    Public ReadOnly Property Type() As ecv_ElementType Implements ICVElement.Type
        Get
            Return _Type
        End Get
    End Property
    Private WriteOnly Property PType() As ecv_ElementType
        Set(ByVal Value As ecv_ElementType)
            _Type = Value
        End Set
    End Property
    ''' <summary>
    ''' Integer view of _Type for XML serialization. CType to an enum does not check the value, so
    ''' an integer that is not a defined ecv_ElementType is stored as is.
    ''' </summary>
    <XMLSerialize(-1)> _
    Public Property IType() As Integer
        Get
            Return _Type
        End Get
        Set(ByVal Value As Integer)

            _Type = CType(Value, ecv_ElementType)
        End Set
    End Property
    Public Property Name() As String Implements ICVElement.Name
        Get
            ' BaseName "Rate" with IndexName "North" gives "Rate(North)"; with an empty IndexName
            ' the result is just "Rate". VB compares Nothing equal to "", so a Nothing index is
            ' also treated as no index.
            If _IndexName = "" Then Return _BaseName Else Return _BaseName & "(" & _IndexName & ")"
        End Get
        Set(ByVal Value As String)
            Me.PName = Value
        End Set
    End Property
    ''' <summary>
    ''' Setting Name replaces the whole name: the text is cut to 50 characters, stored as the base
    ''' name, and any index is dropped, so reading Name afterwards returns exactly the truncated
    ''' text.
    ''' </summary>
    Private WriteOnly Property PName() As String
        Set(ByVal Value As String)
            'MaxTextLen 50 chars
            If Value.Length > 50 Then Value = Value.Substring(0, 50)
            _BaseName = Value
            _IndexName = ""
        End Set
    End Property
    <XMLSerialize(-1)> _
    Public Property BaseName() As String
        Get
            Return _BaseName
        End Get
        Set(ByVal Value As String)
            Me.PBaseName = Value
        End Set
    End Property
    Private WriteOnly Property PBaseName() As String
        Set(ByVal Value As String)
            ' Unlike PName, no length limit is applied to the base name here.
            _BaseName = Value
        End Set
    End Property
    <XMLSerialize(-1)> _
    Public Property IndexName() As String
        Get
            Return _IndexName
        End Get
        Set(ByVal Value As String)
            Me.PIndexName = Value
        End Set
    End Property
    Private WriteOnly Property PIndexName() As String
        Set(ByVal Value As String)
            'MaxTextLen 30 chars
            If Value.Length > 30 Then Value = Value.Substring(0, 30)
            ' For example, a 35-character index keeps only its first 30 characters.
            _IndexName = Value
        End Set
    End Property
    Public Property Category() As String Implements ICVElement.Category
        Get
            ' Resolved by ID on each read, so a category renamed in CVCategories shows its new
            ' name here.
            Return CVCategories.Instance.GetCategoryName(_CategoryID)
        End Get
        Set(ByVal Value As String)
            Dim objCategories As CVCategories = CVCategories.Instance
            ' An unknown name creates a new category first, so the ID lookup that follows can find
            ' it.
            If Not objCategories.IsCategoryName(Value) Then objCategories.NewCategory(Value)
            Me.PCategoryID = CVCategories.Instance.GetCategoryID(Value)
        End Set
    End Property
    Private WriteOnly Property PCategoryID() As Guid
        Set(ByVal Value As Guid)
            _CategoryID = Value
        End Set
    End Property
    <XMLSerialize(-1)> _
    Public Property CategoryID() As Guid
        Get
            Return _CategoryID
        End Get
        Set(ByVal Value As Guid)
            Me.PCategoryID = Value
        End Set
    End Property
    <XMLSerialize(-1)> _
    Public Property Description() As String Implements ICVElement.Description
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            Me.PDescription = Value
        End Set
    End Property
    Private WriteOnly Property PDescription() As String
        Set(ByVal Value As String)
            ' An empty or Nothing description is stored as a single space, so after a set through
            ' this path the getter does not return "".
            If Value = "" Then Value = " "
            _Description = Value
        End Set
    End Property
    <XMLSerialize(-1)> _
    Public Property Units() As String Implements ICVElement.Units
        Get
            Return _Units
        End Get
        Set(ByVal Value As String)
            Me.PUnits = Value
        End Set
    End Property
    Private WriteOnly Property PUnits() As String
        Set(ByVal Value As String)
            _Units = Value
        End Set
    End Property

    ''' <summary>
    ''' Parameterless constructor for deserialization: all fields, including _ID, stay at their
    ''' defaults until the serializer sets them, and subclasses set _Type themselves.
    ''' </summary>
    Sub New()

    End Sub

    ''' <summary>
    ''' Base and index names go through their P setters, so only the index is length-limited.
    ''' Category uses the public setter so that a missing category is created, and a new Guid is
    ''' issued last.
    ''' </summary>
    Protected Sub New(ByVal BaseName As String, ByVal IndexName As String, _
                    ByVal Type As ecv_ElementType, ByVal Category As String, _
                    ByVal Description As String, _
                    ByVal Units As String)

        Me.PBaseName = BaseName
        Me.PIndexName = IndexName
        Me.PType = Type
        Me.PDescription = Description
        Me.PUnits = Units
        Me.Category = Category
        Me.PID = Guid.NewGuid
    End Sub

    ''' <summary>
    ''' Goes through PName, so it truncates the name and clears any index.
    ''' </summary>
    Friend Sub SetName(ByVal Name As String)
        Me.PName = Name
    End Sub
    Friend Sub SetBaseName(ByVal Name As String)
        Me.PBaseName = Name
    End Sub
    ''' <summary>
    ''' A blank or whitespace-only name is ignored and the existing index is kept.
    ''' </summary>
    Friend Sub SetIndexName(ByVal Name As String)
        If Name.Trim <> "" Then Me.PIndexName = Name
    End Sub

    ''' <summary>
    ''' The base version does no work and reports success; subclasses override it.
    ''' </summary>
    Public Overridable Function Update(ByVal Scenario As CVScenario) As Boolean
        Return True
    End Function

    'Get the elements that are linked to this one.  Direction determines
    'the direction to look for links
    Public Function GetLinkedElements(ByVal Direction As ecv_LinkType, Optional ByVal FilterType As ecv_ElementType = ecv_ElementType.All, Optional ByVal OnlyNeighbors As Boolean = False) As ArrayList Implements ICVElement.GetLinkedElements

        ' With OnlyNeighbors set, only the direct links come from CVLinks. Otherwise the whole
        ' chain comes from CVScheduler.Trace (precedents) or CVScheduler.Schedule (dependents),
        ' and Remove(Me) drops the element itself; ArrayList.Remove deletes only the first match.
        Dim colLinks As ArrayList
        Select Case Direction
            Case ecv_LinkType.Precedents
                If OnlyNeighbors Then
                    colLinks = CVLinks.Instance.GetLinkElements(Me, ecv_LinkType.Precedents)
                Else
                    colLinks = CVScheduler.Trace(Me)
                    colLinks.Remove(Me)
                End If
            Case ecv_LinkType.Dependents
                If OnlyNeighbors Then
                    colLinks = CVLinks.Instance.GetLinkElements(Me, ecv_LinkType.Dependents)
                Else
                    colLinks = CVScheduler.Schedule(Me)
                    colLinks.Remove(Me)
                End If
            Case ecv_LinkType.All
                If OnlyNeighbors Then
                    colLinks = CVLinks.Instance.GetLinkElements(Me, ecv_LinkType.All)
                Else
                    ' For All, precedents and dependents are joined. Remove runs after each step
                    ' so the element is dropped from both parts, and AddRange does not merge an
                    ' element that appears in both lists.
                    colLinks = CVScheduler.Trace(Me)
                    colLinks.Remove(Me)
                    colLinks.AddRange(CVScheduler.Schedule(Me))
                    colLinks.Remove(Me)
                End If
        End Select
        ' A new ArrayList is built and returned rather than the list obtained above.
        Dim colElements As New ArrayList
        ' The three All* values keep every linked element. Any other value keeps only exact type
        ' matches; for example, FilterType Indicator drops assumptions and attributes.
        Select Case FilterType
            Case ecv_ElementType.All, ecv_ElementType.AllFormula, ecv_ElementType.AllLocal
                colElements.AddRange(colLinks)
            Case Else
                Dim Element As ICVElement
                For Each Element In colLinks
                    If Element.Type = FilterType Then colElements.Add(Element)
                Next
        End Select

        Return colElements
    End Function

    Public Overrides Function ToString() As String Implements ICVElement.ToString

        ' Gives "(Type) Name", for example "(Assumption) Rate(North)".
        Dim sType As String = _Type.ToString

        Return "(" & sType & ")" & " " & Me.Name

    End Function

    Protected Sub ReportFormulaError(ByVal ex As Exception)
    End Sub

#Region " ICVElement methods "

    Public Overridable Function Update1(ByVal Scenario As ICVScenario) As Boolean Implements ICVElement.Update
        ' Bridges the interface Update to the typed overload. DirectCast throws
        ' InvalidCastException if the scenario object is not a CVScenario.
        Return Update(DirectCast(Scenario, CVScenario))
    End Function

#End Region ' ICVElement methods
End Class 'CVElement

''' <summary>
''' Input element whose value in each scenario is described by a range; the constructor derives its
''' default value from that range.
''' </summary>
Public Class CVAssumption : Inherits CVElement : Implements ICVAssumption

    ''' <summary>
    ''' The CVValues singleton captured when the object is created; the values themselves are stored
    ''' there, keyed by this element and a scenario.
    ''' </summary>
    Private _Values As CVValues = CVValues.Instance
    ''' <summary>
    ''' _RangeID is what gets serialized. _Range is a cache filled from CVRanges on first read.
    ''' </summary>
    Private _RangeID As Guid
    Private _Depth As Integer
    Private _IsFixed As Boolean
    Private _IsProportional As Boolean
    Private _IsTied As Boolean
    Private _MinLabel As String
    Private _MaxLabel As String
    Private _DefaultLabel As String
    Private _Decimals As Integer
    Private _Range As ICVRange

    '   ----------------------------   ICVAssumption Member Methods   ----------------------------

    'All values are stored in CVValue objects
    Public Property Value(ByVal Scenario As ICVScenario) As ICVValue
        Get
            Return _Values.GetValue(Me, Scenario)
        End Get
        Set(ByVal inValue As ICVValue)
            CVValues.Instance.SetValue(Me, Scenario, inValue)
        End Set
    End Property

    ' This code is used in serialize, old versions were failing.
    <XMLSerialize(-1)> Public Property Values() As Hashtable
        Get
            ' Builds a snapshot of each scenario's value keyed by scenario ID; this is the
            ' serialized form.
            Dim result As New Hashtable
            Dim aScenario As CVScenario
            For Each aScenario In CVScenarios.Instance.GetScenarios
                result(aScenario.ID) = Me.Value(aScenario)
            Next
            Return result
        End Get
        Set(ByVal inValues As Hashtable)
            Dim aScenarioID As Guid
            Dim aScenario As CVScenario
            ' Each key is resolved back to a scenario before storing. Each value is cast to
            ' CVValue, so any other ICVValue implementation raises an InvalidCastException.
            For Each aScenarioID In inValues.Keys
                aScenario = CVScenarios.Instance.GetScenario(aScenarioID)
                Me.Value(aScenario) = CType(inValues(aScenarioID), CVValue)
            Next
        End Set
    End Property

    <XMLSerialize(-1)> _
    Public Property Decimals() As Integer Implements ICVAssumption.Decimals
        Get
            Return _Decimals
        End Get
        Set(ByVal Value As Integer)
            Me.PDecimals = Value
        End Set
    End Property
    Private WriteOnly Property PDecimals() As Integer
        Set(ByVal Value As Integer)
            _Decimals = Value
        End Set
    End Property

    <XMLSerialize(-1)> _
    Public Property Depth() As Integer
        Get
            Return _Depth
        End Get
        Set(ByVal Value As Integer)
            Me.PDepth = Value
        End Set
    End Property
    Private WriteOnly Property PDepth() As Integer
        Set(ByVal Value As Integer)
            _Depth = Value
        End Set
    End Property

    Public Property Range() As ICVRange Implements ICVAssumption.Range
        Get
            ' The first read after deserialization resolves _RangeID, and later reads reuse the
            ' cached object. Setting RangeID alone does not clear this cache.
            If _Range Is Nothing Then _Range = CVRanges.Instance.GetRange(_RangeID)
            Return _Range
        End Get
        Set(ByVal Value As ICVRange)
            Me.PRange = Value
        End Set
    End Property
    Private WriteOnly Property PRange() As ICVRange
        Set(ByVal Value As ICVRange)
            ' Keeps the object and its ID in step. The range must not be Nothing, because its ID
            ' is read.
            _Range = Value
            _RangeID = Value.ID
        End Set
    End Property

    <XMLSerialize(-1)> _
    Public Property RangeID() As Guid
        Get
            Return _RangeID
        End Get
        Set(ByVal Value As Guid)
            _RangeID = Value
        End Set
    End Property

    <XMLSerialize(-1)> _
    Public Property IsFixed() As Boolean Implements ICVAssumption.IsFixed
        Get
            Return _IsFixed
        End Get
        Set(ByVal Value As Boolean)
            Me.PIsFixed = Value
        End Set
    End Property
    Private WriteOnly Property PIsFixed() As Boolean
        Set(ByVal Value As Boolean)
            _IsFixed = Value
        End Set
    End Property

    <XMLSerialize(-1)> _
    Public Property IsProportional() As Boolean
        Get
            Return _IsProportional
        End Get
        Set(ByVal Value As Boolean)
            Me.PIsProportional = Value
        End Set
    End Property
    Private WriteOnly Property PIsProportional() As Boolean
        Set(ByVal Value As Boolean)
            _IsProportional = Value
        End Set
    End Property

    <XMLSerialize(-1)> _
    Public Property IsTied() As Boolean Implements ICVAssumption.IsTied
        Get
            Return _IsTied
        End Get
        Set(ByVal Value As Boolean)
            Me.PIsTied = Value
        End Set
    End Property
    Private WriteOnly Property PIsTied() As Boolean
        Set(ByVal Value As Boolean)
            _IsTied = Value
        End Set
    End Property
    <XMLSerialize(-1)> _
    Public Property MinLabel() As String Implements ICVAssumption.MinLabel
        Get
            Return _MinLabel
        End Get
        Set(ByVal Value As String)
            Me.PMinLabel = Value
        End Set
    End Property
    Private WriteOnly Property PMinLabel() As String
        Set(ByVal Value As String)
            _MinLabel = Value
        End Set
    End Property
    <XMLSerialize(-1)> _
    Public Property MaxLabel() As String Implements ICVAssumption.MaxLabel
        Get
            Return _MaxLabel
        End Get
        Set(ByVal Value As String)
            Me.PMaxLabel = Value
        End Set
    End Property
    Private WriteOnly Property PMaxLabel() As String
        Set(ByVal Value As String)
            _MaxLabel = Value
        End Set
    End Property
    <XMLSerialize(-1)> _
    Public Property DefaultLabel() As String Implements ICVAssumption.DefaultLabel
        Get
            Return _DefaultLabel
        End Get
        Set(ByVal Value As String)
            Me.PDefaultLabel = Value
        End Set
    End Property
    Private WriteOnly Property PDefaultLabel() As String
        Set(ByVal Value As String)
            _DefaultLabel = Value
        End Set
    End Property

    Private ReadOnly Property AnalysisEvents() As ICVAnalysisEvents
        Get
            ' Looked up from the manager singleton on each use rather than stored.
            Return CVAnalysisManager.Instance.Analysis
        End Get
    End Property

    Sub New()

        MyBase.New()
        ' Deserialization constructor; only the element type is set here.
        Me._Type = ecv_ElementType.Assumption

    End Sub
    Friend Sub New(ByVal BaseName As String, ByVal IndexName As String, _
                    ByVal Category As String, _
                    ByVal Description As String, _
                    ByVal Units As String, _
                    ByVal Range As ICVRange, ByVal Depth As Integer, _
                    ByVal IsFixed As Boolean, ByVal IsProportional As Boolean)

        ' Order matters: the range must be set before the Units handling and before
        ' SetDefaultValue, because both read it.
        MyBase.New(BaseName, IndexName, ecv_ElementType.Assumption, Category, Description, Units)
        Me.PRange = Range
        ' Blank Units take the range's units; otherwise the given units are written onto the range
        ' object that was passed in.
        If Units.Trim = "" Then Me.Units = Range.Units Else Range.Units = Units
        Me.PDepth = Depth
        Me.PIsFixed = IsFixed
        Me.PIsProportional = IsProportional
        Me.PIsTied = False
        Me.PMaxLabel = ""
        Me.PMinLabel = ""
        Me.PDefaultLabel = ""
        ' New assumptions start with 2 decimals, not tied, and with empty labels.
        Me.PDecimals = 2
        Me.SetDefaultValue()

    End Sub

    ''' <summary>
    ''' Continuous ranges supply Default through ICVContinuousRange. Every other range type is read
    ''' through ICVDiscreteRange, so a range that does not implement that interface throws. The
    ''' value is then handed to CVValues.SetValues for this element.
    ''' </summary>
    Public Sub SetDefaultValue() Implements ICVAssumption.SetDefaultValue
        Dim value As CVValue
        Select Case Me.Range.Type
            Case ecv_RangeType.Continuous
                value = New CVValue(DirectCast(Me.Range, ICVContinuousRange).Default)
            Case Else 'Choice
                value = New CVValue(DirectCast(Me.Range, ICVDiscreteRange).Default)
        End Select
        _Values.SetValues(Me, value)
    End Sub

    Public Overrides Function Update(ByVal Scenario As CVScenario) As Boolean

        ' An assumption computes nothing: updating only raises ElementUpdated for this scenario
        ' and reports success.
        AnalysisEvents.RaiseElementUpdated(Me, Scenario)
        Return True
    End Function

End Class

#Region "Indicators"

''' <summary>
''' Computed element defined by a formula string; the parsed formula and its link state are kept
''' separately from the text.
''' </summary>
Public Class CVIndicator : Inherits CVElement : Implements ICVIndicator

    ''' <summary>
    ''' Holds the parsed formula. SetFormulaString sets it to Nothing, and LinkFormula passes it to
    ''' CVLinks.
    ''' </summary>
    Private _Formula As ICVFormula
    Private _FormulaString As String = ""
    Private _IsLinked As Boolean = False
    Private _Values As CVValues = CVValues.Instance
    Private _Depth As Integer
    Private _Decimals As Integer

    '   ----------------- Formula Property --------------------
    <XMLSerialize(-1)> _
    Public Property FormulaString() As String Implements ICVIndicator.FormulaString
        Get
            Return _FormulaString
        End Get
        Set(ByVal Value As String)
            Me.PFormulaString = Value
        End Set
    End Property
    Private WriteOnly Property PFormulaString() As String
        Set(ByVal Value As String)
            'don't do anything with the formula until it comes time to evaluate it.  Otherwise, you're going
            'to end up with formula exceptions every time someone changes the name of one of the variables
            'in the formula.
            If Value Is Nothing Then Value = ""
            ' Only the text is stored. Nothing becomes "", so HasFormula can call Trim safely.
            _FormulaString = Value
            If Value = "" Then Value = " "
        End Set
    End Property
    Public ReadOnly Property Formula() As ICVFormula Implements ICVIndicator.Formula
        Get
            Return _Formula
        End Get
    End Property
    Public Sub ResetFormula() Implements ICVIndicator.ResetFormula
        ' Passes the stored text back through the public setter, which only normalizes it;
        ' _Formula is left as it is.
        Me.FormulaString = _FormulaString
    End Sub
    'This function calls out to CVLinks to attempt to link the formula.
    Public Function LinkFormula() As Boolean Implements ICVIndicator.LinkFormula

        'It is possible that the routine is called after the Destructor
        'In this case the reference to the CVLinks object is not valid.
        'In another reference to LinkFormula and Nullreference Exception will be thrown
        'Easiest fix is to not trhow an error in the code. The code will simply not bind the formula in this scenario
        If Not CVLinks.Instance Is Nothing Then Me.IsLinked = CVLinks.Instance.LinkFormula(Me, _Formula)
        ' When CVLinks.Instance is Nothing, IsLinked keeps its previous value, and that value is
        ' returned.
        Return Me.IsLinked

    End Function
    ''' <summary>
    ''' Unlike the FormulaString property setter, this also clears _Formula, so Formula returns
    ''' Nothing until something assigns it again.
    ''' </summary>
    Public Sub SetFormulaString(ByVal FormulaString As String) Implements ICVIndicator.SetFormulaString
        'The formula cannot be checked until all underlying indicators
        'have been created.
        Me.PFormulaString = FormulaString
        'Mark the lexed formula as dirty
        _Formula = Nothing
    End Sub
    Public ReadOnly Property HasFormula() As Boolean Implements ICVIndicator.HasFormula
        Get
            ' Text made only of whitespace counts as having no formula.
            Return (_FormulaString.Trim <> "")
        End Get
    End Property
    '   ----------------- IsLinked Property -------------
    <XMLSerialize(-1)> _
    Public Property IsLinked() As Boolean Implements ICVIndicator.IsLinked
        Get
            Return _IsLinked
        End Get
        Set(ByVal Value As Boolean)
            Me.PIsLinked = Value
        End Set
    End Property
    Private WriteOnly Property PIsLinked() As Boolean
        Set(ByVal Value As Boolean)
            _IsLinked = Value
        End Set
    End Property

    'Each indicator has a different formula value for each scenario.  All
    'values are stored in CVValue objects
    Public Property Value(ByVal Scenario As ICVScenario) As ICVValue
        Get
            Return _Values.GetValue(Me, Scenario)
        End Get
        Set(ByVal inValue As ICVValue)
            _Values.SetValue(Me, Scenario, inValue)
        End Set
    End Property
    <XMLSerialize(-1)> _
    Public Property Values() As Collections.Hashtable
        Get
            ' Serialized form mapping each scenario ID to its value, the same shape as
            ' CVAssumption.Values.
            Dim result As New Hashtable
            Dim aScenario As CVScenario
            For Each aScenario In CVScenarios.Instance.GetScenarios
                result(aScenario.ID) = Me.Value(aScenario)
            Next
            Return result
        End Get
        Set(ByVal inValues As Collections.Hashtable)
            Dim aScenarioID As Guid
            Dim aScenario As CVScenario
            For Each aScenarioID In inValues.Keys
                aScenario = CVScenarios.Instance.GetScenario(aScenarioID)
                Me.Value(aScenario) = CType(inValues(aScenarioID), CVValue)
            Next
        End Set
    End Property
    <XMLSerialize(-1)> _
    Public Property Decimals() As Integer Implements ICVIndicator.Decimals
        Get
            Return _Decimals
        End Get
        Set(ByVal Value As Integer)
            Me.PDecimals = Value
        End Set
    End Property
    Private WriteOnly Property PDecimals() As Integer
        Set(ByVal Value As Integer)
            _Decimals = Value
        End Set
    End Property
    <XMLSerialize(-1)> _
    Public Property Depth() As Integer
        Get
            Return _Depth
        End Get
        Set(ByVal Value As Integer)
            Me.PDepth = Value
        End Set
    End Property
    Private WriteOnly Property PDepth() As Integer
        Set(ByVal Value As Integer)
            _Depth = Value
        End Set
    End Property
    Private ReadOnly Property AnalysisEvents() As ICVAnalysisEvents
        Get
            Return CVAnalysisManager.Instance.Analysis
        End Get
    End Property

    Sub New()
        MyBase.New()
        ' Deserialization constructor; only the element type is set here.
        Me._Type = ecv_ElementType.Indicator
    End Sub


    Friend Sub New(ByVal BaseName As String, ByVal IndexName As String, _
                    ByVal Category As String, _
                    ByVal Description As String, _
                    ByVal Units As String, _
                    ByVal FormulaString As String, _
                    ByVal Depth As Integer)
        MyBase.New(BaseName, IndexName, ecv_ElementType.Indicator, Category, Description, Units)
        Me.PDepth = Depth
        _Values.AddValues(Me, New CVValue(CDbl(0)), Depth) ' Add an initial value for each scenario based on depth
        Me.PDecimals = 2
        ' The formula text is only stored here, and IsLinked starts False until LinkFormula
        ' succeeds.
        Me.PFormulaString = FormulaString
        Me.PIsLinked = False

        If Not Me.Formula Is Nothing AndAlso Not Me.Formula.IsEmpty AndAlso Me.IsLinked Then
            AnalysisEvents.RaiseFormulaChanged(Me)
        End If


    End Sub

    ''' <summary>
    ''' Indicators return False from Update and do no per-scenario work here.
    ''' </summary>
    Public Overrides Function Update(ByVal Scenario As CVScenario) As Boolean

        Return False

    End Function

End Class

#End Region

''' <summary>
''' Element bound to a field of a layer's dataset through LayerID and its field properties. It also
''' carries a formula string that is stored and linked under the same rules as CVIndicator.
''' </summary>
Public Class CVAttribute : Inherits CVElement : Implements ICVAttribute

    Private _Formula As ICVFormula
    Private _FormulaString As String = ""
    Private _IsLinked As Boolean = False
    ''' <summary>
    ''' _LayerID is serialized; _Dataset caches the dataset resolved from it.
    ''' </summary>
    Private _LayerID As Guid
    Private _RangeID As Guid
    Private _FieldPropsID As Guid
    Private _FieldName As String
    Private _FieldAlias As String
    Private _Decimals As Integer
    ''' <summary>
    ''' The live field description. _FieldName and _FieldAlias mirror its names so they persist
    ''' through serialization even without it.
    ''' </summary>
    Private _FieldProps As ICVFieldProps
    Private _Dataset As ICVDataset
    Private _IsBoolean As Boolean = False

    '   ----------------- Formula Property --------------------
    <XMLSerialize(-1)> _
    Public Property FormulaString() As String Implements ICVAttribute.FormulaString
        Get
            Return _FormulaString
        End Get
        Set(ByVal Value As String)
            Me.PFormulaString = Value
        End Set
    End Property
    Private WriteOnly Property PFormulaString() As String
        Set(ByVal Value As String)
            'don't do anything with the formula until it comes time to evaluate it.  Otherwise, you're going
            'to end up with formula exceptions every time someone changes the name of one of the variables
            'in the formula.
            If Value Is Nothing Then Value = ""
            _FormulaString = Value
            If Value = "" Then Value = " "
        End Set
    End Property
    Public ReadOnly Property Formula() As ICVFormula Implements ICVAttribute.Formula
        Get
            Return _Formula
        End Get
    End Property
    Public Sub ResetFormula() Implements ICVAttribute.ResetFormula
        Me.FormulaString = _FormulaString
    End Sub
    'This function calls out to CVLinks to attempt to link the formula.
    Public Function LinkFormula() As Boolean Implements ICVAttribute.LinkFormula

        'It is possible that the routine is called after the Destructor
        'In this case the reference to the CVLinks object is not valid.
        'In another reference to LinkFormula and Nullreference Exception will be thrown
        'Easiest fix is to not trhow an error in the code. The code will simply not bind the formula in this scenario
        If Not CVLinks.Instance Is Nothing Then Me.IsLinked = CVLinks.Instance.LinkFormula(Me, _Formula)
        Return Me.IsLinked

    End Function
    Public Sub SetFormulaString(ByVal FormulaString As String) Implements ICVAttribute.SetFormulaString
        'The formula cannot be checked until all underlying indicators
        'have been created.
        Me.PFormulaString = FormulaString
        _Formula = Nothing
    End Sub
    Public ReadOnly Property HasFormula() As Boolean Implements ICVAttribute.HasFormula
        Get
            Return (_FormulaString.Trim <> "")
        End Get
    End Property
    Public ReadOnly Property HasUserFormula() As Boolean Implements ICVAttribute.HasUserFormula
        Get
            ' Works on the parsed formula, so the result follows _Formula, not the stored text.
            Return CVFormulaInfo.IsFormulaUserInput(Me.Formula)
        End Get
    End Property
    '   ----------------- IsLinked Property -------------

    <XMLSerialize(-1)> _
    Public Property IsLinked() As Boolean Implements ICVAttribute.IsLinked
        Get
            Return _IsLinked
        End Get
        Set(ByVal Value As Boolean)
            Me.PIsLinked = Value
        End Set
    End Property
    Private WriteOnly Property PIsLinked() As Boolean
        Set(ByVal Value As Boolean)
            _IsLinked = Value
        End Set
    End Property

    '   ----------------- LayerID Property -------------
    <XMLSerialize(-1)> _
    Public Property LayerID() As Guid
        Get
            Return _LayerID
        End Get
        Set(ByVal Value As Guid)
            Me.PLayerID = Value
        End Set
    End Property
    Private WriteOnly Property PLayerID() As Guid
        Set(ByVal Value As Guid)
            _LayerID = Value
        End Set
    End Property

    Public Property IsBoolean() As Boolean Implements ICVAttribute.IsBoolean
        Get
            Dim result As Boolean = False

            Try
                ' True only when RangeID resolves to a ChoiceBoolean range. A missing range, or
                ' any exception during the lookup, gives False.
                If CVAnalysisManager.Instance().Ranges.GetRange(Me.RangeID) IsNot Nothing Then
                    result = CVAnalysisManager.Instance().Ranges.GetRange(Me.RangeID).Type = ecv_RangeType.ChoiceBoolean
                End If
            Catch ex As Exception
            End Try

            Return result
        End Get
        Set(ByVal Value As Boolean)
            _IsBoolean = Value
        End Set
    End Property

    Public Property Layer() As ICVLayer Implements ICVAttribute.Layer
        Get
            ' The first read resolves the layer by _LayerID and caches that layer's dataset. The
            ' layer returned is the dataset's first layer, which is not necessarily the one looked
            ' up.
            If _Dataset Is Nothing Then
                Dim lyr As ICVLayer = CVLayers.Instance.GetLayer(_LayerID)
                _Dataset = lyr.Dataset
            End If
            Return _Dataset.Layers(0)

        End Get
        Set(ByVal setLayer As ICVLayer)
            ' Only the given layer's dataset is kept; _LayerID is not changed.
            _Dataset = setLayer.Dataset
        End Set
    End Property

    <XMLSerialize(-1)> _
    Public Property RangeID() As Guid
        Get
            Return _RangeID
        End Get
        Set(ByVal Value As Guid)
            _RangeID = value
        End Set
    End Property

    <XMLSerialize(-1)> _
    Public Property Decimals() As Integer Implements ICVAttribute.Decimals
        Get
            Return _Decimals
        End Get
        Set(ByVal Value As Integer)
            Me.PDecimals = Value
        End Set
    End Property
    Private WriteOnly Property PDecimals() As Integer
        Set(ByVal Value As Integer)
            _Decimals = Value
        End Set
    End Property
    Public Property FieldProps() As ICVFieldProps Implements ICVAttribute.FieldProps
        Get
            Return _FieldProps
        End Get
        Set(ByVal Value As ICVFieldProps)
            _FieldProps = Value

            ' Keeps the name mirrors in step: Nothing clears both to "", otherwise they copy the
            ' field's Name and AliasName.
            If Value Is Nothing Then
                _FieldName = ""
                _FieldAlias = ""
            Else
                _FieldName = Value.Name
                _FieldAlias = Value.AliasName
            End If

        End Set
    End Property
    'Need to serialize field props to preserve field props meta data such as
    'the alias name when the dataset is missing
    <XMLSerialize(-1)> _
    Public Property SaveFieldProps() As Hashtable
        Get

            Dim FieldProps As ICVFieldProps
            Dim result As New Hashtable
            ' FieldProps must be set before this is read, because each of its members is copied
            ' into a named entry; DataType is stored as an Integer.
            FieldProps = Me.FieldProps

            result("Name") = FieldProps.Name
            result("DataType") = CInt(FieldProps.DataType)
            result("Length") = FieldProps.Length
            result("Precision") = FieldProps.Precision
            result("Scale") = FieldProps.Scale
            result("AliasName") = FieldProps.AliasName
            result("Editable") = FieldProps.Editable
            result("IsNullable") = FieldProps.IsNullable
            result("Required") = FieldProps.Required

            Return result

        End Get
        Set(ByVal Value As Hashtable)

            'Do nothing.  FieldProps are set above and serialized in using
            'the FieldProps property.  This is read only since it can't
            'deserialize into a hashtable.

        End Set
    End Property

    'Just here to keep serialization happy
    <XMLSerialize(-1)> _
    Public Property FieldName() As String Implements ICVAttribute.FieldName
        Get
            Return _FieldName
        End Get
        Set(ByVal value As String)
            _FieldName = value
        End Set
    End Property
    <XMLSerialize(-1)> _
    Public Property FieldAlias() As String Implements ICVAttribute.FieldAlias
        Get
            Return _FieldAlias
        End Get
        Set(ByVal value As String)

            'Do not use SetFieldAlias, this causes problems when
            'deserializing indirectly bound attributes because they
            'are deserialized by name before they are added to the analysis.
            If _FieldAlias Is Nothing Then
                ' The first assignment, made while the alias is still Nothing, stores the value
                ' directly; later changes go through SetFieldAlias.
                _FieldAlias = value
            Else
                SetFieldAlias(value)
            End If

        End Set
    End Property

    'A private handle to the framework's AnalysisEvents object is used
    Private ReadOnly Property AnalysisEvents() As ICVAnalysisEvents
        Get
            Return CVAnalysisManager.Instance.Analysis
        End Get
    End Property


    Sub New()
        MyBase.New()
        ' Deserialization constructor; only the element type is set here.
        Me._Type = ecv_ElementType.Attribute
    End Sub

    Friend Sub New(ByVal BaseName As String, ByVal IndexName As String, _
                    ByVal Category As String, _
                    ByVal Description As String, _
                    ByVal Units As String, _
                    ByVal FormulaString As String, _
                    ByVal LayerID As Guid, _
                    ByVal FieldProps As Object)

        MyBase.New(BaseName, IndexName, ecv_ElementType.Attribute, Category, _
                    Description, Units)
        'Link the attribute to a particular dataset
        Me.PLayerID = LayerID
        ' FieldProps is set first so its setter fills _FieldName and _FieldAlias. Because
        ' _FieldAlias is then no longer Nothing, the FieldAlias assignment below goes through
        ' SetFieldAlias. With FieldProps Nothing the alias stays "", since SetFieldAlias does
        ' nothing without field properties.
        Me.FieldProps = DirectCast(FieldProps, ICVFieldProps)
        Me.PDecimals = 2
        Me.PFormulaString = FormulaString
        Me.PIsLinked = False
        'Set the Alias name to the Name to set the name in the dataset
        Me.FieldAlias = Me.Name
        If Not Me.Formula Is Nothing AndAlso Not Me.Formula.IsEmpty AndAlso Me.IsLinked Then
            AnalysisEvents.RaiseFormulaChanged(Me)
        End If
    End Sub

    ''' <summary>
    ''' Chooses a range type from the field type when no range is given: Single or Double gives
    ''' Continuous, Integer gives ChoiceNumber, SmallInteger gives ChoiceBoolean, and String gives
    ''' ChoiceString. Any other field type returns Nothing, and a non-Nothing argument is returned
    ''' unchanged.
    ''' </summary>
    Private Function DefaultRange(ByVal Range As ICVRange) As ICVRange

        If Range Is Nothing Then
            Select Case Me.FieldProps.DataType
                Case ecv_FieldType.Single, ecv_FieldType.Double
                    Range = CVRanges.Instance.NewRange(ecv_RangeType.Continuous)
                Case ecv_FieldType.Integer
                    Range = CVRanges.Instance.NewRange(ecv_RangeType.ChoiceNumber)
                Case ecv_FieldType.SmallInteger
                    Range = CVRanges.Instance.NewRange(ecv_RangeType.ChoiceBoolean)
                Case ecv_FieldType.String
                    Range = CVRanges.Instance.NewRange(ecv_RangeType.ChoiceString)
            End Select

        End If

        Return Range
    End Function


    Private Sub SetFieldAlias(ByVal AliasName As String)
        If Me.FieldProps IsNot Nothing Then

            ' If the alias matches the field's current alias name, _FieldAlias is left as it is.
            If AliasName = Me.FieldProps.AliasName Then Exit Sub
            Try
            Catch GXEx As System.ApplicationException
                Dim ex As New AnalysisException("Could not set Field Alias for: " & Me.ToString, GXEx, CVErrorLevel.Critical)
                Throw ex
            End Try
            ' Reached only when field properties are present; without them, the new alias is not
            ' stored.
            _FieldAlias = AliasName
        End If
    End Sub


    Friend Sub ClearFirstRow()

    End Sub

    Public Overrides Function Update(ByVal Scenario As CVScenario) As Boolean
        ' Attributes return False from Update.
        Return False
    End Function

    Private Function RecordCount(ByVal Scenario As ICVScenario, ByVal Layer As ICVLayer) As Integer
        Return 0
    End Function

    Public Property Dataset() As ICVDataset Implements ICVAttribute.Dataset
        Get
            ' Resolved lazily through Layer, which fills _Dataset itself on first use.
            If _Dataset Is Nothing Then _Dataset = Me.Layer.Dataset
            Return _Dataset
        End Get
        Set(ByVal Value As ICVDataset)
            _Dataset = Value
        End Set
    End Property

    Public Sub BeforeUpdate() Implements ICVAttribute.BeforeUpdate
        ' Pre-update hook that delegates to ClearFirstRow.
        Me.ClearFirstRow()
    End Sub

End Class
