Namespace RenmeLix.AnalysisUI
''' <summary>
''' A multi-select list whose item at AllItemIndex stands for every item. Choosing it clears the
''' others, choosing another item clears it, and an empty selection falls back to it.
''' IgnoreSelection turns these rules off.
''' </summary>
Public Class AllItemListBox
    Inherits System.Windows.Forms.ListBox

    Private _AllItemIndex As Integer = 0
    Private _IgnoreSelection As Boolean
    Private _bAllSelected As Boolean
    Private _bChanging As Boolean

    Public Property AllItemIndex() As Integer
        Get
            Return _AllItemIndex
        End Get
        Set(ByVal Value As Integer)
            _AllItemIndex = Value
        End Set
    End Property

    Public Property IgnoreSelection() As Boolean
        Get
            Return _IgnoreSelection
        End Get
        Set(ByVal Value As Boolean)
            _IgnoreSelection = Value
        End Set
    End Property

    ''' <summary>
    ''' Selects the items whose text is in items; with no items, selects the All item.
    ''' </summary>
    Public Sub SelectItems(ByVal items As ICollection)
        _bChanging = True
        Me.ClearSelected()
        If (Not items Is Nothing) Then
            For Each item As Object In items
                Dim i As Integer = Me.Items.IndexOf(item)
                If (i >= 0) Then Me.SetSelected(i, True)
            Next
        End If
        _bChanging = False
        If (Me.SelectedIndices.Count = 0) AndAlso (_AllItemIndex < Me.Items.Count) Then Me.SetSelected(_AllItemIndex, True)
        _bAllSelected = (_AllItemIndex < Me.Items.Count) AndAlso Me.GetSelected(_AllItemIndex)
    End Sub

    Protected Overrides Sub OnSelectedIndexChanged(ByVal e As System.EventArgs)
        If (Not _IgnoreSelection) AndAlso (Not _bChanging) AndAlso (_AllItemIndex < Me.Items.Count) Then
            _bChanging = True
            Dim bAll As Boolean = Me.GetSelected(_AllItemIndex)
            If (bAll) AndAlso (Not _bAllSelected) Then
                For i As Integer = 0 To Me.Items.Count - 1
                    If (i <> _AllItemIndex) Then Me.SetSelected(i, False)
                Next
            ElseIf (bAll) AndAlso (Me.SelectedIndices.Count > 1) Then
                Me.SetSelected(_AllItemIndex, False)
            ElseIf (Me.SelectedIndices.Count = 0) Then
                Me.SetSelected(_AllItemIndex, True)
            End If
            _bAllSelected = Me.GetSelected(_AllItemIndex)
            _bChanging = False
        End If
        MyBase.OnSelectedIndexChanged(e)
    End Sub

End Class
End Namespace
