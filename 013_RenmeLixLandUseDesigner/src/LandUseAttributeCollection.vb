' Holds three bindable, type-checked lists of model and land-use attribute items, plus the
' comparers used to sort them. Each list derives from CollectionBase, so every change made through
' List first passes the OnValidate and OnInsert/OnRemove/OnSet hooks, which reject items of the
' wrong type. It then passes the matching On...Complete hook, which calls OnListChanged to raise
' the IBindingList ListChanged event for bound controls. Sorting works on InnerList directly and
' skips those hooks, so each ApplySort raises a Reset notification itself. Name and field lookups
' are linear scans that return the first match. The land-use list fills itself from a layer's
' numeric and text attributes and uses each item's summary flags to decide which charts are
' retained and which are excluded.
Imports System.ComponentModel

Imports RenmeLix.Analysis
Imports RenmeLix.BasicUI
Imports RenmeLix.Utility

''' <summary>
''' Bindable list that accepts only ModelAttrItem entries. It implements ICVModelItemCollection, so
''' callers can add, find and remove items through that interface the same way as with
''' ModelMetaCollection. Inserting, removing or replacing an entry through List raises ListChanged
''' with the entry's index. Clearing or sorting raises a Reset with index -1.
''' </summary>
Public Class ModelPerFeatureCollection
    Inherits CollectionBase
    Implements IBindingList, IList, ICollection, IEnumerable
    Implements ICVModelItemCollection


    'Implementation of ADD
    Public Overloads Function Add(ByVal value As ModelAttrItem) As Integer
        ' Invokes OnInsertComplete
        Dim lListEventArgs As System.ComponentModel.ListChangedEventArgs = Nothing
        Dim index As Integer = 0

        ' List.Add runs OnValidate and OnInsert, which throw ArgumentException for Nothing or any
        ' non-ModelAttrItem, and then OnInsertComplete raises ItemAdded. The returned index is the
        ' new last position, so adding to a three-item list returns 3.
        index = List.Add(value)

        Return index
    End Function 'Add
    ''' <summary>
    ''' Interface entry point: the incoming model item is not stored itself but wrapped in a new
    ''' ModelAttrItem, so GetItem later returns the wrapper and not the object that was passed in.
    ''' </summary>
    Public Overloads Function Add(ByVal value As ICVLUDModelItem) As Integer Implements ICVModelItemCollection.Add
        ' Invokes OnInsertComplete
        Dim lListEventArgs As System.ComponentModel.ListChangedEventArgs = Nothing
        Dim index As Integer = 0
        ' The wrapper is built before insertion, so if its constructor throws, nothing is added
        ' and no ListChanged is raised.
        Dim lModelItem As ModelAttrItem = New ModelAttrItem(value)

        index = List.Add(lModelItem)

        Return index
    End Function 'Add

    'Does this collection contain a given attribute instance name?
    Public Function ContainsItem(ByVal sAttributeName As String) As Boolean Implements ICVModelItemCollection.ContainsItem
        Dim bRetval As Boolean = False

        ' Each entry is cast to ModelAttrItem; OnValidate ensures only that type is ever stored,
        ' so the cast cannot fail for items added through List.
        For Each item As Object In List
            ' Plain string equality on Name; the loop stops at the first hit, so with two items
            ' both named "A" the result is still True after one comparison.
            If CType(item, ModelAttrItem).Name = sAttributeName Then
                bRetval = True
                Exit For
            End If
        Next

        Return bRetval
    End Function

    'Does this collection contain an attribute instance bound to a specific column in a polygon layer?
    Public Function ContainsFieldName(ByVal sFieldName As String) As Boolean
        Dim bRetval As Boolean = False
        Dim item As ModelAttrItem

        ' Entries whose Attribute is Nothing are skipped instead of being dereferenced, so an
        ' unbound item never matches any field name, not even an empty one.
        For Each item In List
            If item.Attribute IsNot Nothing Then
                If item.Attribute.FieldName = sFieldName Then
                    bRetval = True
                    Exit For
                End If
            End If
        Next

        Return bRetval
    End Function

    'Get an attribute instance based on its Name.
    Public Function GetItem(ByVal sAttributeName As String) As ModelAttrItem
        Dim lReturnItem As ModelAttrItem = Nothing
        Dim item As ModelAttrItem

        lReturnItem = Nothing
        ' Returns the first item in current list order whose Name matches, or Nothing if none
        ' does. After ApplySort a different duplicate may come first, because the order has
        ' changed.
        For Each item In List
            If item.Name = sAttributeName Then
                lReturnItem = item
                Exit For
            End If
        Next

        Return lReturnItem
    End Function
    ''' <summary>
    ''' Same first-match scan as GetItem, but the result is typed as ICVLUDModelItem to satisfy
    ''' ICVModelItemCollection. An unknown name yields Nothing.
    ''' </summary>
    Public Function GetModelItem(ByVal sAttributeName As String) As ICVLUDModelItem Implements ICVModelItemCollection.GetModelItem
        Dim lReturnItem As ModelAttrItem = Nothing
        Dim item As ModelAttrItem

        lReturnItem = Nothing
        For Each item In List
            If item.Name = sAttributeName Then
                lReturnItem = item
                Exit For
            End If
        Next

        Return lReturnItem
    End Function

    'Get an attribute instance bound to a specific field within a given polygon layer.
    Public Function GetByFieldName(ByVal sFieldName As String) As ModelAttrItem
        Dim lReturnItem As ModelAttrItem = Nothing
        Dim item As ModelAttrItem

        lReturnItem = Nothing
        ' Like ContainsFieldName, this skips items with no Attribute and returns the first item
        ' bound to sFieldName, or Nothing.
        For Each item In List
            If item.Attribute IsNot Nothing Then
                If item.Attribute.FieldName = sFieldName Then
                    lReturnItem = item
                    Exit For
                End If
            End If
        Next

        Return lReturnItem
    End Function

    ''' <summary>
    ''' The list starts empty; entries arrive only through the Add overloads or the Item setter.
    ''' </summary>
    Public Sub New()
    End Sub

    'Remove an attribtue instance from this collection based on its Name.
    Public Function RemoveItem(ByVal sAttributeName As String) As Boolean Implements ICVModelItemCollection.RemoveItem
        Dim RetVal As Boolean = False

        ' Any exception thrown by the lookups or the removal is caught here and the method returns
        ' False, so a caller sees the same result for an unknown name and for a failed removal.
        Try
            Dim lItem As ModelAttrItem = Nothing
            ' ContainsItem and GetItem each scan the list, so a removal costs two passes. GetItem
            ' alone would already return Nothing for an unknown name.
            If ContainsItem(sAttributeName) Then lItem = GetItem(sAttributeName)
            If lItem IsNot Nothing Then
                ' List.Remove removes the first reference-equal entry, runs OnRemove and then
                ' raises ItemDeleted with the position the item held before removal.
                List.Remove(lItem)
                RetVal = True
            End If
        Catch
        End Try

        Return RetVal
    End Function 'RemoveItem

    ''' <summary>Returns this collection's attribute names.</summary>
    Public Function GetItemNames() As ArrayList
        Dim sReturnList As New ArrayList
        ' Walks the list through its enumerator, so the names come back in the current (possibly
        ' sorted) order, including duplicates, and an empty list gives an empty ArrayList.
        Dim iEnum As IEnumerator = GetEnumerator()

        iEnum.Reset()
        While iEnum.MoveNext()
            sReturnList.Add(CType(iEnum.Current, ModelAttrItem).Name)
        End While

        Return sReturnList
    End Function 'GetItemNames

    ''' <summary>
    ''' Returns only the items whose IncludeInModel flag is set, in list order. The result is a new
    ''' List, so adding to or removing from it does not change this collection.
    ''' </summary>
    Public Function GetSelected() As List(Of ModelAttrItem)
        Dim lResultList As New List(Of ModelAttrItem)

        For Each item As ModelAttrItem In Me
            If item.IncludeInModel Then
                lResultList.Add(item)
            End If
        Next

        Return lResultList
    End Function

    'Propagate changes to non-UI code
    Protected Overridable Sub OnListChanged(ByVal ev As ListChangedEventArgs)
        ' Single place where ListChanged is raised; every On...Complete hook, the clear hook and
        ' the sort methods route through here, so a derived class can override it to intercept all
        ' notifications.
        RaiseEvent ListChanged(Me, ev)
    End Sub 'OnListChanged


#Region "IList Implementation"


    'Implementation of Item property
    Default Public Overloads Property Item(index As Integer) As ModelAttrItem
        Get
            ' An index outside 0..Count-1 returns Nothing here instead of throwing, so callers
            ' must check for Nothing; with Count = 0 every index falls in this case.
            Dim RetVal As ModelAttrItem = Nothing

            If index >= 0 AndAlso index <= Count - 1 Then
                Dim iEnum As IEnumerator = Nothing
                Dim j As Integer = 0
                iEnum = GetEnumerator()
                iEnum.Reset()
                If iEnum.MoveNext Then
                    RetVal = CType(iEnum.Current, ModelAttrItem)
                Else
                    RetVal = Nothing
                End If
                ' Reaches the requested position by stepping the enumerator forward index times
                ' after the first MoveNext. For index 2 it moves to items 0, 1 and 2 in turn, so
                ' each read costs time proportional to the index.
                While j < index
                    iEnum.MoveNext()
                    If Not (iEnum.Current Is Nothing) Then
                        RetVal = CType(iEnum.Current, ModelAttrItem)
                    Else
                        RetVal = Nothing
                    End If
                    j += 1
                End While
            End If

            Return RetVal
        End Get
        Set(ByVal value As ModelAttrItem)
            Dim lItem As ModelAttrItem = Nothing
            ' The setter walks to the position the same way as the getter. An index outside
            ' 0..Count-1 is ignored without an error and without a ListChanged event.
            If index >= 0 AndAlso index <= Count - 1 Then
                Dim iEnum As IEnumerator = Nothing
                Dim j As Integer = 0
                iEnum = GetEnumerator()
                iEnum.Reset()
                If iEnum.MoveNext Then
                    lItem = CType(iEnum.Current, ModelAttrItem)
                Else
                    lItem = Nothing
                End If
                While j < index
                    iEnum.MoveNext()
                    If Not (iEnum.Current Is Nothing) Then
                        lItem = CType(iEnum.Current, ModelAttrItem)
                    Else
                        lItem = Nothing
                    End If
                    j += 1
                End While

                If lItem IsNot Nothing Then
                    ' Assigning through List runs OnValidate and OnSet, which reject a
                    ' non-ModelAttrItem value with ArgumentException, and then OnSetComplete
                    ' raises ItemChanged only if the new reference differs from the old one.
                    List(index) = value
                End If
            End If
        End Set
    End Property 'Item

    ''' <summary>
    ''' Reports the layer of the first entry that has one; entries with no layer are skipped, and an
    ''' empty list or one with no layers yields Nothing.
    ''' </summary>
    Public ReadOnly Property Layer As ICVLayer Implements ICVModelItemCollection.Layer
        Get
            Dim lResult As ICVLayer = Nothing

            For Each item As ModelAttrItem In Me
                If item.Layer IsNot Nothing Then
                    lResult = item.Layer
                    Exit For
                End If
            Next

            Return lResult
        End Get
    End Property

#End Region 'IList Implementation


#Region " Overridden Collection Base Methods "
    ''' <summary>
    ''' Clear removes every entry without per-item hooks, so a single Reset with index -1 tells
    ''' bound views to reload everything.
    ''' </summary>
    Protected Overrides Sub OnClearComplete()
        ' Invokes OnListChanged
        OnListChanged(New ListChangedEventArgs(ListChangedType.Reset, -1))
    End Sub


    ''' <summary>
    ''' Second type check after OnValidate, so an insert of the wrong type fails before the entry
    ''' reaches InnerList and no ItemAdded is raised.
    ''' </summary>
    Protected Overrides Sub OnInsert(index As Integer, value As [Object])
        ' Invokes OnValidate and OnInsertComplete
        If Not (TypeOf value Is ModelAttrItem) Then
            Throw New ArgumentException("value must be of type ModelAttrItem.", "value")
        End If
    End Sub


    ''' <summary>
    ''' Raised after the entry is in InnerList, so handlers that read the list at index already see
    ''' the new item.
    ''' </summary>
    Protected Overrides Sub OnInsertComplete(index As Integer, value As Object)
        ' Invokes OnListChanged
        OnListChanged(New ListChangedEventArgs(ListChangedType.ItemAdded, index))
    End Sub


    ''' <summary>
    ''' The same type guard on removal; it only fires if InnerList somehow holds a foreign object.
    ''' </summary>
    Protected Overrides Sub OnRemove(index As Integer, value As [Object])
        ' Invokes OnValidate and OnRemoveComplete
        If Not (TypeOf value Is ModelAttrItem) Then
            Throw New ArgumentException("value must be of type ModelAttrItem.", "value")
        End If
    End Sub


    ''' <summary>
    ''' Index is the position the item held before removal; by the time handlers run, later items
    ''' have already moved down one place.
    ''' </summary>
    Protected Overrides Sub OnRemoveComplete(index As Integer, value As Object)
        ' Invokes OnListChanged
        OnListChanged(New ListChangedEventArgs(ListChangedType.ItemDeleted, index))
    End Sub


    ''' <summary>
    ''' Checks only the new value, since the old one has already passed validation on insert.
    ''' </summary>
    Protected Overrides Sub OnSet(index As Integer, oldValue As [Object], newValue As [Object])
        ' Invokes OnValidate and OnSetComplete
        If Not (TypeOf newValue Is ModelAttrItem) Then
            Throw New ArgumentException("newValue must be of type ModelAttrItem.", "newValue")
        End If
    End Sub
    Protected Overrides Sub OnSetComplete(index As Integer, oldValue As [Object], newValue As [Object])
        ' Invokes OnListChanged
        If oldValue IsNot newValue Then
            ' Assigning the same reference back to a slot raises no event, which keeps bound
            ' controls from redrawing for a no-op.
            OnListChanged(New ListChangedEventArgs(ListChangedType.ItemChanged, index))
        End If
    End Sub
    ''' <summary>
    ''' CollectionBase calls this before every insert, remove and set. TypeOf ... Is returns False
    ''' for Nothing, so Nothing is rejected with ArgumentException as well.
    ''' </summary>
    Protected Overrides Sub OnValidate(value As [Object])
        If Not (TypeOf value Is ModelAttrItem) Then
            Throw New ArgumentException("value must be of type ModelAttrItem.")
        End If
    End Sub

#End Region 'Overridden Collection Base Methods


#Region "IBindingList Implementation"
    ''' <summary>
    ''' Tells bound controls that existing rows may be edited in place.
    ''' </summary>
    Public ReadOnly Property AllowEdit As Boolean Implements IBindingList.AllowEdit
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' AllowNew is False, so bound grids offer no new-row line; AddNew throws if it is called
    ''' anyway.
    ''' </summary>
    Public ReadOnly Property AllowNew As Boolean Implements IBindingList.AllowNew
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' AllowRemove is False, so bound controls do not offer row deletion; items leave only through
    ''' RemoveItem, List or Clear.
    ''' </summary>
    Public ReadOnly Property AllowRemove As Boolean Implements IBindingList.AllowRemove
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Promises that ListChanged is raised for changes, which the On...Complete hooks and the sort
    ''' methods carry out.
    ''' </summary>
    Public ReadOnly Property SupportsChangeNotification As Boolean Implements IBindingList.SupportsChangeNotification
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Searching is reported unsupported, and Find throws, so bound controls must scan the list
    ''' themselves.
    ''' </summary>
    Public ReadOnly Property SupportsSearching As Boolean Implements IBindingList.SupportsSearching
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Enables column-header sorting in bound grids, which then calls ApplySort.
    ''' </summary>
    Public ReadOnly Property SupportsSorting As Boolean Implements IBindingList.SupportsSorting
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' This list always reports itself as unsorted, even after ApplySort has reordered it.
    ''' </summary>
    Public ReadOnly Property IsSorted As Boolean Implements IBindingList.IsSorted
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Last direction passed to ApplySort; it defaults to Ascending until the first sort.
    ''' </summary>
    Private _SortDirection As ListSortDirection
    Public ReadOnly Property SortDirection As ListSortDirection Implements IBindingList.SortDirection
        Get
            Return _SortDirection
        End Get
    End Property
    ''' <summary>
    ''' Last property passed to ApplySort; it stays Nothing until the first sort.
    ''' </summary>
    Private _SortProperty As PropertyDescriptor
    Public ReadOnly Property SortProperty As PropertyDescriptor Implements IBindingList.SortProperty
        Get
            Return _SortProperty
        End Get
    End Property
    ''' <summary>
    ''' Raised only through OnListChanged.
    ''' </summary>
    Public Event ListChanged(sender As Object, e As ListChangedEventArgs) Implements IBindingList.ListChanged

    ''' <summary>
    ''' Records the sort request and then reorders InnerList in place.
    ''' </summary>
    Public Sub ApplySort(prop As PropertyDescriptor, direction As ListSortDirection) Implements IBindingList.ApplySort
        _SortProperty = prop
        _SortDirection = direction

        ' Always compares the property's value as a string, whatever its type. So, ascending, the
        ' numeric values 9 and 10 sort as "10" before "9", because the first character "1" comes
        ' before "9".
        InnerList.Sort(New StringPropertyComparer(prop, direction))
        ' InnerList.Sort skips the CollectionBase hooks, so without this Reset bound views would
        ' keep showing the old order.
        OnListChanged(New ListChangedEventArgs(ListChangedType.Reset, -1))
    End Sub
    ''' <summary>
    ''' Leaves the current order as it is and only asks bound views to refresh; the recorded sort
    ''' property and direction stay set.
    ''' </summary>
    Public Sub RemoveSort() Implements IBindingList.RemoveSort
        OnListChanged(New ListChangedEventArgs(ListChangedType.Reset, -1))
    End Sub
    ''' <summary>
    ''' Indexes are not supported; this and the next three members throw NotSupportedException when
    ''' called.
    ''' </summary>
    Public Sub AddIndex(ByVal prop As PropertyDescriptor) Implements IBindingList.AddIndex
        Throw New NotSupportedException
    End Sub
    Public Function AddNew() As Object Implements IBindingList.AddNew
        Throw New NotSupportedException
    End Function
    Public Function Find(ByVal prop As PropertyDescriptor, ByVal key As Object) As Integer Implements IBindingList.Find
        Throw New NotSupportedException
    End Function
    Public Sub RemoveIndex(ByVal prop As PropertyDescriptor) Implements IBindingList.RemoveIndex
        Throw New NotSupportedException
    End Sub
#End Region 'IBindingList Implementation

End Class 'ModelPerFeatureCollection



''' <summary>
''' Counterpart of ModelPerFeatureCollection for ModelMetaItem entries. The lookup, add, remove,
''' Item, Layer and notification behaviour is the same, but it checks types and wraps interface
''' items as ModelMetaItem.
''' </summary>
Public Class ModelMetaCollection
    Inherits CollectionBase
    Implements IBindingList, IList, ICollection, IEnumerable, ICVModelItemCollection


    'Implementation of ADD
    Public Overloads Function Add(ByVal value As ModelMetaItem) As Integer
        ' Invokes OnInsertComplete
        Dim lListEventArgs As System.ComponentModel.ListChangedEventArgs = Nothing
        Dim index As Integer = 0

        ' Goes through OnValidate and OnInsert, so Nothing or a non-ModelMetaItem raises
        ' ArgumentException before anything is stored; on success ItemAdded is raised.
        index = List.Add(value)

        Return index
    End Function 'Add
    Public Overloads Function Add(ByVal value As ICVLUDModelItem) As Integer Implements ICVModelItemCollection.Add
        ' Invokes OnInsertComplete
        Dim lListEventArgs As System.ComponentModel.ListChangedEventArgs = Nothing
        Dim index As Integer = 0
        Dim lMetaAttr As ModelMetaItem = Nothing

        ' The interface overload stores a new ModelMetaItem built from the given item, not the
        ' item itself.
        lMetaAttr = New ModelMetaItem(value)

        index = List.Add(lMetaAttr)

        Return index
    End Function 'Add

    'Does this collection contain a given attribute instance name?
    Public Function ContainsItem(ByVal sAttrName As String) As Boolean Implements ICVModelItemCollection.ContainsItem
        Dim bRetval As Boolean = False

        ' First-match scan on Name; the cast holds because OnValidate admits only ModelMetaItem.
        For Each item As Object In List
            If CType(item, ModelMetaItem).Name = sAttrName Then
                bRetval = True
                Exit For
            End If
        Next

        Return bRetval
    End Function

    'Does this collection contain an attribute instance bound to a specific column in a polygon layer?
    Public Function ContainsFieldname(ByVal sFieldName As String) As Boolean
        Dim bRetval As Boolean = False

        ' Items without an Attribute are skipped, so they never match a field name.
        For Each item As ModelMetaItem In List
            If item.Attribute IsNot Nothing Then
                If item.Attribute.FieldName = sFieldName Then
                    bRetval = True
                    Exit For
                End If
            End If
        Next

        Return bRetval
    End Function

    'Get an attribute instance based on its Name.
    Public Function GetItem(ByVal sAttrName As String) As ModelMetaItem
        Dim lReturnItem As ModelMetaItem = Nothing

        ' Returns the first item with the given Name in current order, or Nothing for an unknown
        ' name.
        For Each item As Object In List
            If CType(item, ModelMetaItem).Name = sAttrName Then
                lReturnItem = CType(item, ModelMetaItem)
                Exit For
            End If
        Next

        Return lReturnItem
    End Function
    Public Function GetModelItem(ByVal sAttrName As String) As ICVLUDModelItem Implements ICVModelItemCollection.GetModelItem
        Dim lReturnItem As ModelMetaItem = Nothing

        ' Same scan as GetItem, typed as ICVLUDModelItem for the interface.
        For Each item As Object In List
            If CType(item, ModelMetaItem).Name = sAttrName Then
                lReturnItem = CType(item, ModelMetaItem)
                Exit For
            End If
        Next

        Return lReturnItem
    End Function

    'Get an attribute instance bound to a specific field within a given polygon layer.
    Public Function GetByFieldName(ByVal sFieldName As String) As ModelMetaItem
        Dim lReturnItem As ModelMetaItem = Nothing

        ' First item bound to sFieldName, or Nothing; unbound items are passed over.
        For Each item As ModelMetaItem In List
            If item.Attribute IsNot Nothing Then
                If item.Attribute.FieldName = sFieldName Then
                    lReturnItem = item
                    Exit For
                End If
            End If
        Next

        Return lReturnItem
    End Function

    ''' <summary>
    ''' Starts empty; filled only through Add or the Item setter.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>Returns this collection's attribute names.</summary>
    Public Function GetItemNames() As ArrayList
        Dim sReturnList As New ArrayList
        ' Names are returned in current list order, duplicates included.
        Dim iEnum As IEnumerator = GetEnumerator()

        iEnum.Reset()
        While iEnum.MoveNext()
            sReturnList.Add(CType(iEnum.Current, ModelMetaItem).Name)
        End While

        Return sReturnList
    End Function 'GetItemNames

    ''' <summary>
    ''' Filters on IncludeInModel into a new list that does not track later changes to this
    ''' collection.
    ''' </summary>
    Public Function GetSelected() As List(Of ModelMetaItem)
        Dim lResultList As New List(Of ModelMetaItem)

        For Each item As ModelMetaItem In Me
            If item.IncludeInModel Then
                lResultList.Add(item)
            End If
        Next

        Return lResultList
    End Function


    'Remove an attribtue instance from this collection based on its Name.
    Public Function RemoveItem(ByVal sAttrName As String) As Boolean Implements ICVModelItemCollection.RemoveItem
        Dim RetVal As Boolean = False
        ' Exceptions are caught and reported as False, the same result as a name that is not
        ' present.
        Try
            Dim lItem As ModelMetaItem = Nothing
            If ContainsItem(sAttrName) Then lItem = GetItem(sAttrName)
            If lItem IsNot Nothing Then
                ' The removal raises ItemDeleted with the item's former index through
                ' OnRemoveComplete.
                List.Remove(lItem)
                RetVal = True
            End If
        Catch
        End Try

        Return RetVal
    End Function 'RemoveItem

    'Propagate changes to non-UI code
    Protected Overridable Sub OnListChanged(ByVal ev As ListChangedEventArgs)
        ' Every notification in this class passes through here.
        RaiseEvent ListChanged(Me, ev)
    End Sub 'OnListChanged


#Region "IList Implementation"

    'Implementation of Item property
    Default Public Overloads Property Item(index As Integer) As ModelMetaItem
        Get
            Dim RetVal As ModelMetaItem = Nothing

            ' Outside 0..Count-1 the getter returns Nothing without throwing.
            If index >= 0 AndAlso index <= Count - 1 Then
                Dim iEnum As IEnumerator = Nothing
                Dim j As Integer = 0
                iEnum = GetEnumerator()
                iEnum.Reset()
                If iEnum.MoveNext Then
                    RetVal = CType(iEnum.Current, ModelMetaItem)
                Else
                    RetVal = Nothing
                End If
                ' Steps the enumerator forward index times, so reading index n costs n+1 moves.
                While j < index
                    iEnum.MoveNext()
                    If Not (iEnum.Current Is Nothing) Then
                        RetVal = CType(iEnum.Current, ModelMetaItem)
                    Else
                        RetVal = Nothing
                    End If
                    j += 1
                End While
            End If

            Return RetVal
        End Get
        Set(ByVal value As ModelMetaItem)
            Dim lItem As ModelMetaItem = Nothing
            ' An out-of-range index makes the setter do nothing at all, with no exception and no
            ' event.
            If index >= 0 AndAlso index <= Count - 1 Then
                Dim iEnum As IEnumerator = Nothing
                Dim j As Integer = 0
                iEnum = GetEnumerator()
                iEnum.Reset()
                If iEnum.MoveNext Then
                    lItem = CType(iEnum.Current, ModelMetaItem)
                Else
                    lItem = Nothing
                End If
                While j < index
                    iEnum.MoveNext()
                    If Not (iEnum.Current Is Nothing) Then
                        lItem = CType(iEnum.Current, ModelMetaItem)
                    Else
                        lItem = Nothing
                    End If
                    j += 1
                End While

                If lItem IsNot Nothing Then
                    ' The assignment is validated by OnValidate and OnSet and announced as
                    ' ItemChanged only when the reference actually changes.
                    List(index) = value
                End If
            End If
        End Set
    End Property 'Item

    ''' <summary>
    ''' First non-Nothing Layer among the entries, or Nothing for an empty list.
    ''' </summary>
    Public ReadOnly Property Layer As ICVLayer Implements ICVModelItemCollection.Layer
        Get
            Dim lReturnLayer As ICVLayer = Nothing

            For Each item As ModelMetaItem In Me
                If item.Layer IsNot Nothing Then
                    lReturnLayer = item.Layer
                    Exit For
                End If
            Next

            Return lReturnLayer
        End Get
    End Property

#End Region 'IList Implementation

#Region " Overridden Collection Base Methods "
    ''' <summary>
    ''' One Reset replaces per-item notifications after Clear.
    ''' </summary>
    Protected Overrides Sub OnClearComplete()
        ' Invokes OnListChanged
        OnListChanged(New ListChangedEventArgs(ListChangedType.Reset, -1))
    End Sub


    ''' <summary>
    ''' Rejects a non-ModelMetaItem before it is stored.
    ''' </summary>
    Protected Overrides Sub OnInsert(index As Integer, value As [Object])
        ' Invokes OnValidate and OnInsertComplete
        If Not (TypeOf value Is ModelMetaItem) Then
            Throw New ArgumentException("value must be of type ModelMetaItem.", "value")
        End If
    End Sub

    ''' <summary>
    ''' The new item is already at index when handlers run.
    ''' </summary>
    Protected Overrides Sub OnInsertComplete(index As Integer, value As Object)
        ' Invokes OnListChanged
        OnListChanged(New ListChangedEventArgs(ListChangedType.ItemAdded, index))
    End Sub


    ''' <summary>
    ''' Type guard on removal.
    ''' </summary>
    Protected Overrides Sub OnRemove(index As Integer, value As [Object])
        ' Invokes OnValidate and OnRemoveComplete
        If Not (TypeOf value Is ModelMetaItem) Then
            Throw New ArgumentException("value must be of type ModelMetaItem.", "value")
        End If
    End Sub


    ''' <summary>
    ''' Index is the item's position before removal.
    ''' </summary>
    Protected Overrides Sub OnRemoveComplete(index As Integer, value As Object)
        ' Invokes OnListChanged
        OnListChanged(New ListChangedEventArgs(ListChangedType.ItemDeleted, index))
    End Sub


    ''' <summary>
    ''' Only the incoming value is checked.
    ''' </summary>
    Protected Overrides Sub OnSet(index As Integer, oldValue As [Object], newValue As [Object])
        ' Invokes OnValidate and OnSetComplete
        If Not (TypeOf newValue Is ModelMetaItem) Then
            Throw New ArgumentException("newValue must be of type ModelMetaItem.", "newValue")
        End If
    End Sub

    Protected Overrides Sub OnSetComplete(index As Integer, oldValue As [Object], newValue As [Object])
        ' Invokes OnListChanged
        If oldValue IsNot newValue Then
            ' Reassigning the same object raises nothing.
            OnListChanged(New ListChangedEventArgs(ListChangedType.ItemChanged, index))
        End If
    End Sub

    ''' <summary>
    ''' Runs before every insert, remove and set, and also rejects Nothing because TypeOf fails for
    ''' it.
    ''' </summary>
    Protected Overrides Sub OnValidate(value As [Object])
        If Not (TypeOf value Is ModelMetaItem) Then
            Throw New ArgumentException("value must be of type ModelMetaItem.")
        End If
    End Sub

#End Region 'Overridden Collection Base Methods


#Region "IBindingList Implementation"
    ''' <summary>
    ''' In-place edits are allowed for bound controls.
    ''' </summary>
    Public ReadOnly Property AllowEdit As Boolean Implements IBindingList.AllowEdit
        Get
            Return True
        End Get
    End Property 'AllowEdit
    ''' <summary>
    ''' Bound grids show no new-row line; AddNew throws.
    ''' </summary>
    Public ReadOnly Property AllowNew As Boolean Implements IBindingList.AllowNew
        Get
            Return False
        End Get
    End Property 'AllowNew
    ''' <summary>
    ''' Bound controls do not delete rows.
    ''' </summary>
    Public ReadOnly Property AllowRemove As Boolean Implements IBindingList.AllowRemove
        Get
            Return False
        End Get
    End Property 'AllowRemove
    ''' <summary>
    ''' ListChanged is raised for changes through List, Clear and the sort methods.
    ''' </summary>
    Public ReadOnly Property SupportsChangeNotification As Boolean Implements IBindingList.SupportsChangeNotification
        Get
            Return True
        End Get
    End Property 'SupportsChangeNotification
    ''' <summary>
    ''' Find is not available.
    ''' </summary>
    Public ReadOnly Property SupportsSearching As Boolean Implements IBindingList.SupportsSearching
        Get
            Return False
        End Get
    End Property 'SupportsSearching
    ''' <summary>
    ''' Lets bound grids request sorting through ApplySort.
    ''' </summary>
    Public ReadOnly Property SupportsSorting As Boolean Implements IBindingList.SupportsSorting
        Get
            Return True
        End Get
    End Property 'SupportsSorting
    ''' <summary>
    ''' Stays False even after ApplySort has run.
    ''' </summary>
    Public ReadOnly Property IsSorted As Boolean Implements IBindingList.IsSorted
        Get
            Return False
        End Get
    End Property 'IsSorted
    ''' <summary>
    ''' Ascending by default until ApplySort sets it.
    ''' </summary>
    Private _SortDirection As ListSortDirection
    Public ReadOnly Property SortDirection As ListSortDirection Implements IBindingList.SortDirection
        Get
            Return _SortDirection
        End Get
    End Property 'SortDirection
    ''' <summary>
    ''' Nothing until the first ApplySort.
    ''' </summary>
    Private _SortProperty As PropertyDescriptor
    Public ReadOnly Property SortProperty As PropertyDescriptor Implements IBindingList.SortProperty
        Get
            Return _SortProperty
        End Get
    End Property 'SortProperty
    ''' <summary>
    ''' Raised only through OnListChanged.
    ''' </summary>
    Public Event ListChanged(sender As Object, e As ListChangedEventArgs) Implements IBindingList.ListChanged

    ''' <summary>
    ''' Stores the request and sorts InnerList in place.
    ''' </summary>
    Public Sub ApplySort(prop As PropertyDescriptor, direction As ListSortDirection) Implements IBindingList.ApplySort
        _SortProperty = prop
        _SortDirection = direction

        ' Values are compared as text, so numeric properties sort by their characters: "10" sorts
        ' before "9" in ascending order.
        InnerList.Sort(New StringPropertyComparer(prop, direction))
        ' The direct InnerList sort raises no hooks, hence the explicit Reset.
        OnListChanged(New ListChangedEventArgs(ListChangedType.Reset, -1))
    End Sub 'ApplySort
    ''' <summary>
    ''' Does not restore any earlier order; bound views only refresh.
    ''' </summary>
    Public Sub RemoveSort() Implements IBindingList.RemoveSort
        OnListChanged(New ListChangedEventArgs(ListChangedType.Reset, -1))
    End Sub 'RemoveSort
    ''' <summary>
    ''' These four IBindingList members throw NotSupportedException.
    ''' </summary>
    Public Sub AddIndex(ByVal prop As PropertyDescriptor) Implements IBindingList.AddIndex
        Throw New NotSupportedException
    End Sub ' AddIndex
    Public Function AddNew() As Object Implements IBindingList.AddNew
        Throw New NotSupportedException
    End Function 'AddNew
    Public Function Find(ByVal prop As PropertyDescriptor, ByVal key As Object) As Integer Implements IBindingList.Find
        Throw New NotSupportedException
    End Function 'Find
    Public Sub RemoveIndex(ByVal prop As PropertyDescriptor) Implements IBindingList.RemoveIndex
        Throw New NotSupportedException
    End Sub 'RemoveIndex
#End Region 'IBindingList Implementation

End Class 'ModelMetaCollection



'''<summary>Class that holds a LUD.NET Designer collection of land use attributes.</summary>
Public Class LandUseAttributeCollection
    Inherits CollectionBase
    Implements IBindingList, IList, ICollection, IEnumerable


    ''' <summary>
    ''' Requires a non-Nothing forms manager and layer, since both are dereferenced right away. Each
    ''' attribute of the layer whose data type is Double, Integer, SmallInteger or String becomes
    ''' one LandUseAttributeItem, in the layer's attribute order.
    ''' </summary>
    Public Sub New(ByVal FormsMgr As ICVFormsManager, ByVal aLayer As ICVLayer)
        MyBase.New()

        ' _FormsMgr must be set first, because the next line reads it through the FormsManager
        ' property.
        _FormsMgr = FormsMgr
        _Analysis = FormsManager.Analysis
        ' _Layer must be set before the loop below, which reads Layer.Attributes through the
        ' property.
        _Layer = aLayer

        ' The list starts unsorted and ascending, with an empty removed-items list.
        _bSorted = False
        _SortDirection = ListSortDirection.Ascending
        _RemovedItems = New List(Of LandUseAttributeItem)

        Dim lAttr As ICVAttribute
        ' Attributes of any other data type are left out entirely, so a layer with only such
        ' fields gives an empty collection.
        For Each lAttr In Layer.Attributes
            If lAttr.DataType = ecv_FieldType.Double OrElse
                    lAttr.DataType = ecv_FieldType.Integer OrElse
                    lAttr.DataType = ecv_FieldType.SmallInteger OrElse
                    lAttr.DataType = ecv_FieldType.String Then
                ' Added through List, so each insert passes validation and raises ItemAdded. No
                ' handler can be attached yet while the constructor runs.
                List.Add(New LandUseAttributeItem(FormsManager, lAttr))
            End If
        Next
    End Sub 'New

    ''' <summary>
    ''' The value is checked by OnValidate and OnInsert and announced with ItemAdded; the return
    ''' value is its new position.
    ''' </summary>
    Public Overloads Function Add(ByVal value As LandUseAttributeItem) As Integer
        ' Invokes OnInsertComplete
        Dim lListEventArgs As System.ComponentModel.ListChangedEventArgs = Nothing
        Dim index As Integer = 0

        index = List.Add(value)

        Return index
    End Function 'Add


    'Return true if the collection contains an attribute with the given name.
    Public Function ContainsItem(ByVal sAttributeName As String) As Boolean

        Dim bRetval As Boolean = False

        ' Matches on AttributeName; the first hit ends the scan, and an empty list returns False.
        For Each itemx In List
            If CType(itemx, LandUseAttributeItem).AttributeName = sAttributeName Then
                bRetval = True
                Exit For
            End If
        Next

        Return bRetval
    End Function

    ''' <summary>Returns a list of <see cref="ICVChart">ICVChart</see> that correspond to 
    ''' charts that are not shown by this landuse at any scale.</summary>
    Public Function GetExcludedCharts() As List(Of ICVChart)
        ' Works in two passes. The first pass adds each item's layer-scale median and sum charts
        ' when their layer summary flag is off, and records in working lists the LUs-scale charts
        ' that at least one item keeps. The second pass excludes every LUs-scale chart that no
        ' item keeps, each only once. If items A and B share chart C and only B has Summary_LUsAvg
        ' set, C is recorded as kept in the first pass and is not returned.
        Dim lResultList As New List(Of ICVChart)

        'Lists under construction as this function is performed.
        Dim lLUsMedianChartList_Working As New ArrayList
        ' The working lists hold kept LUs-scale charts and are consulted with Contains, which
        ' compares chart references.
        Dim lLUsSumChartList_Working As New ArrayList

        Try
            ' Layer-scale charts get no duplicate check here, so a chart object shared by two
            ' items whose flags are both off is added twice.
            For Each lItem As LandUseAttributeItem In Me
                'charts explicitly retained at the layer scale are not excluded
                'no chart should be planned twice
                If lItem.LayerMedianChart IsNot Nothing AndAlso Not lItem.Summary_LayerAvg Then
                    ' Layer-scale median charts are excluded per item, as soon as that item's
                    ' Summary_LayerAvg is off.
                    lResultList.Add(lItem.LayerMedianChart)
                End If
                If lItem.LayerSumChart IsNot Nothing AndAlso Not lItem.Summary_LayerSum Then
                    lResultList.Add(lItem.LayerSumChart)
                End If

                ' Only the first sighting of a shared LUs median chart is considered. If the first
                ' item carrying it has the flag off, the chart stays unrecorded, and a later item
                ' with the flag on can still record it.
                If lItem.LUsMedianChart IsNot Nothing AndAlso Not lLUsMedianChartList_Working.Contains(lItem.LUsMedianChart) Then
                    ' Recording a chart here means that some item keeps it, which shields it from
                    ' exclusion in the second pass.
                    If lItem.Summary_LUsAvg Then
                        lLUsMedianChartList_Working.Add(lItem.LUsMedianChart)
                    End If
                End If
                If lItem.LUsSumChart IsNot Nothing AndAlso Not lLUsSumChartList_Working.Contains(lItem.LUsSumChart) Then
                    If lItem.Summary_LUsSum Then
                        lLUsSumChartList_Working.Add(lItem.LUsSumChart)
                    End If
                End If
            Next

            ' The second pass can run only after the first has finished, because a chart's kept
            ' status depends on every item that references it.
            For Each lItem As LandUseAttributeItem In Me
                ' The check against lResultList stops a chart shared by several items from being
                ' listed twice, and also skips a chart object already added as a layer-scale
                ' chart.
                If lItem.LUsMedianChart IsNot Nothing AndAlso Not lLUsMedianChartList_Working.Contains(lItem.LUsMedianChart) AndAlso Not lResultList.Contains(lItem.LUsMedianChart) Then
                    lResultList.Add(lItem.LUsMedianChart)
                End If
                ' The same rule applies to LUs-scale sum charts, checked against their own working
                ' list.
                If lItem.LUsSumChart IsNot Nothing AndAlso Not lLUsSumChartList_Working.Contains(lItem.LUsSumChart) AndAlso Not lResultList.Contains(lItem.LUsSumChart) Then
                    lResultList.Add(lItem.LUsSumChart)
                End If
            Next
        Catch ex As Exception
            ' On any failure the error is shown with the layer name as Critical, and the charts
            ' collected so far are still returned.
            Dim lMsg = LUDResourceLoader.CreateString("err_LandUseAttributeCollection_GetExcludedCharts",
                                                      Layer.Name)
            CVError.ShowError(FormsManager.AppWindow, lMsg, ex, ecv_ErrorLevel.Critical)
        End Try
        Return lResultList
    End Function

    ''' <summary>
    ''' The single-pass opposite of GetExcludedCharts. A chart is returned when a referencing item
    ''' has the matching summary flag on. For example, item A has LayerMedianChart M and
    ''' Summary_LayerAvg on, and LUsSumChart S with Summary_LUsSum on, while item B shares S with
    ''' the flag off. The result is M and S, each once.
    ''' </summary>
    Public Function GetRetainedCharts() As List(Of ICVChart)
        Dim lResultList As New List(Of ICVChart)

        Try
            For Each lItem As LandUseAttributeItem In Me
                'charts explicitly retained at the layer scale are not excluded
                'no chart should be planned twice
                If lItem.LayerMedianChart IsNot Nothing AndAlso lItem.Summary_LayerAvg Then
                    ' Layer-scale charts are added without a duplicate check, so the same chart
                    ' kept by two items appears twice.
                    lResultList.Add(lItem.LayerMedianChart)
                End If
                If lItem.LayerSumChart IsNot Nothing AndAlso lItem.Summary_LayerSum Then
                    lResultList.Add(lItem.LayerSumChart)
                End If

                ' LUs-scale charts are added at most once, and not when the same object is already
                ' in the result as a layer-scale chart.
                If lItem.LUsMedianChart IsNot Nothing AndAlso Not lResultList.Contains(lItem.LUsMedianChart) AndAlso lItem.Summary_LUsAvg Then
                    lResultList.Add(lItem.LUsMedianChart)
                End If
                If lItem.LUsSumChart IsNot Nothing AndAlso Not lResultList.Contains(lItem.LUsSumChart) AndAlso lItem.Summary_LUsSum Then
                    lResultList.Add(lItem.LUsSumChart)
                End If
            Next
        Catch ex As Exception
            ' Failures are reported as Critical with the layer name; the partial list is still
            ' returned.
            Dim lMsg = LUDResourceLoader.CreateString("err_LandUseAttributeCollection_GetRetainedCharts",
                                                      Layer.Name)
            CVError.ShowError(FormsManager.AppWindow, lMsg, ex, ecv_ErrorLevel.Critical)
        End Try
        Return lResultList
    End Function

    'Return an attribute object based on name.
    'Returns nothing if collection does not contain an attribute named as provided.
    Public Function GetItem(ByVal sAttributeName As String) As LandUseAttributeItem
        Dim lResultItem As LandUseAttributeItem = Nothing

        lResultItem = Nothing
        ' Returns the first item whose AttributeName matches, or Nothing.
        For Each item As Object In List
            If CType(item, LandUseAttributeItem).AttributeName = sAttributeName Then
                lResultItem = CType(item, LandUseAttributeItem)
                Exit For
            End If
        Next


        Return lResultItem
    End Function 'GetItem


    'Remove an attribtue instance from this collection based on its Name.
    Public Function RemoveItem(ByVal sAttributeName As String) As Boolean
        Dim bReturn As Boolean = False

        Try
            Dim lItem As LandUseAttributeItem = Nothing
            ' Like the other collections, this scans twice and, through the surrounding Try,
            ' reports any exception as False.
            If ContainsItem(sAttributeName) Then
                lItem = GetItem(sAttributeName)
            End If
            If lItem IsNot Nothing Then
                ' Raises ItemDeleted through OnRemoveComplete with the item's former index.
                List.Remove(lItem)
                bReturn = True
            End If
        Catch
        End Try

        Return bReturn
    End Function 'RemoveItem

    'Propagate changes to non-UI code
    Protected Overridable Sub OnListChanged(ByVal ev As ListChangedEventArgs)
        ' All notifications, including the sort Reset, go through here.
        RaiseEvent ListChanged(Me, ev)
    End Sub 'OnListChanged


    ''' <summary>
    ''' Set once in the constructor and used to reach the analysis, the application window for error
    ''' dialogs and the constructor of each item.
    ''' </summary>
    Private _FormsMgr As ICVFormsManager
    Private ReadOnly Property FormsManager As ICVFormsManager
        Get
            Return _FormsMgr
        End Get
    End Property

    ''' <summary>
    ''' Taken from the forms manager during construction, so it reflects the analysis at that moment
    ''' and is not refreshed later.
    ''' </summary>
    Private _Analysis As ICVAnalysis
    Private ReadOnly Property Analysis As ICVAnalysis
        Get
            Return _Analysis
        End Get
    End Property

    ''' <summary>
    ''' The layer whose attributes filled this collection; it is also named in error messages from
    ''' the chart methods.
    ''' </summary>
    Private _Layer As ICVLayer
    Public ReadOnly Property Layer As ICVLayer
        Get
            Return _Layer
        End Get
    End Property

    'Returns true if the collection contains any items that are checked.
    Public Function HasCheckedItems() As Boolean
        ' True as soon as one item has Checked set; an empty collection returns False.
        Dim bReturn As Boolean = False

        For Each item As Object In List
            If CType(item, LandUseAttributeItem).Checked Then
                bReturn = True
                Exit For
            End If
        Next

        Return bReturn
    End Function


    ''' <summary>
    ''' Created empty in the constructor and reachable only through the private RemovedItems
    ''' property below.
    ''' </summary>
    Private _RemovedItems As List(Of LandUseAttributeItem)
    ''' <summary>Those items that overlap with an input (model) attribute that
    ''' no longer is present in the model are removed from this collection.
    ''' This list provides access to those removed items.</summary>
    Private ReadOnly Property RemovedItems As List(Of LandUseAttributeItem)
        Get
            Return _RemovedItems
        End Get
    End Property


#Region " Overridden Collection Base Methods "
    ''' <summary>
    ''' Clear is announced as a single Reset.
    ''' </summary>
    Protected Overrides Sub OnClearComplete()
        ' Invokes OnListChanged
        OnListChanged(New ListChangedEventArgs(ListChangedType.Reset, -1))
    End Sub


    ''' <summary>
    ''' Rejects anything that is not a LandUseAttributeItem before it is stored.
    ''' </summary>
    Protected Overrides Sub OnInsert(index As Integer, value As [Object])
        ' Invokes OnValidate and OnInsertComplete
        If Not (TypeOf value Is LandUseAttributeItem) Then
            Throw New ArgumentException("value must be of type LandUseAttributeItem.", "value")
        End If
    End Sub


    ''' <summary>
    ''' The item already sits at index when handlers run.
    ''' </summary>
    Protected Overrides Sub OnInsertComplete(index As Integer, value As Object)
        ' Invokes OnListChanged
        OnListChanged(New ListChangedEventArgs(ListChangedType.ItemAdded, index))
    End Sub


    ''' <summary>
    ''' Type guard on removal.
    ''' </summary>
    Protected Overrides Sub OnRemove(index As Integer, value As [Object])
        ' Invokes OnValidate and OnRemoveComplete
        If Not (TypeOf value Is LandUseAttributeItem) Then
            Throw New ArgumentException("value must be of type LandUseAttributeItem.", "value")
        End If
    End Sub


    ''' <summary>
    ''' Index is the position the item held before removal.
    ''' </summary>
    Protected Overrides Sub OnRemoveComplete(index As Integer, value As Object)
        ' Invokes OnListChanged
        OnListChanged(New ListChangedEventArgs(ListChangedType.ItemDeleted, index))
    End Sub


    ''' <summary>
    ''' Only the incoming value is checked.
    ''' </summary>
    Protected Overrides Sub OnSet(index As Integer, oldValue As [Object], newValue As [Object])
        ' Invokes OnValidate and OnSetComplete
        If Not (TypeOf newValue Is LandUseAttributeItem) Then
            Throw New ArgumentException("newValue must be of type LandUseAttributeItem.", "newValue")
        End If
    End Sub 'OnSet
    ''' <summary>
    ''' Nothing is raised when a slot is reassigned to the same object.
    ''' </summary>
    Protected Overrides Sub OnSetComplete(index As Integer, oldValue As [Object], newValue As [Object])
        ' Invokes OnListChanged
        If oldValue IsNot newValue Then
            OnListChanged(New ListChangedEventArgs(ListChangedType.ItemChanged, index))
        End If
    End Sub
    ''' <summary>
    ''' Runs before every insert, remove and set; Nothing fails the TypeOf test and is rejected.
    ''' </summary>
    Protected Overrides Sub OnValidate(value As [Object])
        If Not (TypeOf value Is LandUseAttributeItem) Then
            Throw New ArgumentException("value must be of type LandUseAttributeItem.")
        End If
    End Sub

#End Region 'Overridden Collection Base Methods


#Region "IBindingList Implementation"
    ''' <summary>
    ''' Bound controls may edit existing rows.
    ''' </summary>
    Public ReadOnly Property AllowEdit As Boolean Implements IBindingList.AllowEdit
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Bound controls show no new-row line; AddNew throws.
    ''' </summary>
    Public ReadOnly Property AllowNew As Boolean Implements IBindingList.AllowNew
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Bound controls do not delete rows.
    ''' </summary>
    Public ReadOnly Property AllowRemove As Boolean Implements IBindingList.AllowRemove
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' ListChanged is raised for changes through List, Clear and the sort methods.
    ''' </summary>
    Public ReadOnly Property SupportsChangeNotification As Boolean Implements IBindingList.SupportsChangeNotification
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Searching is unavailable; Find throws.
    ''' </summary>
    Public ReadOnly Property SupportsSearching As Boolean Implements IBindingList.SupportsSearching
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Lets bound grids request sorting.
    ''' </summary>
    Public ReadOnly Property SupportsSorting As Boolean Implements IBindingList.SupportsSorting
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Set to True by ApplySort and never cleared, not even by RemoveSort.
    ''' </summary>
    Private _bSorted As Boolean
    Public ReadOnly Property IsSorted As Boolean Implements IBindingList.IsSorted
        Get
            Return _bSorted
        End Get
    End Property

    ''' <summary>
    ''' Ascending is set in the constructor and replaced by each ApplySort.
    ''' </summary>
    Private _SortDirection As ListSortDirection
    Public ReadOnly Property SortDirection As ListSortDirection Implements IBindingList.SortDirection
        Get
            Return _SortDirection
        End Get
    End Property

    ''' <summary>
    ''' Nothing until the first ApplySort.
    ''' </summary>
    Private _SortProperty As PropertyDescriptor
    Public ReadOnly Property SortProperty As PropertyDescriptor Implements IBindingList.SortProperty
        Get
            Return _SortProperty
        End Get
    End Property
    Public Event ListChanged(sender As Object, e As ListChangedEventArgs) Implements IBindingList.ListChanged

    ''' <summary>
    ''' Chooses a comparer from the property's declared type, records the request, sorts InnerList
    ''' in place and announces a Reset. ArrayList.Sort is not stable, so items with equal keys may
    ''' change their relative order.
    ''' </summary>
    Public Sub ApplySort(prop As PropertyDescriptor, direction As ListSortDirection) Implements IBindingList.ApplySort
        Dim lComparer As IComparer = Nothing

        ' The type test is exact, so types not listed below, such as enums, Date or nullable
        ' numbers, fall through to the string comparer.
        If prop.PropertyType = GetType(String) Then
            lComparer = New StringPropertyComparer(prop, direction)
        ElseIf prop.PropertyType = GetType(Integer) OrElse prop.PropertyType = GetType(Long) OrElse prop.PropertyType = GetType(Short) Then
            ' Long values go through Convert.ToInt32. A Long outside the Int32 range makes the
            ' conversion throw OverflowException, and the sort ends with an exception.
            lComparer = New IntegerPropertyComparer(prop, direction)
        ElseIf prop.PropertyType = GetType(Boolean) Then
            ' False sorts before True when ascending.
            lComparer = New BooleanPropertyComparer(prop, direction)
        ElseIf prop.PropertyType = GetType(Double) OrElse prop.PropertyType = GetType(Single) Then
            ' Single values are widened to Double before comparison.
            lComparer = New DoublePropertyComparer(prop, direction)
        Else
            ' Fallback: the value's ToString text is compared.
            lComparer = New StringPropertyComparer(prop, direction)
        End If

        ' The sort state is recorded before the sort runs, so it stays set even if a comparer
        ' throws.
        _SortProperty = prop
        _SortDirection = direction
        _bSorted = True

        ' Sorting InnerList skips the CollectionBase hooks, so the Reset below is the only
        ' notification bound views get.
        InnerList.Sort(lComparer)
        OnListChanged(New ListChangedEventArgs(ListChangedType.Reset, -1))
    End Sub

    ''' <summary>
    ''' Leaves the current order unchanged and only asks bound views to refresh.
    ''' </summary>
    Public Sub RemoveSort() Implements IBindingList.RemoveSort
        OnListChanged(New ListChangedEventArgs(ListChangedType.Reset, -1))
    End Sub
    Public Sub AddIndex(ByVal [property] As System.ComponentModel.PropertyDescriptor) Implements System.ComponentModel.IBindingList.AddIndex
        Throw New System.NotSupportedException()
    End Sub
    Public Function AddNew() As [Object] Implements System.ComponentModel.IBindingList.AddNew
        Throw New System.NotSupportedException()
    End Function
    Public Function Find(ByVal [property] As System.ComponentModel.PropertyDescriptor, ByVal key As [Object]) As Integer Implements System.ComponentModel.IBindingList.Find
        Throw New System.NotSupportedException()
    End Function
    Public Sub RemoveIndex(ByVal [property] As System.ComponentModel.PropertyDescriptor) Implements System.ComponentModel.IBindingList.RemoveIndex
        Throw New System.NotSupportedException()
    End Sub
#End Region 'IBindingList Implementation
End Class

#Region "PropertyComparers"

'''<summary>String-based pproperty comparer for use in sorting collections</summary>
Class StringPropertyComparer
    Implements IComparer
    ''' <summary>
    ''' The property whose value is read from each item being compared.
    ''' </summary>
    Private _Property As PropertyDescriptor
    Private _Direction As ListSortDirection

    Public Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
        _Property = prop
        _Direction = direction
    End Sub

    ''' <summary>
    ''' Reads the property from both items and compares the ToString texts with String.CompareTo,
    ''' which uses the current culture.
    ''' </summary>
    Public Function Compare(ByVal x As [Object], ByVal y As [Object]) As Integer Implements IComparer.Compare
        x = _Property.GetValue(x)
        y = _Property.GetValue(y)
        Dim s1 As String = Nothing
        Dim s2 As String = Nothing

        ' A Nothing value counts as an empty string, so when ascending it sorts ahead of any
        ' non-empty text.
        If x Is Nothing Then
            s1 = ""
        Else
            s1 = x.ToString()
        End If
        If y Is Nothing Then
            s2 = ""
        Else
            s2 = y.ToString()
        End If

        ' Descending swaps the operands instead of negating the result, which reverses the order
        ' exactly.
        If _Direction = ListSortDirection.Ascending Then
            Return s1.CompareTo(s2)
        Else
            Return s2.CompareTo(s1)
        End If
    End Function
End Class

'Integer property comparer for sorting collections
Class IntegerPropertyComparer
    Implements IComparer
    ''' <summary>
    ''' The property read from each compared item, and the direction that decides whether the result
    ''' is reversed.
    ''' </summary>
    Private _Prop As PropertyDescriptor
    Private _Dir As ListSortDirection

    Public Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
        _Prop = prop
        _Dir = direction
    End Sub

    ' Compare method.
    Public Function Compare(ByVal x As [Object], ByVal y As [Object]) As Integer Implements IComparer.Compare
        Dim xVal As Int32 = 0
        Dim yVal As Int32 = 0

        ' After these lines x and y hold property values, not the items themselves.
        x = _Prop.GetValue(x)
        y = _Prop.GetValue(y)

        ' Check for null values.
        If x Is Nothing AndAlso y Is Nothing Then
            ' Two missing values count as equal; a single missing value sorts first when ascending
            ' and last when descending.
            Return 0
        ElseIf x Is Nothing Then
            ' Only x is Nothing here, so x goes before y when ascending.
            If _Dir = ListSortDirection.Ascending Then
                Return -1
            Else
                Return 1
            End If
        ElseIf y Is Nothing Then
            If _Dir = ListSortDirection.Ascending Then
                Return 1
            Else
                Return -1
            End If
        End If

        ' Get integer values and compare.
        xVal = Convert.ToInt32(x)
        ' Convert.ToInt32 accepts Short, Integer and Long in range; a Long beyond Int32 throws
        ' OverflowException.
        yVal = Convert.ToInt32(y)

        ' For example, values 3 and 7 return -1 when ascending and 1 when descending.
        If _Dir = ListSortDirection.Ascending Then
            Return xVal.CompareTo(yVal)
        Else
            Return yVal.CompareTo(xVal)
        End If
    End Function
End Class

'Double property comparer for sorting collections
Class DoublePropertyComparer
    Implements IComparer
    ''' <summary>
    ''' The property read from each item and the requested direction.
    ''' </summary>
    Private _Prop As PropertyDescriptor
    Private _Dir As ListSortDirection

    Public Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
        _Prop = prop
        _Dir = direction
    End Sub

    'Compare method
    Public Function Compare(ByVal x As [Object], ByVal y As [Object]) As Integer Implements IComparer.Compare
        Dim xVal As Double = 0
        Dim yVal As Double = 0

        ' After these lines x and y hold property values, not the items themselves.
        x = _Prop.GetValue(x)
        y = _Prop.GetValue(y)

        'Check for null
        If x Is Nothing AndAlso y Is Nothing Then
            ' Missing values sort first when ascending and last when descending, like in the
            ' integer comparer.
            Return 0
        ElseIf x Is Nothing Then
            If _Dir = ListSortDirection.Ascending Then
                Return -1
            Else
                Return 1
            End If
        ElseIf y Is Nothing Then
            If _Dir = ListSortDirection.Ascending Then
                Return 1
            Else
                Return -1
            End If
        End If

        'Get values and compare
        xVal = Convert.ToDouble(x)
        ' Double.CompareTo places NaN below every other number, so NaN values sort just after
        ' missing ones when ascending.
        yVal = Convert.ToDouble(y)

        If _Dir = ListSortDirection.Ascending Then
            Return xVal.CompareTo(yVal)
        Else
            Return yVal.CompareTo(xVal)
        End If
    End Function
End Class

' Boolean property comparer for sorting collections
Class BooleanPropertyComparer
    Implements IComparer
    ''' <summary>
    ''' The property read from each item and the requested direction.
    ''' </summary>
    Private _Prop As PropertyDescriptor
    Private _Dir As ListSortDirection

    Public Sub New(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
        _Prop = prop
        _Dir = direction
    End Sub

    ' Compare method.
    Public Function Compare(ByVal x As [Object], ByVal y As [Object]) As Integer Implements IComparer.Compare
        Dim xVal As Boolean = False
        Dim yVal As Boolean = False

        ' After these lines x and y hold property values, not the items themselves.
        x = _Prop.GetValue(x)
        y = _Prop.GetValue(y)

        ' Check for null values.
        If x Is Nothing AndAlso y Is Nothing Then
            Return 0
        ElseIf x Is Nothing Then
            If _Dir = ListSortDirection.Ascending Then
                Return -1
            Else
                Return 1
            End If
        ElseIf y Is Nothing Then
            If _Dir = ListSortDirection.Ascending Then
                Return 1
            Else
                Return -1
            End If
        End If

        ' Get true/false values and compare.
        xVal = Convert.ToBoolean(x)
        ' Convert.ToBoolean also accepts numbers and the strings "True" and "False"; other text
        ' throws FormatException.
        yVal = Convert.ToBoolean(y)

        ' Boolean.CompareTo orders False before True, so ascending lists unchecked values first
        ' and descending lists them last.
        If _Dir = ListSortDirection.Ascending Then
            Return xVal.CompareTo(yVal)
        Else
            Return yVal.CompareTo(xVal)
        End If
    End Function
End Class
#End Region 'PropertyComparers
