' Extends the ListView with Win32 messaging: WndProc turns notification, scroll and double-click
' messages into events for column drags, header sizing, scrolling and item double-clicks. A header
' drag is tracked across two notifications through a flag and a saved column index. Column order
' and widths are read or set by SendMessage, and GetColumnAt and GetColumnLeft walk that display
' order to map pixels to columns. Mouse moves use GetColumnAt plus the horizontal scroll position
' to show a tooltip with a cell's text when it does not fit its column.
Imports System.Runtime.InteropServices

Public Class CVListView
  ''' <summary>
  ''' Set by HDN_ENDDRAG in HeaderNotification and cleared by WndProc when it raises
  ''' ColumnHeaderEndDrag, so the event waits for the later notification.
  ''' </summary>
  Private _bColumnEndDrag As Boolean = False
  ''' <summary>
  ''' Column index saved from the HDN_ENDDRAG notification, reported later by ColumnHeaderEndDrag.
  ''' </summary>
  Private _iDraggedColumn As Integer
  Dim WithEvents _ItemTip As System.Windows.Forms.ToolTip
  ''' <summary>
  ''' Cell whose tooltip was last evaluated: X is the column, Y the item index; Y = -1 means no
  ''' cell, so the next move over any cell evaluates it again.
  ''' </summary>
  Dim _CurrentCell As New System.Drawing.Point(-1, -1)

  Public Sub New()
    InitializeComponent()
    _ItemTip = New System.Windows.Forms.ToolTip
    ' Tooltip delays derive from this 500 ms value.
    _ItemTip.AutomaticDelay = 500
  End Sub

#Region " React to messages "
  ' declare an event for horizontal scroll
  Public Delegate Sub HorizontalScrollEventHandler(ByVal iScrollPos As Integer)
  ''' <summary>
  ''' WndProc reads the scroll position and raises this before MyBase.WndProc handles the scroll
  ''' message.
  ''' </summary>
  Public Event HorizontalScroll As HorizontalScrollEventHandler

  ' and declare an event for vertical scroll
  Public Delegate Sub VerticalScrollEventHandler(ByVal iScrollPos As Integer)
  Public Event VerticalScroll As VerticalScrollEventHandler

  ' and an event for column header mouse up
  Public Delegate Sub ColumnHeaderMouseUpEventHandler()
  Public Event ColumnHeaderMouseUp As ColumnHeaderMouseUpEventHandler

  ' and an event for column header end drag
  Public Delegate Sub ColumnHeaderEndDragEventHandler(ByVal iColumn As Integer)
  Public Event ColumnHeaderEndDrag As ColumnHeaderEndDragEventHandler

  ' and a column header sizing event
  Public Delegate Sub ColumnHeaderSizingEventHandler(ByVal iColumn As Integer)
  Public Event ColumnHeaderSizing As ColumnHeaderSizingEventHandler

  ' extremely simplified declarations for SendMessage
  ' public declarations
  Public Declare Auto Function SendMessageArray Lib "user32.dll" Alias "SendMessage" (ByVal hWnd As IntPtr, _
                                                                                      ByVal msg As UInt32, _
                                                                                      ByVal wParam As Int32, _
                                                                                      ByVal lParam() As Int32) As Int32

  Public Declare Auto Function SendMessageUInt32 Lib "user32.dll" Alias "SendMessage" (ByVal hWnd As IntPtr, _
                                                                                       ByVal msg As UInt32, _
                                                                                       ByVal wParam As Int32, _
                                                                                       ByVal lParam As UInt32) As Int32

  Public Declare Auto Function GetScrollPos Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal nBar As Integer) As Integer

  Private Shared WM_NOTIFY As Integer = 78
  Private Shared WM_HSCROLL As Integer = 276
  Private Shared WM_VSCROLL As Integer = 277
  Private Shared WM_MOUSEMOVE As Integer = 512
  Private Shared WM_LBUTTONDOWN As Integer = 513
  Private Shared WM_LBUTTONUP As Integer = 514
  Private Shared WM_LBUTTONDBLCLK As Integer = 515
  Private Shared WM_PARENTNOTIFY As Integer = 528

  Private Shared HDN_BEGINDRAG As Integer = -310
  Private Shared HDN_ENDDRAG As Integer = -311
  Private Shared HDN_ITEMCHANGING As Integer = -320
  Private Shared HDN_ITEMCHANGED As Integer = -321

  Private Shared LVM_FIRST As Integer = &H1000
  Private Shared LVM_GETCOLUMN As UInteger = Convert.ToUInt32(LVM_FIRST + 95)
  Private Shared LVM_SETCOLUMN As UInteger = Convert.ToUInt32(LVM_FIRST + 96)
  Private Shared LVM_SETCOLUMNORDERARRAY As UInteger = Convert.ToUInt32(LVM_FIRST + 58)
  Private Shared LVM_GETCOLUMNORDERARRAY As UInteger = Convert.ToUInt32(LVM_FIRST + 59)
  Private Shared LVM_GETCOLUMNWIDTH As UInteger = Convert.ToUInt32(LVM_FIRST + 29)

  Private Shared LVCF_ORDER As UInteger = Convert.ToUInt32(32)

  Private Shared MK_LBUTTON As Integer = Convert.ToInt32(1)

  Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
    Select Case m.Msg
      Case WM_NOTIFY
        ' NMHDR is read first because only its code tells whether the larger NMHEADER layout
        ' applies.
        Dim hdr As NMHDR = DirectCast(m.GetLParam(GetType(NMHDR)), NMHDR)
        ' Code -16 only raises ColumnHeaderEndDrag once an HDN_ENDDRAG has set the flag. The flag
        ' is cleared once the event has been raised, so each drag raises it only once.
        If hdr.code = -16 Then
          If _bColumnEndDrag Then
            _bColumnEndDrag = False
            RaiseEvent ColumnHeaderEndDrag(_iDraggedColumn)
          End If
        ElseIf hdr.code < -300 Then
          ' The HDN_ codes handled in HeaderNotification (-310 to -321) all fall below -300, so
          ' only those are reread as NMHEADER.
          Dim hdnhdr As NMHEADER = DirectCast(m.GetLParam(GetType(NMHEADER)), NMHEADER)
          Me.HeaderNotification(hdnhdr)
        Else

        End If
      Case WM_HSCROLL
        RaiseEvent HorizontalScroll(Me.GetHScrollPos)
      Case WM_VSCROLL
        RaiseEvent VerticalScroll(Me.GetVScrollPos)
      Case WM_LBUTTONDBLCLK
        Dim pt As System.Drawing.Point
        pt = Me.GetPoint(m.LParam.ToInt32)
        ' The double click is handled here and the method exits before MyBase.WndProc, so the base
        ' ListView never processes this message.
        OnMyDoubleClick(pt)
        m.Result = IntPtr.Zero
        Exit Sub
      Case Else

    End Select

    MyBase.WndProc(m)
  End Sub

  Private Sub HeaderNotification(ByRef hdnhdr As NMHEADER)
    Select Case hdnhdr.hdr.code
      Case HDN_BEGINDRAG
      Case HDN_ENDDRAG
        _bColumnEndDrag = True
        ' Kept until the code -16 notification in WndProc raises ColumnHeaderEndDrag with it.
        _iDraggedColumn = hdnhdr.iItem
      Case HDN_ITEMCHANGED
      Case HDN_ITEMCHANGING
        ' Raised on every changing notification, so handlers may run many times while a header is
        ' being resized.
        RaiseEvent ColumnHeaderSizing(hdnhdr.iItem)
      Case Else

    End Select
  End Sub

  ''' <summary>
  ''' Splits a packed lParam into X (remainder by 65536) and Y (quotient rounded by CInt); for
  ''' example 196628 = 3 * 65536 + 20 gives X = 20, Y = 3.
  ''' </summary>
  Private Function GetPoint(ByVal l As Int32) As System.Drawing.Point
    Dim pt As New System.Drawing.Point
    pt.X = l Mod 65536
    pt.Y = CInt(l / 65536)
    Return pt
  End Function
#End Region
#Region " Custom methods "
  Public Sub SetColumnWidth(ByVal iColumn As Integer, ByVal iWidth As Integer)
    ' Width is set through the Columns collection, while GetColumnWidth reads it from the native
    ' control by message.
    Columns(iColumn).Width = iWidth
  End Sub

  Public Function GetColumnWidth(ByVal iColumn As Integer) As Integer
    Return SendMessageUInt32(Handle, LVM_GETCOLUMNWIDTH, Convert.ToInt32(iColumn), Convert.ToUInt32(0))
  End Function

  Public Function GetVScrollPos() As Integer
    Return GetScrollPos(Handle, Convert.ToInt32(1))
  End Function

  Public Function GetHScrollPos() As Integer
    Return GetScrollPos(Handle, Convert.ToInt32(0))
  End Function

  Public Sub SetColumnOrder(ByVal iOrder As ArrayList)
    Dim i As Integer
    ' An empty list gives a zero-length array and a count of 0 in the message; each element must
    ' convert with CInt.
    Dim arrayOrder(iOrder.Count - 1) As Integer

    For i = 0 To iOrder.Count - 1
      arrayOrder(i) = CInt(iOrder.Item(i))
    Next

    SendMessageArray(Handle, LVM_SETCOLUMNORDERARRAY, Convert.ToInt32(iOrder.Count), arrayOrder)
  End Sub

  Public Function GetColumnOrder() As ArrayList
    Dim i As Integer
    ' The buffer holds one entry per column; the control fills it with column indices in display
    ' order, so [2, 0, 1] means column 2 is leftmost. With no columns an empty list is returned.
    Dim arrayOrder(Columns.Count - 1) As Integer
    Dim arrayReturn As New ArrayList
    Dim nColumns As Integer = Columns.Count
    SendMessageArray(Handle, LVM_GETCOLUMNORDERARRAY, Convert.ToInt32(nColumns), arrayOrder)

    For i = 0 To nColumns - 1
      arrayReturn.Add(arrayOrder(i))
    Next
    Return arrayReturn
  End Function

  ''' <summary>
  ''' Shared, so it can reorder the columns of any list view handle; the caller must keep len no
  ''' larger than the array.
  ''' </summary>
  Public Shared Sub SetColumnOrderArray(ByVal hWnd As IntPtr, ByVal len As Integer, ByRef array() As Integer)
    SendMessageArray(hWnd, LVM_SETCOLUMNORDERARRAY, Convert.ToInt32(len), array)
  End Sub

  Public Shared Sub SendLButtonDown(ByVal hWnd As IntPtr, ByVal pt As System.Drawing.Point)
    Dim l As Integer = 0
    ' Packs Y into the high 16 bits and X into the low bits: (20, 3) gives 196628.
    ' Convert.ToUInt32 throws if the result is negative, so coordinates must keep it non-negative.
    l = l Or pt.Y * 65536
    l = l Or pt.X
    SendMessageUInt32(hWnd, Convert.ToUInt32(WM_LBUTTONDOWN), MK_LBUTTON, Convert.ToUInt32(l))
  End Sub

  Public Shared Sub SendLButtonUp(ByVal hWnd As IntPtr, ByVal pt As System.Drawing.Point)
    Dim l As Integer = 0
    l = l Or pt.Y * 65536
    l = l Or pt.X
    SendMessageUInt32(hWnd, Convert.ToUInt32(WM_LBUTTONUP), MK_LBUTTON, Convert.ToUInt32(l))
  End Sub

  Public Delegate Sub ItemDoubleClickEventHandler(ByVal item As System.Windows.Forms.ListViewItem)
  Public Event ItemDoubleClick As ItemDoubleClickEventHandler
  Private Sub OnMyDoubleClick(ByVal pt As System.Drawing.Point)
    ' GetItemAt returns Nothing when no item is under the point, so handlers may receive Nothing.
    RaiseEvent ItemDoubleClick(Me.GetItemAt(pt.X, pt.Y))
    MyBase.OnDoubleClick(EventArgs.Empty)
  End Sub

  'make sure we reset cells and that tooltip goes away
  Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
    ' Clearing the tip and resetting _CurrentCell makes re-entering the same cell show its tooltip
    ' again.
    _ItemTip.SetToolTip(Me, "")
    _CurrentCell.Y = -1
    MyBase.OnMouseLeave(e)
  End Sub

  Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
    ' initialize tooltip for cell at mouse location 
    ' find out what item is under the mouse
    Dim objItem As System.Windows.Forms.ListViewItem = Me.GetItemAt(e.X, e.Y)

    If objItem Is Nothing Then
      'if no item is under the cursor, turn tooltip off
      _ItemTip.SetToolTip(Me, "")
      _CurrentCell.Y = -1
    Else

      'find out what column of that item is under the mouse
      Dim iColumn As Int32 = GetColumnAt(e.X + GetHScrollPos())

      ' Columns beyond the item's subitem count have no text, so they are treated like empty
      ' space.
      If (iColumn <> -1) AndAlso (iColumn < objItem.SubItems.Count) Then
        'if there is no current tool tip active or the last non-null cell is not the same as the current cell
        'then see if a tool tip needs to be displayed
        If _CurrentCell.Y <> objItem.Index OrElse _CurrentCell.X <> iColumn Then
          Dim strText As String = objItem.SubItems(iColumn).Text
          _CurrentCell.Y = objItem.Index
          _CurrentCell.X = iColumn
          Dim fTextWidth As Single
          Using g As System.Drawing.Graphics = CreateGraphics()
            fTextWidth = g.MeasureString(strText, Font).Width
          End Using
          ' The tooltip is shown only when the measured text is wider than the column width less
          ' 18 pixels.
          If (fTextWidth > Columns(iColumn).Width - 18) Then
            ' Turning Active off hides any tip already shown before the new cell's text is set.
            _ItemTip.Active = False
            _ItemTip.Active = True
            _ItemTip.SetToolTip(Me, objItem.SubItems(iColumn).Text)
          Else
            _ItemTip.SetToolTip(Me, "")
          End If
        End If
      Else
        'reset cells and tooltips
        _CurrentCell.Y = -1
        _ItemTip.SetToolTip(Me, "")
      End If
    End If
    MyBase.OnMouseMove(e)
  End Sub

  Public Function GetColumnAt(ByVal x As Int32) As Int32

    Dim aColumnOrder As ArrayList = GetColumnOrder()

    Dim iInspectedColumnLeft As Int32 = 0
    For Each iColumnIdx As Integer In aColumnOrder
      Dim ch As ColumnHeader = Columns(iColumnIdx)
      ' Both edges are inclusive, so a pixel on a border matches the earlier column. With order
      ' [1, 0] and widths 50 and 100, x = 50 returns 1 and x = 70 returns 0.
      If iInspectedColumnLeft <= x AndAlso iInspectedColumnLeft + ch.Width >= x Then
        Return iColumnIdx
      Else
        iInspectedColumnLeft += ch.Width
      End If
    Next

    ' Also returned when x lies beyond the right edge of the last column or is negative.
    Return -1
  End Function

  ' given a column position, returns its left-most coordinate
  Public Function GetColumnLeft(ByVal iColumn As Integer) As Integer
    Dim iLeft As Integer
    ' get current column order array
    Dim aColumnOrder As ArrayList = GetColumnOrder()

    Dim i As Integer
    For i = 0 To aColumnOrder.Count - 1
      ' if current column is targeted column return
      If CInt(aColumnOrder(i)) = iColumn Then
        Return iLeft
      End If

      ' Sums widths of the columns before the target in display order; with order [2, 0, 1] and
      ' widths 80, 40, 60, column 1 starts at 60 + 80 = 140.
      iLeft += Me.Columns(CInt(aColumnOrder(i))).Width
    Next

    ' didn't find it
    Return 0

  End Function

#End Region
End Class
