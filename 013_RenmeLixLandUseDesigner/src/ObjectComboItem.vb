''' <summary>
''' Pairs any object with the text a list control shows for it (list controls show ToString).
''' </summary>
Public Class ObjectComboItem
    Private ReadOnly _object As Object
    Private ReadOnly _text As String

    Public Sub New(ByVal obj As Object, ByVal text As String)
        _object = obj
        _text = text
    End Sub

    Public ReadOnly Property [Object]() As Object
        Get
            Return _object
        End Get
    End Property

    Public ReadOnly Property Text() As String
        Get
            Return _text
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return _text
    End Function
End Class
