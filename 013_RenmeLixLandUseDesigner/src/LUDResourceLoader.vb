Imports System.IO
Imports System.Drawing
Imports System.Reflection
Imports System.Resources
Imports System.Windows.Forms

''' <summary>
''' Loads strings, colors, bitmaps and icons embedded in this assembly. Lookups of missing names
''' fall back to placeholders instead of throwing.
''' </summary>
Public Class LUDResourceLoader
    ''' <summary>
    ''' This variable will help in the retrieval of resources...
    ''' </summary>
    Private Shared _ResourceManager As ResourceManager
    ''' <summary>
    ''' Prefix for manifest resource names. Images sit under the extra ".images." segment;
    ''' SaveResource reads directly under this prefix.
    ''' </summary>
    Private Const _NameSpace As String = "RenmeLix.LandUseDesigner"

    ''' <summary>
    ''' Gets the specified Color from the assembly...
    ''' </summary>
    Public Shared Function GetColor(ByVal sName As String) As Color
        Dim sValue As String = Nothing
        Dim iColor As Integer = 0

        'Get the color value from the resource file...
        sValue = LoadString("color_" & sName)

        'Validate that the value can be converted to a color
        If sValue.StartsWith("&H") = False Then Return Color.Pink

        'Convert the color value string to a color value...
        iColor = Convert.ToInt32(Val(sValue))
        ' Eight characters means "&H" plus six hex digits with no alpha. Subtracting &H1000000
        ' sets the top byte to FF, making the color opaque. Example: "&H00FF00" gives 65280 -
        ' 16777216 = -16711936, which is &HFF00FF00, opaque green.
        If sValue.Length = 8 Then iColor -= &H1000000
        Return Color.FromArgb(iColor)

    End Function

    ''' <summary>
    ''' Falls back to the embedded redx.bmp. Returns Nothing only when that is also absent.
    ''' </summary>
    Public Shared Function LoadBitmap(ByVal sName As String) As Bitmap
        Dim iResourceStream As System.IO.Stream

        'Get the resource from the assembly...
        iResourceStream = GetStream(sName)
        If iResourceStream Is Nothing Then
            iResourceStream = GetStream("redx.bmp")
            If iResourceStream Is Nothing Then Return Nothing
        End If
        Return New Bitmap(iResourceStream)

    End Function

    ''' <summary>
    ''' Loads the bitmap and then sets up a transparent pixel...
    ''' </summary>
    Public Shared Function LoadBitmap(ByVal sName As String, ByVal TransparentPixel As System.Drawing.Point) As Bitmap
        Dim iBitmap As Bitmap

        iBitmap = LoadBitmap(sName)
        If iBitmap Is Nothing Then Return Nothing

        iBitmap.MakeTransparent(iBitmap.GetPixel(TransparentPixel.X, TransparentPixel.Y))

        Return iBitmap

    End Function

    ''' <summary>
    ''' Falls back to the embedded redx.ico. Returns Nothing only when that is also absent.
    ''' </summary>
    Public Shared Function LoadIcon(ByVal sName As String) As Icon
        Dim iResourceStream As System.IO.Stream

        'Get the resource from the assembly...
        iResourceStream = GetStream(sName)
        If iResourceStream Is Nothing Then
            iResourceStream = GetStream("redx.ico")
            If iResourceStream Is Nothing Then Return Nothing
        End If
        Return New Icon(iResourceStream)

    End Function

    Public Shared Function LoadString(ByVal sName As String) As String

        Dim sValue As String = Nothing

        'Lazy-instantiate the ResourceManager if needed...
        If _ResourceManager Is Nothing Then
            ' Created on first use and shared by all callers.
            _ResourceManager = New ResourceManager("RenmeLix.LandUseDesigner.strings", Assembly.GetExecutingAssembly())
        End If

        'Retrieve the value...
        sValue = _ResourceManager.GetString(sName)

        ' Callers never get Nothing; GetColor and the overloads below depend on this.
        If sValue Is Nothing Then Return "ERROR: " & sName

        ' Lets resource text carry line breaks as the literal token "<newline>".
        sValue = sValue.Replace("<newline>", Environment.NewLine)

        Return sValue

    End Function

    ''' <summary>
    ''' The resource value must be non-empty, since Substring(0, 1) needs at least one
    ''' character.
    ''' </summary>
    Public Shared Function LoadString(ByVal sName As String, ByVal bCapitalize As Boolean) As String

        Dim sValue As String = LoadString(sName)

        If bCapitalize Then
            sValue = sValue.Substring(0, 1).ToUpper & sValue.Substring(1)
        Else
            sValue = sValue.Substring(0, 1).ToLower & sValue.Substring(1)
        End If

        Return sValue

    End Function

    ''' <summary>
    ''' Replaces "&lt;1&gt;", "&lt;2&gt;", ... with the parameters in order. Example: "Layer
    ''' &lt;1&gt; has &lt;2&gt; models" with ("Roads", "3") gives "Layer Roads has 3 models".
    ''' Tokens without a matching parameter stay as they are.
    ''' </summary>
    Public Shared Function CreateString(ByVal sName As String, ByVal ParamArray sParams() As String) As String

        Dim sValue As String = LoadString(sName)
        Dim sToken As String = Nothing
        Dim iCount As Integer = 0

        iCount = 1
        For Each sParam As String In sParams
            sToken = "<" & iCount.ToString() & ">"
            sValue = sValue.Replace(sToken, sParam)
            iCount += 1
        Next

        Return sValue

    End Function

    Public Shared Function GetStream(ByVal sName As String) As System.IO.Stream
        Try
            Return System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(_NameSpace & ".images." & sName)
        Catch
            'Error caught...
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies a resource to a file, overwriting any existing file. Returns False on any
    ''' exception, including a missing resource.
    ''' </summary>
    Public Shared Function SaveResource(ByVal sName As String, ByVal sFileName As String) As Boolean

        Dim iResourceStream As System.IO.Stream
        Dim iFileStream As System.IO.FileStream = Nothing
        Dim iData() As Byte

        Try

            'Get the resource from the assembly...
            iResourceStream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(_NameSpace & "." & sName)

            'Create the file stream...
            iFileStream = New System.IO.FileStream(sFileName, IO.FileMode.Create)

            'Allocate storage for the resource data...
            ReDim iData(Convert.ToInt32(iResourceStream.Length) - 1)

            'Fill the byte array with the resource and save the file...
            iResourceStream.Read(iData, 0, iData.Length)
            iFileStream.Write(iData, 0, iData.Length)

            'Cleanup...
            iResourceStream.Close()
            iFileStream.Close()

        Catch
            'Error occured
            Return False
        Finally
            If iFileStream IsNot Nothing Then iFileStream.Close()
        End Try

        'Success...
        Return True

    End Function

    ''' <summary>
    ''' Clearing the shared manager is harmless: the next LoadString creates a new one.
    ''' </summary>
    Private Sub Dispose()
        _ResourceManager = Nothing
    End Sub

    Protected Overrides Sub Finalize()
        Try
            Dispose()
        Finally
            MyBase.Finalize()
        End Try
    End Sub
End Class
