' Edits the analysis's name, author and description in a form. The three boxes are filled from the
' analysis, and the analysis is changed only when OK passes the name check; Cancel leaves it as it
' was.
Imports RenmeLix.Analysis

''' <summary>
''' Analysis properties (Properties on the analysis item): the analysis's name, author and
''' description, changed when OK is pressed.
''' </summary>
Public Class EditAnalysis
    Inherits RenmeLix.BasicUI.CVBasicForm

    Private _Analysis As ICVAnalysis
    Private _Name As New TextBox
    Private _Author As New TextBox
    Private _Description As New TextBox
    Private WithEvents _Ok As New Button
    Private _Cancel As New Button

    Public Sub New(ByVal analysis As ICVAnalysis)
        _Analysis = analysis
        Text = "Analysis Properties"
        Size = New Size(420, 300)
        ' The labels get a fixed 90-pixel column and the boxes the rest of the width. The third
        ' row takes all remaining height, so the multiline description grows as the form is
        ' resized.
        Dim fields As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .RowCount = 3}
        fields.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 90))
        fields.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        fields.RowStyles.Add(New RowStyle(SizeType.Absolute, 30))
        fields.RowStyles.Add(New RowStyle(SizeType.Absolute, 30))
        fields.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        _Description.Multiline = True
        fields.Controls.Add(New Label With {.Text = "Name:", .AutoSize = True}, 0, 0)
        fields.Controls.Add(_Name, 1, 0)
        fields.Controls.Add(New Label With {.Text = "Author:", .AutoSize = True}, 0, 1)
        fields.Controls.Add(_Author, 1, 1)
        fields.Controls.Add(New Label With {.Text = "Description:", .AutoSize = True}, 0, 2)
        fields.Controls.Add(_Description, 1, 2)
        ' Filling their cells makes each box stretch with its column instead of keeping its
        ' default width.
        For Each box As TextBox In New TextBox() {_Name, _Author, _Description}
            box.Dock = DockStyle.Fill
        Next
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
        _Ok.Text = "OK"
        _Cancel.Text = "Cancel"
        _Cancel.DialogResult = DialogResult.Cancel
        buttons.Controls.Add(_Cancel)
        buttons.Controls.Add(_Ok)
        Controls.Add(fields)
        Controls.Add(buttons)
        AcceptButton = _Ok
        CancelButton = _Cancel
        ' The boxes are filled after the layout is built. Their text is the analysis's values at
        ' the moment the form is created.
        _Name.Text = _Analysis.Name
        _Author.Text = _Analysis.Author
        _Description.Text = _Analysis.Description
    End Sub

    Private Sub _Ok_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _Ok.Click
        ' A name that is empty or only spaces is refused. DialogResult stays unset, so the form
        ' stays open with the user's text intact.
        If _Name.Text.Trim() = "" Then
            RenmeLix.BasicUI.MessageBox.Show(Me, "The analysis must have a name.", Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            Return
        End If
        ' Only the name is trimmed; the author and description are stored exactly as typed, spaces
        ' included.
        _Analysis.Name = _Name.Text.Trim()
        _Analysis.Author = _Author.Text
        _Analysis.Description = _Description.Text
        DialogResult = DialogResult.OK
    End Sub
End Class
