Friend Class CVColorSchemes
  ''' <summary>
  ''' Built-in schemes, filled lazily on first use. "Default" is always entry 0.
  ''' </summary>
  Private Shared _Schemes As New ArrayList
  Private Shared _bFirst As Boolean = True

  Public Shared Function GetSchemeNames() As ArrayList
    Dim names As New ArrayList
    If _bFirst Then CreateSchemes()
    For Each scheme As CVColorScheme In _Schemes
      names.Add(scheme.Name)
    Next
    Return names
  End Function
  Public Shared Function GetSchemes() As ArrayList
    If _bFirst Then CreateSchemes()
    Return New ArrayList(_Schemes)
  End Function

  ''' <summary>
  ''' Returns the first built-in scheme whose leading colors equal the given ones. If none match,
  ''' the argument itself comes back.
  ''' </summary>
  Public Shared Function FindMatch(scheme As CVColorScheme) As CVColorScheme
    If _bFirst Then CreateSchemes()
    For Each sc As CVColorScheme In _Schemes
      If sc.Matches(scheme) Then Return sc
    Next
    Return scheme
  End Function

  Private Shared Sub CreateSchemes()
    _Schemes.Add(New CVColorScheme("Default", _
                                   Color.FromArgb(81, 121, 214), _
                                   Color.FromArgb(102, 204, 102), _
                                   Color.FromArgb(239, 47, 65), _
                                   Color.FromArgb(255, 199, 0), _
                                   Color.FromArgb(97, 189, 242), _
                                   Color.FromArgb(255, 121, 0), _
                                   Color.FromArgb(117, 136, 221), _
                                   Color.FromArgb(47, 94, 140), _
                                   Color.FromArgb(7, 186, 206), _
                                   Color.FromArgb(186, 229, 92), _
                                   Color.FromArgb(186, 24, 113), _
                                   Color.FromArgb(255, 255, 204), _
                                   Color.FromArgb(189, 230, 252), _
                                   Color.FromArgb(199, 199, 199), _
                                   Color.FromArgb(173, 168, 255)))

    _Schemes.Add(New CVColorScheme("Earth Tones", _
                                   Color.FromArgb(102, 204, 102), _
                                   Color.FromArgb(255, 199, 0), _
                                   Color.FromArgb(255, 255, 204), _
                                   Color.FromArgb(200, 154, 58), _
                                   Color.FromArgb(239, 47, 65), _
                                   Color.FromArgb(115, 30, 5), _
                                   Color.FromArgb(227, 252, 167), _
                                   Color.FromArgb(65, 130, 148), _
                                   Color.FromArgb(186, 229, 92), _
                                   Color.FromArgb(168, 168, 168), _
                                   Color.FromArgb(245, 167, 51), _
                                   Color.FromArgb(7, 186, 206), _
                                   Color.FromArgb(47, 166, 117), _
                                   Color.FromArgb(102, 102, 102), _
                                   Color.FromArgb(255, 231, 132)))

    _Schemes.Add(New CVColorScheme("Pastel", _
                                   Color.FromArgb(247, 196, 192), _
                                   Color.FromArgb(181, 205, 212), _
                                   Color.FromArgb(191, 224, 192), _
                                   Color.FromArgb(223, 168, 255), _
                                   Color.FromArgb(255, 210, 207), _
                                   Color.FromArgb(168, 175, 255), _
                                   Color.FromArgb(128, 159, 207), _
                                   Color.FromArgb(255, 239, 176), _
                                   Color.FromArgb(255, 232, 160), _
                                   Color.FromArgb(245, 202, 149), _
                                   Color.FromArgb(255, 216, 176), _
                                   Color.FromArgb(239, 216, 191), _
                                   Color.FromArgb(255, 215, 175), _
                                   Color.FromArgb(223, 196, 144), _
                                   Color.FromArgb(184, 216, 184)))

    _Schemes.Add(New CVColorScheme("Alt. Pastel", _
                                   Color.FromArgb(255, 239, 143), _
                                   Color.FromArgb(128, 159, 207), _
                                   Color.FromArgb(160, 216, 191), _
                                   Color.FromArgb(247, 180, 251), _
                                   Color.FromArgb(255, 232, 160), _
                                   Color.FromArgb(169, 175, 255), _
                                   Color.FromArgb(128, 255, 128), _
                                   Color.FromArgb(223, 176, 255), _
                                   Color.FromArgb(245, 202, 149), _
                                   Color.FromArgb(149, 173, 197), _
                                   Color.FromArgb(191, 224, 192), _
                                   Color.FromArgb(207, 135, 255), _
                                   Color.FromArgb(255, 255, 175), _
                                   Color.FromArgb(181, 205, 212), _
                                   Color.FromArgb(143, 199, 160)))

    ' Cleared only after all four schemes are added, so callers never see a partial list.
    _bFirst = False
  End Sub

  ''' <summary>
  ''' The name match ignores case, and sName must not be Nothing. An unknown name yields the first
  ''' scheme, "Default".
  ''' </summary>
  Public Shared Function GetScheme(sName As String) As CVColorScheme
    If _bFirst Then CreateSchemes()
    sName = sName.ToLower
    For Each scheme As CVColorScheme In _Schemes
      If scheme.Name.ToLower() = sName Then Return scheme
    Next
    Return _Schemes(0)
  End Function
End Class
''' <summary>
''' a Class that represents a scheme of colors
''' </summary>
Friend Class CVColorScheme

  ''' <summary>
  ''' constructor - initialize and empty color scheme
  ''' </summary>
  Public Sub New()
    _Colors = New ArrayList
    _sName = "~TEMP"
  End Sub

  ''' <summary>
  ''' constructor - initialize an empty color scheme with the name passed in.
  ''' </summary>
  ''' <param name="sName">the name</param>
  Public Sub New(sName As String)
    _Colors = New ArrayList
    _sName = sName
  End Sub
  ''' <summary>
  ''' constructor - initialize a color scheme with the names and colors passed in
  ''' </summary>
  ''' <param name="sName">the name of the color scheme</param>
  ''' <param name="colors">the array of colors</param>
  Public Sub New(sName As String, ParamArray colors As Color())
    _Colors = New ArrayList
    For Each c As Color In colors
      _Colors.Add(c)
    Next
    _sName = sName
  End Sub
  ''' <summary>
  ''' constructor - initialize a color scheme with the name and colors passed in.
  ''' </summary>
  ''' <param name="sName">the name of the color scheme</param>
  ''' <param name="colors">the list of colors</param>
  Public Sub New(sName As String, colors As IList)
    ' Copies the list, so later changes to the caller's list do not affect this scheme.
    _Colors = New ArrayList(colors)
    _sName = sName
  End Sub
  ''' <summary>
  ''' create a clone of this color scheme
  ''' </summary>
  ''' <returns>the clone</returns>
  Public Function Clone() As CVColorScheme
    Return New CVColorScheme("Copy of " & _sName, _Colors)
  End Function

  ''' <summary>
  ''' get the name of this color scheme
  ''' </summary>
  ''' <returns>the name</returns>
  Public ReadOnly Property Name As String
    Get
      Return _sName
    End Get
  End Property

  ''' <summary>
  ''' accessor for a color in the scheme
  ''' </summary>
  ''' <param name="iIndex">the index of the color</param>
  ''' <value>the color</value>
  Default Public Property Color(iIndex As Integer) As Color
    Get
      ' A stored index returns its own color. A larger index wraps when there are more than 6
      ' colors: with 15 colors, index 17 gives color 2. Otherwise it falls back to Default, which
      ' has 15 colors and so never recurses further.
      If _Colors.Count > iIndex Then Return _Colors(iIndex)
      If _Colors.Count > 6 Then Return _Colors(iIndex Mod _Colors.Count)
      Return CVColorSchemes.GetScheme("Default").Color(iIndex)
    End Get
    Set(value As Color)
      ' Pads with Gray up to the index. With 3 colors, setting index 5 adds Gray at 3, 4 and 5,
      ' then overwrites 5.
      While _Colors.Count <= iIndex
        _Colors.Add(System.Drawing.Color.Gray)
      End While
      _Colors(iIndex) = value
    End Set
  End Property

  ''' <summary>
  ''' Get the number of colors in this color scheme
  ''' </summary>
  Public ReadOnly Property Count As Integer
    Get
      Return _Colors.Count
    End Get
  End Property

  ''' <summary>
  ''' determine if this color scheme matches the one passed in.
  ''' </summary>
  ''' <param name="scheme">the matching scheme.  This must have the same or lesser number of colors as this one.</param>
  ''' <returns>true if this scheme matches, false otherwise</returns>
  Public Function Matches(scheme As CVColorScheme) As Boolean
    ' This is a prefix match. A shorter scheme matches when its colors equal this scheme's first
    ' colors, so an empty scheme matches any scheme.
    If scheme._Colors.Count > _Colors.Count Then Return False
    For i As Integer = 0 To scheme._Colors.Count - 1
      Dim c As Color = scheme._Colors(i)
      If Not c.Equals(_Colors(i)) Then Return False
    Next
    Return True
  End Function

  ''' <summary>
  ''' emptly this color scheme
  ''' </summary>
  Public Sub Clear()
    _Colors.Clear()
  End Sub

  Private _Colors As ArrayList
  Private _sName As String
End Class
''' <summary>
''' implements a combobox that contains color schemes and displays them in a user-friendly way.
''' </summary>
Friend Class ColorSchemeCombo
  Inherits System.Windows.Forms.ComboBox

  ''' <summary>
  ''' constructor - initialize the combobox
  ''' </summary>
  Public Sub New()
    Me.ForeColor = System.Drawing.Color.Black
    ' OwnerDrawFixed is required for OnDrawItem to run. DropDownList stops typed text, since item
    ' text is empty.
    Me.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
  End Sub

  ''' <summary>
  ''' initialize this combo by filling it with the default color schemes
  ''' </summary>
  Public Sub Initialize()
    FillSchemes()
    ' Needs at least one scheme, and the four built-ins guarantee that.
    Me.SelectedIndex = 0
  End Sub

  ''' <summary>
  ''' fill this combo with the default color schemes
  ''' </summary>
  Private Sub FillSchemes()
    ' GetSchemes returns a new list holding the same scheme objects. Adding or removing here
    ' leaves the built-in list alone, but color edits on a scheme are shared.
    _Schemes.Clear()
    Me.Items.Clear()
    _Schemes = CVColorSchemes.GetSchemes()
    CheckItemCount()
  End Sub

  ''' <summary>
  ''' Override the drawing routine for when an item is drawn in the dropdown.  This allows us to draw
  ''' the colors in the scheme instead of the scheme name.
  ''' </summary>
  ''' <param name="e">the drawing specifications</param>
  Protected Overrides Sub OnDrawItem(e As System.Windows.Forms.DrawItemEventArgs)
    Dim rectColor As Rectangle, scheme As CVColorScheme
    Dim rectItem As Rectangle, i As Integer
    rectItem = e.Bounds
    ' make the colors in the dropdown list always a multiple of 6 wide
    Dim iWidth As Integer = (rectItem.Width - 4)
    ' Width 100 gives iWidth 96 and iSize 16, so x = 50 - 48 = 2. Each swatch is 14 pixels wide
    ' inside a 16-pixel step.
    Dim iSize As Integer = Math.Floor(iWidth / 6)
    iWidth = iSize * 6 ' make sure all the colors are equal.
    Dim x As Integer = CInt(rectItem.Width / 2 - iWidth / 2)

    e.DrawBackground() ' draw the background (which changes if the selection changed)

    If e.Index >= _Schemes.Count OrElse e.Index < 0 Then Return ' shouldn't happen but does when adding colors

    scheme = _Schemes(e.Index)
    rectColor.Height = rectItem.Height - 2
    rectColor.Width = iSize - 2
    rectColor.Y = rectItem.Top + 1
    rectColor.X = x + 1
    ' Only the first six colors are shown. A scheme with fewer than six takes the rest from the
    ' Color property's fallback.
    For i = 0 To 5
      ' simply fill each color at its position
      Using br As New SolidBrush(scheme.Color(i))
        e.Graphics.FillRectangle(br, rectColor)
      End Using
      e.Graphics.DrawRectangle(System.Drawing.Pens.Black, rectColor)
      rectColor.X += iSize
    Next

  End Sub

  ''' <summary>
  ''' get or set the name of the currently selected color scheme
  ''' </summary>
  ''' <returns>the name</returns>
  Public Property SelectedName As String
    Get
      ' Reads the name from _Schemes; the combo items are only empty placeholders.
      If Me.SelectedIndex >= 0 Then Return CType(_Schemes.Item(Me.SelectedIndex), CVColorScheme).Name
      Return "none"
    End Get
    Set(ByVal sItem As String)
      ' Name matching ignores case. If no name matches, the selection stays unchanged.
      sItem = sItem.ToLower
      Dim i As Integer
      For Each scheme As CVColorScheme In _Schemes
        If scheme.Name.ToLower() = sItem Then
          Me.SelectedIndex = i
          Return
        End If
        i += 1
      Next

    End Set
  End Property

  ''' <summary>
  ''' Get or set the currently selected color scheme.  If the scheme passed in is not found in the list,
  ''' then it is added to the list and selected.
  ''' </summary>
  ''' <returns>a CVColorScheme object</returns>
  Public Property SelectedScheme As CVColorScheme
    Get
      If _Schemes.Count = 0 Then Return Nothing
      If SelectedIndex >= 0 Then Return _Schemes(SelectedIndex)
      ' With nothing selected, the first scheme is reported rather than Nothing.
      Return _Schemes(0)
    End Get
    Set(value As CVColorScheme)
      ' Matching goes by colors, so an existing scheme with a different name or object may be
      ' selected instead of value.
      If value IsNot Nothing AndAlso ContainsScheme(value) Then
        SelectedIndex = IndexOf(value)
      ElseIf value IsNot Nothing Then
        ' AddScheme sets SelectedScheme again. That call finds the added scheme, because a scheme
        ' always matches itself.
        AddScheme(value, True)
      End If
    End Set
  End Property

  ''' <summary>
  ''' get the index of a scheme in the list
  ''' </summary>
  ''' <param name="scheme">the scheme</param>
  ''' <returns>the index or -1 if not found</returns>
  Public Function IndexOf(scheme As CVColorScheme) As Integer
    ' Returns the first scheme whose leading colors equal the given ones, not the same object.
    Dim i As Integer
    For Each ascheme As CVColorScheme In _Schemes
      If ascheme.Matches(scheme) Then
        Return i
      End If
      i += 1
    Next
    Return -1
  End Function

  ''' <summary>
  ''' add a color scheme to the list.  Note that this scheme may not be equivalent to one that already exists.
  ''' </summary>
  ''' <param name="scheme">the scheme</param>
  ''' <param name="bSelect">set to true to select it.</param>
  Public Sub AddScheme(scheme As CVColorScheme, Optional bSelect As Boolean = False)

    _Schemes.Add(scheme)
    CheckItemCount()

    If bSelect Then SelectedScheme = scheme

  End Sub
  ''' <summary>
  ''' insert a color scheme at the given index.
  ''' </summary>
  ''' <param name="iIndex">the index to insert at</param>
  ''' <param name="scheme">the color scheme</param>
  Public Sub InsertScheme(iIndex As Integer, scheme As CVColorScheme)
    _Schemes.Insert(iIndex, scheme)
    CheckItemCount()
  End Sub

  ''' <summary>
  ''' remove a scheme from the list.  Note that the scheme must be equivalent to one in the list.
  ''' </summary>
  ''' <param name="scheme">the scheme to remove</param>
  Public Sub RemoveScheme(scheme As CVColorScheme)
    Dim index As Integer

    ' Uses the list's own Contains and IndexOf, not the color-based IndexOf of this combo.
    If _Schemes.Contains(scheme) Then
      index = _Schemes.IndexOf(scheme)
      ' The selection moves before the entry is removed, while the index still names the same
      ' scheme.
      If index = SelectedIndex Then
        If index = 0 Then
          ' this is the first item.  If it's removed, select the next one
          If _Schemes.Count > 1 Then SelectedIndex = 1 Else SelectedIndex = -1
        Else
          ' otherwise, select the previous one
          SelectedIndex = index - 1
        End If
      End If
      Dim iSel As Integer = SelectedIndex
      ' CheckItemCount then trims the last placeholder item, keeping Items and _Schemes the same
      ' length.
      _Schemes.RemoveAt(index)
      CheckItemCount()
      If index < iSel Then SelectedIndex = iSel - 1
    End If
  End Sub

  ''' <summary>
  ''' determine if the scheme is contained in the list
  ''' </summary>
  ''' <param name="scheme">the scheme</param>
  ''' <returns>true if it exists, false otherwise</returns>
  Public Function ContainsScheme(scheme As CVColorScheme) As Boolean
    Return (IndexOf(scheme) <> -1)
  End Function

  ''' <summary>
  ''' Items holds one empty string per scheme. Drawing and selection use _Schemes by index, so only
  ''' the count has to stay in sync.
  ''' </summary>
  Private Sub CheckItemCount()
    If Me.Items.Count < _Schemes.Count Then
      While Me.Items.Count < _Schemes.Count
        Me.Items.Add("")
      End While
    ElseIf Me.Items.Count > _Schemes.Count Then
      While Me.Items.Count > _Schemes.Count
        Me.Items.RemoveAt(Me.Items.Count - 1)
      End While
    End If
  End Sub

  Private _Schemes As New ArrayList
  Private _iSelected As Integer = -1
End Class
