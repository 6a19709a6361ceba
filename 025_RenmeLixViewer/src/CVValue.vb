''' <summary>
''' Holds a single dynamically typed value as text plus a type tag, and converts it between number,
''' string and Boolean on both write and read. CVValue keeps its tag fixed across SetValue calls,
''' converting incoming data to the current type, while the As* readers interpret the stored text
''' according to that tag. CVValueHelper maps scenario objects to such values in a synchronized
''' hashtable and creates a value for a missing scenario when it is read. CVViewStates and
''' CVViewState form a collection of named, described state-text entries that belong to an analysis.
''' </summary>
Friend Class CVValue
    Implements ICVValue

#Region " Constructors "
    ''' <summary>
    ''' Leaves _ValString as Nothing and _ID unset, so AsString yields an empty string, AsNumber 0
    ''' and AsBoolean False until a value is written.
    ''' </summary>
    Sub New()
        ' leave as empty string until we decide on number or string
    End Sub
    ''' <summary>
    ''' The "R" format writes a round-trip string, so AsNumber parses back the same Double.
    ''' </summary>
    Sub New(ByVal NumberVal As Double)
        _ID = System.Guid.NewGuid
        _ValueType = ecv_ValueType.Number
        _ValString = NumberVal.ToString("R")
    End Sub
    Sub New(ByVal StringVal As String)
        _ID = System.Guid.NewGuid
        _ValueType = ecv_ValueType.String
        _ValString = StringVal
    End Sub
    Sub New(ByVal BooleanVal As Boolean)
        _ID = System.Guid.NewGuid
        _ValueType = ecv_ValueType.Boolean
        _ValString = BooleanVal.ToString
    End Sub
    ''' <summary>
    ''' Copies the source's type and text but gets its own new ID.
    ''' </summary>
    Sub New(ByVal CVVal As ICVValue)
        _ID = System.Guid.NewGuid
        _ValueType = CVVal.ValueType
        _ValString = CVVal.AsString
    End Sub
    ''' <summary>
    ''' The type is set first so that SetValue(String) parses sVal under that type, e.g. (Number,
    ''' "abc") stores "0".
    ''' </summary>
    Sub New(ByVal ValueType As ecv_ValueType, ByVal sVal As String)
        _ID = System.Guid.NewGuid
        _ValueType = ValueType
        SetValue(sVal)
    End Sub
#End Region

#Region "ICVValue Members"
    ''' <summary>
    ''' A source of the same type is copied as text; otherwise the source's own reader for this
    ''' value's type does the conversion, so this value's type never changes here.
    ''' </summary>
    Public Sub SetValue(ByVal Value As RenmeLix.Viewer.ICVValue) Implements RenmeLix.Viewer.ICVValue.SetValue
        If _ValueType = Value.ValueType Then
            _ValString = Value.AsString
        Else
            Select Case _ValueType
                Case ecv_ValueType.Number
                    _ValString = Value.AsNumber.ToString
                Case ecv_ValueType.String
                    _ValString = Value.AsString
                Case ecv_ValueType.Boolean
                    _ValString = Value.AsBoolean.ToString
            End Select
        End If

    End Sub
    Public Sub SetValue(ByVal Value As Double) Implements RenmeLix.Viewer.ICVValue.SetValue
        Select Case _ValueType
            Case ecv_ValueType.Number
                _ValString = Value.ToString
            Case ecv_ValueType.String
                _ValString = Value.ToString
            Case ecv_ValueType.Boolean
                ' Any nonzero number becomes True, e.g. 0.5 stores "True".
                _ValString = (Value <> 0).ToString
        End Select
    End Sub
    Public Sub SetValue(ByVal Value As String) Implements RenmeLix.Viewer.ICVValue.SetValue
        Select Case _ValueType
            Case ecv_ValueType.Number
                ' Non-numeric text is replaced by "0" so that the CDbl in AsNumber always gets
                ' parsable text for a Number value written this way.
                If IsNumeric(Value) Then
                    _ValString = Value.ToString
                Else
                    _ValString = "0" ' default to zero
                End If
            Case ecv_ValueType.String
                _ValString = Value.ToString
            Case ecv_ValueType.Boolean
                ' Case-insensitive "true", "t" or "yes", or exactly "1", gives True; anything
                ' else, such as "2" or "no", gives False, and only "True" or "False" is stored.
                Dim B As Boolean = (Value.ToLower = "true") Or (Value.ToLower = "t") Or (Value.ToLower = "yes") Or (Value = "1")
                _ValString = B.ToString
        End Select

    End Sub
    Public Sub SetValue(ByVal Value As Boolean) Implements RenmeLix.Viewer.ICVValue.SetValue
        Select Case _ValueType
            Case ecv_ValueType.Number
                ' Number values store Booleans as "1" or "0", which AsBoolean reads back correctly
                ' because it tests against "0".
                If Value Then
                    _ValString = "1"
                Else
                    _ValString = "0"
                End If
            Case ecv_ValueType.String
                _ValString = Value.ToString
            Case ecv_ValueType.Boolean
                _ValString = Value.ToString
        End Select

    End Sub
    ''' <summary>
    ''' Returns 0 when nothing has been stored yet.
    ''' </summary>
    Public Function AsNumber() As Double Implements RenmeLix.Viewer.ICVValue.AsNumber
        AsNumber = 0
        If _ValString Is Nothing Then
        Else
            Select Case _ValueType
                Case ecv_ValueType.Number
                    AsNumber = CDbl(_ValString)
                Case ecv_ValueType.Value, ecv_ValueType.String
                    ' Text that is not numeric counts by its length, e.g. "abc" gives 3.
                    If IsNumeric(_ValString) Then
                        AsNumber = CDbl(_ValString)
                    Else
                        AsNumber = _ValString.Length
                    End If
                Case ecv_ValueType.Boolean
                    ' The comparison ignores case; any text other than "true" leaves the result at
                    ' 0.
                    If _ValString.ToLower = "true" Then
                        AsNumber = 1
                    End If
            End Select
        End If
    End Function
    Public Function AsString() As String Implements RenmeLix.Viewer.ICVValue.AsString
        If _ValString Is Nothing Then
            AsString = ""
        Else
            AsString = _ValString
        End If
    End Function
    Public Function AsBoolean() As Boolean Implements RenmeLix.Viewer.ICVValue.AsBoolean
        AsBoolean = False
        If _ValString Is Nothing Then
        Else
            Select Case _ValueType
                Case ecv_ValueType.Number
                    ' Any text other than exactly "0" reads as True, so "0.0" gives True.
                    AsBoolean = _ValString <> "0"

                ' Value-typed entries follow the String rules here and in AsNumber.
                Case ecv_ValueType.Value, ecv_ValueType.String
                    AsBoolean = (_ValString.ToLower = "true") Or (_ValString.ToLower = "t") Or (_ValString.ToLower = "yes") Or (_ValString = "1")
                Case ecv_ValueType.Boolean
                    AsBoolean = _ValString.ToLower = "true"
            End Select
        End If
    End Function
    Private _ID As System.Guid
    Private _Depth As Integer
    Private _ValueType As ecv_ValueType
    Private _ValString As String

    ''' <summary>
    ''' The setter changes only the tag and does not convert the stored text, so later reads
    ''' interpret the old text under the new type; e.g. "abc" retagged as Number makes the CDbl in
    ''' AsNumber throw.
    ''' </summary>
    Public Property ValueType() As ecv_ValueType Implements RenmeLix.Viewer.ICVValue.ValueType
        Get
            Return _ValueType
        End Get
        Set(ByVal Value As ecv_ValueType)
            _ValueType = Value
        End Set
    End Property
#End Region

End Class

''' <summary>
''' Keeps one value per scenario, keyed by the scenario object, in a hashtable wrapped for
''' synchronized access.
''' </summary>
Friend Class CVValueHelper
    Public _Values As Hashtable
    Public Sub New()
        _Values = Hashtable.Synchronized(New Hashtable)
    End Sub
    Default Public Property Value(ByVal Scenario As Viewer.ICVScenario) As Viewer.ICVValue
        Set(ByVal Value As Viewer.ICVValue)
            ' A Nothing scenario is ignored, and assigning Nothing removes that scenario's entry.
            If Scenario Is Nothing Then
            Else
                If (Value Is Nothing) Then
                    _Values.Remove(Scenario)
                Else
                    _Values(Scenario) = Value
                End If
            End If
        End Set
        Get
            Dim V As Viewer.ICVValue = CType(_Values.Item(Scenario), Viewer.ICVValue)

            ' A missing scenario gets a copy of whichever entry the enumerator yields first
            ' (hashtable order is not defined), or an empty CVValue when there are no entries; it
            ' is then stored, so later reads return that same object, and editing it leaves the
            ' copied entry untouched.
            If V Is Nothing Then
                If _Values.Count > 0 Then
                    Dim En As IDictionaryEnumerator = _Values.GetEnumerator
                    While En.MoveNext
                        V = CType(En.Value, Viewer.ICVValue)
                        V = New CVValue(V)
                        Exit While
                    End While
                Else
                    V = New CVValue
                End If
                _Values.Item(Scenario) = V
            End If
            Return V
        End Get
    End Property
End Class


''' <summary>
''' Collection of view states for one analysis; Add rejects any item that is not an ICVViewState
''' with an ArgumentException.
''' </summary>
Friend Class CVViewStates
    Inherits CVComponentCollectionBase
    Implements ICVViewStateCollection
    Private _Analysis As Viewer.ICVAnalysis
    Public Sub New(ByVal Analysis As Viewer.ICVAnalysis)
        _Analysis = Analysis
    End Sub
#Region "IDisposable Members"
    Public Overloads Sub Dispose()
        ' Errors during teardown are ignored so that the analysis reference is still released and
        ' the base collection cleared.
        On Error Resume Next
        _Analysis = Nothing
        MyBase.Clear()
    End Sub
    Public Sub Initialize()
        ' nuthin
    End Sub
#End Region

    Friend Sub ClearViewStates()
        MyBase.Clear()
    End Sub
    Public Function NewViewState(ByVal Name As String, ByVal Description As String, ByVal XML As String) As Viewer.ICVViewState Implements RenmeLix.Viewer.ICVViewStateCollection.NewViewState
        Dim ID As Guid = Guid.NewGuid
        ' The name passes through GetValidName before the view state is built, and the new state
        ' gets its own ID in its constructor.
        Name = GetValidName(Name)
        Dim VS As CVViewState = New CVViewState(_Analysis, Name, Description, XML)
        MyBase.Add(VS)
        Return VS

    End Function

    Public Overloads ReadOnly Property ViewState(ByVal Key As Object) As RenmeLix.Viewer.ICVViewState
        Get
            Return CType(GetItem(Key), ICVViewState)
        End Get
    End Property

    Public Overrides Overloads Sub Add(ByVal Item As Viewer.ICVAnalysisComponent)
        If Not (TypeOf Item Is ICVViewState) Then
            Throw New ArgumentException
        Else
            MyBase.Add(Item)
        End If
    End Sub
    ''' <summary>
    ''' Looks the key up first and removes the object it finds, so an unknown key does nothing.
    ''' </summary>
    Public Overrides Overloads Sub Remove(ByVal Key As Object)
        Dim V As ICVViewState = Me.ViewState(Key)
        If Not (V Is Nothing) Then
            MyBase.Remove(V)
        End If
    End Sub
End Class

''' <summary>
''' A named, described piece of state text owned by an analysis; it reports no dependency links.
''' </summary>
Friend Class CVViewState
    Implements ICVViewState
#Region "Private and Accessors"
    Private _ID As Guid
    Private _Name As String
    Private _Description As String
    Private _StateText As String
    Private _Analysis As ICVAnalysis
    Public Property ID() As System.Guid Implements Viewer.ICVAnalysisComponent.ID
        Get
            Return _ID
        End Get
        Set(ByVal Value As Guid)
            _ID = Value
        End Set
    End Property
    Public Property Name() As String Implements Viewer.ICVAnalysisComponent.Name
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            ' Names are cut to 50 characters, e.g. a 60-character name keeps its first 50.
            If Value.Length > 50 Then
                Value = Value.Substring(0, 50)
            End If
            _Name = Value
        End Set
    End Property

    Public Property Description() As String Implements Viewer.ICVAnalysisComponent.Description
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

    Public Property StateText() As String Implements ICVViewState.StateText
        Get
            Return _StateText
        End Get
        Set(ByVal Value As String)
            _StateText = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' This constructor leaves ID, Name, Description and StateText unset.
    ''' </summary>
    Public Sub New(ByVal analysis As Viewer.ICVAnalysis)
        _Analysis = analysis
    End Sub
    Friend Sub New(ByVal analysis As Viewer.ICVAnalysis, ByVal Name As String, ByVal Description As String, ByVal StateText As String)
        _Analysis = analysis
        Me.Name = Name
        Me.Description = Description
        Me.StateText = StateText
        Me.ID = Guid.NewGuid
    End Sub
    Public Overrides Function ToString() As String
        Return "(ViewState) " & _Name
    End Function

    Public Property Analysis() As Viewer.ICVAnalysis Implements ICVAnalysisComponent.Analysis
        Get
            Return _Analysis
        End Get
        Set(ByVal Value As Viewer.ICVAnalysis)
            _Analysis = Value
        End Set
    End Property

    Public ReadOnly Property ComponentType() As RenmeLix.Viewer.ecv_ComponentType Implements ICVAnalysisComponent.ComponentType
        Get
            Return ecv_ComponentType.ViewState
        End Get
    End Property

    ''' <summary>
    ''' A new list is built on each call, so nothing added to it is kept.
    ''' </summary>
    Public ReadOnly Property Dependents() As CVDependencyList Implements Viewer.ICVAnalysisComponent.Dependents
        Get
            Return New CVDependencyList
        End Get
    End Property

    Public ReadOnly Property Precedents() As CVDependencyList Implements Viewer.ICVAnalysisComponent.Precedents
        Get
            Return New CVDependencyList
        End Get
    End Property
    Public ReadOnly Property FullName() As String Implements Viewer.ICVAnalysisComponent.FullName
        Get
            Return "ViewState:" + Name
        End Get
    End Property
End Class
