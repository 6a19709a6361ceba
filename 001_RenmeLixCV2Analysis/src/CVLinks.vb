' Keeps one shared list of directed links and answers bulk queries over it. Each link records the
' ID and element type of a from-element and a to-element. Each construction of CVLinks makes the
' new object the shared Instance. Link, Add and LinkFormula fill the list. HasLink,
' GetLinkElements and Unlink scan it by element ID in one of three modes: either end, only links
' leaving the target (Dependents) or only links arriving at it (Precedents). LinkFormula rebuilds
' a host's precedents from the elements its formula refers to, so those elements become from-ends
' and the host the to-end.
Imports System.Runtime.InteropServices

' This class can manage links in a manner similar to any collection, but offers
' additional functionality for operating on links in bulk that involve
' certain CV elements.
'
Public Class CVLinks
    Implements ICVLinker


    '************************************************************************************
    ' Public Static Interface
    '************************************************************************************


    Public Shared ReadOnly Property Instance() As CVLinks
        Get
            ' Returns the most recently constructed object, or Nothing before any construction or
            ' after that object is disposed.
            Return _Instance
        End Get
    End Property


    ' Implement Singleton
    Private Shared _Instance As CVLinks


    '************************************************************************************
    '
    '************************************************************************************


    <XMLSerialize(-1)>
    Public Property Links As ArrayList
        Get
            Return _Links
        End Get
        Set(ByVal value As ArrayList)
            _Links = value
        End Set
    End Property
    ''' <summary>
    ''' The list starts out synchronized; a list assigned through Links is used as given, and every
    ''' scan here locks whichever list's SyncRoot is current.
    ''' </summary>
    Private _Links As ArrayList = ArrayList.Synchronized(New ArrayList)


#Region " Private declarations "

    ''' <summary>
    ''' Starts True, so an object may clear the shared Instance in Dispose, but only while it is
    ''' still that instance.
    ''' </summary>
    Dim _bIAmSingleton As Boolean = True

#End Region


    Public Sub New()
        ' Each construction replaces the shared Instance, so the newest object wins; earlier
        ' objects keep their own lists but are no longer reachable through Instance.
        _Instance = Me
    End Sub


    Public Sub Dispose()
        ' The identity check stops an older, already replaced object from clearing the reference
        ' to a newer one.
        If _bIAmSingleton AndAlso _Instance Is Me Then
            _Instance = Nothing
            _bIAmSingleton = False
        End If
        ' The list is emptied whether or not this object was the shared instance.
        _Links.Clear()
    End Sub


    ' Remove ALL links in which the Target takes role of ToElement OR FromElement
    Public Sub Unlink(ByVal Target As ICVElement, ByVal LinkType As ecv_LinkType) Implements ICVLinker.Unlink
        Dim Link As CVLink
        Dim LinksToRemove As ArrayList
        Dim LinkEnum As IEnumerator
        Dim RemoveEnum As IEnumerator

        ' Matches are collected first and removed in a second pass, because removing from an
        ' ArrayList while its enumerator is running makes the next MoveNext throw.
        SyncLock _Links.SyncRoot
            LinksToRemove = New ArrayList
            LinkEnum = _Links.GetEnumerator
            Do While LinkEnum.MoveNext
                Link = LinkEnum.Current
                ' Dependents matches links leaving the target (target is FromID), Precedents
                ' matches links arriving at it (target is ToID), and a LinkType outside these
                ' three matches nothing.
                Select Case LinkType
                    Case ecv_LinkType.All
                        If Link.ToID.Equals(Target.ID) _
                        OrElse Link.FromID.Equals(Target.ID) Then
                            LinksToRemove.Add(Link)
                        End If
                    Case ecv_LinkType.Dependents
                        If Link.FromID.Equals(Target.ID) Then
                            LinksToRemove.Add(Link)
                        End If
                    Case ecv_LinkType.Precedents
                        If Link.ToID.Equals(Target.ID) Then
                            LinksToRemove.Add(Link)
                        End If
                End Select
            Loop
            RemoveEnum = LinksToRemove.GetEnumerator
            Do While RemoveEnum.MoveNext
                Link = RemoveEnum.Current
                ' CVLink does not override Equals, so Remove drops the exact instance found in the
                ' first pass.
                _Links.Remove(Link)
            Loop
        End SyncLock
    End Sub


    ' Return an ArrayList of elements who take role of FromElement OR ToElement
    Public Function GetLinkElements(ByVal Target As ICVElement, Optional ByVal LinkType As ecv_LinkType = ecv_LinkType.All) As ArrayList Implements ICVLinker.GetLinkElements
        Dim AL As New ArrayList
        Dim CVElems As CVElements = CVElements.Instance
        Dim Link As CVLink
        Dim LinkEnum As IEnumerator

        ' For All, each link yields the element at its other end, and a link from the target to
        ' itself takes the first branch and is added once. One element can appear several times,
        ' for example when both A to B and B to A exist. GetElement runs while the lock is held.
        SyncLock _Links.SyncRoot
            LinkEnum = _Links.GetEnumerator
            Do While LinkEnum.MoveNext
                Link = LinkEnum.Current
                Select Case LinkType
                    Case ecv_LinkType.All
                        If Link.FromID.Equals(Target.ID) Then
                            AL.Add(CVElems.GetElement(Link.ToID, Link.ToType))
                        ElseIf Link.ToID.Equals(Target.ID) Then
                            AL.Add(CVElems.GetElement(Link.FromID, Link.FromType))
                        End If
                    Case ecv_LinkType.Dependents
                        If Link.FromID.Equals(Target.ID) Then
                            AL.Add(CVElems.GetElement(Link.ToID, Link.ToType))
                        End If
                    Case ecv_LinkType.Precedents
                        If Link.ToID.Equals(Target.ID) Then
                            AL.Add(CVElems.GetElement(Link.FromID, Link.FromType))
                        End If
                End Select
            Loop
        End SyncLock
        Return AL
    End Function


    ' Return True if any links exist for the spcified CVElement
    Public Function HasLink(ByVal Target As ICVElement, Optional ByVal LinkType As ecv_LinkType = ecv_LinkType.All) As Boolean Implements ICVLinker.HasLink
        Dim Link As CVLink
        Dim LinkEnum As IEnumerator

        ' Returns True at the first match; if the loop ends without one, the function falls
        ' through and yields the Boolean default, False.
        SyncLock _Links.SyncRoot
            LinkEnum = _Links.GetEnumerator
            Do While LinkEnum.MoveNext
                Link = LinkEnum.Current
                Select Case LinkType
                    Case ecv_LinkType.All
                        If Link.ToID.Equals(Target.ID) _
                        OrElse Link.FromID.Equals(Target.ID) Then
                            Return True
                        End If
                    Case ecv_LinkType.Dependents
                        If Link.FromID.Equals(Target.ID) Then
                            Return True
                        End If
                    Case ecv_LinkType.Precedents
                        If Link.ToID.Equals(Target.ID) Then
                            Return True
                        End If
                End Select
            Loop
        End SyncLock
    End Function


    Public Function HasLink(ByVal FromElem As ICVElement, ByVal ToElem As ICVElement) As Boolean Implements ICVLinker.HasLink
        Dim Link As CVLink
        Dim LinkEnum As IEnumerator

        ' Direction matters: a link from B to A does not satisfy HasLink(A, B). Only IDs are
        ' compared, not element types.
        SyncLock _Links.SyncRoot
            LinkEnum = _Links.GetEnumerator
            Do While LinkEnum.MoveNext
                Link = LinkEnum.Current
                If Link.FromID.Equals(FromElem.ID) _
                AndAlso Link.ToID.Equals(ToElem.ID) Then
                    Return True
                End If
            Loop
        End SyncLock
    End Function


    ' Create a link for the specified host element based upon the provided CVFormula
    Public Function LinkFormula(ByVal HostElement As ICVElement, ByVal Formula As ICVFormula) As Boolean Implements ICVLinker.LinkFormula
        Dim RE As ICVElement
        Dim RefElems As ArrayList
        Dim ElemEnum As IEnumerator
        Dim Scope As String
        Dim e As Exception

        ' Old precedents are removed before any check, so a Nothing formula, or one whose
        ' referents can't be resolved, still leaves the host with no incoming links.
        Unlink(HostElement, ecv_LinkType.Precedents)
        If Formula Is Nothing Then Return False

        ' An empty formula counts as success and creates no links.
        If Formula.IsEmpty Then Return True

        Scope = ""
        ' Only attributes supply a scope, the name of their layer; other hosts pass an empty
        ' scope.
        If TypeOf HostElement Is ICVAttribute Then
            Scope = CType(HostElement, ICVAttribute).Layer.Name
        End If
        Try
            RefElems = CVFormulaInfo.GetReferentElements(Formula, Scope)
        Catch e
            Return False
        End Try
        ElemEnum = RefElems.GetEnumerator
        Do While ElemEnum.MoveNext
            RE = ElemEnum.Current
            ' Each referent becomes the from-end and the host the to-end, so they later show up as
            ' the host's Precedents; Link skips pairs already present.
            Link(RE, HostElement)
        Loop
        Return True
    End Function


#Region " Functions that Operate on Links "


    Public Overloads Sub Link(ByVal FromElem As ICVElement, ByVal ToElem As ICVElement) Implements ICVLinker.Link
        SyncLock _Links.SyncRoot
        ' HasLink takes the same SyncRoot again. Monitor locks are reentrant for one thread, so
        ' other threads see the check and the Add as a single step.
        If Me.HasLink(FromElem, ToElem) = False Then
            _Links.Add(New CVLink(FromElem.ID, FromElem.Type, ToElem.ID, ToElem.Type))
        End If
        End SyncLock
    End Sub


    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        _Links.CopyTo(array, index)
    End Sub


    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return _Links.Count
        End Get
    End Property


    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return _Links.IsSynchronized
        End Get
    End Property


    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return _Links.SyncRoot
        End Get
    End Property


    Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return _Links.GetEnumerator
    End Function


    ''' <summary>
    ''' Unlike Link, Add stores the object as given, with no duplicate check and no lock beyond what
    ''' the list provides itself.
    ''' </summary>
    Public Sub Add(ByVal Link As ICVLink) Implements ICVLinker.Add
        _Links.Add(Link)
    End Sub

#End Region


End Class   'CVLinks Class


' ===========================================================================================


Public Class CVLink
    Implements ICVLink


    ''' <summary>
    ''' Leaves both IDs as Guid.Empty until the properties are set.
    ''' </summary>
    Public Sub New()

    End Sub


    ''' <summary>
    ''' Stores only IDs and types; GetLinkElements looks the elements up again through CVElements
    ''' when it needs them.
    ''' </summary>
    Public Sub New(ByVal FromID As Guid, ByVal FromType As ecv_ElementType, ByVal ToID As Guid, ByVal ToType As ecv_ElementType)
        _FromID = FromID
        _FromType = FromType
        _ToID = ToID
        _ToType = ToType
    End Sub


    <XMLSerialize(-1)>
    Public Property FromID As Guid Implements ICVLink.FromID
        Get
            Return _FromID
        End Get
        Set(ByVal value As Guid)
            _FromID = value
        End Set
    End Property
    Private _FromID As Guid


    <XMLSerialize(-1)>
    Public Property ToID As Guid Implements ICVLink.ToID
        Get
            Return _ToID
        End Get
        Set(ByVal value As Guid)
            _ToID = value
        End Set
    End Property
    Private _ToID As Guid


    Public Property FromType As ecv_ElementType Implements ICVLink.FromType
        Get
            Return _FromType
        End Get
        Set(ByVal value As ecv_ElementType)
            _FromType = value
        End Set
    End Property
    Private _FromType As ecv_ElementType


    ''' <summary>
    ''' Integer view of FromType marked for serialization. Both properties share one field, and
    ''' setting this one casts the number with no range check.
    ''' </summary>
    <XMLSerialize(-1)>
    Public Property IFromType As Integer
        Get
            Return _FromType
        End Get
        Set(ByVal value As Integer)
            _FromType = CType(value, ecv_ElementType)
        End Set
    End Property


    Public Property ToType As ecv_ElementType Implements ICVLink.ToType
        Get
            Return _ToType
        End Get
        Set(ByVal value As ecv_ElementType)
            _ToType = value
        End Set
    End Property
    Private _ToType As ecv_ElementType


    ''' <summary>
    ''' Integer view of ToType, working the same way as IFromType.
    ''' </summary>
    <XMLSerialize(-1)>
    Public Property IToType As Integer
        Get
            Return _ToType
        End Get
        Set(ByVal value As Integer)
            _ToType = CType(value, ecv_ElementType)
        End Set
    End Property


End Class


' ===========================================================================================
