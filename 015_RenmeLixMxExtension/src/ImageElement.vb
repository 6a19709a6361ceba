' Provides an abstract base for ArcGIS graphic elements whose picture a subclass paints straight
' onto a GDI device context. The element keeps its placement as a polygon built from an envelope.
' Draw converts that envelope to device pixels, passes the inner rectangle to DrawElement, and
' then strokes an optional border over the result. Persistence goes through a dictionary: Save
' merges the subclass's SaveElement keys with position, size, name, opacity and border keys into a
' property set, and Load reverses that before calling LoadElement. The first display seen by
' Activate, Draw or QueryOutline is cached so the selection tracker's outline can be rebuilt after
' each geometry change.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry


''' <summary>
''' This class provides a common infrastructure for Map Extension IElement implementations
''' that are image based. Responsible for most ESRI interface implementations, and defines
''' common member variables, defaults, and properites. 
''' </summary>
''' <remarks>
''' Your class must therefore only concern itself with:
''' - CLSID (provides a unique GUID for your Element subclass for COM registration)
''' - DrawElement() - which contains the logic to actually draw a rectangle 
'''   to represent your element (an envelope is passed to you, representing the rectangle
'''   on the screen coordinate system you program to draw in). This directly corresponds to
'''   the image you want your element to generate.
''' - CloneElement() - the geometry object will have been cloned already, but CloneElement()
'''   is called for you to create a duplicate of your element. Note that you didn't have to
'''   implement IClone as the base class implements it for you including automatic cloning of
'''   the geometry.
''' - AssignElement() - your element will automatically have its geometry replaced and its
'''   reference scale set. Use this function to assign any additional members (Expose them
'''   as properties of course)
''' - DeactivateElement() - graphic element is being deactivated. You can release any
'''   resources that are no longer needed and serialize any runtime variables that you need
'''   to reference to a database but will not otherwise be encoded in the output of SaveElement().
''' - ActivateElement() - complement to DeactivateElement()
''' - SaveElement() - when Save() gets called, this is called for you to provide formatting
'''   for any additional variables you may need to save to represent your element.
''' - LoadElement() - depending on how you implemented SaveElement(), LoadElement() will be
'''   called to reconstitute your element, restoring its state so it is identical to the state
'''   it was in when saved.
''' - SupportsTransparency - flag to indicate your element may write pixels instead of
'''   entire unsmoothed fill rects.
'''
''' All other interface calls and storage functions are taken care of by the base class's
''' implementation through the use of encapsulating Windows GDI draw calls over DrawElement().
''' </remarks>
Public MustInherit Class ImageElement
    Implements IElement, IPersistStream, IPersist, IGraphicElement, ITransform2D, IBoundsProperties, IClone, IElementProperties, IElementProperties2
    Implements IImageElement

    ''' <summary>
    ''' GetClassID returns this value, so each concrete subclass needs its own GUID for a persisted
    ''' element to come back as the same type.
    ''' </summary>
    Public MustOverride ReadOnly Property CLSID() As Guid
    ''' <summary>
    ''' The rectangle is in device pixels and is already inset by BorderWidth when ShowBorder is on.
    ''' hdc is the display's own DC, so the subclass paints directly onto the output. It runs before
    ''' the border lines are drawn, so the border ends up on top.
    ''' </summary>
    Public MustOverride Sub DrawElement(ByVal hdc As IntPtr, ByVal area As Rectangle)
    Public MustOverride Function CloneElement() As IImageElement
    Public MustOverride Sub AssignElement(ByVal elem As IImageElement)
    Public MustOverride Sub DeactivateElement()
    Public MustOverride Sub ActivateElement()
    ''' <summary>
    ''' Runs before the base keys are written, so the base keys X, Y, Width, Height, Name, Type,
    ''' Transparency, BorderWidth, BorderColor, ShowBorder and BackColor overwrite any subclass
    ''' entry with the same name.
    ''' </summary>
    Public MustOverride Sub SaveElement(ByVal settings As System.Collections.IDictionary)
    ''' <summary>
    ''' Runs after the base properties and geometry have been restored from the same dictionary, so
    ''' the subclass can rely on them.
    ''' </summary>
    Public MustOverride Sub LoadElement(ByVal settings As System.Collections.IDictionary)
    Public MustOverride ReadOnly Property SupportsTransparency() As Boolean Implements IImageElement.SupportsTransparency
    ''' <summary>
    ''' These raw gdi32 and msimg32 entry points are exposed as shared members for subclasses to use
    ''' inside DrawElement; Draw itself strokes the border through WinGDI.
    ''' </summary>
    <DllImportAttribute("gdi32.dll", _
                        CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Shared Function CreatePen( _
        ByVal fnPenStyle As Integer, _
        ByVal nWidth As Integer, _
        ByVal crColor As Integer) As IntPtr
    End Function
    <DllImportAttribute("gdi32.dll", _
                        CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Shared Function SelectObject(ByVal hDC As IntPtr, ByVal hGDIObj As IntPtr) As IntPtr
    End Function
    <DllImportAttribute("gdi32.dll", _
                        CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Shared Function MoveToEx( _
        ByVal hDC As IntPtr, _
        ByVal x As Integer, _
        ByVal y As Integer, _
        ByVal lpOldPoint As IntPtr) As Integer
    End Function
    <DllImportAttribute("gdi32.dll", _
                        CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Shared Function LineTo( _
        ByVal hDC As IntPtr, _
        ByVal x As Integer, _
        ByVal y As Integer) As Integer
    End Function
    <DllImportAttribute("gdi32.dll", _
                        CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Shared Function DeleteObject(ByVal hGDIObj As IntPtr) As Integer
    End Function
    <DllImportAttribute("gdi32.dll", _
                        CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Shared Function BitBlt( _
        ByVal hdcDest As IntPtr, _
        ByVal nXDest As Integer, _
        ByVal nYDest As Integer, _
        ByVal nWidth As Integer, _
        ByVal nHeight As Integer, _
        ByVal hdcSrc As IntPtr, _
        ByVal nXSrc As Integer, _
        ByVal nYSrc As Integer, _
        ByVal dwRop As Integer) As Integer
    End Function
    ''' <summary>
    ''' The blend settings are passed by value, in the shape CreateBlendFunc builds.
    ''' </summary>
    <DllImportAttribute("msimg32.dll", _
                        CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Shared Function AlphaBlend( _
        ByVal hdcDest As IntPtr, _
        ByVal nXDest As Integer, _
        ByVal nYDest As Integer, _
        ByVal nWidthDest As Integer, _
        ByVal nHeightDest As Integer, _
        ByVal hdcSrc As IntPtr, _
        ByVal nXSrc As Integer, _
        ByVal nYSrc As Integer, _
        ByVal nWidthSrc As Integer, _
        ByVal nHeightSrc As Integer, _
        ByVal blendFunction As BlendFunc) As Integer
    End Function
    <DllImportAttribute("gdi32.dll", _
                        CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Shared Function GetDeviceCaps( _
        ByVal hDC As IntPtr, _
        ByVal nIndex As Integer) As Integer
    End Function
    <DllImportAttribute("gdi32.dll", _
                        CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Shared Function CreateCompatibleDC( _
        ByVal hDC As IntPtr) As IntPtr
    End Function
    <DllImportAttribute("gdi32.dll", _
                        CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Shared Function CreateCompatibleBitmap( _
        ByVal hDC As IntPtr, _
        ByVal nWidth As Integer, _
        ByVal nHeight As Integer) As IntPtr
    End Function
    <DllImportAttribute("gdi32.dll", _
                        CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Shared Function DeleteDC( _
        ByVal hDC As IntPtr) As Integer
    End Function

    Private _sElemName As String = "ImageElement"
    Private _sElemType As String = "ImageElement"
    Private _Geometry As IGeometry
    Private _bLocked As Boolean
    Private _Tracker As ISelectionTracker
    Private _Display As IDisplay
    ''' <summary>
    ''' Only held and copied by Assign; Save does not persist it.
    ''' </summary>
    Private _RefScale As Double = 1
    Private _bFixedAspect As Boolean
    Private _bAutoTransform As Boolean

    ''' <summary>
    ''' Kept as a byte from 0 to 255 while the Opacity property exposes 0 to 1; the default of 255
    ''' means fully opaque.
    ''' </summary>
    Private _Opacity As Byte = 255
    Private _BorderColor As Color = Color.Black
    Private _BackColor As Color = Color.White
    Private _BorderWidth As Integer = 1
    ''' <summary>
    ''' The border is off by default, so Draw gives DrawElement the full device rectangle.
    ''' </summary>
    Private _bShowBorder As Boolean
    ''' <summary>
    ''' Fallback spatial reference, applied to any geometry that arrives without one.
    ''' </summary>
    Private _spRef As ISpatialReference

    ''' <summary>
    ''' SHADEBLENDCAPS is the index passed to GetDeviceCaps to ask about alpha-blend support; the
    ''' AC_ values are the BlendOp and AlphaFormat settings for a BlendFunc.
    ''' </summary>
    Private Const SHADEBLENDCAPS As Integer = &H78 ' (120) in wingdi.h
    Private Const AC_SRC_OVER As Integer = &H0
    Private Const AC_SRC_ALPHA As Integer = &H1

    ' Windows GDI Constants (Guidance from Platform SDK). These apply to Windows 95/98/NT/2000/XP (i.e. Classic). 
    ' Similar constants may exist for .NET; Note that the values flip-flop between 98 and XP from what I've seen so 
    ' beware.
    Private Const SRCCOPY As Integer = &HCC0020
    Private Const SRCPAINT As Integer = &HEE0086
    Private Const SRCAND As Integer = &H8800C6
    Private Const SRCINVERT As Integer = &H660046
    Private Const SRCERASE As Integer = &H440328
    Private Const NOTSRCCOPY As Integer = &H330008
    Private Const NOTSRCERASE As Integer = &H1100A6
    Private Const MERGECOPY As Integer = &HC000CA
    Private Const MERGEPAINT As Integer = &HBB0226
    Private Const PATCOPY As Integer = &HF00021
    Private Const PATPAINT As Integer = &HFB0A09
    Private Const PATINVERT As Integer = &H5A0049
    Private Const DSTINVERT As Integer = &H550009
    Private Const BLACKNESS As Integer = &H42
    Private Const WHITENESS As Integer = &HFF0062

    ''' <summary>
    ''' The tracker is created unlocked with handles shown, so the element can be selected and
    ''' resized as soon as it exists.
    ''' </summary>
    Public Sub New(ByVal env As IEnvelope)
        _Tracker = New PolygonTracker()
        _Tracker.Locked = False
        _Tracker.ShowHandles = True
        ' With a Nothing envelope the element has no geometry until Geometry, GeometryEnvelope or
        ' Load supplies one.
        If Not (env Is Nothing) Then
            _spRef = env.SpatialReference
            _Geometry = MakePolygon(env)
            _Geometry.SpatialReference = _spRef
            ' No display is cached yet, so this call returns at once; the tracker outline is first
            ' built when Activate, Draw or QueryOutline caches a display.
            RefreshTracker()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the tracker's outline from the current geometry. It does nothing until a display
    ''' has been cached, because QueryOutline needs one.
    ''' </summary>
    Private Sub RefreshTracker()
        If _Display Is Nothing Then
            Return
        End If
        Dim outline As IPolygon = Nothing
        outline = New Polygon
        ' QueryOutline calls CacheDisplay again, but _Display is already set at this point, so
        ' that call does not recurse back here.
        QueryOutline(_Display, outline)
        _Tracker.Geometry = outline
    End Sub

    Private Sub MySaveElement(ByVal settings As System.Collections.IDictionary)
        SaveElement(settings)
        ' Needs a geometry. With none, env is Nothing and the exception ends Save inside its empty
        ' Catch, so nothing is written to the stream.
        Dim env As IEnvelope = Me.GeometryEnvelope
        ' The upper-left corner plus width and height is the layout MyLoadElement expects: it
        ' rebuilds the box by going right by Width and down by Height.
        settings("X") = env.UpperLeft.X
        settings("Y") = env.UpperLeft.Y
        settings("Width") = env.Width
        settings("Height") = env.Height
        settings("Name") = Me.ElementName
        settings("Type") = Me.ElementType
        settings("Transparency") = Opacity
        settings("BorderWidth") = BorderWidth
        settings("BorderColor") = BorderColor.ToArgb
        settings("ShowBorder") = ShowBorder
        settings("BackColor") = BackColor.ToArgb
    End Sub

    ''' <summary>
    ''' Restores the base state first and then lets the subclass read its own keys from the same
    ''' dictionary.
    ''' </summary>
    Private Sub MyLoadElement(ByVal settings As System.Collections.IDictionary)
        Dim x1 As Double = 0
        Dim y1 As Double = 0
        Dim dWidth As Double = 0
        Dim dHeight As Double = 0
        x1 = Convert.ToDouble(settings("X"))
        y1 = Convert.ToDouble(settings("Y"))
        dWidth = Convert.ToDouble(settings("Width"))
        dHeight = Convert.ToDouble(settings("Height"))
        ' Example: X=10, Y=50, Width=20, Height=30 gives MakeEnvelope(10, 50, 30, 20), which is
        ' XMin 10, XMax 30, YMin 20, YMax 50, with the upper-left corner back at (10, 50).
        ' Assigning through GeometryEnvelope applies the fallback spatial reference and refreshes
        ' the tracker.
        GeometryEnvelope = MakeEnvelope(x1, y1, x1 + dWidth, y1 - dHeight)
        If settings("Name") Is Nothing Then
            ElementName = "ImageElement"
        Else
            ElementName = Convert.ToString(settings("Name"))
        End If
        If settings("Type") Is Nothing Then
            ElementType = "ImageElement"
        Else
            ElementType = Convert.ToString(settings("Type"))
        End If
        ' The Transparency key holds the 0 to 1 opacity value, so a missing key means fully
        ' opaque.
        If settings("Transparency") Is Nothing Then
            Opacity = 1
        Else
            Opacity = Convert.ToDouble(settings("Transparency"))
        End If

        ' A missing border or background key leaves the current value, which is the field default
        ' on a fresh element.
        If (settings("BorderWidth") IsNot Nothing) Then
            BorderWidth = Convert.ToInt32(settings("BorderWidth"))
        End If
        If (settings("BorderColor") IsNot Nothing) Then
            BorderColor = Color.FromArgb(Convert.ToInt32(settings("BorderColor")))
        End If
        If (settings("ShowBorder") IsNot Nothing) Then
            ShowBorder = Convert.ToBoolean(settings("ShowBorder"))
        End If
        If (settings("BackColor") IsNot Nothing) Then
            BackColor = Color.FromArgb(Convert.ToInt32(settings("BackColor")))
        End If

        LoadElement(settings)
    End Sub

    Public Overridable Property ElementName() As String
        Get
            Return _sElemName
        End Get
        Set(ByVal Value As String)
            _sElemName = Value
        End Set
    End Property

    Public Overridable Property ElementType() As String
        Get
            Return _sElemType
        End Get
        Set(ByVal Value As String)
            _sElemType = Value
        End Set
    End Property

    Public Overridable Property BorderColor() As Color Implements IImageElement.BorderColor
        Get
            Return _BorderColor
        End Get
        Set(ByVal Value As Color)
            _BorderColor = Value
        End Set
    End Property

    Public Overridable Property BorderWidth() As Integer Implements IImageElement.BorderWidth
        Get
            Return _BorderWidth
        End Get
        Set(ByVal Value As Integer)
            _BorderWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' Example: setting 0.5 gives Convert.ToByte(127.5), which rounds to the even value 128, so
    ''' reading it back returns 128/255, about 0.502.
    ''' </summary>
    Public Overridable Property Opacity() As Double Implements IImageElement.Opacity
        Get
            Return Convert.ToDouble(_Opacity) / Convert.ToDouble(255)
        End Get
        Set(ByVal Value As Double)
            ' Values outside 0 to 1 are ignored silently and the previous opacity is kept.
            If Value >= 0 AndAlso Value <= 1.0# Then
                _Opacity = Convert.ToByte(255 * Value)
            End If
        End Set
    End Property

    Public Overridable Property ShowBorder() As Boolean Implements IImageElement.ShowBorder
        Get
            Return _bShowBorder
        End Get
        Set(ByVal Value As Boolean)
            _bShowBorder = Value
        End Set
    End Property

    Public Overridable Property BackColor() As Color Implements IImageElement.BackColor
        Get
            Return _BackColor
        End Get
        Set(ByVal Value As Color)
            _BackColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Reading returns the axis-aligned bounding envelope of the current geometry, or Nothing when
    ''' there is no geometry.
    ''' </summary>
    Protected Property GeometryEnvelope() As ESRI.ArcGIS.Geometry.IEnvelope
        Get
            If _Geometry Is Nothing Then
                Return Nothing
            End If
            Return _Geometry.Envelope
        End Get
        Set(ByVal value As ESRI.ArcGIS.Geometry.IEnvelope)
            If (Not value Is Nothing) Then
                ' Goes through the Geometry property, so the fallback spatial reference and the
                ' tracker refresh apply. Nothing clears the field directly, and the tracker keeps
                ' its old outline.
                Geometry = MakePolygon(value)
            Else
                _Geometry = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only the first display is kept. A later call with a different display does not replace it,
    ''' so tracker outlines are always computed against that first one.
    ''' </summary>
    Private Sub CacheDisplay(ByVal Display As ESRI.ArcGIS.Display.IDisplay)
        If _Display Is Nothing Then
            _Display = Display
            RefreshTracker()
        End If
    End Sub

    ''' <summary>
    ''' Packs the four blend fields into the structure that the AlphaBlend declaration takes as its
    ''' last argument.
    ''' </summary>
    Private Function CreateBlendFunc(ByVal BlendOp As Byte, ByVal BlendFlags As Byte, ByVal SourceConstantAlpha As Byte, ByVal AlphaFormat As Byte) As BlendFunc
        Dim blendFunc As New BlendFunc
        blendFunc.BlendOp = BlendOp
        blendFunc.BlendFlags = BlendFlags
        blendFunc.SourceConstantAlpha = SourceConstantAlpha
        blendFunc.AlphaFormat = AlphaFormat
        Return blendFunc
    End Function

#Region "IElement Implementation"
    ''' <summary>
    ''' The display is cached before the tracker is handed it, and the subclass's ActivateElement
    ''' runs last.
    ''' </summary>
    Public Sub Activate(ByVal Display As ESRI.ArcGIS.Display.IDisplay) Implements ESRI.ArcGIS.Carto.IElement.Activate
        CacheDisplay(Display) 'HACK - We cache the display here so that we can predetermine the values for IElement.QueryOutline()
        _Tracker.Display = Display
        ActivateElement()
    End Sub

    ''' <summary>
    ''' Only forwards to the subclass; the cached display and the tracker are kept.
    ''' </summary>
    Public Sub Deactivate() Implements ESRI.ArcGIS.Carto.IElement.Deactivate
        DeactivateElement()
    End Sub

    Public Sub Draw(ByVal Display As ESRI.ArcGIS.Display.IDisplay, ByVal trackCancel As ESRI.ArcGIS.esriSystem.ITrackCancel) Implements ESRI.ArcGIS.Carto.IElement.Draw

        Dim outline As IEnvelope = Nothing
        Dim bounds As ESRI.ArcGIS.esriSystem.tagRECT = New ESRI.ArcGIS.esriSystem.tagRECT
        CacheDisplay(Display)
        Try
            outline = _Geometry.Envelope
            ' Converts the map-unit envelope into a device-pixel rectangle in bounds. Because the
            ' envelope is used, a rotated geometry is drawn as its axis-aligned box.
            Display.DisplayTransformation.TransformRect(outline, bounds, esriDisplayTransformationEnum.esriTransformToDevice)
            Dim pen As IntPtr = 0
            Dim penOld As IntPtr = 0
            Dim i As Integer = 0
            Dim rID As Rectangle = New Rectangle()
            If ShowBorder Then
                ' Example: bounds 100,50,200,150 with BorderWidth 3 gives LTRB(103, 53, 198, 148),
                ' which leaves room inside the border lines drawn below.
                rID = Rectangle.FromLTRB(bounds.left + Me.BorderWidth, bounds.top + Me.BorderWidth, bounds.right - Me.BorderWidth + 1, bounds.bottom - Me.BorderWidth + 1)
            Else
                rID = Rectangle.FromLTRB(bounds.left, bounds.top, bounds.right, bounds.bottom)
            End If
            Dim hdc As New IntPtr(Display.hDC)
            DrawElement(hdc, rID)
            If ShowBorder Then
                ' The pen is one pixel wide, so a thicker border is made of BorderWidth nested
                ' one-pixel rectangles.
                pen = WinGDI.CreatePen(GDIPenStyle.SOLID, 1, WinGDI.RGB(BorderColor))
                penOld = WinGDI.SelectObject(hdc, pen)
                i = 0
                ' Each pass steps one pixel inward. With BorderWidth 3 and bounds 100..200, the
                ' loop draws rectangles at offsets 0, 1 and 2, covering x 100 to 102 on the left
                ' and 198 to 200 on the right.
                Do While i < BorderWidth
                    Dim tpOriginalPoint As New tagPOINT
                    WinGDI.MoveToEx(hdc, bounds.left + i, bounds.top + i, tpOriginalPoint)
                    WinGDI.LineTo(hdc, bounds.right - i, bounds.top + i)
                    WinGDI.LineTo(hdc, bounds.right - i, bounds.bottom - i)
                    WinGDI.LineTo(hdc, bounds.left + i, bounds.bottom - i)
                    WinGDI.LineTo(hdc, bounds.left + i, bounds.top + i)
                    i += 1
                Loop
                ' The previous pen is selected back into the DC before the new pen is deleted,
                ' because GDI should not delete an object that is still selected.
                WinGDI.SelectObject(hdc, penOld)
                WinGDI.DeleteObject(pen)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Setting it stores the given instance as it is and refreshes the tracker.
    ''' </summary>
    Public Property Geometry() As ESRI.ArcGIS.Geometry.IGeometry Implements ESRI.ArcGIS.Carto.IElement.Geometry
        Get
            Return _Geometry
        End Get
        Set(ByVal Value As ESRI.ArcGIS.Geometry.IGeometry)
            _Geometry = Value
            If (Not _Geometry Is Nothing) Then
                ' A geometry that already has a spatial reference keeps it; only a missing one
                ' gets the element's fallback.
                If _Geometry.SpatialReference Is Nothing Then _Geometry.SpatialReference = _spRef
            End If
            RefreshTracker()
        End Set
    End Property

    ''' <summary>
    ''' Reports a hit when the map point lies within Tolerance of the geometry. ReturnDistance gives
    ''' zero for a point inside the polygon, so any point inside counts as a hit.
    ''' </summary>
    Public Function HitTest(ByVal x As Double, ByVal y As Double, ByVal Tolerance As Double) As Boolean Implements ESRI.ArcGIS.Carto.IElement.HitTest
        Dim geoPoint As ESRI.ArcGIS.Geometry.IPoint = Nothing
        Dim proxOp As ESRI.ArcGIS.Geometry.IProximityOperator = Nothing
        Try
            proxOp = _Geometry
            geoPoint = New ESRI.ArcGIS.Geometry.PointClass
            geoPoint.PutCoords(x, y)
            If proxOp.ReturnDistance(geoPoint) <= Tolerance Then Return True
        Catch
        Finally
        End Try
        ' Reached both on a miss and when the check throws, for example when there is no geometry.
        Return False
    End Function

    Public Property Locked() As Boolean Implements ESRI.ArcGIS.Carto.IElement.Locked
        Get
            Return _bLocked
        End Get
        Set(ByVal Value As Boolean)
            _bLocked = Value
        End Set
    End Property

    ''' <summary>
    ''' Writes the outline's envelope into the envelope the caller passed in. With no geometry, the
    ''' caller's envelope is left untouched.
    ''' </summary>
    Public Sub QueryBounds(ByVal Display As ESRI.ArcGIS.Display.IDisplay, ByVal Bounds As ESRI.ArcGIS.Geometry.IEnvelope) Implements ESRI.ArcGIS.Carto.IElement.QueryBounds
        Dim outline As IPolygon = Nothing
        Try
            If (Not _Geometry Is Nothing) Then
                outline = New Polygon
                QueryOutline(Display, outline)
                outline.QueryEnvelope(Bounds)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Caches the display as a side effect. The outline is always the rectangle of the geometry's
    ''' envelope, rewritten into the polygon the caller supplied.
    ''' </summary>
    Public Sub QueryOutline(ByVal Display As ESRI.ArcGIS.Display.IDisplay, ByVal Outline As ESRI.ArcGIS.Geometry.IPolygon) Implements ESRI.ArcGIS.Carto.IElement.QueryOutline
        CacheDisplay(Display)
        Try
            If Not (_Geometry Is Nothing) Then
                Dim env As ESRI.ArcGIS.Geometry.IEnvelope = _Geometry.Envelope
                SetPolygonFromEnvelope(Outline, env)
            End If
        Catch
        End Try
    End Sub

    Public ReadOnly Property SelectionTracker() As ESRI.ArcGIS.Display.ISelectionTracker Implements ESRI.ArcGIS.Carto.IElement.SelectionTracker
        Get
            Return _Tracker
        End Get
    End Property
#End Region

#Region "IPersistStream"

    ''' <summary>
    ''' Serves both IPersistStream and IPersist, returning the subclass's CLSID.
    ''' </summary>
    Public Sub GetClassID(ByRef pClassID As System.Guid) Implements ESRI.ArcGIS.esriSystem.IPersistStream.GetClassID, ESRI.ArcGIS.esriSystem.IPersist.GetClassID
        pClassID = Me.CLSID
    End Sub

    ''' <summary>
    ''' Always reports a fixed 10000-byte estimate, whatever the element's content.
    ''' </summary>
    Public Sub GetSizeMax(ByRef pcbSize As ESRI.ArcGIS.esriSystem._ULARGE_INTEGER) Implements ESRI.ArcGIS.esriSystem.IPersistStream.GetSizeMax
        'Use a default
        pcbSize.QuadPart = Convert.ToUInt64(10000)
    End Sub

    Public Sub IsDirty() Implements ESRI.ArcGIS.esriSystem.IPersistStream.IsDirty
        'assume TRUE. Not used anyway.
    End Sub

    ''' <summary>
    ''' Reads a property set from the stream, converts it to a dictionary and applies it through
    ''' MyLoadElement. Any failure is swallowed, so the element keeps whatever state was applied
    ''' before the error.
    ''' </summary>
    Public Sub Load(ByVal pstm As ESRI.ArcGIS.esriSystem.IStream) Implements ESRI.ArcGIS.esriSystem.IPersistStream.Load
        Dim ht As System.Collections.IDictionary = Nothing
        Try
            Dim ps As ESRI.ArcGIS.esriSystem.IPropertySet = New ESRI.ArcGIS.esriSystem.PropertySet
            Dim pstmp As ESRI.ArcGIS.esriSystem.IPersistStream = ps
            pstmp.Load(pstm)
            ' The helper turns the property set's names and values into an IDictionary for
            ' MyLoadElement.
            ht = RenmeLix.Analysis.ArcHelper.ToHashTable(ps)
            Me.MyLoadElement(ht)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors Load: the dictionary built by MySaveElement is converted to a property set, which
    ''' then writes itself to the stream.
    ''' </summary>
    Public Sub Save(ByVal pstm As ESRI.ArcGIS.esriSystem.IStream, ByVal fClearDirty As Integer) Implements ESRI.ArcGIS.esriSystem.IPersistStream.Save
        Dim ht As New Hashtable
        Try
            Me.MySaveElement(ht)
            Dim ps As ESRI.ArcGIS.esriSystem.IPropertySet = RenmeLix.Analysis.ArcHelper.ToPropertySet(ht)
            Dim pstmp As ESRI.ArcGIS.esriSystem.IPersistStream = ps
            pstmp.Save(pstm, fClearDirty)
        Catch
        End Try
    End Sub

#End Region

#Region "IGraphicElement Implementation"

    ''' <summary>
    ''' Changing it does not reproject the current geometry; it only affects geometries assigned
    ''' later that have no spatial reference of their own.
    ''' </summary>
    Public Property SpatialReference() As ESRI.ArcGIS.Geometry.ISpatialReference Implements ESRI.ArcGIS.Carto.IGraphicElement.SpatialReference
        Get
            Return _spRef
        End Get
        Set(ByVal Value As ESRI.ArcGIS.Geometry.ISpatialReference)
            _spRef = Value
        End Set
    End Property
#End Region

#Region "ITransform2D"
    ''' <summary>
    ''' This and the next three transforms need a geometry that supports ITransform2D. With no
    ''' geometry the call throws to the caller, unlike Transform, which swallows errors.
    ''' </summary>
    Public Sub Move(ByVal dx As Double, ByVal dy As Double) Implements ESRI.ArcGIS.Geometry.ITransform2D.Move
        Dim geoTransform As ITransform2D = _Geometry 'QI
        geoTransform.Move(dx, dy)
        RefreshTracker()
    End Sub

    Public Sub MoveVector(ByVal v As ESRI.ArcGIS.Geometry.ILine) Implements ESRI.ArcGIS.Geometry.ITransform2D.MoveVector
        Dim geoTransform As ITransform2D = _Geometry 'QI
        geoTransform.MoveVector(v)
        RefreshTracker()
    End Sub

    Public Sub Rotate(ByVal Origin As ESRI.ArcGIS.Geometry.IPoint, ByVal rotationAngle As Double) Implements ESRI.ArcGIS.Geometry.ITransform2D.Rotate
        Dim geoTransform As ITransform2D = _Geometry 'QI
        geoTransform.Rotate(Origin, rotationAngle)
        RefreshTracker()
    End Sub

    Public Sub Scale(ByVal Origin As ESRI.ArcGIS.Geometry.IPoint, ByVal sx As Double, ByVal sy As Double) Implements ESRI.ArcGIS.Geometry.ITransform2D.Scale
        Dim geoTransform As ITransform2D = _Geometry 'QI
        geoTransform.Scale(Origin, sx, sy)
        RefreshTracker()
    End Sub

    Public Sub Transform(ByVal direction As ESRI.ArcGIS.Geometry.esriTransformDirection, ByVal transformation As ESRI.ArcGIS.Geometry.ITransformation) Implements ESRI.ArcGIS.Geometry.ITransform2D.Transform
        Try
            Dim geoTransform As ITransform2D = Nothing
            Dim polyGeom As IPolygon = Nothing
            ' An envelope is first turned into a polygon, so a general transformation such as a
            ' rotation can produce a shape that is no longer axis-aligned; the polygon then
            ' replaces the envelope.
            If TypeOf (_Geometry) Is IEnvelope Then
                polyGeom = MakePolygon(CType(_Geometry, IEnvelope))
                geoTransform = polyGeom 'QI (IPolygon->ITransform2D)
                geoTransform.Transform(direction, transformation)
                _Geometry = polyGeom
            Else
                geoTransform = _Geometry 'QI (IGeometry->ITransform2D)
                geoTransform.Transform(direction, transformation)
            End If
        Catch
        End Try
        ' Runs even when the transformation failed, so the tracker always matches the stored
        ' geometry.
        RefreshTracker()
    End Sub
#End Region

#Region "IBoundsProperties Implementation"
    Public Property FixedAspectRatio() As Boolean Implements ESRI.ArcGIS.Carto.IBoundsProperties.FixedAspectRatio
        Get
            Return _bFixedAspect
        End Get
        Set(ByVal Value As Boolean)
            _bFixedAspect = Value
        End Set
    End Property

    ''' <summary>
    ''' Always False, so the element can be resized.
    ''' </summary>
    Public ReadOnly Property FixedSize() As Boolean Implements ESRI.ArcGIS.Carto.IBoundsProperties.FixedSize
        Get
            Return False
        End Get
    End Property
#End Region

#Region "IClone Implementation"
    ''' <summary>
    ''' Copies the base state from another ImageElement onto this one, then lets the subclass copy
    ''' its own members.
    ''' </summary>
    Public Sub Assign(ByVal src As ESRI.ArcGIS.esriSystem.IClone) Implements ESRI.ArcGIS.esriSystem.IClone.Assign
        ' CType throws InvalidCastException when src does not derive from ImageElement.
        Dim srcElem As ImageElement = CType(src, ImageElement)
        ' Set before the geometry so the Geometry setter can fall back to it if the source
        ' geometry has no spatial reference.
        Me.SpatialReference = srcElem.SpatialReference
        If srcElem.Geometry Is Nothing Then
            Me.Geometry = Nothing
        Else
            ' The geometry is cloned, so the two elements never share one geometry instance that a
            ' Move on either one would change.
            Me.Geometry = CType(CType(srcElem.Geometry, ESRI.ArcGIS.esriSystem.IClone).Clone(), IGeometry)
        End If
        Me.ReferenceScale = srcElem.ReferenceScale
        Me.ElementName = srcElem.ElementName
        Me.ElementType = srcElem.ElementType
        Me.BorderColor = srcElem.BorderColor
        Me.BorderWidth = srcElem.BorderWidth
        Me.Opacity = srcElem.Opacity
        Me.ShowBorder = srcElem.ShowBorder
        Me.BackColor = srcElem.BackColor
        ' Runs last, so the subclass sees the base properties already copied.
        AssignElement(srcElem)
    End Sub

    Public Function Clone() As ESRI.ArcGIS.esriSystem.IClone Implements ESRI.ArcGIS.esriSystem.IClone.Clone
        ' CloneElement builds the copy, and border, background, opacity, name and a clone of
        ' the geometry are then copied onto it from this element. The cast holds when the copy
        ' derives from ImageElement, which implements IClone.
        Dim c As IImageElement = Me.CloneElement()
        ' Unlike Assign, this path copies neither ElementType nor ReferenceScale; the copy keeps
        ' whatever values CloneElement gave it.
        c.BorderColor = Me.BorderColor
        c.BorderWidth = Me.BorderWidth
        c.Opacity = Me.Opacity
        c.ShowBorder = Me.ShowBorder
        c.BackColor = Me.BackColor
        Dim ce As ImageElement = TryCast(c, ImageElement)
        If ce IsNot Nothing Then
            ce.ElementName = Me.ElementName
            ce.SpatialReference = Me.SpatialReference
            If _Geometry IsNot Nothing Then
                ce.Geometry = CType(CType(_Geometry, ESRI.ArcGIS.esriSystem.IClone).Clone(), IGeometry)
            End If
        End If
        Return CType(c, ESRI.ArcGIS.esriSystem.IClone)
    End Function

    Public Function IsEqual(ByVal other As ESRI.ArcGIS.esriSystem.IClone) As Boolean Implements ESRI.ArcGIS.esriSystem.IClone.IsEqual
        ' Always reports the elements as not equal, even when their state matches.
        Return False
    End Function

    Public Function IsIdentical(ByVal other As ESRI.ArcGIS.esriSystem.IClone) As Boolean Implements ESRI.ArcGIS.esriSystem.IClone.IsIdentical
        ' Identity is reference equality only.
        Return (other Is Me)
    End Function
#End Region

#Region "Static Class Helper Methods"
    ''' <summary>
    ''' Clears the polygon the caller passed in and refills it with five points, going clockwise
    ''' from the upper-left corner and back to it, so the ring closes.
    ''' </summary>
    Private Shared Sub SetPolygonFromEnvelope(ByVal poly As IPolygon, ByVal env As IEnvelope)
        poly.SetEmpty()
        Dim newPoints As IPointCollection = poly
        Dim missing As Object = System.Type.Missing
        newPoints.AddPoint(env.UpperLeft, missing, missing)
        newPoints.AddPoint(env.UpperRight, missing, missing)
        newPoints.AddPoint(env.LowerRight, missing, missing)
        newPoints.AddPoint(env.LowerLeft, missing, missing)
        newPoints.AddPoint(env.UpperLeft, missing, missing)
    End Sub

    Private Shared Function MakePolygon(ByVal env As IEnvelope) As IPolygon
        MakePolygon = New Polygon
        SetPolygonFromEnvelope(MakePolygon, env)
        ' The repeated first point normally closes the ring already; Close is a guard for the case
        ' where it does not.
        If Not MakePolygon.IsClosed Then MakePolygon.Close()
    End Function

    ''' <summary>
    ''' Sorts each pair into min and max, so the two corners may be given in any order.
    ''' </summary>
    Public Shared Function MakeEnvelope(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As ESRI.ArcGIS.Geometry.IEnvelope
        Dim ResultEnvelope As ESRI.ArcGIS.Geometry.EnvelopeClass = New ESRI.ArcGIS.Geometry.EnvelopeClass
        ResultEnvelope.XMin = Math.Min(x1, x2)
        ResultEnvelope.XMax = Math.Max(x1, x2)
        ResultEnvelope.YMin = Math.Min(y1, y2)
        ResultEnvelope.YMax = Math.Max(y1, y2)
        Return ResultEnvelope
    End Function
#End Region

#Region "IElementProperties2 Implementation"
    ''' <summary>
    ''' Only stored and returned; nothing shown here reads it.
    ''' </summary>
    Public Property AutoTransform() As Boolean Implements ESRI.ArcGIS.Carto.IElementProperties.AutoTransform, ESRI.ArcGIS.Carto.IElementProperties2.AutoTransform
        Get
            Return _bAutoTransform
        End Get
        Set(ByVal Value As Boolean)
            _bAutoTransform = Value
        End Set
    End Property

    Public Property CustomProperty() As Object Implements ESRI.ArcGIS.Carto.IElementProperties.CustomProperty, ESRI.ArcGIS.Carto.IElementProperties2.CustomProperty
        Get
            ' this is supposed to be the data name of a Geodatabase Feature (Data Driven Pages)
            Return Nothing
        End Get
        Set(ByVal Value As Object)
        End Set
    End Property

    ''' <summary>
    ''' Name and Type are aliases for ElementName and ElementType, so they are what Save writes
    ''' under the "Name" and "Type" keys.
    ''' </summary>
    Public Property Name() As String Implements ESRI.ArcGIS.Carto.IElementProperties.Name, ESRI.ArcGIS.Carto.IElementProperties2.Name
        Get
            Return ElementName
        End Get
        Set(ByVal Value As String)
            ElementName = Value
        End Set
    End Property

    Public Property Type() As String Implements ESRI.ArcGIS.Carto.IElementProperties.Type, ESRI.ArcGIS.Carto.IElementProperties2.Type
        Get
            Return ElementType
        End Get
        Set(ByVal Value As String)
            ElementType = Value
        End Set
    End Property

    ''' <summary>
    ''' Always False, telling callers the element cannot be rotated interactively, although Rotate
    ''' still works on its geometry.
    ''' </summary>
    Public Function CanRotate() As Boolean Implements ESRI.ArcGIS.Carto.IElementProperties2.CanRotate
        Return False
    End Function

    ''' <summary>
    ''' Assign copies this value, but Save does not write it, so a reloaded element starts again at
    ''' the default of 1.
    ''' </summary>
    Public Property ReferenceScale() As Double Implements ESRI.ArcGIS.Carto.IElementProperties2.ReferenceScale
        Get
            Return _RefScale
        End Get
        Set(ByVal Value As Double)
            _RefScale = Value
        End Set
    End Property
#End Region

End Class
