''' <summary>
''' Reads resources embedded in the executing assembly. Strings come from one ResourceManager that
''' is created lazily and kept in a shared field. Bitmaps, icons and raw files are read as manifest
''' resource streams whose names start with "RenmeLix.TimeScope.". GetColor, the capitalizing
''' LoadString and CreateString all build on LoadString. When a named bitmap or icon is missing, a
''' red-x resource is loaded in its place.
''' </summary>
Public Class Resources
  Private Shared _ResourceManager As System.Resources.ResourceManager

  Public Shared Function GetColor(ByVal sName As String) As Color
    Dim sColor As String

    sColor = LoadString("color_" & sName)
    ' A color entry must be a VB hex literal such as "&H00FF00"; any other value gives Pink.
    If Not sColor.StartsWith("&H") Then
      Return Color.Pink
    End If

    Dim iColor As Integer
    iColor = Val(sColor)
    ' Eight characters means "&H" plus six digits with no alpha, so full opacity is added:
    ' "&H00FF00" becomes 0x00FF00 + 0xFF000000, which is opaque green.
    If sColor.Length = 8 Then
      iColor += &HFF000000
    End If
    Return Color.FromArgb(iColor)
  End Function

  Public Shared Function LoadBitmap(ByVal sName As String) As Bitmap
    Dim stream As IO.Stream = GetStream(sName)
    If IsNothing(stream) Then
      stream = GetStream("redx.bmp")
      If IsNothing(stream) Then Return Nothing
    End If
    Dim Bmp As New Bitmap(stream)
    Return Bmp

  End Function

  Public Shared Function LoadBitmap(ByVal sName As String, ByVal TransparentPixel As Point) As Bitmap
    Dim Bmp As Bitmap = LoadBitmap(sName)
    If IsNothing(Bmp) Then Return Nothing
    Bmp.MakeTransparent(Bmp.GetPixel(TransparentPixel.X, TransparentPixel.Y))
    Return Bmp
  End Function

  Public Shared Function LoadIcon(ByVal sName As String) As Icon
    ' Icon names get an extra "Resources." prefix, but the red-x fallback does not.
    Dim stream As IO.Stream = GetStream("Resources." & sName)
    If IsNothing(stream) Then
      stream = GetStream("redx.ico")
      If IsNothing(stream) Then
        Return Nothing
      End If
    End If
    Dim ico As New Icon(stream)
    Return ico

  End Function

  Public Shared Function LoadString(ByVal sName As String) As String
    Dim sResource As String

    ' Created on first use, and again after Finalize sets the field back to Nothing.
    If _ResourceManager Is Nothing Then
      _ResourceManager = New System.Resources.ResourceManager("RenmeLix.TimeScope.Resources.strings", System.Reflection.Assembly.GetExecutingAssembly)
    End If

    Try
      sResource = _ResourceManager.GetString(sName)
      ' GetString returns Nothing for an unknown name, so Replace throws and the caller gets
      ' "ERROR: " plus the name.
      sResource = sResource.Replace("<newline>", Environment.NewLine)
    Catch ex As Exception
      Return "ERROR: " & sName
    End Try

    Return sResource
  End Function

  Public Shared Function LoadString(ByVal sName As String, ByVal bCapitalize As Boolean) As String
    Dim sRet As String = LoadString(sName)
    If bCapitalize Then
      ' An empty resource string makes Substring throw here.
      sRet = sRet.Substring(0, 1).ToUpper & sRet.Substring(1)
    Else
      sRet = sRet.Substring(0, 1).ToLower & sRet.Substring(1)
    End If
    Return sRet

  End Function

  Public Shared Function CreateString(ByVal sName As String, ByVal ParamArray sParams() As String) As String
    Dim sString As String = LoadString(sName)
    Dim sParameter As String = Nothing
    Dim i As Integer = 0

    i = 1
    ' Placeholders are numbered from one, and every occurrence is replaced: "<1> of <2>" with
    ' ("3", "5") becomes "3 of 5".
    For Each str As String In sParams
      sParameter = "<" & i.ToString & ">"
      sString = sString.Replace(sParameter, str)
      i += 1
    Next
    Return sString
  End Function

  Public Shared Function GetStream(ByVal sName As String) As IO.Stream
    Try
      Return System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("RenmeLix.TimeScope." & sName)
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  Public Shared Function SaveResource(ByVal sName As String, ByVal sFileName As String) As Boolean
    Try
      Dim bData() As Byte
      Using stream As IO.Stream = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("RenmeLix.TimeScope." & sName)
        ' The buffer is sized from the stream's Length. A missing resource throws and returns
        ' False.
        ReDim bData(CType(stream.Length, Integer) - 1)
        stream.Read(bData, 0, bData.Length)
      End Using

      ' FileMode.Create overwrites any file that already exists.
      Using fs As New IO.FileStream(sFileName, IO.FileMode.Create)
        fs.Write(bData, 0, bData.Length)
      End Using
    Catch ex As Exception
      Return False
    End Try
    Return True
  End Function

  Private Sub Dispose()
    ' Clean up code goes here
    _ResourceManager = Nothing
  End Sub

  Protected Overrides Sub Finalize()
    Dispose()
    MyBase.Finalize()
  End Sub

End Class
