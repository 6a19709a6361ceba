'/ This class provides base implementation for objects implementing the CVCollection interface.
Friend MustInherit Class CVComponentCollectionBase
    Implements ICVCollection

    Private _Items As ArrayList

#Region "Constructor"

    ' /Initialize a new instance of CVComponentCollectionBase, which creates an empty collection.
    Protected Sub New()
        ' The list is wrapped with ArrayList.Synchronized, so single calls take a lock.
        ' Enumerating still needs SyncRoot held by the caller.
        Me._Items = ArrayList.Synchronized(New ArrayList())
    End Sub

    ' /Initialize a new instance of CVComponentCollectionBase, which creates a collection of the 
    ' /given items.
    Protected Sub New(items As ICollection)
        Me._Items = ArrayList.Synchronized(New ArrayList(items))
    End Sub

    ' /Initialize a new instance of CVComponentCollectionBase, which is based on a given array
    ' /list.
    Protected Sub New(items As ArrayList, bCopyItems As Boolean)
        If bCopyItems Then
            Me._Items = ArrayList.Synchronized(New ArrayList(items))
        Else
            ' With bCopyItems False the given list is used as it is, neither wrapped nor
            ' copied. Changes then show in both places, and IsSynchronized follows that list.
            Me._Items = items
        End If
    End Sub

#End Region

    ' /Adds a component to the collection
    Public Overridable Sub Add(Item As ICVAnalysisComponent) Implements ICVCollection.Add
        ' Duplicates are skipped; ArrayList.Contains compares with Equals.
        SyncLock Me._Items.SyncRoot
            If Not Me._Items.Contains(Item) Then
                Me._Items.Add(Item)
            End If
        End SyncLock
    End Sub

    ' /Checks whether the collection contains a given item.
    Public Overridable Function Contains(Key As Object) As Boolean Implements ICVCollection.Contains
        ' A component key is checked by membership, and a name or ID goes through GetItem. Any
        ' other key type gives False.
        If TypeOf (Key) Is ICVAnalysisComponent Then
            Contains = Me._Items.Contains(Key)
        ElseIf TypeOf (Key) Is String Then
            Contains = (GetItem(Key) IsNot Nothing)
        ElseIf TypeOf (Key) Is Guid Then
            Contains = (GetItem(Key) IsNot Nothing)
        Else
            Contains = False
        End If
    End Function

    ' /Returns the item for a given key. The key may be the object itself, its name or its ID.
    Protected Overridable Function GetItem(Key As Object) As ICVAnalysisComponent Implements ICVCollection.GetItem
        ' /Checking by name...
        If TypeOf (Key) Is String Then
            ' Names are compared case-insensitively through ToLower, and the first match wins.
            Dim sName As String = CStr(Key).ToLower
            Dim comp As ICVAnalysisComponent
            comp = Nothing
            For Each Element As ICVAnalysisComponent In Me._Items
                If Element.Name.ToLower = sName Then
                    comp = Element
                    Exit For
                End If
            Next
            Return comp
        ElseIf TypeOf (Key) Is Guid Then
            Dim ID As Guid = CType(Key, Guid)
            For Each Element As ICVAnalysisComponent In Me._Items
                If Element.ID.Equals(ID) Then Return Element
            Next
        ElseIf TypeOf (Key) Is ICVAnalysisComponent Then
            ' A component key is returned as it is, even when it is not in the collection.
            Return CType(Key, ICVAnalysisComponent)
        Else
            Return Nothing
        End If
        Return Nothing
    End Function

#Region "ICVCollection Implementation"

#Region "Methods"

    ' /Returns a new name which is not used in the collection.
    Public Overridable Function GetValidName(Name As String, Optional MaxLength As Integer = 0) As String Implements ICVCollection.GetValidName
        ' The name is cleaned first, then numbered until no member has it, comparing
        ' case-insensitively. For example, "Road" becomes "Road2", then "Road3".
        Name = GetCleanName(Name)
        Do While Contains(Name)
            Name = AppendNumber(Name, MaxLength)
        Loop
        Return Name
    End Function

    ' /Removes a given component from the collection.
    Public Overridable Sub Remove(key As Object) Implements ICVCollection.Remove
        Dim Comp As ICVAnalysisComponent = GetItem(key)
        If Not Comp Is Nothing Then
            Me._Items.Remove(Comp)
        End If
    End Sub

    ' /Set the location of a component
    Public Overridable Sub SetIndex(key As Object, index As Integer) Implements ICVCollection.SetIndex
        Dim Comp As ICVAnalysisComponent = GetItem(key)
        If Not Comp Is Nothing Then
            ' Unknown keys and indexes outside 0 to Count - 1 are ignored. The item is removed
            ' before it is inserted, so index is its final position, and Count - 1 moves it to
            ' the end.
            If index >= 0 AndAlso index < Me.Count Then
                Me._Items.Remove(Comp)
                Me._Items.Insert(index, Comp)
            End If
        End If
    End Sub

    ' /Get the index of a given component
    Public Overridable Function IndexOf(key As Object) As Integer Implements ICVCollection.IndexOf
        Return Me._Items.IndexOf(Me.GetItem(key))
    End Function

    Private Function AppendNumber(ByVal inString As String, Optional ByVal MaxLength As Integer = 0) As String
        Dim i, iNameLength As Integer
        Dim sOriginalNumber As String = "1"

        ' The string is trimmed first so trailing spaces do not hide a number. The loop below
        ' walks back over the trailing digits; afterwards i is the length of the text before
        ' them, or 0 when the whole string is digits.
        inString = Trim(inString)

        'This function searches for an existing number on the end of a string, then increments that number.

        iNameLength = inString.Length

        'Look for a number on the end of the string
        For i = iNameLength To 1 Step -1
            If Not IsNumeric(Mid(inString, i, 1)) Then Exit For
            sOriginalNumber = Right(inString, iNameLength - i + 1)
        Next i
        ' With no trailing digits the count starts at 1, so the first suffix is 2. "Road5"
        ' gives "Road6" and "12" gives "13".
        sOriginalNumber = (System.Numerics.BigInteger.Parse(sOriginalNumber) + 1).ToString("D")

        ' With MaxLength 6, "Roads9" becomes "Road10": the base is cut to 6 - 2 = 4
        ' characters. MaxLength must be at least the digit count, or Substring gets a negative
        ' length and throws.
        If MaxLength = 0 Then
            'special case if MaxLength is not specified, then return string without padding to maxlen
            'Return the new string
            AppendNumber = inString.Substring(0, i) & sOriginalNumber
        Else
            'make sure we return a string no longer than MaxLength characters
            'first remove as many characters from the original string as we will need to add the new number
            AppendNumber = inString.Substring(0, i)
            'then make sure the remaining (original, truncated) string plus the new number fit within MaxLength
            If MaxLength > (AppendNumber.Length + sOriginalNumber.Length) Then
                'the truncated original string doesn't reach MaxLength
                'so just append the number
                AppendNumber = AppendNumber & sOriginalNumber
            Else
                'now the truncated string plus the addition of the number exceed MaxLength, need to truncate
                AppendNumber = AppendNumber.Substring(0, MaxLength - sOriginalNumber.Length) & sOriginalNumber
            End If
        End If

    End Function

    Private Function GetCleanName(ByVal Name As String) As String

        GetCleanName = CVElements.GetCleanName(Name)

    End Function

#End Region

#Region "Properties"

    ' /Gets an object which can be used to synchronize access to the collection.
    ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
        Get
            Return Me._Items.SyncRoot
        End Get
    End Property

#End Region

#End Region

#Region "ICollection Implementation"

#Region "Methods"

    ' /Copies the elements of the Collection to a one-dimension Array instance at a given index.
    Public Sub CopyTo(array As Array, index As Integer) Implements ICollection.CopyTo
        Me._Items.CopyTo(array, index)
    End Sub

#End Region

#Region "Properties"

    ' /Gets the number of elements contained in the Collection.
    ReadOnly Property Count() As Integer Implements ICollection.Count
        Get
            Return Me._Items.Count
        End Get
    End Property

    ' /Gets a value indicating whether access to the Collection is synchronized (thread-safe).
    ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
        Get
            Return Me._Items.IsSynchronized
        End Get
    End Property

#End Region

#End Region

#Region "IEnumerator Implementation"

#Region "Methods"

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Me._Items.GetEnumerator
    End Function

#End Region

#End Region

    Public Overridable Sub Clear()
        Me._Items.Clear()
    End Sub

    ''' <summary>
    ''' Insert skips the duplicate check that Add makes.
    ''' </summary>
    Protected Overridable Sub Insert(index As Integer, value As ICVAnalysisComponent)
        Me._Items.Insert(index, value)
    End Sub

End Class
