''' <summary>
''' Names the window a forms manager event is about.
''' </summary>
Friend Class WindowEventArgs
    Inherits EventArgs

    Private _Window As Windows.Forms.Form

    Public Sub New(ByVal window As Windows.Forms.Form)
        _Window = window
    End Sub

    Public ReadOnly Property Window() As Windows.Forms.Form
        Get
            Return _Window
        End Get
    End Property
End Class
