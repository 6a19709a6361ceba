' Shows the two suspension flags of the analysis as checkboxes that mean "running", so each box is
' the negation of its flag. Both flags are written back on OK, while Cancel changes nothing.
Imports RenmeLix.Analysis

''' <summary>
''' Dynamic Updates: whether the analysis updates its formulas and runs its alerts as the data
''' changes (ComputationsSuspended, AlertsSuspended of the analysis).
''' </summary>
Public Class DynamicUpdates
    Inherits RenmeLix.BasicUI.CVBasicForm

    Private _Analysis As ICVAnalysis
    Private _chkFormulas As New CheckBox
    Private _chkAlerts As New CheckBox
    Private WithEvents _Ok As New Button
    Private _Cancel As New Button

    Public Sub New(ByVal analysis As ICVAnalysis)
        _Analysis = analysis
        Text = "Dynamic Updates"
        Size = New Size(380, 170)
        _chkFormulas.Text = "Update indicators and attributes as the data changes"
        ' A suspended computation shows as unchecked. Checking the box on OK sets
        ' ComputationsSuspended to False.
        _chkFormulas.Checked = Not analysis.ComputationsSuspended
        _chkFormulas.SetBounds(12, 12, 340, 24)
        _chkAlerts.Text = "Run alerts as the data changes"
        _chkAlerts.Checked = Not analysis.AlertsSuspended
        _chkAlerts.SetBounds(12, 40, 340, 24)
        _Ok.Text = "OK"
        _Ok.SetBounds(190, 84, 75, 26)
        _Cancel.Text = "Cancel"
        _Cancel.DialogResult = DialogResult.Cancel
        _Cancel.SetBounds(272, 84, 75, 26)
        Controls.AddRange(New Control() {_chkFormulas, _chkAlerts, _Ok, _Cancel})
        AcceptButton = _Ok
        CancelButton = _Cancel
    End Sub

    Private Sub _Ok_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _Ok.Click
        ' Both flags are written even if unchanged. For example, if AlertsSuspended was True and
        ' its box is left unchecked, it is written as True again.
        _Analysis.ComputationsSuspended = Not _chkFormulas.Checked
        _Analysis.AlertsSuspended = Not _chkAlerts.Checked
        DialogResult = DialogResult.OK
    End Sub
End Class
