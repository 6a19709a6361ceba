''' <summary>
''' A custom modal message box that replaces the standard one: callers add up to ten result-tagged
''' buttons and extra controls, then Display sizes and lays everything out around a measured message
''' and optional image, shows the form modally and returns the clicked button's tag. Layout state
''' accumulates in the band sizes as AddButton and AddControl run, so both must be called before
''' Display. The shared Show, ShowRes and ShowErrRes helpers build a box from standard
''' MessageBoxButtons and MessageBoxIcon values and map the result back to a DialogResult. An
''' optional details text adds a toggle button that expands the form to a resizable details pane.
''' </summary>
Friend Class CVMessageBox
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared across every box, so all instances built by Show draw their icon images from this one
    ''' object.
    ''' </summary>
    Public Shared Images As New CVMessageBoxImages()

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Icon = ResourceLoader.LoadIcon("AnalysisViewer.ico")
        ' Slot order matches the click handlers below, which pass the slot index to ButtonClicked;
        ' AddButton fills slots in this same order.
        _Buttons(0) = btn1
        _Buttons(1) = btn2
        _Buttons(2) = btn3
        _Buttons(3) = btn4
        _Buttons(4) = btn5
        _Buttons(5) = btn6
        _Buttons(6) = btn7
        _Buttons(7) = btn8
        _Buttons(8) = btn9
        _Buttons(9) = btn10
    End Sub

    Private _sHTMLStart As String = "<html><body bgcolor=""#e0dfe3""><font size=2 face=""Tahoma"">"
    Private _sHTMLEnd As String = "</font></body></html>"

    Private _sMessage As String
    ''' <summary>
    ''' Declared with eleven elements but only slots 0 to 9 are filled, so an eleventh AddButton
    ''' call reads Nothing and fails when it sets the tag.
    ''' </summary>
    Private _Buttons(10) As Button
    Private _Controls(10) As Control
    ''' <summary>
    ''' Parallel to _Controls: entry i holds the band that control i was added to, read by
    ''' ArrangeControls.
    ''' </summary>
    Private _ControlPositions(10) As ecv_ControlPosition
    Private _iNumControls As Integer = 0
    ''' <summary>
    ''' Top and bottom bands start 10 pixels tall and left and right bands 10 pixels wide, so the
    ''' message keeps a margin even when no controls are added.
    ''' </summary>
    Private _szTopControls As New Size(0, 10)
    Private _szBottomControls As New Size(0, 10)
    Private _szLeftControls As New Size(10, 0)
    Private _szRightControls As New Size(10, 0)
    ''' <summary>
    ''' Widest horizontal band and tallest vertical column, recomputed by AddControl and used by
    ''' Display as the label's minimum size.
    ''' </summary>
    Private _szControls As New Size(0, 0)
    Private _iNumButtons As Integer = 0
    ''' <summary>
    ''' Stays -1 unless a button click records its slot; Display returns -1 in that case, for
    ''' example when the form is closed from its title bar.
    ''' </summary>
    Private _iButtonClicked As Integer = -1
    Private _Image As Image
    ''' <summary>
    ''' Zero means no width limit; a positive value caps the form width and makes Display wrap the
    ''' message.
    ''' </summary>
    Private _iForceWidth As Integer = 0
    Private _sDetails As String = Nothing
    Private _bDetails As Boolean = False
    Private _CenterMode As ecv_CenterButtonsMode = ecv_CenterButtonsMode.CenterWithText
    Private _bAllowResize As Boolean = False
    Private _szInitial As New Size(0, 0)
    Private _szDetails As New Size(0, 0)
    Private _sDetailsBtn As String = "&Details"
    Private _iDefButtonWidth As Integer = 80

    Public Property Sizeable() As Boolean
        Get
            Return _bAllowResize
        End Get
        Set(ByVal Value As Boolean)
            _bAllowResize = Value
            ' The border only becomes sizable while the details pane is shown, so setting this
            ' before the pane opens keeps a fixed border until ShowDetails turns it on.
            If (Value And _bDetails) Then
                Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
            Else
                Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            End If
        End Set
    End Property

    Public Property DetailsCaption() As String
        Get
            Return btnDetails.Text
        End Get
        Set(ByVal Value As String)
            Dim g As Graphics
            Dim sz As SizeF
            Dim iWidth As Integer
            _sDetailsBtn = Value
            btnDetails.Text = Value + " >>"
            g = btnDetails.CreateGraphics()
            sz = g.MeasureString(btnDetails.Text, btnDetails.Font)
            g.Dispose()
            iWidth = CInt(Math.Ceiling(sz.Width))
            ' The button only grows: a caption that already fits leaves the designer width
            ' unchanged, with 10 pixels of padding added when it grows.
            If ((iWidth + 10) > btnDetails.Width) Then
                btnDetails.Width = iWidth + 10
            End If
        End Set
    End Property

    Public Property ForceWidth() As Integer
        Get
            Return _iForceWidth
        End Get
        Set(ByVal aValue As Integer)
            _iForceWidth = aValue
        End Set
    End Property

    Public Property Message() As String
        Get
            Return _sMessage
        End Get
        Set(ByVal aValue As String)
            _sMessage = aValue
        End Set
    End Property

    Public Property Image() As Image
        Get
            Return _Image
        End Get
        Set(ByVal aValue As Image)
            _Image = aValue
        End Set
    End Property

    Public Property Details() As String
        Get
            Return _sDetails
        End Get
        Set(ByVal aValue As String)
            _sDetails = aValue
            ' Any non-empty details text allows resizing, but the border stays fixed until the
            ' user expands the details pane.
            If (_sDetails IsNot Nothing) AndAlso (_sDetails.Length > 0) Then
                Sizeable = True
            End If
        End Set
    End Property

    Public Property DefaultButton() As Integer
        Get
            Dim currentButton As Integer
            Dim aButton As Button

            currentButton = 0
            ' Returns the slot holding the accept button, or 0 when no slot matches.
            For Each aButton In _Buttons
                If AcceptButton Is aButton Then
                    Return currentButton
                End If
                currentButton = currentButton + 1
            Next

            Return 0
        End Get
        Set(ByVal aValue As Integer)
            AcceptButton = _Buttons(aValue)
        End Set
    End Property

    Public Property CenterMode() As ecv_CenterButtonsMode
        Get
            Return _CenterMode
        End Get
        Set(ByVal aValue As ecv_CenterButtonsMode)
            _CenterMode = aValue
        End Set
    End Property

    Private Property ShowDetails() As Boolean
        Get
            Return _bDetails
        End Get
        Set(ByVal Value As Boolean)
            ' Clearing the flag before the height change matters: the Resize handler copies the
            ' form size into _szDetails while the flag is set, and this order stops the collapsed
            ' size from overwriting the expanded one.
            If (Value = False) Then
                _bDetails = False
            End If
            If (Value And _bAllowResize) Then
                FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
            Else
                FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            End If

            If Value Then
                ' While expanding, _bDetails is still False until the end of this setter, so the
                ' Resize raised here does not record an intermediate size.
                Height = _szDetails.Height
                btnDetails.Text = "<< " + _sDetailsBtn
                txtDetails.TabStop = True

            Else
                Height = _szInitial.Height
                btnDetails.Text = _sDetailsBtn + " >>"
                txtDetails.TabStop = False
            End If
            _bDetails = Value
        End Set
    End Property

    Public Property LeftAlign() As Boolean
        Get
            Return (lblMessage.TextAlign = System.Windows.Forms.HorizontalAlignment.Left)
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                lblMessage.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
            Else
                lblMessage.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
            End If
        End Set
    End Property

    Private Sub btn1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn1.Click
        ButtonClicked(0)
    End Sub

    Private Sub btn2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn2.Click
        ButtonClicked(1)
    End Sub

    Private Sub btn3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn3.Click
        ButtonClicked(2)
    End Sub

    Private Sub btn4_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn4.Click
        ButtonClicked(3)
    End Sub

    Private Sub btn5_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn5.Click
        ButtonClicked(4)
    End Sub

    Private Sub btn6_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn6.Click
        ButtonClicked(5)
    End Sub

    Private Sub btn7_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn7.Click
        ButtonClicked(6)
    End Sub

    Private Sub btn8_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn8.Click
        ButtonClicked(7)
    End Sub

    Private Sub btn9_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn9.Click
        ButtonClicked(8)
    End Sub

    Private Sub btn10_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn10.Click
        ButtonClicked(9)
    End Sub

    ''' <summary>
    ''' Each added button closes the dialog because its DialogResult is OK; the caller's result
    ''' value travels in Tag and is read back by Display. Width is 80 unless the measured text
    ''' exceeds 90 pixels, in which case it is text plus 10: a 95-pixel caption gives 105, a
    ''' 50-pixel one gives 80.
    ''' </summary>
    Public Sub AddButton(ByVal text As String, ByVal result As Integer, Optional ByVal defaultButton As Boolean = False, Optional ByVal cancelButton As Boolean = False)
        Dim g As Graphics
        Dim sz As Integer
        Dim b As Button = _Buttons(_iNumButtons)
        b.Tag = result
        _iNumButtons = _iNumButtons + 1
        b.Text = text
        b.Visible = True
        b.DialogResult = System.Windows.Forms.DialogResult.OK
        g = b.CreateGraphics()
        sz = CInt(Math.Ceiling(g.MeasureString(text, b.Font).Width))
        g.Dispose()

        If (sz > (_iDefButtonWidth + 10)) Then
            b.Width = sz + 10
        Else
            b.Width = _iDefButtonWidth
        End If
        If (defaultButton) Then
            AcceptButton = b
        End If

        ' Setting Me.CancelButton lets Escape choose this button, and Show also uses its tag when
        ' the dialog closes without a click.
        If (cancelButton) Then
            Me.CancelButton = b
        End If
    End Sub

    ''' <summary>
    ''' Adds the control to the form and grows its band: top and bottom bands sum widths plus 10
    ''' each and keep the tallest height plus 10, while left and right columns sum heights plus 5
    ''' and keep the widest width plus 20. Example: bottom controls of 100x20 then 50x30 give a band
    ''' 170 wide and 40 tall.
    ''' </summary>
    Public Sub AddControl(ByRef ctrl As Control, Optional ByVal position As ecv_ControlPosition = ecv_ControlPosition.Bottom)
        Me.Controls.Add(ctrl)
        _Controls(_iNumControls) = ctrl
        _ControlPositions(_iNumControls) = position
        _iNumControls = _iNumControls + 1

        Select Case position
            Case ecv_ControlPosition.Top
                _szTopControls.Width += ctrl.Width + 10
                If (_szTopControls.Height < (ctrl.Height + 10)) Then
                    _szTopControls.Height = ctrl.Height + 10
                End If
                Exit Select
            Case ecv_ControlPosition.Bottom
                _szBottomControls.Width += ctrl.Width + 10
                If (_szBottomControls.Height < (ctrl.Height + 10)) Then
                    _szBottomControls.Height = ctrl.Height + 10
                End If
                Exit Select
            Case ecv_ControlPosition.Left
                _szLeftControls.Height += ctrl.Height + 5
                If (_szLeftControls.Width < (ctrl.Width + 20)) Then
                    _szLeftControls.Width = ctrl.Width + 20
                End If
                Exit Select
            Case ecv_ControlPosition.Right
                _szRightControls.Height += ctrl.Height + 5
                If (_szRightControls.Width < (ctrl.Width + 20)) Then
                    _szRightControls.Width = ctrl.Width + 20
                End If
                Exit Select
        End Select

        ' The wider horizontal band and the taller vertical column become the minimum message
        ' area, so added controls never overhang the label.
        If (_szTopControls.Width > _szBottomControls.Width) Then
            _szControls.Width = _szTopControls.Width
        Else
            _szControls.Width = _szBottomControls.Width
        End If

        If (_szLeftControls.Height > _szRightControls.Height) Then
            _szControls.Height = _szLeftControls.Height
        Else
            _szControls.Height = _szRightControls.Height
        End If
    End Sub

    Public Function Display(ByVal owner As System.Windows.Forms.IWin32Window) As Integer
        Dim g As Graphics
        Dim sz As SizeF

        lblMessage.Text = _sMessage

        ' Start from a fixed height; the real height is corrected after the buttons are placed.
        Height = 180

        If (_Image IsNot Nothing) Then
            imgImage.Left = 10
            imgImage.Top = 10
            imgImage.Image = _Image
            imgImage.Height = _Image.Height
            imgImage.Width = _Image.Width
        Else
            ' With no image the picture box collapses to zero size at the left edge, so the label
            ' offsets computed below ignore it.
            imgImage.Width = 0
            imgImage.Height = 0
            imgImage.Left = 0
        End If

        g = Graphics.FromHwnd(Handle)
        sz = g.MeasureString(_sMessage, lblMessage.Font)
        lblMessage.Height = CInt(Math.Ceiling(sz.Height) + 10)
        lblMessage.Width = CInt(Math.Ceiling(sz.Width))
        ' The label is made at least as wide as the button row, estimated from the first button's
        ' width plus 5 per button.
        If (lblMessage.Width < (_iNumButtons * (_Buttons(0).Width + 5))) Then
            lblMessage.Width = _iNumButtons * (_Buttons(0).Width + 5)
        End If

        lblMessage.Top = _szTopControls.Height
        ' The label sits right of the image, a 10-pixel gap and the left column. Example: a
        ' 32-pixel image at left 10 with no left controls (column width 10) gives left 62.
        lblMessage.Left = imgImage.Left + imgImage.Width + 10 + _szLeftControls.Width
        ' When the form would exceed ForceWidth, the label is narrowed to fit and the text
        ' re-measured with that width so it wraps; 10000 is just a tall height limit. Example:
        ' ForceWidth 400, left 62, a 600-pixel message and right column 10 give 682, so the width
        ' becomes 400 - 62 - 10 - 10 = 318.
        If (_iForceWidth <> 0) AndAlso (lblMessage.Left + lblMessage.Width + 10 + _szRightControls.Width > _iForceWidth) Then
            lblMessage.Width = _iForceWidth - lblMessage.Left - 10 - _szRightControls.Width
            sz = g.MeasureString(_sMessage, lblMessage.Font, New SizeF(CSng(lblMessage.Width), 10000))
            lblMessage.Height = CInt(Math.Ceiling(sz.Height) + 10)
        End If
        g.Dispose()
        If (lblMessage.Height < imgImage.Height) Then
            lblMessage.Height = imgImage.Height
        End If
        If (lblMessage.Width < _szControls.Width) Then
            lblMessage.Width = _szControls.Width
        End If
        If (lblMessage.Height < _szControls.Height) Then
            lblMessage.Height = _szControls.Height
        End If

        Width = lblMessage.Left + lblMessage.Width + 10 + _szRightControls.Width

        If (imgImage.Height < lblMessage.Height) Then
            ' Centers a shorter image vertically against the label: label top 10, height 60 and a
            ' 32-pixel image put it at 24.
            imgImage.Top = CInt(lblMessage.Top + ((lblMessage.Height - imgImage.Height) / 2))
        End If

        ' Buttons are placed first because ArrangeButtons may widen the form, and CenterInForm
        ' layout of the control bands then uses the final client width.
        ArrangeButtons()
        ArrangeControls()

        ' Grows or shrinks the window so the client area ends 10 pixels below the button row:
        ' buttons at top 120 and 23 tall need a client height of 153, so a client of 141 adds 12.
        Height += (_Buttons(0).Top + _Buttons(0).Height + 10) - ClientSize.Height

        If (_sDetails IsNot Nothing) Then
            btnDetails.Visible = True
            grpDetails.Width = ClientSize.Width - (grpDetails.Left * 2)
            ' The details group is placed just below the current client area, so it stays out of
            ' view until ShowDetails grows the form to _szDetails.
            grpDetails.Top = ClientSize.Height + 10
            grpDetails.Visible = True
            txtDetails.Text = _sDetails
            txtDetails.Width = grpDetails.Width - 10
        Else
            txtDetails.Visible = False
        End If
        _szInitial = Me.Size
        _szDetails = Me.Size
        ' The expanded height covers the group box plus a 10-pixel margin plus the window's
        ' non-client height, since Height includes borders and caption.
        _szDetails.Height = grpDetails.Top + grpDetails.Height + 10 + (Me.Height - Me.ClientSize.Height)

        If (owner Is Nothing) Then
            ShowDialog()
        Else
            ShowDialog(owner)
        End If

        ' Returns the Tag that AddButton stored for the clicked slot, not the slot index itself.
        If _iButtonClicked <> -1 Then
            Display = CInt(_Buttons(_iButtonClicked).Tag)
        Else
            Display = -1
        End If
    End Function

    Private Sub ArrangeControls()
        Dim i As Integer
        Dim iTop As Integer
        Dim iLeft As Integer
        Dim ctrl As Control

        iTop = 10
        ' In CenterInForm mode each band is centered on the client area; otherwise it is centered
        ' on the message label.
        If _CenterMode = ecv_CenterButtonsMode.CenterInForm Then
            iLeft = CInt(ClientSize.Width / 2 - _szTopControls.Width / 2)
        Else
            iLeft = CInt(lblMessage.Left + (lblMessage.Width / 2) - (_szTopControls.Width / 2))
        End If

        For i = 0 To _iNumControls - 1
            If (_ControlPositions(i) = ecv_ControlPosition.Top) Then
                ctrl = _Controls(i)
                ctrl.Left = iLeft
                ctrl.Top = iTop
                iLeft = iLeft + ctrl.Width + 10
            End If
        Next

        ' The bottom band starts 10 pixels below the label, inside the area that Display reserved
        ' through _szControls.
        iTop = lblMessage.Top + lblMessage.Height + 10
        If _CenterMode = ecv_CenterButtonsMode.CenterInForm Then
            iLeft = CInt(ClientSize.Width / 2 - _szBottomControls.Width / 2)
        Else
            iLeft = CInt(lblMessage.Left + (lblMessage.Width / 2) - (_szBottomControls.Width / 2))
        End If

        For i = 0 To _iNumControls - 1
            If (_ControlPositions(i) = ecv_ControlPosition.Bottom) Then
                ctrl = _Controls(i)
                ctrl.Left = iLeft
                ctrl.Top = iTop
                iLeft = iLeft + ctrl.Width + 10
            End If
        Next

        iTop = lblMessage.Top
        ' The left column begins at the label's top and sits just left of the label inside the
        ' width reserved by _szLeftControls.
        iLeft = lblMessage.Left - _szLeftControls.Width
        For i = 0 To _iNumControls - 1
            If (_ControlPositions(i) = ecv_ControlPosition.Left) Then
                ctrl = _Controls(i)
                ctrl.Left = iLeft
                ctrl.Top = iTop
                iTop = iTop + ctrl.Height + 5
            End If
        Next

        iTop = lblMessage.Top
        iLeft = lblMessage.Left + lblMessage.Width
        For i = 0 To _iNumControls - 1
            If (_ControlPositions(i) = ecv_ControlPosition.Right) Then
                ctrl = _Controls(i)
                ctrl.Left = iLeft
                ctrl.Top = iTop
                iTop = iTop + ctrl.Height + 5
            End If
        Next
    End Sub

    Private Sub ArrangeButtons()
        Dim iTop As Integer
        Dim iLeft As Integer
        Dim iWidth As Integer
        Dim b As Button

        If (_iNumButtons > 0) Then

            ' The button row sits below the label, the top and bottom bands and a 10-pixel gap.
            iTop = lblMessage.Top + lblMessage.Height + _szTopControls.Height + _szBottomControls.Height + 10

            iWidth = _Buttons(0).Width
            If _CenterMode = ecv_CenterButtonsMode.CenterInForm Then
                ' Centering assumes every button has the first button's width plus 10-pixel gaps,
                ' so buttons of differing widths are only approximately centered.
                iLeft = CInt((ClientSize.Width / 2) - ((_iNumButtons * (iWidth + 10)) / 2))
            Else
                iLeft = CInt(lblMessage.Left + (lblMessage.Width / 2) - ((_iNumButtons * (iWidth + 10)) / 2))
            End If

            ' Every non-Nothing slot gets a position, including hidden unused buttons, which march
            ' on to the right of the visible ones.
            For Each b In _Buttons
                If Not b Is Nothing Then
                    b.Left = iLeft
                    b.Top = iTop
                    iLeft = iLeft + b.Width + 10
                End If
            Next

            If Not _sDetails Is Nothing Then
                b = _Buttons(_iNumButtons - 1)
                ' Widens the form so the details button fits to the right of the last added button
                ' with 20 pixels to spare.
                If ClientSize.Width < (btnDetails.Width + b.Left + b.Width + 20) Then
                    Width += (btnDetails.Width + b.Left + b.Width + 20) - ClientSize.Width
                End If
            End If
        End If

        ' With no buttons iTop stays 0, so the details button then sits at the top edge; it is
        ' always right-aligned 10 pixels from the client edge.
        btnDetails.Top = iTop
        btnDetails.Left = ClientSize.Width - btnDetails.Width - 10
    End Sub

    ''' <summary>
    ''' Builds a box from the standard button and icon sets. Button tags use the numeric values of
    ''' DialogResult OK (1), Cancel (2), Yes (6) and No (7), so the final cast maps them straight
    ''' back. Button sets other than the four handled add no buttons.
    ''' </summary>
    Public Shared Function Show(ByVal owner As System.Windows.Forms.IWin32Window, ByVal message As String, ByVal title As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon, Optional ByVal defbtn As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1, Optional ByVal details As String = Nothing, Optional ByVal forcewidth As Integer = 400, Optional ByVal bLeftAlign As Boolean = False) As System.Windows.Forms.DialogResult
        Dim cvMessage As New CVMessageBox()
        Dim txtOK As String = ResourceLoader.LoadString("str_ok")
        Dim txtYes As String = ResourceLoader.LoadString("str_yes")
        Dim txtCancel As String = ResourceLoader.LoadString("str_cancel")
        Dim txtNo As String = ResourceLoader.LoadString("str_no")
        ' Left-aligns the message text when requested; otherwise it is centered.
        cvMessage.LeftAlign = bLeftAlign

        Select Case buttons
            Case MessageBoxButtons.OK
                cvMessage.AddButton(txtOK, 1, True, True)
            Case MessageBoxButtons.OKCancel
                cvMessage.AddButton(txtOK, 1, True)
                cvMessage.AddButton(txtCancel, 2, False, True)
            Case MessageBoxButtons.YesNo
                cvMessage.AddButton(txtYes, 6, True)
                cvMessage.AddButton(txtNo, 7, False, True)
            Case MessageBoxButtons.YesNoCancel
                cvMessage.AddButton(txtYes, 6, True)
                cvMessage.AddButton(txtNo, 7)
                cvMessage.AddButton(txtCancel, 2, False, True)
        End Select

        ' Must run after the buttons are added because it selects a button by slot number.
        Select Case defbtn
            Case MessageBoxDefaultButton.Button1
                cvMessage.DefaultButton = 0
            Case MessageBoxDefaultButton.Button2
                cvMessage.DefaultButton = 1
            Case MessageBoxDefaultButton.Button3
                cvMessage.DefaultButton = 2
        End Select

        Select Case icon
            ' Error and Stop share Hand's enumeration value, as Warning does with Exclamation and
            ' Information with Asterisk, so those values pick the same images.
            Case MessageBoxIcon.Hand
                cvMessage.Image = Images.Critical
            Case MessageBoxIcon.Exclamation
                cvMessage.Image = Images.Exclamation
            Case MessageBoxIcon.Asterisk
                cvMessage.Image = Images.Information
            Case MessageBoxIcon.Question
                cvMessage.Image = Images.Question
        End Select

        cvMessage.Message = message
        cvMessage.Text = title
        cvMessage.Details = details
        cvMessage.ForceWidth = forcewidth
        cvMessage.CenterMode = ecv_CenterButtonsMode.CenterInForm

        Dim iResult As Integer = cvMessage.Display(owner)
        ' A close without a button click, such as the title bar close box, is reported as the
        ' cancel button's result when one exists, matching the standard message box.
        If (iResult = -1) AndAlso (cvMessage.CancelButton IsNot Nothing) Then
            iResult = CInt(CType(cvMessage.CancelButton, Button).Tag)
        End If
        cvMessage.Dispose()
        Show = CType(iResult, System.Windows.Forms.DialogResult)
    End Function

    Public Shared Function ShowRes(ByVal owner As System.Windows.Forms.IWin32Window, ByVal sMsgName As String, ByVal sTitleName As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon, Optional ByVal defbtn As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1, Optional ByVal details As String = Nothing, Optional ByVal forcewidth As Integer = 400, Optional ByVal bLeftAlign As Boolean = False) As System.Windows.Forms.DialogResult
        ' Same as Show, but message and title are resource names looked up through
        ' ResourceLoader.LoadString.
        Return Show(owner, ResourceLoader.LoadString(sMsgName), ResourceLoader.LoadString(sTitleName), buttons, icon, defbtn, details, forcewidth, bLeftAlign)
    End Function

    Public Shared Function ShowErrRes(ByVal owner As System.Windows.Forms.IWin32Window, ByVal sMsgName As String, ByVal sTitleName As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon, Optional ByVal defbtn As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1, Optional ByVal details As String = Nothing, Optional ByVal forcewidth As Integer = 400, Optional ByVal bLeftAlign As Boolean = False) As System.Windows.Forms.DialogResult
        ' Same as ShowRes, but both texts come from the error string table through
        ' LoadErrorString.
        Return Show(owner, ResourceLoader.LoadErrorString(sMsgName), ResourceLoader.LoadErrorString(sTitleName), buttons, icon, defbtn, details, forcewidth, bLeftAlign)
    End Function

    Private Sub ButtonClicked(ByVal button As Integer)
        _iButtonClicked = button
    End Sub

    Private Sub btnDetails_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDetails.Click
        ' Each click flips between the collapsed and expanded heights stored by Display.
        ShowDetails = Not ShowDetails
    End Sub

    Private Sub lblMessage_Enter(ByVal sender As Object, ByVal e As EventArgs)
        ' Sends focus to the first button slot so the message label itself does not keep focus.
        Me._Buttons(0).Focus()
    End Sub

    ''' <summary>
    ''' Counts lines split by "&lt;br&gt;" and takes the longest measured segment as the width in
    ''' characters; each measured segment includes its trailing tag. Example:
    ''' "a&lt;br&gt;bb&lt;br&gt;c" gives height 3 and width 6, from "bb&lt;br&gt;".
    ''' </summary>
    Private Function GetTextSize(ByVal text As String) As Size
        Dim ptIndex As Integer
        Dim ptLast As Integer
        Dim size As Integer

        GetTextSize.Height = 1
        ptIndex = text.IndexOf("<br>")
        If ptIndex <> -1 Then
            ' ptIndex is moved past the tag, so it marks the start of the next segment.
            ptIndex = ptIndex + "<br>".Length
        End If

        text.IndexOf(Chr(13) + Chr(10))

        If ptIndex = -1 Then
            GetTextSize.Width = GetLineWidth(text)
        Else
            GetTextSize.Width = GetLineWidth(text.Substring(0, ptIndex))
        End If

        Do While ptIndex <> -1
            ' Height ends up as one plus the number of tags found, since the pass that finds no
            ' further tag also adds one.
            GetTextSize.Height = GetTextSize.Height + 1
            ptLast = ptIndex
            ptIndex = text.IndexOf("<br>", ptLast)
            If ptIndex <> -1 Then
                ptIndex = ptIndex + "<br>".Length
            End If
            text.IndexOf(Chr(13) + Chr(10))

            If ptIndex <> -1 Then
                size = GetLineWidth(text.Substring(ptLast, ptIndex - ptLast))
                If size > GetTextSize.Width Then
                    GetTextSize.Width = size
                End If
            End If
        Loop
    End Function

    Private Function GetLineWidth(ByVal line As String) As Integer
        ' Width here is a character count, not a pixel measurement.
        GetLineWidth = line.Length
    End Function

    Private Sub CVMessageBox_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' The details pane tracks the form width on every resize, keeping equal margins on both
        ' sides of the group box.
        grpDetails.Width = ClientSize.Width - (grpDetails.Left * 2)
        txtDetails.Width = grpDetails.Width - 10
        ' The form never shrinks below the size Display computed, even while sizable.
        If Height < _szInitial.Height Then Height = _szInitial.Height
        If Width < _szInitial.Width Then Width = _szInitial.Width
        ' Only while details are expanded is the new size kept as the expanded size and the group
        ' and text box stretched to fill the height, leaving 30 pixels for the group's caption and
        ' borders.
        If _bDetails Then
            _szDetails = Me.Size
            grpDetails.Height = ClientSize.Height - grpDetails.Top - 10
            txtDetails.Height = grpDetails.Height - 30
        End If
    End Sub
End Class
