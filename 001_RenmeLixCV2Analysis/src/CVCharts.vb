Option Strict On
Option Explicit On 

Imports System.Collections
Imports System.ComponentModel
Imports System.Xml.Serialization

''' <summary>
''' Ordered list of charts whose names are unique, ignoring case. There is no fallback name: lookups
''' by a missing name or ID throw.
''' </summary>
Public Class CVCharts

    Implements analysis.ICVChartCollection
#Region " private fields "

    Private Shared _CHTS As CVCharts                                    ' instance ref
    Private _bIAmSingleton As Boolean
    Private _Events As ICVAnalysisEvents
    Private _Charts As ArrayList = ArrayList.Synchronized(New ArrayList)
#End Region
#Region " constructor "
	Public Sub New()
		MyBase.New()

        _bIAmSingleton = True
        ' Every construction replaces the shared reference that Instance returns.
        _CHTS = Me

	End Sub
    ' Initialize is public, but is meant to be called from the 
    ' class's companion  method, having the same visability scope.
    ' This class is not supposed to subclassed by 3rd parties, 
    ' so 'protected' modifier will never be used.
    '-----------------------------------------------------------
    Friend Sub Initialize(ByVal Analysis As ICVAnalysis)
        ' Analysis must also implement ICVAnalysisEvents, or CType throws InvalidCastException.
        ' Until this runs, no chart events are raised.
        _Events = CType(Analysis, ICVAnalysisEvents)
    End Sub
#End Region
#Region " methods "
    ' Instance() returns a reference to the only instance of the 
    ' Analysis class that can ever exist in a running app
    '----------------------------------------------------------
    <DebuggerStepThrough()> Public Shared Function Instance() As CVCharts
        ' Returns Nothing before any instance is built and after Dispose.
        Return _CHTS
    End Function
    ' Dispose() needs no invocation here - but provide a method
    ' so as to keep all the subsystem Dispose() calls (for now)
    '------------------------------------------------------------
    Public Sub Dispose()
        On Error Resume Next

        If _bIAmSingleton AndAlso _CHTS Is Me Then _CHTS = Nothing
        _bIAmSingleton = False
        ' Charts are released without clearing or deleting their items. After this, members that
        ' touch _Charts throw NullReferenceException.
        _Charts = Nothing
        _Events = Nothing

    End Sub
    ' Charts property
    '---------------------------------------------------------
    <XMLSerialize(-1)> _
    Public Property Charts() As ArrayList
        Get
            Return _Charts
        End Get
        Set(ByVal Value As ArrayList)
            ' The list is used exactly as assigned. Every item must be a CVChart, or the lookups
            ' throw on DirectCast.
            _Charts = Value
        End Set
    End Property

    Public Function IsChartName(ByVal Name As String) As Boolean
        Return IndexOf(Name) >= 0
    End Function
    ' return the chart object given its ID
    '-------------------------------------

    Public Function GetChart(ByVal ChartID As Guid) As CVChart
        ' A missing ID is a Critical error, never a Nothing result. Use IsChartName to test a name
        ' first.
        Dim idx As Integer = IndexOf(ChartID)

        If idx < 0 Then
            Dim s As String = "Cannot find chart with ID: " & ChartID.ToString
            Throw New AnalysisException(s, CVErrorLevel.Critical)
        End If

        Return DirectCast(_Charts.Item(idx), CVChart)
    End Function
    Public Function GetChart(ByVal Name As String) As CVChart
        Dim idx As Integer = IndexOf(Name)

        If idx < 0 Then
            Dim s As String = "Cannot find chart with name: " & Name
            Throw New AnalysisException(s, CVErrorLevel.Critical)
        End If

        Return DirectCast(_Charts.Item(idx), CVChart)
    End Function


    ' return analyses Charts as ArrayList
    '-------------------------------------
    Public Function GetCharts() As ArrayList
        ' Shallow copy: changing the returned list leaves the collection unchanged, but the chart
        ' objects are shared.
        Return DirectCast(_Charts.Clone, ArrayList)
    End Function

    ' return a list of the names of charts in the collection
    '--------------------------------------------------
    Public Function GetChartNames() As ArrayList
        Dim theChart As CVChart
        Dim aCharts As New ArrayList

        SyncLock _Charts.SyncRoot
            Dim oEnum As IEnumerator = _Charts.GetEnumerator
            While oEnum.MoveNext
                theChart = DirectCast(oEnum.Current, CVChart)
                aCharts.Add(theChart.Name)
            End While
        End SyncLock

        Return aCharts
    End Function

    ' DeleteChart() ties up loose ends after a chart delete:
    ' - it raises the ChartDeleted event after the chart gets deleted
    '----------------------------------------------------------------
    Public Sub DeleteChart(ByVal Name As String)
        ' A missing name throws from GetChart before anything is deleted.
        Dim theChart As CVChart = GetChart(Name)

        DeleteIt(theChart)
    End Sub
    Public Sub DeleteChart(ByVal theChart As CVChart)
        DeleteIt(theChart)
    End Sub
    Private Sub DeleteIt(ByVal theChart As CVChart)
        ' Charts are matched by ID. A chart not in the collection is ignored and raises no event.
        Dim idx As Integer = IndexOf(theChart.ID)

        If idx < 0 Then Exit Sub

        ' Items and lines are deleted before the chart is removed, and the event comes last.
        ' Handlers therefore get an empty chart that is no longer listed.
        theChart.DeleteAllItems()
        theChart.DeleteAllLines()
        _Charts.Remove(theChart)

        If Not _Events Is Nothing Then _
            _Events.RaiseChartRemoved(theChart)

    End Sub

    ' rename this chart
    '-------------------
    Public Sub RenameChart(ByVal Name As String, _
        ByVal NewName As String)
        ' A missing name throws. A rename to the chart's own name, in any letter case, keeps that
        ' name without a numeric suffix. The event gets the old name and the chart, which
        ' already holds the new name.
        Dim theChart As CVChart = GetChart(Name)

        If String.Compare(NewName, theChart.Name, True) <> 0 Then
            NewName = GetValidName(NewName)
        End If
        theChart.SetName(NewName)

        If Not _Events Is Nothing Then _
            _Events.RaiseChartRenamed(Name, theChart)
    End Sub
    ' Remove all analysis charts after a report is closed
    '---------------------------------------------------------
    Friend Sub ClearCharts()
        ' No events are raised, and the charts' items and lines are not deleted, unlike DeleteIt.
        _Charts.Clear()
    End Sub
    ' creates and returns a new chart 
    ' adds the chart as a listing in the Charts collection
    '-------------------------------------------------------
	Public Function NewChart(ByVal Name As String, _
	  ByVal Type As ecv_ChartType) As CVChart
        Dim aChart As CVChart
        Dim ID As Guid = Guid.NewGuid

        ' The name is made unique before the chart is created. The event is raised after Add, so
        ' handlers find the chart in the collection.
        Name = GetValidName(Name)
        aChart = New CVChart(Name, Type)
        _Charts.Add(aChart)

        If Not _Events Is Nothing Then _
            _Events.RaiseChartAdded(aChart)

        Return aChart

    End Function
    ' make sure new and updated names being and updated names are valid
    ' returns a name that is unique to the context defined by the 
    ' system and the charts present in the analysis 
    ' Rule:  Valid name must satisfie the following conditions:
    '   - It must not exceed 50 characters in length
    '   - It must not be a duplicate of any name it is being
    '     compared against
    '----------------------------------------------------------
	Public Function GetValidName(Optional ByVal Name As String = "New Chart") As String
        ' Only names over 50 characters are cut, and they are cut to 48. For example, 51
        ' characters become 48. The loop ends only when AppendNumber produces an unused name. A
        ' Nothing name throws.
        Dim i As Integer

        If Name.Length > 50 Then ' no names >50 chars
            Name = Name.Substring(0, 48)
        End If
        ' add numeric suffix to any name tht matches the name being compared against
        Do While True
            i = IndexOf(Name)
            If i < 0 Then Exit Do
            Name = StringMod.AppendNumber(Name, 0)
        Loop

        Return Name
    End Function
    ' searches Charts for chart using ChartName as key
    ' returns its index in Charts if found; else returns -1
    '----------------------------------------------------------
    Private Function IndexOf(ByVal Name As String) As Integer
        ' The first case-insensitive match wins. Unlike categories, a blank name has no special
        ' meaning. A Nothing name throws on ToLower.
        Dim AL As ArrayList = _Charts
        Dim sC As String = Name.ToLower
        Dim Idx As Integer = -1
        Dim aC As CVChart

        SyncLock AL.SyncRoot
            Dim oEnum As IEnumerator = AL.GetEnumerator
            While oEnum.MoveNext
                aC = DirectCast(oEnum.Current, CVChart)
                If sC = aC.Name.ToLower Then
                    Idx = AL.IndexOf(aC)
                    Exit While
                End If
            End While
        End SyncLock

        Return Idx
    End Function
    ' IndexOf(ID): searches _Charts for chart using ID as key
    ' returns its index in _Charts if found; else returns -1
    '----------------------------------------------------------------
    Private Function IndexOf(ByVal ID As Guid) As Integer
        Dim AL As ArrayList = _Charts
        Dim Idx As Integer = -1
        Dim aC As CVChart

        SyncLock AL.SyncRoot
            Dim oEnum As IEnumerator = AL.GetEnumerator
            While oEnum.MoveNext
                aC = DirectCast(oEnum.Current, CVChart)
                If ID.Equals(aC.ID) Then
                    Idx = AL.IndexOf(aC)
                    Exit While
                End If
            End While
        End SyncLock
        Return Idx
    End Function
#End Region
#Region "interface stuff "
    ReadOnly Property Chart(ByVal Name As String) As Analysis.ICVChart
        Get
            ' A missing name throws; Nothing is never returned.
            Return GetChart(Name)
        End Get
    End Property
    Private ReadOnly Property Charts1() As ArrayList Implements ICVChartCollection.Charts
        Get
            Return GetCharts()
        End Get
    End Property
    Public Function DeleteChart1(ByVal Name As String) As Boolean Implements ICVChartCollection.DeleteChart
        ' Always returns True. Failures arrive only as exceptions.
        DeleteChart(Name)
        Return True
    End Function
    Public Function GetChart1(ByVal ID As System.Guid) As ICVChart Implements ICVChartCollection.GetChart
        Return GetChart(ID)
    End Function
    Public Function NewChart1(ByVal Name As String, ByVal ChartType As ecv_ChartType) As ICVChart Implements ICVChartCollection.NewChart
        Return NewChart(Name, ChartType)
    End Function
    Public Function RenameChart1(ByVal OldName As String, ByVal NewName As String) As Boolean Implements ICVChartCollection.RenameChart
        ' Always returns True. A missing name throws from GetChart.
        RenameChart(OldName, NewName)
        Return True
    End Function
    Public Function GetValidName1(ByVal Name As String) As String Implements ICVCollection.GetValidName
        Return GetValidName(Name)
    End Function
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        ' This enumeration takes no lock. Changing the list while it runs makes MoveNext throw
        ' InvalidOperationException.
        Return _Charts.GetEnumerator
    End Function
    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        _Charts.CopyTo(array, index)
    End Sub
    ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return _Charts.Count
        End Get
    End Property
    ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return _Charts.IsSynchronized
        End Get
    End Property
    ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return _Charts.SyncRoot
        End Get
    End Property
    ' adds a chart object to the collection
    '-----------------------------------------------
    Public Sub Add(ByVal Item As Object) Implements ICVCollection.Add
        ' Contains uses Equals, so the same chart is never listed twice. The name is not validated
        ' and no event is raised. A non-CVChart item breaks the lookups.
        If Not _Charts.Contains(Item) Then _Charts.Add(Item)
    End Sub
#End Region

End Class
