' Builds a fixed-size about dialog whose title and top label show the product name loaded from
' resources, and whose second label shows the version from CVState, closed by a single OK button.
Imports RenmeLix.Utility

''' <summary>
''' About box: the product name and the version of the installed extension.
''' </summary>
Public Class AboutCV
    Inherits RenmeLix.BasicUI.CVBasicForm

    Private _lblProduct As New Label
    Private _lblVersion As New Label
    Private _Ok As New Button

    Public Sub New()
        Text = "About " & CVResourceLoader.LoadString("str_ExtensionProductName")
        Size = New Size(360, 170)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        _lblProduct.Text = CVResourceLoader.LoadString("str_ExtensionProductName")
        ' The product label keeps the form's font family but is drawn bold at 12 points.
        _lblProduct.Font = New Font(Font.FontFamily, 12, FontStyle.Bold)
        _lblProduct.SetBounds(16, 16, 320, 26)
        _lblVersion.Text = "Version " & CVState.CVVersion.ToString()
        _lblVersion.SetBounds(16, 48, 320, 20)
        _Ok.Text = "OK"
        _Ok.DialogResult = DialogResult.OK
        _Ok.SetBounds(260, 92, 75, 26)
        Controls.AddRange(New Control() {_lblProduct, _lblVersion, _Ok})
        ' OK is both the accept and the cancel button, so Enter and Escape each close the dialog
        ' with DialogResult.OK.
        AcceptButton = _Ok
        CancelButton = _Ok
    End Sub

End Class
