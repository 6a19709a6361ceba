' Holds the registry of value ranges and the range types themselves. CVRanges keeps a synchronized
' list of ICVRange objects and makes its newest object the shared one returned by Instance. It
' finds ranges by ID or by case-insensitive name. NewRange builds a range with a unique name and
' default settings and registers it, and the DeleteRange overloads resolve a name, ID, assumption
' or alert to an ID before removing it. CVRange holds the ID, name, type and units common to every
' range; CVContinuousRange adds numeric bounds its public setters keep ordered, and
' CVDiscreteRange adds a list of allowed choices compared as strings.
Imports System


#Region " Class CVRanges "

Public Class CVRanges

#Region " Declarations "

    Dim _bIAmSingleton As Boolean

    ''' <summary>
    ''' Shared reference to the most recently constructed CVRanges, read through Instance.
    ''' </summary>
    Private Shared _CVR As CVRanges

    ''' <summary>
    ''' Starts as a synchronized list; the name and ID searches lock its SyncRoot, and a list
    ''' assigned through Ranges is used as given.
    ''' </summary>
    Private _Ranges As ArrayList = ArrayList.Synchronized(New ArrayList)

#End Region


#Region " Public Interface "

    <XMLSerialize(-1)>
    Public Property Ranges() As ArrayList
        Get
            Return _Ranges
        End Get
        Set(ByVal Value As ArrayList)
            _Ranges = Value
        End Set
    End Property


    ' Set this class up so that we can guarantee that only one complete instance exists in memory.
    Public Sub New()
        _bIAmSingleton = True
        ' Each new object replaces the shared reference, so Instance returns the newest one.
        _CVR = Me
    End Sub


    <DebuggerStepThrough()>
    Public Shared Function Instance() As CVRanges
        ' Returns Nothing before the first construction and after the current object is disposed.
        Return _CVR
    End Function


    Public Sub Dispose()
        ' On Error Resume Next lets the later steps run even if one fails, so the shared reference
        ' is still released.
        On Error Resume Next
        ClearRanges()
        ' Releases the list, so after Dispose this object holds no ranges.
        _Ranges = Nothing
        ' The identity check stops an older, already replaced object from clearing the reference
        ' to a newer one.
        If _bIAmSingleton AndAlso _CVR Is Me Then
            _CVR = Nothing
        End If
        _bIAmSingleton = False
    End Sub


    Public Function GetRange(ByVal RangeID As Guid) As ICVRange
        Dim rangeIndex As Integer

        ' An empty ID returns Nothing; any other ID that is not found is treated as a critical
        ' error.
        If RangeID.Equals(Guid.Empty) Then Return Nothing
        rangeIndex = IndexOf(RangeID)
        If rangeIndex < 0 Then
            Dim s As String = "Cannot find range with ID: " & RangeID.ToString
            Throw New AnalysisException(s, CVErrorLevel.Critical)
        End If
        Return _Ranges(rangeIndex)
    End Function


    Public Function GetRange(ByVal Name As String) As ICVRange
        Dim rangeIndex As Integer

        ' The name lookup ignores case, so "Speed" finds a range named "SPEED"; a missing name
        ' throws rather than returning Nothing.
        rangeIndex = IndexOf(Name)
        If rangeIndex < 0 Then
            Dim s As String = "Cannot find range with name: " & Name
            Throw New AnalysisException(s, CVErrorLevel.Critical)
        End If
        Return _Ranges(rangeIndex)
    End Function


    Friend Sub ClearRanges()
        _Ranges.Clear()
    End Sub


    Public Sub DeleteRange(ByVal Name As String)
        Dim Range As ICVRange
        ' Resolving by name throws if no range has that name, whereas deleting by ID ignores an
        ' unknown ID.
        Range = GetRange(Name)
        DeleteIt(Range.ID)
    End Sub


    Public Sub DeleteRange(ByVal ID As Guid)
        DeleteIt(ID)
    End Sub


    Public Sub DeleteRange(ByVal Element As ICVElement)
        ' Only assumption elements are resolved to a range here; elements of any other type are
        ' ignored.
        Select Case Element.Type
            Case ecv_ElementType.Assumption
                Dim Assump As ICVAssumption
                Dim eRangeID As Guid
                Assump = CType(Element, ICVAssumption)
                eRangeID = Assump.Range.ID
                DeleteIt(eRangeID)
        End Select
    End Sub


    Public Sub DeleteRange(ByVal Alert As ICVAlert)
        Dim eRangeID As Guid
        ' Deletes by the ID of the alert's range; an ID not in the list is ignored.
        eRangeID = Alert.Range.ID
        DeleteIt(eRangeID)
    End Sub


    Private Sub DeleteIt(ByVal ID As Guid)
        Dim rangeIndex As Integer
        Dim range As CVRange

        rangeIndex = IndexOf(ID)
        ' An unknown ID is ignored, so deleting the same range twice does nothing the second time.
        If rangeIndex < 0 Then Exit Sub
        range = _Ranges(rangeIndex)
        _Ranges.RemoveAt(rangeIndex)
    End Sub


    Public Function NewRange(ByVal Type As ecv_RangeType) As ICVRange
        Dim NewName As String
        Dim Choices As ArrayList
        Dim DefaultV As CVValue
        Dim Range As ICVRange

        ' Continuous ranges start with default 50 within 0 to 100, step 1, and both bounds active
        ' and inclusive; every other type becomes a discrete range.
        Select Case Type
            Case ecv_RangeType.Continuous
                NewName = "New CRange"
                NewName = GetValidName(NewName)
                Range = New CVContinuousRange _
                (NewName, "", 50, 0, 100, 1, True, True, True, True)
            Case Else
                NewName = "New DRange"
                NewName = GetValidName(NewName)
                Choices = New ArrayList
                ' Only Boolean ranges start with choices, True and False. Number and string ranges
                ' start with an empty list, and a type not listed here leaves DefaultV as Nothing.
                Select Case Type
                    Case ecv_RangeType.ChoiceNumber
                        DefaultV = New CVValue(0.0)
                    Case ecv_RangeType.ChoiceString
                        DefaultV = New CVValue(" ")
                    Case ecv_RangeType.ChoiceBoolean
                        DefaultV = New CVValue(True)
                        Choices.Add(True)
                        Choices.Add(False)
                End Select
                Range = New CVDiscreteRange(NewName, Type, "", DefaultV, Choices)
        End Select
        ' The range is registered before it is returned, so the next GetValidName call treats its
        ' name as taken.
        _Ranges.Add(Range)
        Return Range
    End Function


    ' Returns a unique valid name based on seed The supplied Name is not changed
    Public Function GetValidName(Optional ByVal Name As String = "New Range") As String
        Dim Index As Integer
        ' Loops until IndexOf reports no match, passing the candidate through
        ' StringMod.AppendNumber after each collision; the caller's string is not changed because
        ' only the local parameter is reassigned.
        Do
            Index = IndexOf(Name)
            If Index >= 0 Then
                Name = StringMod.AppendNumber(Name, 0)
            Else
                Exit Do
            End If
        Loop
        GetValidName = Name
    End Function


#End Region

#Region " Private Declarations "

    Private Function IndexOf(ByVal Name As String) As Integer
        Dim Enumy As IEnumerator
        Dim Indexy As Integer
        Dim sId As String
        Dim R As ICVRange

        With _Ranges
            ' Both sides are lowered before StrComp, whose default comparison is binary, so names
            ' match regardless of case.
            sId = Name.ToLower
            Indexy = -1

            SyncLock .SyncRoot
                Enumy = .GetEnumerator
                Do While Enumy.MoveNext
                    R = Enumy.Current
                    If StrComp(sId, R.Name.ToLower) = 0 Then
                        ' After a match, ArrayList.IndexOf scans again to turn the element into
                        ' its position; the first range with the name wins.
                        Indexy = .IndexOf(R)
                        Exit Do
                    End If
                Loop
            End SyncLock
        End With
        Return Indexy
    End Function


    Private Function IndexOf(ByVal ID As Guid) As Integer
        Dim Enumy As IEnumerator
        Dim Indexy As Integer
        Dim R As ICVRange

        With _Ranges
            Indexy = -1

            SyncLock .SyncRoot
                Enumy = .GetEnumerator
                Do While Enumy.MoveNext
                    R = Enumy.Current
                    ' Matching is by ID alone, and the first range with that ID wins.
                    If ID.Equals(R.ID) Then
                        Indexy = .IndexOf(R)
                        Exit Do
                    End If
                Loop
            End SyncLock
        End With
        Return Indexy
    End Function

#End Region

End Class

#End Region


#Region " Class CVRange "

''' <summary>
''' Base for both range kinds. Public properties write through private write-only setters, which the
''' protected constructor also uses, so names and units are normalised the same way on every path.
''' </summary>
Public MustInherit Class CVRange
#Region " Private Declarations "

    ''' <summary>
    ''' Protected so the subclasses' parameterless constructors can set _Type directly.
    ''' </summary>
    Protected _ID As Guid
    Protected _Name As String
    Protected _Type As ecv_RangeType
    Protected _Units As String

#End Region


#Region " Public Interface "

    <XMLSerialize(-1)>
    Public Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal Value As Guid)
            PID = Value
        End Set
    End Property
    Private WriteOnly Property PID() As Guid
        Set(ByVal Value As Guid)
            _ID = Value
        End Set
    End Property


    <XMLSerialize(-1)>
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            PName = Value
        End Set
    End Property
    Private WriteOnly Property PName() As String
        Set(ByVal Value As String)
            ' Names longer than 50 characters keep only their first 50.
            If Value.Length > 50 Then
                Value = Value.Substring(0, 50)
            End If
            _Name = Value
        End Set
    End Property


    Public ReadOnly Property Type() As ecv_RangeType
        Get
            Return _Type
        End Get
    End Property
    Private WriteOnly Property PType() As ecv_RangeType
        Set(ByVal Value As ecv_RangeType)
            _Type = Value
        End Set
    End Property


    ''' <summary>
    ''' Integer view of Type marked for serialization and the only public way to change the type
    ''' after construction; the number is cast with no range check.
    ''' </summary>
    <XMLSerialize(-1)>
    Public Property IType() As Integer
        Get
            Return _Type
        End Get
        Set(ByVal Value As Integer)
            PType = CType(Value, ecv_RangeType)
        End Set
    End Property


    <XMLSerialize(-1)>
    Public Property Units() As String
        Get
            Return _Units
        End Get
        Set(ByVal Value As String)
            PUnits = Value
        End Set
    End Property
    Private WriteOnly Property PUnits() As String
        Set(ByVal Value As String)
            ' An empty units string is stored as a single space, and so is Nothing, because
            ' StrComp treats it as empty.
            If StrComp(Value, "") = 0 Then Value = " "
            _Units = Value
        End Set
    End Property


    Public Sub New()

    End Sub


    Protected Sub New(ByVal Name As String, ByVal Type As ecv_RangeType, ByVal Units As String)
        PName = Name
        PType = Type
        PUnits = Units
        ' Each range built this way gets a fresh ID; the parameterless constructors leave ID as
        ' Guid.Empty until it is set.
        PID = Guid.NewGuid()
    End Sub


    Public Overrides Function ToString() As String
        ' Puts the enum member name in parentheses before the name, for example "(Continuous) New
        ' CRange".
        Dim typeString As String = CType(_Type, Analysis.ecv_RangeType).ToString
        Return "(" & typeString & ") " & _Name
    End Function

#End Region


End Class

#End Region


#Region " Class CVContinuousRange "

Public Class CVContinuousRange
    Inherits CVRange
    Implements ICVContinuousRange


#Region " Private Declarations "

    Private _Default As Double
    Private _Minimum As Double
    Private _Maximum As Double
    Private _Increment As Double
    Private _MinInRange As Boolean
    Private _MaxInRange As Boolean
    Private _MinActive As Boolean
    Private _MaxActive As Boolean

#End Region


#Region " Public Interface "

    <XMLSerialize(-1)>
    Public Property [Default]() As Double Implements ICVContinuousRange.Default
        Get
            Return _Default
        End Get
        Set(ByVal Value As Double)
            ' Setting the default widens the bounds to include it: with bounds 0 to 100, a default
            ' of 150 raises Maximum to 150.
            If Value < _Minimum Then PMinimum = Value
            If Value > _Maximum Then PMaximum = Value
            PDefault = Value
        End Set
    End Property
    Private WriteOnly Property PDefault() As Double
        Set(ByVal Value As Double)
            _Default = Value
        End Set
    End Property


    <XMLSerialize(-1)>
    Public Property Minimum() As Double Implements ICVContinuousRange.Minimum
        Get
            Return _Minimum
        End Get
        Set(ByVal Value As Double)
            ' Raising the minimum drags default and maximum up with it: with default 50 and bounds
            ' 0 to 100, Minimum = 120 sets all three to 120.
            If Value > _Default Then PDefault = Value
            If Value > _Maximum Then PMaximum = Value
            PMinimum = Value
        End Set
    End Property
    Private WriteOnly Property PMinimum() As Double
        Set(ByVal Value As Double)
            _Minimum = Value
        End Set
    End Property


    <XMLSerialize(-1)>
    Public Property Maximum() As Double Implements ICVContinuousRange.Maximum
        Get
            Return _Maximum
        End Get
        Set(ByVal Value As Double)
            ' Lowering the maximum pulls default and minimum down to it, mirroring Minimum.
            If Value < _Default Then PDefault = Value
            If Value < _Minimum Then PMinimum = Value
            PMaximum = Value
        End Set
    End Property
    Private WriteOnly Property PMaximum() As Double
        Set(ByVal Value As Double)
            _Maximum = Value
        End Set
    End Property


    <XMLSerialize(-1)>
    Public Property Increment() As Double Implements ICVContinuousRange.Increment
        Get
            Return _Increment
        End Get
        Set(ByVal Value As Double)
            ' Zero or negative increments are stored as 1.
            If Value <= 0 Then Value = 1
            PIncrement = Value
        End Set
    End Property
    Private WriteOnly Property PIncrement() As Double
        Set(ByVal Value As Double)
            _Increment = Value
        End Set
    End Property


    <XMLSerialize(-1)>
    Public Property MinInRange() As Boolean Implements ICVContinuousRange.MinInRange
        Get
            Return _MinInRange
        End Get
        Set(ByVal Value As Boolean)
            PMinInRange = Value
        End Set
    End Property
    Private WriteOnly Property PMinInRange() As Boolean
        Set(ByVal Value As Boolean)
            _MinInRange = Value
        End Set
    End Property


    <XMLSerialize(-1)>
    Public Property MaxInRange() As Boolean Implements ICVContinuousRange.MaxInRange
        Get
            Return _MaxInRange
        End Get
        Set(ByVal Value As Boolean)
            PMaxInRange = Value
        End Set
    End Property
    Private WriteOnly Property PMaxInRange() As Boolean
        Set(ByVal Value As Boolean)
            _MaxInRange = Value
        End Set
    End Property


    <XMLSerialize(-1)>
    Public Property MinActive() As Boolean Implements ICVContinuousRange.MinActive
        Get
            Return _MinActive
        End Get
        Set(ByVal Value As Boolean)
            PMinActive = Value
        End Set
    End Property
    Private WriteOnly Property PMinActive() As Boolean
        Set(ByVal Value As Boolean)
            _MinActive = Value
        End Set
    End Property


    <XMLSerialize(-1)>
    Public Property MaxActive() As Boolean Implements ICVContinuousRange.MaxActive
        Get
            Return _MaxActive
        End Get
        Set(ByVal Value As Boolean)
            PMaxActive = Value
        End Set
    End Property
    Private WriteOnly Property PMaxActive() As Boolean
        Set(ByVal Value As Boolean)
            _MaxActive = Value
        End Set
    End Property


    Public Sub New()
        _Type = ecv_RangeType.Continuous
    End Sub


    Friend Sub New(ByVal Name As String, ByVal Units As String, ByVal [Default] As Double,
                   ByVal Minimum As Double, ByVal Maximum As Double, ByVal Increment As Double,
                   ByVal MinInRange As Boolean, ByVal MaxInRange As Boolean,
                   ByVal MinActive As Boolean, ByVal MaxActive As Boolean)

        MyBase.New(Name, ecv_RangeType.Continuous, Units)
        ' Writes through the private setters and so skips the reconciling done by the public ones;
        ' the arguments are stored exactly as given.
        PDefault = [Default]
        PMinimum = Minimum
        PMaximum = Maximum
        PIncrement = Increment
        PMaxInRange = MaxInRange
        PMinInRange = MinInRange
        PMinActive = MinActive
        PMaxActive = MaxActive
    End Sub


    Public Function InRange(ByVal TestValue As Double) As Boolean
        Dim Max As Double = _Maximum
        Dim Min As Double = _Minimum
        If _MaxActive Then
            ' An inactive bound is not checked. With Maximum 100, 100.5 fails, 100 fails unless
            ' MaxInRange is True, and 99.9 passes.
            If (TestValue > Max) OrElse ((TestValue = Max) And (Not _MaxInRange)) Then Return False
        End If
        If _MinActive Then
            If (TestValue < Min) OrElse ((TestValue = Min) And (Not _MinInRange)) Then Return False
        End If
        Return True
    End Function


    Public Function IsDefault(ByVal TestValue As Double) As Boolean
        Dim d As Double
        ' accommodates limitations of VB Single
        d = Math.Abs(TestValue - _Default)
        ' Uses the relative difference when the default is non-zero and the absolute difference
        ' when it is zero. With default 50, 50.04 gives 0.04 / 50 = 0.0008 and counts as default;
        ' with default 0, 0.002 does not.
        If _Default <> 0 Then d /= Math.Abs(_Default)
        Return (d < 0.001)
    End Function


    Public Function InRange1(ByVal Value As Object) As Boolean Implements ICVRange.InRange
        If TypeOf Value Is ICVValue Then
            ' ICVValue arguments are tested through AsNumber; anything else goes through CType to
            ' Double, which raises if the value can't be converted.
            Return InRange(DirectCast(Value, ICVValue).AsNumber)
        Else
            Return InRange(CType(Value, Double))
        End If
    End Function


    ''' <summary>
    ''' The Shadows members forward to CVRange so this class can implement ICVRange using the base
    ''' class storage.
    ''' </summary>
    Public ReadOnly Shadows Property Type As ecv_RangeType Implements ICVRange.Type
        Get
            Return MyBase.Type
        End Get
    End Property


    <XMLSerialize(-1)> Public Shadows Property ID() As Guid Implements ICVRange.ID
        Get
            Return MyBase.ID
        End Get
        Set(ByVal Value As Guid)
            MyBase.ID = Value
        End Set
    End Property


    <XMLSerialize(-1)> Public Shadows Property Units As String Implements ICVRange.Units
        Get
            Return MyBase.Units
        End Get
        Set(ByVal value As String)
            MyBase.Units = value
        End Set
    End Property


    <XMLSerialize(-1)> Public Shadows Property Name() As String Implements ICVRange.Name
        Get
            Return MyBase.Name
        End Get
        Set(ByVal Value As String)
            MyBase.Name = Value
        End Set
    End Property

#End Region

End Class

#End Region


#Region " Class CVDiscreteRange "

Public Class CVDiscreteRange
    Inherits CVRange
    Implements ICVDiscreteRange


#Region " Private Declarations "

    ''' <summary>
    ''' Derived from the range type in the constructor.
    ''' </summary>
    Private _ValueType As ecv_ValueType
    Private _Default As ICVValue
    Private _Choices As ArrayList

#End Region


#Region " Public Interface "

    Public ReadOnly Property ValueType() As ecv_ValueType Implements ICVDiscreteRange.ValueType
        Get
            Return _ValueType
        End Get
    End Property
    Private WriteOnly Property PValueType() As ecv_ValueType
        Set(ByVal Value As ecv_ValueType)
            _ValueType = Value
        End Set
    End Property


    ''' <summary>
    ''' Integer view of ValueType for serialization, cast with no range check.
    ''' </summary>
    <XMLSerialize(-1)>
    Public Property IValueType() As Integer
        Get
            Return _ValueType
        End Get
        Set(ByVal Value As Integer)
            PValueType = CType(Value, ecv_ValueType)
        End Set
    End Property


    <XMLSerialize(-1)>
    Public Property [Default]() As ICVValue Implements ICVDiscreteRange.Default
        Get
            Return _Default
        End Get
        Set(ByVal Value As ICVValue)
            PDefault = Value
        End Set
    End Property
    Private WriteOnly Property PDefault() As ICVValue
        Set(ByVal Value As ICVValue)
            _Default = Value
        End Set
    End Property


    <XMLSerialize(-1)>
    Public Property Choices() As ArrayList Implements ICVDiscreteRange.Choices
        Get
            Return _Choices
        End Get
        Set(ByVal value As ArrayList)
            PChoices = value
        End Set
    End Property
    Private WriteOnly Property PChoices As ArrayList
        Set(ByVal value As ArrayList)
            _Choices = value
        End Set
    End Property


    Public Sub New()

    End Sub


    Public Sub New(ByVal RangeType As ecv_RangeType)
        ' Sets only the type; value type, default and choices stay unset until assigned.
        _Type = RangeType
    End Sub


    Friend Sub New(ByVal Name As String, ByVal Type As ecv_RangeType, ByVal Units As String,
               ByVal [Default] As CVValue, ByVal Choices As ArrayList)

        MyBase.New(Name, Type, Units)
        ' This list is replaced by the caller's Choices a few lines below, so InRange locks the
        ' SyncRoot of the caller's list.
        _Choices = ArrayList.Synchronized(New ArrayList)
        ' Maps each choice range type to its value type; any other range type keeps the default
        ' ValueType.
        Select Case Type
            Case Analysis.ecv_RangeType.ChoiceNumber
                PValueType = Analysis.ecv_ValueType.Number
            Case Analysis.ecv_RangeType.ChoiceString
                PValueType = Analysis.ecv_ValueType.String
            Case Analysis.ecv_RangeType.ChoiceBoolean
                PValueType = Analysis.ecv_ValueType.Boolean
        End Select
        PDefault = [Default]
        PChoices = Choices
    End Sub


    Public Function InRange(ByVal TestValue As ICVValue) As Boolean
        Dim Enumy As IEnumerator
        Dim ChoiceValue As Object

        SyncLock _Choices.SyncRoot
            Enumy = _Choices.GetEnumerator
            Do While Enumy.MoveNext
                ChoiceValue = Enumy.Current
                ' Compares text forms with binary StrComp, so case matters; any matching choice
                ' returns True, and finding none falls through to False.
                If StrComp(TestValue.AsString, ChoiceValue.ToString) = 0 _
                Then Return True
            Loop
        End SyncLock
    End Function


    Public Function IsDefault(ByVal TestValue As CVValue) As Boolean
        ' Compares the text forms of the test value and the default; a mismatch falls through to
        ' False.
        If StrComp(TestValue.AsString, _Default.AsString) = 0 _
        Then Return True
    End Function


    Public Function InRange1(ByVal Value As Object) As Boolean Implements ICVRange.InRange
        ' Dispatches on the runtime type: CVValue is used directly, while Boolean, String and
        ' anything else (converted by CType to Double) are wrapped in a new CVValue before the
        ' string comparison.
        If TypeOf Value Is CVValue Then
            Return InRange(CType(Value, CVValue))
        ElseIf TypeOf Value Is Boolean Then
            Return InRange(New CVValue(CType(Value, Boolean)))
        ElseIf TypeOf Value Is String Then
            Return InRange(New CVValue(CType(Value, String)))
        Else
            Return InRange(New CVValue(CType(Value, Double)))
        End If
    End Function


    ''' <summary>
    ''' As in CVContinuousRange, the Shadows members forward to CVRange to implement ICVRange.
    ''' </summary>
    Public ReadOnly Shadows Property Type As ecv_RangeType Implements ICVRange.Type
        Get
            Return MyBase.Type
        End Get
    End Property


    <XMLSerialize(-1)> Public Shadows Property ID() As Guid Implements ICVRange.ID
        Get
            Return MyBase.ID
        End Get
        Set(ByVal Value As Guid)
            MyBase.ID = Value
        End Set
    End Property


    <XMLSerialize(-1)> Public Shadows Property Units As String Implements ICVRange.Units
        Get
            Return MyBase.Units
        End Get
        Set(ByVal value As String)
            MyBase.Units = value
        End Set
    End Property


    <XMLSerialize(-1)> Public Shadows Property Name() As String Implements ICVRange.Name
        Get
            Return MyBase.Name
        End Get
        Set(ByVal Value As String)
            MyBase.Name = Value
        End Set
    End Property

#End Region

End Class

#End Region
