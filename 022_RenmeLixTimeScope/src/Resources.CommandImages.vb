Partial Public Class Resources
  ''' <summary>
  ''' The commands' images (TSWizard_16, TSAnimation_16) are not shipped: blank 16x16 placeholders.
  ''' </summary>
  Friend Shared ReadOnly Property TSWizard_16() As Bitmap
    Get
      Return New Bitmap(16, 16)
    End Get
  End Property

  Friend Shared ReadOnly Property TSAnimation_16() As Bitmap
    Get
      Return New Bitmap(16, 16)
    End Get
  End Property
End Class
