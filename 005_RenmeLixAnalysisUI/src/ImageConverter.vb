Imports RenmeLix.Analysis
Imports RenmeLix.Utility

Namespace RenmeLix.AnalysisUI
''' <summary>
''' Turns an image into the picture object the graph editor control takes for its node pictures.
''' </summary>
Public NotInheritable Class ImageConverter

    ''' <summary>
    ''' A copy of the image with the given colour made transparent; Nothing for no image.
    ''' </summary>
    Public Shared Function GetIPictureDispFromImage(ByVal img As Image, ByVal transparentColor As Color) As Object
        If img Is Nothing Then Return Nothing
        Dim bmp As New Bitmap(img)
        bmp.MakeTransparent(transparentColor)
        Return bmp
    End Function
End Class

End Namespace
