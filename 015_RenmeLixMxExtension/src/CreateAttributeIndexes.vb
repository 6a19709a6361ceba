' Shows the attributes that the analysis's attributes and indicators report as needing an index,
' each one checked at first. When OK is pressed, it creates indexes on the checked ones and
' reports how many were new. ShowDialog shadows the base method: with bSilent it skips the form,
' indexes every listed attribute and returns OK without a message. Because it shadows rather than
' overrides, the silent path only runs when ShowDialog is called through a CreateAttributeIndexes
' reference.
Imports RenmeLix.Analysis

''' <summary>
''' Improve Analysis Performance: lists the map fields the analysis formulas read (the attributes
''' to index of its attributes and indicators) and creates an attribute index on those checked.
''' With bSilent, every index is created without showing the list.
''' </summary>
Public Class CreateAttributeIndexes
    Inherits RenmeLix.BasicUI.CVBasicForm

    Private _Analysis As ICVAnalysis
    Private _bSilent As Boolean
    Private _List As New CheckedListBox
    Private WithEvents _Ok As New Button
    Private _Cancel As New Button

    Public Sub New(ByVal analysis As ICVAnalysis, ByVal bSilent As Boolean)
        _Analysis = analysis
        _bSilent = bSilent
        Text = "Improve Analysis Performance"
        Size = New Size(420, 360)
        Dim lbl As New Label With {.Text = "Create attribute indexes on these fields:", .Dock = DockStyle.Top, .Height = 24}
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
        _Ok.Text = "OK"
        _Cancel.Text = "Cancel"
        _Cancel.DialogResult = DialogResult.Cancel
        buttons.Controls.Add(_Cancel)
        buttons.Controls.Add(_Ok)
        _List.Dock = DockStyle.Fill
        _List.CheckOnClick = True
        Controls.Add(_List)
        Controls.Add(lbl)
        Controls.Add(buttons)
        AcceptButton = _Ok
        CancelButton = _Cancel
        For Each attribute As ICVAttribute In AttributesToIndex()
            ' The list holds the attribute objects themselves, so _Ok_Click can read them back
            ' from CheckedItems without any lookup.
            _List.Items.Add(attribute, True)
        Next
    End Sub

    ''' <summary>The distinct attributes read by the analysis's attributes and indicators.</summary>
    Private Function AttributesToIndex() As List(Of ICVAttribute)
        Dim result As New List(Of ICVAttribute)
        ' The ArrayList lets the two collections be walked in one loop. Each item must be an
        ' ICVFormulaElement, or the cast in the loop fails.
        Dim elements As New ArrayList
        elements.AddRange(_Analysis.Attributes)
        elements.AddRange(_Analysis.Indicators)
        For Each element As ICVFormulaElement In elements
            For Each attribute As ICVAttribute In element.AttributesToIndex
                ' Duplicates are found by equality and kept in first-seen order. For example, a
                ' field read by two indicators and one attribute is listed once, where it first
                ' appears.
                If Not result.Contains(attribute) Then result.Add(attribute)
            Next
        Next
        Return result
    End Function

    Public Shadows Function ShowDialog(ByVal owner As IWin32Window) As DialogResult
        If _bSilent Then
            ' The silent path builds the list again instead of reading _List, which holds the same
            ' attributes, all checked. The created count is discarded.
            CreateIndexes(AttributesToIndex())
            Return DialogResult.OK
        End If
        Return MyBase.ShowDialog(owner)
    End Function

    Private Sub _Ok_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _Ok.Click
        Dim checkedAttributes As New List(Of ICVAttribute)
        For Each attribute As ICVAttribute In _List.CheckedItems
            checkedAttributes.Add(attribute)
        Next
        Dim iCreated As Integer = CreateIndexes(checkedAttributes)
        RenmeLix.BasicUI.MessageBox.Show(Me, iCreated & " attribute index(es) created.", Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
        ' The OK button has no DialogResult of its own, so the form closes here, only after the
        ' indexes exist and the message has been dismissed.
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>Creates the indexes; an index that already exists counts as not created.</summary>
    Private Shared Function CreateIndexes(ByVal attributes As IEnumerable(Of ICVAttribute)) As Integer
        Dim iCreated As Integer = 0
        For Each attribute As ICVAttribute In attributes
            ' For example, with three fields checked and one already indexed, two CreateIndex
            ' calls return True and the message reads "2 attribute index(es) created."
            If attribute.CreateIndex() Then iCreated += 1
        Next
        Return iCreated
    End Function
End Class
