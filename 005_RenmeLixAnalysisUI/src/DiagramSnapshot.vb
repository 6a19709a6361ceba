' Collects the options for a diagram snapshot: whether to capture the entire graph or only the
' current area, and which zoom to use. Radio-button handlers and the zoom combo box keep the
' EntireGraph and Zoom properties and the Save button's enabled state in line with the user's
' choices. Zoom text is accepted with or without a trailing percent sign and must parse to a
' positive number.
Namespace RenmeLix.AnalysisUI
Public Class DiagramSnapshot
    Inherits System.Windows.Forms.Form

    Private _bEntireGraph As Boolean
    Public ReadOnly Property EntireGraph() As Boolean
        Get
            Return _bEntireGraph
        End Get
    End Property

    Public ReadOnly Property Zoom() As Double
        Get
            Return _Zoom
        End Get
    End Property
    ''' <summary>
    ''' A value of -1 marks the current-zoom option; otherwise this holds the last positive value
    ''' parsed from the combo box.
    ''' </summary>
    Private _Zoom As Double = -1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Initialize()
    End Sub

    Private Sub Initialize()
        Me.Icon = RenmeLix.Utility.CVResourceLoader.LoadIcon("CV.ico")
    End Sub

    Private Sub rdoCurrentArea_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoCurrentArea.CheckedChanged
        _bEntireGraph = Not rdoCurrentArea.Checked
    End Sub

    Private Sub rdoCurrentZoom_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoCurrentZoom.CheckedChanged
        If (rdoCurrentZoom.Checked) Then
            cboZoom.Enabled = False
            _Zoom = -1
            btnSave.Enabled = True
        Else
            cboZoom.Enabled = True
            CalcZoom()
        End If
    End Sub

    ''' <summary>
    ''' Strips one trailing '%' and parses the rest, so "150%" sets Zoom to 150. Text that is not
    ''' numeric or not positive only disables Save and leaves the previous Zoom unchanged.
    ''' </summary>
    Private Sub CalcZoom()
        Dim sZoom As String = Nothing
        sZoom = cboZoom.Text.Trim
        If (sZoom.EndsWith("%")) Then
            sZoom = sZoom.Substring(0, sZoom.Length - 1)
        End If
        If (Not IsNumeric(sZoom)) OrElse Double.Parse(sZoom) <= 0 Then
            btnSave.Enabled = False
            Exit Sub    ' exit
        End If
        _Zoom = Double.Parse(sZoom)
        btnSave.Enabled = True
    End Sub

    Private Sub cboZoom_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboZoom.TextChanged
        ' If we're checking the current zoom, this doesn't apply
        If (Not rdoSpecifyZoom.Checked) Then Exit Sub ' exit

        CalcZoom()
    End Sub

    Private Sub cboZoom_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cboZoom.Validating
        Dim bReset As Boolean = False    ' whether we have to reset the text.
        Dim sZoom As String = cboZoom.Text.Trim
        If sZoom.EndsWith("%") Then
            sZoom = sZoom.Substring(0, sZoom.Length - 1)
        End If

        If Not IsNumeric(sZoom) Then
            bReset = True
        Else
            Dim zoom As Double = Double.Parse(sZoom)
            If zoom <= 0 Then
                ' can't have a zoom <= 0
                bReset = True
            End If
        End If

        If bReset Then
            ' Restores the last valid zoom, or "100%" while Zoom is still -1. Setting Text raises
            ' TextChanged, which parses the new text again when a specified zoom is selected.
            If Me._Zoom <= 0 Then
                cboZoom.Text = "100%"
            Else
                cboZoom.Text = Me._Zoom.ToString() + "%"
            End If
            Exit Sub
        End If
    End Sub


End Class
End Namespace
