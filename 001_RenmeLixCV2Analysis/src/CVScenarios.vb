' Keeps the process-wide set of CVScenario objects, which is reached through the shared Instance
' that each constructor registers. NewScenario, DeleteScenario and RenameScenario keep names
' unique ignoring case, through GetValidName and the name IndexOf. They keep CVValues in step by
' adding values before the scenario is announced and deleting them before it is removed, then
' notify the ICVAnalysisEvents sink set by Initialize. Lookups by name, Guid or ArcFrameID scan
' the synchronized list under its SyncRoot, and a lookup that finds nothing throws a Critical
' AnalysisException.
Imports System.Collections

#Region " Scenario Collection "
Public Class CVScenarios
    Implements ICVScenarioCollection

    ''' <summary>
    ''' Each construction overwrites the shared instance, so the most recently built collection is
    ''' the one Instance returns.
    ''' </summary>
    Public Sub New()
        _bIAmSingleton = True
        _CVS = Me
    End Sub

#Region " Singleton "
    ''' <summary>
    ''' The shared reference is cleared only if it still points at this object, so disposing an
    ''' older instance leaves a newer one registered. After Dispose the list is Nothing, and any
    ''' later lookup on this object throws.
    ''' </summary>
    Public Sub Dispose()
        On Error Resume Next

        If _bIAmSingleton AndAlso _CVS Is Me Then
            _CVS = Nothing
        End If

        _Events = Nothing
        _bIAmSingleton = False
        _Scenarios = Nothing
    End Sub

    <DebuggerStepThroughAttribute()> _
    Public Shared Function Instance() As CVScenarios
        ' Returns Nothing before any CVScenarios is constructed and after the registered one is
        ' disposed.
        Return _CVS
    End Function

#End Region

    Private Shared _CVS As CVScenarios

#Region " Member Variables "
    Private _bIAmSingleton As Boolean
    Private _Events As ICVAnalysisEvents
    ''' <summary>
    ''' The synchronized wrapper protects single calls, but enumeration is not protected, so every
    ''' loop in this class locks SyncRoot.
    ''' </summary>
    Private _Scenarios As ArrayList = ArrayList.Synchronized(New ArrayList)
#End Region

    ''' <summary>
    ''' Until this sets the event sink, NewScenario, DeleteScenario and RenameScenario skip raising
    ''' their events.
    ''' </summary>
    Friend Sub Initialize(ByVal Analysis As ICVAnalysis)
        ' If we're coming in with scenarios from XML,
        ' we need to do a few extra things!
        _Events = Analysis
        If _Scenarios.Count > 0 Then
        End If
    End Sub

#Region " Scenarios Property "
    <XMLSerialize(-1)> _
    Public Property Scenarios() As ArrayList
        Get
            Return _Scenarios
        End Get
        Set(ByVal Value As ArrayList)
            ' Replaces the whole list. Code that runs afterwards locks whatever SyncRoot the new
            ' list provides.
            _Scenarios = Value
        End Set
    End Property

#End Region

#Region " IsScenarioName "
    Public Function IsScenarioName(ByVal Name As String) As Boolean
        ' Matches ignoring case. A Nothing name throws inside IndexOf, because ToLower is called
        ' on it.
        Return IndexOf(Name) >= 0
    End Function
#End Region

#Region " GetScenario "
    Public Function GetScenario(ByVal ScenarioID As Guid) As CVScenario
        Dim Index As Integer = IndexOf(ScenarioID)
        If Index < 0 Then
            Dim ErrMsg As String = "Cannot find scenario with ID: " + ScenarioID.ToString
            Throw New AnalysisException(ErrMsg, CVErrorLevel.Critical)
        End If
        Return DirectCast(_Scenarios(Index), CVScenario)
    End Function

    Public Function GetScenario(ByVal Name As String) As CVScenario
        Dim Index As Integer = IndexOf(Name)
        If Index < 0 Then
            Dim ErrMsg As String = "Cannot find scenario with name: " + Name
            Throw New AnalysisException(ErrMsg, CVErrorLevel.Critical)
        End If
        Return DirectCast(_Scenarios(Index), CVScenario)
    End Function

    ''' <summary>
    ''' Every scenario that NewScenario makes gets ArcFrameID 99, so a lookup by 99 returns the
    ''' earliest of them in list order.
    ''' </summary>
    Public Function GetScenario(ByVal ArcFrameID As Integer) As CVScenario
        Dim Index As Integer = IndexOf(ArcFrameID)
        If Index < 0 Then
            Dim ErrMsg As String = "Cannot find scenario with ArcFramID: " + ArcFrameID.ToString
            Throw New AnalysisException(ErrMsg, CVErrorLevel.Critical)
        End If
        Return DirectCast(_Scenarios(Index), CVScenario)
    End Function
#End Region

#Region " GetScenarios "
    Public Function GetScenarios() As ArrayList
        ' A shallow copy: callers may add to it or reorder it without touching the collection, but
        ' the CVScenario objects inside are the same instances.
        Return _Scenarios.Clone
    End Function
#End Region

#Region " GetScenarioNames "
    Public Function GetScenarioNames() As ArrayList
        Dim NameList As New ArrayList
        ' The lock stops the list changing during enumeration. Names come back in list order.
        SyncLock _Scenarios.SyncRoot
            Dim oScenario As CVScenario
            For Each oScenario In _Scenarios
                NameList.Add(oScenario.Name)
            Next
        End SyncLock
        Return NameList
    End Function
#End Region

#Region " NewScenario "
    Public Function NewScenario(ByVal Name As String, ByVal Description As String, Optional ByVal BaseScenarioName As String = "") As CVScenario
        ' force uniqueness
        Name = GetValidName(Name)
        ' NOTE!! ArcMap Projects Are Brain-Dead!! Its ArcFrame ID object tracks up to 99 frames (0-98)
        Dim ArcFrameID As Integer = 99
        ' Every new scenario gets ArcFrameID 99, one past the 0-98 range in the note above.
        Dim oScenario As New CVScenario(Name, ArcFrameID, Description)
        _Scenarios.Add(oScenario)
        ' Must create the values now, before we raise scenario added,
        ' because layer listeners for scenario added expect the new values to be present
        ' when they open the table.
        Dim BaseScenario As CVScenario = Nothing
        ' An empty or unknown base name leaves BaseScenario as Nothing and does not throw, so
        ' AddValues receives Nothing as the base.
        If Me.IsScenarioName(BaseScenarioName) Then
            BaseScenario = Me.GetScenario(BaseScenarioName)
        End If
        CVValues.Instance.AddValues(oScenario, BaseScenario)
        ' Make sure there's always a current scenario
        If _Scenarios.Count = 1 Then
            Dim CurrentScenarioName As String = CType(_Scenarios(0), CVScenario).Name
        End If
        ' Raise events
        If _Events IsNot Nothing Then
            ' The event is raised only after the scenario is in the list and its values exist.
            _Events.RaiseScenarioAdded(oScenario)
        End If

        Return oScenario
    End Function
#End Region

#Region " DeleteScenario "
    Public Sub DeleteScenario(ByVal Name As String)
        ' Order matters: values are deleted while the scenario is still listed, it is then
        ' removed, and listeners finally receive the removed object.
        Dim Index As Integer = IndexOf(Name)
        If Index < 0 Then
            Dim ErrMsg As String = "Cannot find scenario with name: " + Name
            Throw New AnalysisException(ErrMsg, CVErrorLevel.Critical)
        End If
        Dim oScenario As CVScenario = DirectCast(_Scenarios(Index), CVScenario)
        ' Delete the values
        CVValues.Instance.DeleteValues(oScenario)
        _Scenarios.RemoveAt(Index)
        ' Make sure there's always a current scenario
        Dim CurrentScenarioName As String = ""
        If Index = 0 AndAlso _Scenarios.Count > 0 Then
            CurrentScenarioName = CType(_Scenarios(0), CVScenario).Name
        End If
        ' Raise events
        If _Events IsNot Nothing Then
            _Events.RaiseScenarioRemoved(oScenario)
        End If
    End Sub
#End Region

#Region " RenameScenario "
    Public Function RenameScenario(ByVal Name As String, ByVal NewName As String) As String
        Dim Scenario As CVScenario = Me.GetScenario(Name)
        If Scenario Is Nothing Then
            Dim ErrMsg As String = "Cannot find scenario with name: " + Name
            Throw New AnalysisException(ErrMsg, CVErrorLevel.Critical)
        End If
        ' The scenario still holds its old name at this point, so renaming "Base" to "base" keeps
        ' the requested name without a number appended.
        If String.Compare(NewName, Scenario.Name, True) <> 0 Then NewName = Me.GetValidName(NewName)
        ' The event gets the old name exactly as the caller passed it. Calling with "base" when
        ' the stored name is "Base" reports "base".
        Scenario.SetName(NewName)
        If IndexOf(NewName) = 0 Then
        End If
        ' Notify event sink
        If _Events IsNot Nothing Then
            _Events.RaiseScenarioRenamed(Name, Scenario)
        End If
        Return NewName
    End Function

    ''' <summary>
    ''' The old name is read from the scenario before the change, so the event always reports the
    ''' stored spelling. If the new name differs only in case, as with "Base" to "BASE", it skips
    ''' GetValidName and is stored unvalidated.
    ''' </summary>
    Public Function RenameScenario(ByVal ID As Guid, ByVal NewName As String) As String
        Dim Scenario As CVScenario = Me.GetScenario(ID)
        If Scenario Is Nothing Then
            Dim ErrMsg As String = "Cannot find scenario with ID: " + ID.ToString
            Throw New AnalysisException(ErrMsg, CVErrorLevel.Critical)
        End If
        Dim Name As String = Scenario.Name
        If String.Compare(NewName, Name, True) <> 0 Then NewName = Me.GetValidName(NewName)
        Scenario.SetName(NewName)
        If IndexOf(NewName) = 0 Then
        End If
        ' Notify event sink
        If _Events IsNot Nothing Then
            _Events.RaiseScenarioRenamed(Name, Scenario)
        End If
        Return NewName
    End Function
#End Region

#Region " ClearScenarios "
    ''' <summary>
    ''' Empties the list without calling CVValues.DeleteValues and without raising any removal
    ''' events.
    ''' </summary>
    Friend Sub ClearScenarios()
        SyncLock _Scenarios.SyncRoot
            _Scenarios.Clear()
        End SyncLock
    End Sub
#End Region

#Region " GetValidName "
    ''' <summary>
    ''' Cuts the name to 50 characters, passes it through StringMod.ValidateName, then keeps calling
    ''' AppendNumber until no scenario matches ignoring case. With "New Scenario" already present,
    ''' the default input never comes back unchanged. A Nothing name throws at Name.Length.
    ''' </summary>
    Public Function GetValidName(Optional ByVal Name As String = "New Scenario") As String
        ' Make sure no more than 50 characters
        If Name.Length > 50 Then Name = Name.Substring(0, 50)
        Name = StringMod.ValidateName(Name)
        Do While IndexOf(Name) >= 0
            Name = StringMod.AppendNumber(Name, 50)
        Loop
        Return Name
    End Function
#End Region

#Region " IndexOf "
    Private Function IndexOf(ByVal Name As String) As Integer
        ' Holding a local reference means a concurrent Scenarios setter cannot swap the list out
        ' partway through the scan.
        Dim oScenarios As ArrayList = _Scenarios
        Dim LookFor As String = Name.ToLower
        Dim Index As Integer = -1
        SyncLock oScenarios.SyncRoot
            Dim oScenario As CVScenario
            For Each oScenario In oScenarios
                If LookFor = oScenario.Name.ToLower Then
                    ' ArrayList.IndexOf rescans from the start using Equals. CVScenario shows no
                    ' Equals override, so this finds the position of the same object, at the cost
                    ' of a second pass.
                    Index = oScenarios.IndexOf(oScenario)
                    Exit For
                End If
            Next
        End SyncLock
        Return Index
    End Function

    ''' <summary>
    ''' Guid.Equals compares values, so any Guid with the same value matches, not only the same
    ''' instance.
    ''' </summary>
    Private Function IndexOf(ByVal ID As Guid) As Integer
        Dim oScenarios As ArrayList = _Scenarios
        Dim Index As Integer = -1
        SyncLock oScenarios.SyncRoot
            Dim oScenario As CVScenario
            For Each oScenario In oScenarios
                If ID.Equals(oScenario.ID) Then
                    Index = oScenarios.IndexOf(oScenario)
                    Exit For
                End If
            Next
        End SyncLock
        Return Index
    End Function

    ''' <summary>
    ''' Returns the first scenario whose ArcFrameID matches, or -1 if none does.
    ''' </summary>
    Private Function IndexOf(ByVal ArcID As Integer) As Integer
        Dim oScenarios As ArrayList = _Scenarios
        Dim Index As Integer = -1
        SyncLock oScenarios.SyncRoot
            Dim oScenario As CVScenario
            For Each oScenario In oScenarios
                If ArcID = oScenario.ArcFrameID Then
                    Index = oScenarios.IndexOf(oScenario)
                    Exit For
                End If
            Next
        End SyncLock
        Return Index
    End Function
#End Region

#Region " Interface ICVScenarioCollection "
    Public Function GetValidName1(ByVal Name As String) As String Implements RenmeLix.CV2.Analysis.ICVCollection.GetValidName
        Return GetValidName(Name)
    End Function

    ''' <summary>
    ''' Returns True or throws from DeleteScenario; it never returns False.
    ''' </summary>
    Public Function DeleteScenario1(ByVal Name As String) As Boolean Implements RenmeLix.CV2.Analysis.ICVScenarioCollection.DeleteScenario
        DeleteScenario(Name)
        Return True
    End Function

    Public Function NewScenario(ByVal Name As String) As RenmeLix.CV2.Analysis.ICVScenario Implements RenmeLix.CV2.Analysis.ICVScenarioCollection.NewScenario
    End Function

    Public Function RenameScenario1(ByVal OldName As String, ByVal NewName As String) As Boolean Implements RenmeLix.CV2.Analysis.ICVScenarioCollection.RenameScenario
        Return True
    End Function

    ''' <summary>
    ''' Throws AnalysisException for an unknown name instead of returning Nothing.
    ''' </summary>
    Public ReadOnly Property Scenario(ByVal Name As String) As RenmeLix.CV2.Analysis.ICVScenario
        Get
            Return GetScenario(Name)
        End Get
    End Property

    ''' <summary>
    ''' Interface callers receive a copy, whereas the public Scenarios property hands out the live
    ''' list.
    ''' </summary>
    Private ReadOnly Property Scenarios1() As System.Collections.ArrayList Implements RenmeLix.CV2.Analysis.ICVScenarioCollection.Scenarios
        Get
            Return GetScenarios()
        End Get
    End Property
#End Region

#Region " Interface ICollection "
    ''' <summary>
    ''' Enumerates the live list without taking a lock, so callers iterating while other threads
    ''' change the collection must lock SyncRoot themselves.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.ICollection.GetEnumerator
        Return _Scenarios.GetEnumerator
    End Function

    Public Function GetScenarioNames1() As System.Collections.ArrayList Implements RenmeLix.CV2.Analysis.ICVScenarioCollection.GetScenarioNames
        Return GetScenarioNames()
    End Function

    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        _Scenarios.CopyTo(array, index)
    End Sub

    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return _Scenarios.Count
        End Get
    End Property

    ''' <summary>
    ''' True for the list built at construction. After the Scenarios setter runs, it reports
    ''' whatever the assigned list reports.
    ''' </summary>
    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return _Scenarios.IsSynchronized
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return _Scenarios.SyncRoot
        End Get
    End Property
#End Region

#Region " Interface ICVCollection "
    ''' <summary>
    ''' Contains compares with Equals, so only the same object is treated as a duplicate. Add skips
    ''' name validation, CVValues and events, and the item must be a CVScenario or later casts and
    ''' loops will throw.
    ''' </summary>
    Public Sub Add(ByVal Item As Object) Implements RenmeLix.CV2.Analysis.ICVCollection.Add
        If _Scenarios.Contains(Item) = False Then
            _Scenarios.Add(Item)
        End If
    End Sub

#End Region

End Class
#End Region
