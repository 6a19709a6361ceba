' Splits a host control into two or three docked panels separated by WinForms Splitter bars, and
' can nest further instances inside any panel. The constructor docks the first panel and splitter
' to the top or left and lets the second panel fill the rest, starting at half the host size. On
' each host resize, SmartResize scales the splitter positions by the ratio of new to previous host
' size, which is kept in _szControl. Moving the first splitter copies its position to a joined
' partner instance. Dispose must be called explicitly to release panels, splitters, handlers and
' nested areas.
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' This class manages and automates the handling of one or two spliiter bars dividing a control into three regions.
''' Each region can be divided into another CVSplitterArea.
''' </summary>
Public Class CVSplitterArea
    Private _Splitter As Splitter
    ''' <summary>
    ''' Exists only while Areas is 3; it docks to the bottom or right and sizes the third panel.
    ''' </summary>
    Private _Splitter2 As Splitter
    ''' <summary>
    ''' Partner instance whose first splitter position is kept equal to this one's.
    ''' </summary>
    Private _Joined As CVSplitterArea
    Private _Type As ecv_SplitterType
    Private _Control As Control
    ''' <summary>
    ''' True while positions are changed in code, so SplitterMoved does not copy them to the
    ''' partner.
    ''' </summary>
    Private _bIgnoreChange As Boolean
    ''' <summary>
    ''' Set while the Joined setter calls the partner's setter, so that the partner's call back to
    ''' this instance returns at once instead of recursing.
    ''' </summary>
    Private _bIgnoreJoin As Boolean
    Private _Panel1 As Panel
    Private _Panel2 As Panel
    Private _Panel3 As Panel
    Private _Area1 As CVSplitterArea
    Private _Area2 As CVSplitterArea
    Private _Area3 As CVSplitterArea
    ''' <summary>
    ''' Host size from construction or from the last SizeChanged. SmartResize uses it as the old
    ''' size when computing ratios.
    ''' </summary>
    Private _szControl As System.Drawing.Size
    Private _bMinimized As Boolean
    Private _iAreas As Integer = 2

    Public Sub New(ByVal ctrl As Control, ByVal type As ecv_SplitterType)
        _Type = type
        _Control = ctrl

        _Splitter = New Splitter
        _Panel1 = New Panel
        _Panel2 = New Panel

        _Splitter.BackColor = Color.LightGray
        _Splitter.BorderStyle = BorderStyle.None

        Select Case _Type
            Case ecv_SplitterType.Horizontal
                _Splitter.Dock = DockStyle.Top
                _Panel1.Dock = DockStyle.Top
                _Splitter.Height = 4
            Case ecv_SplitterType.Vertical
                _Splitter.Dock = DockStyle.Left
                _Panel1.Dock = DockStyle.Left
                _Splitter.Width = 4
        End Select
        _Panel2.Dock = DockStyle.Fill

        ' WinForms docks controls from the end of the collection back to the start. Panel1 docks
        ' at the edge first, the splitter sits next to it, and Panel2 at index 0 fills what is
        ' left.
        _Control.Controls.AddRange(New Control() {_Panel2, _Splitter, _Panel1})
        _szControl = _Control.Size
        Select Case _Type
            Case ecv_SplitterType.Horizontal
                ' Integer division, e.g. a host 301 pixels high gives a first panel 150 pixels
                ' high.
                _Splitter.SplitPosition = Convert.ToInt32(_Control.Height \ 2)
            Case ecv_SplitterType.Vertical
                _Splitter.SplitPosition = Convert.ToInt32(_Control.Width \ 2)
        End Select
        ' Only the first splitter reports moves. The second splitter is never synchronised with a
        ' partner.
        AddHandler _Splitter.SplitterMoved, AddressOf _Splitter_SplitterMoved
        AddHandler _Control.SizeChanged, AddressOf _Control_SizeChanged
    End Sub

    Public Sub Dispose()
        ' Each step has its own Try so that one failure does not stop the rest of the cleanup.
        Try
            If _Panel1 IsNot Nothing Then
                _Panel1.Controls.Clear()
                _Panel1.Dispose()
                _Panel1 = Nothing
            End If
        Catch
        End Try
        Try
            If _Panel2 IsNot Nothing Then
                _Panel2.Controls.Clear()
                _Panel2.Dispose()
                _Panel2 = Nothing
            End If
        Catch
        End Try
        Try
            If _Panel3 IsNot Nothing Then
                _Panel3.Controls.Clear()
                _Panel3.Dispose()
                _Panel3 = Nothing
            End If
        Catch
        End Try
        Try
            If _Splitter IsNot Nothing Then
                RemoveHandler _Splitter.SplitterMoved, AddressOf _Splitter_SplitterMoved
                _Splitter.Dispose()
                _Splitter = Nothing
            End If
        Catch
        End Try
        Try
            If _Splitter2 IsNot Nothing Then
                _Splitter2.Dispose()
                _Splitter2 = Nothing
            End If
        Catch
        End Try
        ' Detaching from SizeChanged stops the host from calling SmartResize on this torn-down
        ' instance.
        If _Control IsNot Nothing Then RemoveHandler _Control.SizeChanged, AddressOf _Control_SizeChanged
        _Control = Nothing
        _Joined = Nothing
        ' Nested areas are disposed recursively, so one call releases the whole tree.
        Try
            If _Area1 IsNot Nothing Then
                _Area1.Dispose()
                _Area1 = Nothing
            End If
        Catch
        End Try
        Try
            If _Area2 IsNot Nothing Then
                _Area2.Dispose()
                _Area2 = Nothing
            End If
        Catch
        End Try
        Try
            If _Area3 IsNot Nothing Then
                _Area3.Dispose()
                _Area3 = Nothing
            End If
        Catch
        End Try
    End Sub

    Protected Overrides Sub Finalize()
        Try
        Finally
            MyBase.Finalize()
        End Try
    End Sub
    ''' <summary>
    ''' Use this property to minimize the area by setting it to the height of the splitter bar.
    ''' </summary>
    Public Property Minimized() As Boolean
        Get
            Return _bMinimized
        End Get
        Set(ByVal value As Boolean)
            ' The value is copied down to every nested area. Here it only makes SmartResize skip
            ' rescaling, while _szControl keeps updating.
            _bMinimized = value
            If _Area1 IsNot Nothing Then
                _Area1.Minimized = value
            End If
            If _Area2 IsNot Nothing Then
                _Area2.Minimized = value
            End If
            If _Area3 IsNot Nothing Then
                _Area3.Minimized = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Area can be divided into 2 or three subareas.
    ''' </summary>
    Public Property Areas() As Integer
        Get
            Return _iAreas
        End Get
        Set(ByVal value As Integer)
            ' Values other than 2 or 3 are stored but leave the layout unchanged.
            _iAreas = value
            ' Going back to two areas restores the original three controls and disposes the
            ' third panel, its splitter and its sub-area.
            If _iAreas = 2 Then
                If _Panel3 IsNot Nothing Then
                    _Control.Controls.Clear()
                    _Control.Controls.AddRange(New Control() {_Panel2, _Splitter, _Panel1})
                    If _Area3 IsNot Nothing Then _Area3.Dispose()
                    _Panel3.Dispose()
                    If _Splitter2 IsNot Nothing Then _Splitter2.Dispose()
                    _Panel3 = Nothing
                    _Splitter2 = Nothing
                    _Area3 = Nothing
                End If
            Else
                If _iAreas = 3 Then
                    If _Panel3 Is Nothing Then
                        _Panel3 = New Panel
                        _Splitter2 = New Splitter

                        _Splitter2.BackColor = Color.LightGray
                        _Splitter2.BorderStyle = BorderStyle.None
                        If _Type = ecv_SplitterType.Horizontal Then
                            _Panel3.Dock = DockStyle.Bottom
                            _Splitter2.Dock = DockStyle.Bottom
                            _Splitter2.Height = 6
                        Else
                            _Panel3.Dock = DockStyle.Right
                            _Splitter2.Dock = DockStyle.Right
                            _Splitter2.Width = 6
                        End If
                        _Control.Controls.Clear()
                        ' Same docking order as the constructor: Panel2 still fills and is added
                        ' first, Splitter2 and Panel3 dock at the far edge, and Splitter and
                        ' Panel1 dock at the near edge.
                        _Control.Controls.AddRange(New Control() {_Panel2, _Splitter2, _Panel3, _Splitter, _Panel1})
                    End If
                    ' Setting 3 always resets both splitters, even if there were already three
                    ' areas.
                    Select Case _Type
                        Case ecv_SplitterType.Horizontal
                            If _iAreas = 2 Then
                                _Splitter.SplitPosition = Convert.ToInt32(_Control.Height \ 2)
                            Else
                                If _iAreas = 3 Then
                                    ' A SplitPosition is the size of the panel its splitter
                                    ' resizes. A 300 pixel host gives Panel1 and Panel3 100 pixels
                                    ' each, and Panel2 gets the rest minus the splitter bars.
                                    _Splitter.SplitPosition = Convert.ToInt32(_Control.Height \ 3)
                                    _Splitter2.SplitPosition = Convert.ToInt32(_Control.Height \ 3)
                                End If
                            End If
                        Case ecv_SplitterType.Vertical
                            If _iAreas = 2 Then
                                _Splitter.SplitPosition = Convert.ToInt32(_Control.Width \ 2)
                            Else
                                If _iAreas = 3 Then
                                    _Splitter.SplitPosition = Convert.ToInt32(_Control.Width \ 3)
                                    _Splitter2.SplitPosition = Convert.ToInt32(_Control.Width \ 3)
                                End If
                            End If
                    End Select
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' The area index can be 1, 2 or 3.
    ''' </summary>
    Public Function GetArea(ByVal iIndex As Integer) As CVSplitterArea
        ' Returns Nothing when the area has not been split with SplitArea or when the index is not
        ' 1 to 3.
        Select Case iIndex
            Case 1
                Return _Area1
            Case 2
                Return _Area2
            Case 3
                Return _Area3
            Case Else
        End Select
        Return Nothing
    End Function

    Public Function GetPanel(ByVal iIndex As Integer) As Panel
        Select Case iIndex
            Case 1
                Return _Panel1
            Case 2
                Return _Panel2
            Case 3
                ' Nothing unless Areas is 3.
                Return _Panel3
            Case Else
        End Select
        Return Nothing
    End Function

    Public ReadOnly Property ParentControl() As Control
        Get
            Return _Control
        End Get
    End Property

    Public Property Joined() As CVSplitterArea
        Get
            Return _Joined
        End Get
        Set(ByVal value As CVSplitterArea)
            ' Trace of A.Joined = B: B links back to A, then B's JoinValues copies B's position to
            ' A, then A's copies A's (now B's) position back to B. Both end at the partner's
            ' original position.
            If _bIgnoreJoin = False Then
                _Joined = value
                _bIgnoreJoin = True
                If _Joined IsNot Nothing Then _Joined.Joined = Me
                _bIgnoreJoin = False
                JoinValues()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Index 2 needs Areas to be 3, because _Splitter2 is Nothing otherwise. Any other index
    ''' returns 0.
    ''' </summary>
    Public Function GetSplitPosition(ByVal iSpliiter As Integer) As Integer
        If iSpliiter = 1 Then Return _Splitter.SplitPosition
        If iSpliiter = 2 Then Return _Splitter2.SplitPosition
        Return 0
    End Function

    ''' <summary>
    ''' The new instance adds its own panels and splitter inside the chosen panel. Index 3 needs
    ''' Areas to be 3 so that _Panel3 exists.
    ''' </summary>
    Public Sub SplitArea(ByVal iArea As Integer, ByVal type As ecv_SplitterType)
        Select Case iArea
            Case 1
                _Area1 = New CVSplitterArea(_Panel1, type)
            Case 2
                _Area2 = New CVSplitterArea(_Panel2, type)
            Case 3
                _Area3 = New CVSplitterArea(_Panel3, type)
            Case Else
        End Select
    End Sub

    Public Sub SetSplitPosition(ByVal value As Integer)
        SetSplitPosition(value, 0)
    End Sub

    Public Sub SetSplitPosition(ByVal value As Integer, ByVal value2 As Integer)
        _Splitter.SplitPosition = value
        ' Zero means "leave the second splitter alone", so the third panel cannot be set to 0
        ' through this method.
        If value2 <> 0 Then _Splitter2.SplitPosition = value2
    End Sub

    Private Sub JoinValues()
        If _Joined IsNot Nothing Then
            ' The guard keeps a SplitterMoved raised on this instance during the copy from
            ' starting another JoinValues.
            _bIgnoreChange = True
            _Joined.SetSplitPosition(_Splitter.SplitPosition)
            _bIgnoreChange = False
        End If
    End Sub

    Private Sub SmartResize()
        If _Control IsNot Nothing Then
            Dim sz As Size = _Control.Size
            Dim dSplitter1 As Double = 0
            Dim dSplitter2 As Double = 0

            ' Returns before touching positions, but the SizeChanged handler still records the new
            ' size. After un-minimizing, the ratios are measured against that later size.
            If _bMinimized Then Exit Sub

            ' A zero old size would give an infinite or NaN ratio, and Convert.ToInt32 would throw
            ' on it.
            If _szControl.Height < 1 Then Exit Sub
            If _szControl.Width < 1 Then Exit Sub

            _bIgnoreChange = True
            Select Case _Type
                Case ecv_SplitterType.Horizontal
                    ' Example: old height 300 with SplitPosition 100 gives 0.333. A new height of
                    ' 600 then gives 200. Convert.ToInt32 rounds halves to even.
                    dSplitter1 = Convert.ToDouble(_Splitter.SplitPosition) / Convert.ToDouble(_szControl.Height)
                    _Splitter.SplitPosition = Convert.ToInt32(sz.Height * dSplitter1)
                    If _iAreas = 3 Then
                        dSplitter2 = Convert.ToDouble(_Splitter2.SplitPosition) / Convert.ToDouble(_szControl.Height)
                        _Splitter2.SplitPosition = Convert.ToInt32(sz.Height * dSplitter2)
                    End If
                Case ecv_SplitterType.Vertical
                    dSplitter1 = Convert.ToDouble(_Splitter.SplitPosition) / Convert.ToDouble(_szControl.Width)
                    _Splitter.SplitPosition = Convert.ToInt32(sz.Width * dSplitter1)
                    If _iAreas = 3 Then
                        dSplitter2 = Convert.ToDouble(_Splitter2.SplitPosition) / Convert.ToDouble(_szControl.Width)
                        _Splitter2.SplitPosition = Convert.ToInt32(sz.Width * dSplitter2)
                    End If
            End Select
            _bIgnoreChange = False
        End If
    End Sub

    Private Sub _Splitter_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs)
        ' Only moves made by the user, not those made by SmartResize or JoinValues, are copied to
        ' the partner.
        If _bIgnoreChange = False Then JoinValues()
    End Sub

    Private Sub _Control_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        SmartResize()
        ' The size is recorded after SmartResize so that the ratios use the size before this
        ' change.
        If _Control IsNot Nothing Then _szControl = _Control.Size
    End Sub
End Class
