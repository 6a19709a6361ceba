Option Strict On
Option Explicit On 

Imports System.Collections
Imports System.Collections.ObjectModel
Imports System.ComponentModel

''' <summary>
''' Ordered list of analysis categories whose names are unique, ignoring case. "General"
''' (EMPTY_NAME) is the fallback for blank or unknown names.
''' </summary>
Public Class CVCategories

	Implements ICVCategoryCollection
#Region " private fields "

    Private Shared _CVC As CVCategories                           ' singleton instance ref
    Private _bIAmSingleton As Boolean
    Private _Events As ICVAnalysisEvents
    ''' <summary>
    ''' The synchronized wrapper locks each call on its own. Multi-step work, such as enumerating or
    ''' a remove followed by an insert, is not atomic, so enumerations lock SyncRoot.
    ''' </summary>
    Private _Categories As ArrayList = ArrayList.Synchronized(New ArrayList) ' collection of categories
#End Region
#Region " constructor "
	''' <summary>
	''' Every construction replaces the shared reference that Instance returns.
	''' </summary>
	Public Sub New()
        MyBase.New()
        _bIAmSingleton = True
        _CVC = Me
	End Sub
    ' Initialize is public, but is meant to be called from the 
    ' class's companion  method, having the same visability scope.
    ' This class is not supposed to subclassed by 3rd parties, 
    ' so 'protected' modifier will never be used.
    '-----------------------------------------------------------
    Friend Sub Initialize(ByVal Analysis As ICVAnalysis)
        ' Analysis must also implement ICVAnalysisEvents, or CType throws InvalidCastException.
        ' Until this runs, _Events is Nothing and renames raise no event.
        _Events = CType(Analysis, ICVAnalysisEvents)
    End Sub
#End Region
#Region " methods "
    ' Instance() returns a reference to the only instance of the 
    ' Analysis class that can ever exist in a running app
    '----------------------------------------------------------
    <DebuggerStepThrough()> Public Shared Function Instance() As CVCategories
        ' Returns Nothing before any instance is built and after Dispose.
        Return _CVC
    End Function
	Public Sub Dispose()
        ' The list is cleared before it is set to Nothing. After Dispose, any member that touches
        ' _Categories throws NullReferenceException.
        ClearCategories()
        _Events = Nothing
        _Categories = Nothing
        If _bIAmSingleton AndAlso _CVC Is Me Then _CVC = Nothing
        _bIAmSingleton = False
	End Sub
        
    ' Categories property; returns a reference to the category collection of 
    ' this analysis; used in serialization
    '-------------------------------------------------------------------------
    <XMLSerialize(-1)> _
    Public Property Categories() As ArrayList
        Get
            Return _Categories
        End Get
        Set(ByVal Value As ArrayList)
            ' The list is used exactly as assigned. Every item must be a CVCategory, or the
            ' DirectCast calls in the lookups throw. Index values are not renumbered.
            _Categories = Value
        End Set
    End Property
    
    Public Function IsCategoryName(ByVal Name As String) As Boolean
        ' A blank or whitespace name tests for the "General" entry.
        Return (IndexOf(Name) >= 0)
    End Function
    ' return the name of the category guid
    '-------------------------------------
    Public Function GetCategoryName(ByVal ID As Guid) As String
        ' An unknown ID gives "General", even when no such category exists.
        Dim idx As Integer
        Dim s As String = EMPTY_NAME

        idx = IndexOf(ID)
        If idx >= 0 Then s = DirectCast(_Categories(idx), CVCategory).Name
        Return s
    End Function
    ' returns category Guid based on the name given
    '----------------------------------------------
    Public Function GetCategoryID(ByVal Name As String) As Guid Implements ICVCategoryCollection.GetCategoryID
        Dim idx As Integer = IndexOf(Name)

        ' Unknown names fall back to "General". If that category is missing too, idx stays -1 and
        ' the indexer throws ArgumentOutOfRangeException.
        If idx < 0 Then idx = IndexOf(EMPTY_NAME)
        Return DirectCast(_Categories(idx), CVCategory).ID
    End Function

    ' return category names in an Arraylist
    '--------------------------------------
    Public Function GetCategoryNames() As ArrayList
        Dim theCategory As CVCategory
        Dim aCats As New ArrayList

        SyncLock _Categories.SyncRoot
            Dim oEnum As IEnumerator = _Categories.GetEnumerator
            While oEnum.MoveNext
                theCategory = DirectCast(oEnum.Current, CVCategory)
                aCats.Add(theCategory.Name)
            End While
        End SyncLock

        Return aCats
    End Function
	Public Function NewCategory(ByVal Name As String) As String Implements ICVCategoryCollection.NewCategory

	End Function
	Public Sub DeleteCategory(ByVal Name As String)

	End Sub

    ' SyncIndexes: after insterts or removals indexes may be off
    ' this resyncs the indexes to positions in the list
    '-------------------------------------------------------------
    Private Sub SyncIndexes()
        ' Afterwards every Index equals its list position: 0, 1, 2 and so on.
        Dim aCat As CVCategory
        Dim iCnt As Integer = 0

        SyncLock _Categories.SyncRoot
            Dim oEnum As IEnumerator = _Categories.GetEnumerator
            While oEnum.MoveNext
                aCat = DirectCast(oEnum.Current, CVCategory)
                If aCat.Index <> iCnt Then aCat.SetIndex(iCnt)
                iCnt = iCnt + 1
            End While
        End SyncLock

    End Sub
    Public Function RenameCategory(ByVal Name As String, _
      ByVal NewName As String) As String Implements ICVCategoryCollection.RenameCategory
        Dim theCat As CVCategory
        Dim idx As Integer

        ' Like IndexOf below, this test ignores case and treats a blank name as "General".
        If Name = "" OrElse Name.Trim = "" OrElse String.Compare(Name, EMPTY_NAME, True) = 0 Then
            Dim s As String = "Cannot rename the empty category"
            Throw New AnalysisException(s, CVErrorLevel.Warning)
        Else
            ' see if category exists
            '------------------------
            idx = IndexOf(Name)
            ' If Name is not found, nothing changes, no event is raised, and NewName is returned
            ' without validation.
            If idx >= 0 Then

                ' IndexOf also finds the category being renamed, so a change of case only (for
                ' example "Roads" to "roads") skips GetValidName and keeps the requested name.
                If IndexOf(NewName) <> idx Then NewName = GetValidName(NewName)

                theCat = DirectCast(_Categories(idx), CVCategory)
                theCat.SetName(NewName)
                ' The event is raised after the name changes, with the old and new names.
                If Not _Events Is Nothing Then _
                    _Events.RaiseCategoryRenamed(Name, NewName)
            End If

            Return NewName
        End If

	End Function
    Public Sub MoveCategoryUp(ByVal Name As String) Implements ICVCategoryCollection.MoveCategoryUp
        Dim aCat As CVCategory
        Dim iIdx As Integer = IndexOf(Name)

        ' Nothing happens for the first item (0) or a missing name (-1). Only the two swapped
        ' items get new indexes. Moving index 3 up sets it to 2, and the item that was at 2
        ' becomes 3.
        If iIdx > 0 Then
            aCat = DirectCast(_Categories(iIdx), CVCategory)
            _Categories.RemoveAt(iIdx)
            _Categories.Insert(iIdx - 1, aCat)
            aCat.SetIndex(iIdx - 1)
            DirectCast(_Categories(iIdx), CVCategory).SetIndex(iIdx)
        End If

    End Sub
	Public Sub MoveCategoryDown(ByVal Name As String) Implements ICVCategoryCollection.MoveCategoryDown
        Dim aCat As CVCategory
        Dim iIdx As Integer = IndexOf(Name)

        ' Nothing happens for the last item or a missing name.
        If iIdx >= 0 And iIdx < (_Categories.Count - 1) Then

            aCat = DirectCast(_Categories(iIdx), CVCategory)
            _Categories.RemoveAt(iIdx)
            _Categories.Insert(iIdx + 1, aCat)
            aCat.SetIndex(iIdx + 1)
            ' The item that was at iIdx + 1 has moved down to iIdx.
            DirectCast(_Categories(iIdx), CVCategory).SetIndex(iIdx)
        End If

	End Sub
    ' Analysis calls this when a report is opened; replace all current
    ' categories with those remembered by the report
    '--------------------------------------------------------------
    Friend Sub ClearCategories()
        ' No events are raised. "General" is removed too, so GetCategoryID throws for unknown
        ' names until it is added again.
        _Categories.Clear()
    End Sub
    
    ' make sure new categories etc names are valid
    ' returns a name that is unique to the context defined by the 
    ' system and categories present in the analysis
    ' Rule:  Valid name must satisfie the following conditions:
    '   - It must not exceed 50 characters in length
    '   - It must not be a duplicate of any name it is being
    '     compared against
    '----------------------------------------------------------
    Public Function GetValidName(Optional ByVal Name As String = "New Category") As String
        Dim i As Integer

        ' Only names over 50 characters are cut, and they are cut to 48. A 51-character name
        ' becomes 48, while a 50-character name stays as it is. A Nothing name throws
        ' NullReferenceException.
        If Name.Length > 50 Then ' no names >50 chars
            Name = Name.Substring(0, 48)
        End If
        ' add numeric suffix to any name tht matches the name being compared against
        Do While True
            ' The loop ends only when IndexOf misses, so AppendNumber must return a new name on
            ' each pass.
            i = IndexOf(Name)
            If i < 0 Then Exit Do
            Name = StringMod.AppendNumber(Name, 0)
        Loop

        Return Name
    End Function
    
    ''' <summary>
    ''' The first match wins, ignoring case. A blank name matches the entry whose Name is exactly
    ''' "General". A Nothing name throws on ToLower.
    ''' </summary>
    Private Function IndexOf(ByVal Name As String) As Integer
        Dim AL As ArrayList = _Categories
        Dim sC As String = Name.ToLower
        Dim Idx As Integer = -1
        Dim aC As CVCategory

        If Name.Trim <> "" Then

            SyncLock AL.SyncRoot
                Dim oEnum As IEnumerator = AL.GetEnumerator
                While oEnum.MoveNext
                    aC = DirectCast(oEnum.Current, CVCategory)
                    If sC = aC.Name.ToLower Then
                        Idx = AL.IndexOf(aC)
                        Exit While
                    End If
                End While
            End SyncLock

        Else

            SyncLock AL.SyncRoot
                Dim oEnum As IEnumerator = AL.GetEnumerator
                While oEnum.MoveNext
                    aC = DirectCast(oEnum.Current, CVCategory)
                    If aC.Name = EMPTY_NAME Then
                        Idx = AL.IndexOf(aC)
                        Exit While
                    End If
                End While
            End SyncLock
        End If

        Return Idx
    End Function
    ' IndexOf(ID): searches _Categories for category using ID as key
    ' returns its index in _Categories if found else return -1
    '----------------------------------------------------------------
    Private Function IndexOf(ByVal ID As Guid) As Integer
        Dim aC As CVCategory
        Dim idx As Integer = -1

        SyncLock _Categories.SyncRoot
            Dim oEnum As IEnumerator = _Categories.GetEnumerator
            While oEnum.MoveNext
                aC = DirectCast(oEnum.Current, CVCategory)
                If ID.Equals(aC.ID) Then
                    idx = _Categories.IndexOf(aC)
                    Exit While
                End If
            End While
        End SyncLock

        Return idx
    End Function

#End Region
#Region " published constant "
    ''' <summary>
    ''' CVCategory.Name returns this value for any empty name, so an unnamed category acts as
    ''' "General".
    ''' </summary>
    Public Const EMPTY_NAME As String = "General"
#End Region
#Region " Interface Added "
    ''' <summary>
    ''' The interface gets a new list of names, not the category objects.
    ''' </summary>
    Private ReadOnly Property Categories1() As ArrayList Implements ICVCategoryCollection.Categories
        Get
            Return GetCategoryNames()
        End Get
    End Property
    ' returns name that is unique in the context of this collection
    '--------------------------------------------------------------
    Public Function GetValidName1(ByVal Name As String) As String Implements ICVCollection.GetValidName
        Return GetValidName(Name)
    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        ' This enumeration takes no lock. Changing the list while it runs makes MoveNext throw
        ' InvalidOperationException.
        Return Categories.GetEnumerator
    End Function
    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        _Categories.CopyTo(array, index)
    End Sub
    ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return _Categories.Count
        End Get
    End Property
    ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return _Categories.IsSynchronized
        End Get
    End Property
    ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return _Categories.SyncRoot
        End Get
    End Property
    Public Function DeleteCategory1(ByVal Name As String) As Boolean Implements ICVCategoryCollection.DeleteCategory
        DeleteCategory(Name)
        Return True
    End Function
    ReadOnly Property EmptyName() As String
        Get
            Return EMPTY_NAME
        End Get
    End Property
    ' adds a category object 
    ' its Name property will be set to Item.ToString
    '-----------------------------------------------
    Public Sub Add(ByVal Item As Object) Implements ICVCollection.Add
        ' Item.ToString becomes the name without GetValidName, and no event is raised. Index is
        ' set to the next position. CVCategory cuts names to 50 characters.
        _Categories.Add(New CVCategory(Item.ToString, _Categories.Count))
    End Sub
#End Region
End Class

Public Class CVCategory
	' Constructors: CVCategory class
	'-------------------------------
	Public Sub New()
		' Leaves ID, Name and Index to be set through the public setters.
		MyBase.New()
	End Sub
	Friend Sub New(ByVal Name As String, ByVal Index As Integer)
		PName = Name
        ' Every category built here gets a new ID. Name and Index can change later, but ID stays.
        PID = Guid.NewGuid
		PIndex = Index
	End Sub
#Region " private fields "
    Private _ID As Guid             ' Category.ID unique
    Private _Name As String         ' Category.Name not unique
    Private _Index As Integer       ' Category.Index
#End Region
#Region " public properites "
    <XMLSerialize(-1)> _
    Public Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal Value As Guid)
            _ID = Value
        End Set
    End Property
    ' friend - only subsystem can set these
    Private WriteOnly Property PID() As Guid
        Set(ByVal Value As Guid)
            _ID = Value
        End Set
    End Property
    ' Name property
    '---------------------------------------------------------
    <XMLSerialize(-1)> _
    Public Property Name() As String
        Get
            ' In VB, Nothing equals "", so both read as "General".
            If _Name = "" Then Return CVCategories.EMPTY_NAME
            Return _Name
        End Get
        Set(ByVal Value As String)
            ' The public setter skips the 50-character cut that PName applies.
            _Name = Value
        End Set
    End Property
    ' property has no get
    ' this does not throw if Value is invalid. The subsystem
    ' is expected to precondition Value before calling
    '--------------------------------------------------------
    Private WriteOnly Property PName() As String
        Set(ByVal Value As String)
            ' Cuts to 50 characters, while GetValidName cuts to 48. A Nothing value throws
            ' NullReferenceException.
            If Value.Length > 50 Then
                Value = Value.Substring(0, 50)
            End If
            _Name = Value
        End Set
    End Property
    ' Index property
    '---------------------------------------------------------
    <XMLSerialize(-1)> _
    Public Property Index() As Integer
        Get
            Return _Index
        End Get
        Set(ByVal Value As Integer)
            _Index = Value
        End Set
    End Property

    Private WriteOnly Property PIndex() As Integer
        Set(ByVal Value As Integer)
            _Index = Value
        End Set
    End Property
#End Region
#Region " private procedures "
    Friend Sub SetName(ByVal Name As String)
        PName = Name
    End Sub
    Friend Sub SetIndex(ByVal Index As Integer)
        PIndex = Index
    End Sub
#End Region
    
End Class
