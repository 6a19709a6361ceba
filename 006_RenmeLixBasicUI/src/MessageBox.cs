/*
 * Lays out and shows a modal message dialog by hand: an image, a read-only message box, up to ten
 * buttons, caller-added controls and a details pane that expands downward. Callers set it up
 * through AddButton, AddControl and the properties, then call Display. Display measures the
 * message, sizes the form, places buttons and controls, records the collapsed and expanded sizes
 * and shows the dialog. A click records the button's index, and Display turns it back into the
 * value kept in that button's Tag. The static Create and Run pair builds such a dialog from
 * MessageBoxButtons and MessageBoxIcon choices, raises ErrorShown for Hand, and converts the
 * outcome to a DialogResult.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using RenmeLix.Utility;

namespace RenmeLix.BasicUI
{
	/// <summary>
	/// The suite's message dialog: a message with an icon, up to ten buttons that each return the
	/// value they were added with, optional extra controls, and a details pane the user can expand.
	/// The static Show overloads work like System.Windows.Forms.MessageBox.Show with details text,
	/// a width cap and left alignment added.
	/// </summary>
	public partial class MessageBox : System.Windows.Forms.Form
	{
		/// <summary>
		/// Raised by Show whenever an error (Hand/Stop/Error icon) is shown, with its owner and text.
		/// </summary>
		public delegate void ErrorShownEventHandler(IWin32Window owner, string message);
		/// <summary>
		/// Static, so one subscription hears every error dialog shown through Run; calling Display
		/// directly does not raise it.
		/// </summary>
		public static event ErrorShownEventHandler ErrorShown;

		private static CVMessageBoxImages _Images;

		/// <summary>
		/// One shared set of images serves every dialog.
		/// </summary>
		public static CVMessageBoxImages Images
		{
			get
			{
				// Created on the first read and reused after that.
				if (_Images == null)
				{
					_Images = new CVMessageBoxImages();
				}
				return _Images;
			}
		}

		private string _sMessage;
		/// <summary>
		/// Slots fill in the order of the AddButton calls, so _iNumButtons is both the count and
		/// the next free index. The constructor fills only the first ten slots, which is why
		/// ArrangeButtons skips null entries.
		/// </summary>
		private Button[] _Buttons = new Button[11];
		/// <summary>
		/// Parallel with _ControlPositions: entry i there tells where _Controls[i] goes, and
		/// _iNumControls counts the used slots.
		/// </summary>
		private Control[] _Controls = new Control[11];
		private ecv_ControlPosition[] _ControlPositions = new ecv_ControlPosition[11];
		private int _iNumControls = 0;
		/// <summary>
		/// Top and bottom rows grow in width and keep the tallest height; left and right columns
		/// grow in height and keep the widest width. The starting 10s serve as margins when a side
		/// has no controls.
		/// </summary>
		private Size _szTopControls = new Size(0, 10);
		private Size _szBottomControls = new Size(0, 10);
		private Size _szLeftControls = new Size(10, 0);
		private Size _szRightControls = new Size(10, 0);
		/// <summary>
		/// The wider of the top and bottom rows and the taller of the left and right columns.
		/// Display grows the message area to at least this size.
		/// </summary>
		private Size _szControls = new Size(0, 0);
		private int _iNumButtons = 0;
		/// <summary>
		/// Set by btn_Click to the index of the button pressed; it stays -1 when no button was
		/// pressed.
		/// </summary>
		private int _iButtonClicked = -1;
		private Image _Image;
		/// <summary>
		/// Create passes the Show argument here, which is 400 unless the caller gives another
		/// value.
		/// </summary>
		private int _iForceWidth = 0;
		private string _sDetails = null;
		private bool _bDetails = false;
		/// <summary>
		/// CenterWithText centres buttons and top and bottom controls under the message;
		/// CenterInForm centres them in the client area. Create switches to CenterInForm.
		/// </summary>
		private ecv_CenterButtonsMode _CenterMode = ecv_CenterButtonsMode.CenterWithText;
		private bool _bAllowResize = false;
		/// <summary>
		/// Collapsed size, recorded by Display. Resize will not let the form shrink below it.
		/// </summary>
		private Size _szInitial = new Size(0, 0);
		/// <summary>
		/// Expanded size. Resize refreshes it while details are open, so reopening restores the
		/// height the user last dragged to.
		/// </summary>
		private Size _szDetails = new Size(0, 0);
		private string _sDetailsBtn = "&Details";
		/// <summary>
		/// Floor for button width. A caption measuring 120 pixels gives a 130-pixel button; one
		/// measuring 50 keeps 80.
		/// </summary>
		private int _iDefButtonWidth = 80;

		public MessageBox()
		{
			InitializeComponent();
			Icon = CVResourceLoader.LoadIcon("CV.ico");
			// Array order is the index passed by the click handler and used by DefaultButton.
			_Buttons[0] = btn1;
			_Buttons[1] = btn2;
			_Buttons[2] = btn3;
			_Buttons[3] = btn4;
			_Buttons[4] = btn5;
			_Buttons[5] = btn6;
			_Buttons[6] = btn7;
			_Buttons[7] = btn8;
			_Buttons[8] = btn9;
			_Buttons[9] = btn10;
		}

		public bool Sizeable
		{
			get { return _bAllowResize; }
			set
			{
				_bAllowResize = value;
				// Sizable only while the details are expanded as well. Otherwise FixedSingle, so
				// the collapsed dialog cannot be dragged larger.
				FormBorderStyle = (value && _bDetails) ? FormBorderStyle.Sizable : FormBorderStyle.FixedSingle;
			}
		}

		public string DetailsCaption
		{
			// Reads back the button text with its arrows: setting "More" returns "More >>" until
			// the pane is opened.
			get { return btnDetails.Text; }
			set
			{
				_sDetailsBtn = value;
				btnDetails.Text = value + " >>";
				using (Graphics g = btnDetails.CreateGraphics())
				{
					int iWidth = (int)Math.Ceiling(g.MeasureString(btnDetails.Text, btnDetails.Font).Width);
					// The button widens to the measured text plus 10 but never shrinks.
					if (iWidth + 10 > btnDetails.Width)
					{
						btnDetails.Width = iWidth + 10;
					}
				}
			}
		}

		public int ForceWidth
		{
			get { return _iForceWidth; }
			set { _iForceWidth = value; }
		}

		public string Message
		{
			get { return _sMessage; }
			set { _sMessage = value; }
		}

		public Image Image
		{
			get { return _Image; }
			set { _Image = value; }
		}

		public string Details
		{
			get { return _sDetails; }
			set
			{
				_sDetails = value;
				// Null or empty does not turn Sizeable off. Display tests only for null, so an
				// empty string still brings up the details button.
				if (!string.IsNullOrEmpty(_sDetails))
				{
					Sizeable = true;
				}
			}
		}

		public int DefaultButton
		{
			get
			{
				// The index counts AddButton calls. When AcceptButton is not one of these buttons,
				// 0 is returned.
				for (int i = 0; i < _Buttons.Length; i++)
				{
					if (AcceptButton == _Buttons[i])
					{
						return i;
					}
				}
				return 0;
			}
			set { AcceptButton = _Buttons[value]; }
		}

		public ecv_CenterButtonsMode CenterMode
		{
			get { return _CenterMode; }
			set { _CenterMode = value; }
		}

		private bool ShowDetails
		{
			get { return _bDetails; }
			set
			{
				if (!value)
				{
					// Cleared before the border and height change, so the Resize events those
					// changes raise do not store the shrinking form in _szDetails or stretch the
					// details group.
					_bDetails = false;
				}
				FormBorderStyle = (value && _bAllowResize) ? FormBorderStyle.Sizable : FormBorderStyle.FixedSingle;
				if (value)
				{
					// Uses the last expanded size, which Resize keeps up to date while the pane is
					// open.
					Height = _szDetails.Height;
					btnDetails.Text = "<< " + _sDetailsBtn;
					txtDetails.TabStop = true;
				}
				else
				{
					Height = _szInitial.Height;
					btnDetails.Text = _sDetailsBtn + " >>";
					txtDetails.TabStop = false;
				}
				_bDetails = value;
			}
		}

		public bool LeftAlign
		{
			get { return lblMessage.TextAlign == HorizontalAlignment.Left; }
			set { lblMessage.TextAlign = value ? HorizontalAlignment.Left : HorizontalAlignment.Center; }
		}

		private void btn_Click(object sender, EventArgs e)
		{
			// Only records the index. The form closes because AddButton gave every button
			// DialogResult.OK. btnDetails is not in _Buttons and has its own handler.
			_iButtonClicked = Array.IndexOf(_Buttons, sender);
		}

		/// <summary>
		/// Adds a button that closes the dialog and makes Display return result.
		/// </summary>
		public void AddButton(string text, int result, bool defaultButton = false, bool cancelButton = false)
		{
			// The first call fills btn1, the second btn2, and so on.
			Button b = _Buttons[_iNumButtons];
			b.Tag = result;
			_iNumButtons++;
			b.Text = text;
			b.Visible = true;
			// Every button closes the dialog; the caller's result comes from Tag, not DialogResult.
			b.DialogResult = DialogResult.OK;
			using (Graphics g = b.CreateGraphics())
			{
				// Measured with the button's own font, so the width follows the caption as it will
				// be drawn.
				int sz = (int)Math.Ceiling(g.MeasureString(text, b.Font).Width);
				b.Width = (sz > _iDefButtonWidth + 10) ? sz + 10 : _iDefButtonWidth;
			}
			if (defaultButton)
			{
				// A later call with defaultButton set replaces this one. Create sets DefaultButton
				// again after adding its buttons.
				AcceptButton = b;
			}
			if (cancelButton)
			{
				CancelButton = b;
			}
		}

		public void AddButton(string text, MessageBoxResult result, bool defaultButton = false, bool cancelButton = false)
		{
			AddButton(text, (int)result, defaultButton, cancelButton);
		}

		/// <summary>
		/// Adds a control of the caller's (a combo box, a check box, a text box) beside the message.
		/// </summary>
		public void AddControl(Control ctrl, ecv_ControlPosition position = ecv_ControlPosition.Bottom)
		{
			// The control becomes a child of the form, so disposing the dialog disposes it too.
			Controls.Add(ctrl);
			_Controls[_iNumControls] = ctrl;
			_ControlPositions[_iNumControls] = position;
			_iNumControls++;

			switch (position)
			{
				case ecv_ControlPosition.Top:
					_szTopControls.Width += ctrl.Width + 10;
					if (_szTopControls.Height < ctrl.Height + 10) _szTopControls.Height = ctrl.Height + 10;
					break;
				case ecv_ControlPosition.Bottom:
					// Example: a 100x20 control on an empty bottom row makes the row 110 wide
					// (control plus a 10 gap) and 30 tall (20 plus 10, above the starting 10).
					_szBottomControls.Width += ctrl.Width + 10;
					if (_szBottomControls.Height < ctrl.Height + 10) _szBottomControls.Height = ctrl.Height + 10;
					break;
				case ecv_ControlPosition.Left:
					// Side columns stack with a 5 gap and take the widest control plus 20. Their
					// width feeds the message's Left and the form's width, not _szControls.
					_szLeftControls.Height += ctrl.Height + 5;
					if (_szLeftControls.Width < ctrl.Width + 20) _szLeftControls.Width = ctrl.Width + 20;
					break;
				case ecv_ControlPosition.Right:
					_szRightControls.Height += ctrl.Height + 5;
					if (_szRightControls.Width < ctrl.Width + 20) _szRightControls.Width = ctrl.Width + 20;
					break;
			}

			_szControls.Width = Math.Max(_szTopControls.Width, _szBottomControls.Width);
			_szControls.Height = Math.Max(_szLeftControls.Height, _szRightControls.Height);
		}

		/// <summary>
		/// Lays the dialog out, shows it modally and returns the value of the button clicked, or -1
		/// when it was closed without one.
		/// </summary>
		public int Display(IWin32Window owner)
		{
			lblMessage.Text = _sMessage;
			// A starting height only; the client height is set from the button row further down.
			Height = 180;

			if (_Image != null)
			{
				imgImage.Left = 10;
				imgImage.Top = 10;
				imgImage.Image = _Image;
				imgImage.Height = _Image.Height;
				imgImage.Width = _Image.Width;
			}
			else
			{
				// With no image the picture takes no room, and the message starts 10 plus the left
				// column width from the edge.
				imgImage.Width = 0;
				imgImage.Height = 0;
				imgImage.Left = 0;
			}

			// Reading Handle creates the window before it is shown, so text can be measured in the
			// form's own context.
			using (Graphics g = Graphics.FromHwnd(Handle))
			{
				// The first measure does not wrap, so each line sets the width; a null message
				// measures as empty.
				SizeF sz = g.MeasureString(_sMessage ?? "", lblMessage.Font);
				lblMessage.Height = (int)Math.Ceiling(sz.Height) + 10;
				lblMessage.Width = (int)Math.Ceiling(sz.Width) + 10;
				// Keeps the message at least as wide as the button row, using the first button's
				// width for all. Three 80-pixel buttons need 3 × 85 = 255.
				if (lblMessage.Width < _iNumButtons * (_Buttons[0].Width + 5))
				{
					lblMessage.Width = _iNumButtons * (_Buttons[0].Width + 5);
				}

				lblMessage.Top = _szTopControls.Height;
				// Example: a 32-pixel image at Left 10 and no left controls (starting width 10)
				// give 10 + 32 + 10 + 10 = 62.
				lblMessage.Left = imgImage.Left + imgImage.Width + 10 + _szLeftControls.Width;
				// ForceWidth is only a cap; 0 disables it.
				if (_iForceWidth != 0 && lblMessage.Left + lblMessage.Width + 10 + _szRightControls.Width > _iForceWidth)
				{
					// Example: with Left 62, a 510-wide message and no right controls, 62 + 510 +
					// 10 + 10 = 592 is over 400. The width becomes 400 − 62 − 10 − 10 = 318, and
					// the text is measured again wrapped to 318 for its new height.
					lblMessage.Width = _iForceWidth - lblMessage.Left - 10 - _szRightControls.Width;
					sz = g.MeasureString(_sMessage ?? "", lblMessage.Font, new SizeF(lblMessage.Width, 10000));
					lblMessage.Height = (int)Math.Ceiling(sz.Height) + 10;
				}
			}
			// The message area must also cover the image and the control bands beside and around
			// it.
			if (lblMessage.Height < imgImage.Height) lblMessage.Height = imgImage.Height;
			if (lblMessage.Width < _szControls.Width) lblMessage.Width = _szControls.Width;
			if (lblMessage.Height < _szControls.Height) lblMessage.Height = _szControls.Height;

			// Adds the border difference (Width − ClientSize.Width) so the client area ends 10
			// plus the right column width past the message.
			Width = lblMessage.Left + lblMessage.Width + 10 + _szRightControls.Width + (Width - ClientSize.Width);

			if (imgImage.Height < lblMessage.Height)
			{
				// Centres the image vertically on the message. A 32-pixel image beside a 100-pixel
				// message at Top 10 goes to 10 + 34 = 44.
				imgImage.Top = lblMessage.Top + (lblMessage.Height - imgImage.Height) / 2;
			}

			// Buttons come first because ArrangeButtons may widen the form for the details button,
			// and CenterInForm in ArrangeControls reads the final ClientSize.
			ArrangeButtons();
			ArrangeControls();

			// Makes the client area end 10 below the button row. A first button at Top 150 and 25
			// tall gives a client height of 185.
			Height += (_Buttons[0].Top + _Buttons[0].Height + 10) - ClientSize.Height;

			if (_sDetails != null)
			{
				btnDetails.Visible = true;
				// The group spans the client width with the same margin on each side as its Left.
				grpDetails.Width = ClientSize.Width - grpDetails.Left * 2;
				// Placed just below the current client area, so it stays out of sight until
				// ShowDetails makes the form taller.
				grpDetails.Top = ClientSize.Height + 10;
				grpDetails.Visible = true;
				txtDetails.Text = _sDetails;
				txtDetails.Width = grpDetails.Width - 10;
			}
			else
			{
				// grpDetails keeps the Visible = false it was given at design time.
				txtDetails.Visible = false;
			}
			_szInitial = Size;
			_szDetails = Size;
			// The expanded height reaches 10 below the group, plus the border and caption height.
			// This is the height ShowDetails applies on the first expansion.
			_szDetails.Height = grpDetails.Top + grpDetails.Height + 10 + (Height - ClientSize.Height);

			if (owner == null)
			{
				ShowDialog();
			}
			else
			{
				ShowDialog(owner);
			}

			// Closing through the caption bar clicks no button; Escape clicks the CancelButton.
			if (_iButtonClicked != -1)
			{
				// AddButton always stores an int in Tag, so the unboxing matches.
				return (int)_Buttons[_iButtonClicked].Tag;
			}
			return -1;
		}

		private void ArrangeControls()
		{
			int iTop = 10;
			// The top row starts 10 from the top, centred on its total width from AddControl. With
			// CenterInForm, a 440 client and a 110 row, the first control goes at 220 − 55 = 165.
			int iLeft = (_CenterMode == ecv_CenterButtonsMode.CenterInForm)
				? ClientSize.Width / 2 - _szTopControls.Width / 2
				: lblMessage.Left + lblMessage.Width / 2 - _szTopControls.Width / 2;
			for (int i = 0; i < _iNumControls; i++)
			{
				if (_ControlPositions[i] == ecv_ControlPosition.Top)
				{
					_Controls[i].Left = iLeft;
					_Controls[i].Top = iTop;
					iLeft += _Controls[i].Width + 10;
				}
			}

			// The bottom row sits 10 below the message, centred the same way.
			iTop = lblMessage.Top + lblMessage.Height + 10;
			iLeft = (_CenterMode == ecv_CenterButtonsMode.CenterInForm)
				? ClientSize.Width / 2 - _szBottomControls.Width / 2
				: lblMessage.Left + lblMessage.Width / 2 - _szBottomControls.Width / 2;
			for (int i = 0; i < _iNumControls; i++)
			{
				if (_ControlPositions[i] == ecv_ControlPosition.Bottom)
				{
					_Controls[i].Left = iLeft;
					_Controls[i].Top = iTop;
					iLeft += _Controls[i].Width + 10;
				}
			}

			iTop = lblMessage.Top;
			// Left controls fill the band that Display reserved left of the message through
			// _szLeftControls.Width.
			iLeft = lblMessage.Left - _szLeftControls.Width;
			for (int i = 0; i < _iNumControls; i++)
			{
				if (_ControlPositions[i] == ecv_ControlPosition.Left)
				{
					_Controls[i].Left = iLeft;
					_Controls[i].Top = iTop;
					iTop += _Controls[i].Height + 5;
				}
			}

			iTop = lblMessage.Top;
			// Right controls start at the message's right edge, inside the room Display added for
			// _szRightControls.
			iLeft = lblMessage.Left + lblMessage.Width;
			for (int i = 0; i < _iNumControls; i++)
			{
				if (_ControlPositions[i] == ecv_ControlPosition.Right)
				{
					_Controls[i].Left = iLeft;
					_Controls[i].Top = iTop;
					iTop += _Controls[i].Height + 5;
				}
			}
		}

		private void ArrangeButtons()
		{
			int iTop = 0;
			if (_iNumButtons > 0)
			{
				// The row goes below the message with room left for the bottom controls.
				iTop = lblMessage.Top + lblMessage.Height + _szTopControls.Height + _szBottomControls.Height + 10;
				int iWidth = _Buttons[0].Width;
				// Centres a row that assumes every button is as wide as the first. Two 80-pixel
				// buttons in a 440 client start at 220 − 90 = 130.
				int iLeft = (_CenterMode == ecv_CenterButtonsMode.CenterInForm)
					? ClientSize.Width / 2 - (_iNumButtons * (iWidth + 10)) / 2
					: lblMessage.Left + lblMessage.Width / 2 - (_iNumButtons * (iWidth + 10)) / 2;

				// Unused buttons come after the used ones, so placing them too does not move the
				// visible row.
				foreach (Button b in _Buttons)
				{
					if (b != null)
					{
						b.Left = iLeft;
						b.Top = iTop;
						iLeft += b.Width + 10;
					}
				}

				if (_sDetails != null)
				{
					Button b = _Buttons[_iNumButtons - 1];
					// The details button needs its width plus 20 past the last button's right
					// edge. If the client is narrower, the form widens by the shortfall.
					if (ClientSize.Width < btnDetails.Width + b.Left + b.Width + 20)
					{
						Width += (btnDetails.Width + b.Left + b.Width + 20) - ClientSize.Width;
					}
				}
			}
			// With no buttons, iTop stays 0 and the details button goes to the top.
			btnDetails.Top = iTop;
			btnDetails.Left = ClientSize.Width - btnDetails.Width - 10;
		}

		private void btnDetails_Click(object sender, EventArgs e)
		{
			ShowDetails = !ShowDetails;
		}

		private void MessageBox_Resize(object sender, EventArgs e)
		{
			if (grpDetails == null) return;
			grpDetails.Width = ClientSize.Width - grpDetails.Left * 2;
			txtDetails.Width = grpDetails.Width - 10;
			// The form cannot be made smaller than its collapsed size.
			if (Height < _szInitial.Height) Height = _szInitial.Height;
			if (Width < _szInitial.Width) Width = _szInitial.Width;
			if (_bDetails)
			{
				_szDetails = Size;
				// The group fills down to 10 above the bottom edge. The text box is 30 shorter to
				// leave room for the group's caption and frame.
				grpDetails.Height = ClientSize.Height - grpDetails.Top - 10;
				txtDetails.Height = grpDetails.Height - 30;
			}
		}

		#region Static Show

		/// <summary>
		/// Builds the dialog for the standard buttons and icon; the button values are the
		/// DialogResult values, so Display's result converts directly.
		/// </summary>
		private static MessageBox Create(string message, string title, MessageBoxButtons buttons, MessageBoxIcon icon,
			MessageBoxDefaultButton defbtn, string details, int forcewidth, bool bLeftAlign)
		{
			MessageBox cvMessage = new MessageBox();
			// Captions come from resources. Each button's value is the int of a DialogResult, so
			// Run can cast Display's result back.
			string txtOK = CVResourceLoader.LoadString("str_ok");
			string txtYes = CVResourceLoader.LoadString("str_yes");
			string txtCancel = CVResourceLoader.LoadString("str_cancel");
			string txtNo = CVResourceLoader.LoadString("str_no");
			cvMessage.LeftAlign = bLeftAlign;

			// In each set the first button is the default and the last answers Escape; the single
			// OK button is both. Any other value adds no buttons.
			switch (buttons)
			{
				case MessageBoxButtons.OK:
					cvMessage.AddButton(txtOK, (int)DialogResult.OK, true, true);
					break;
				case MessageBoxButtons.OKCancel:
					cvMessage.AddButton(txtOK, (int)DialogResult.OK, true);
					cvMessage.AddButton(txtCancel, (int)DialogResult.Cancel, false, true);
					break;
				case MessageBoxButtons.YesNo:
					cvMessage.AddButton(txtYes, (int)DialogResult.Yes, true);
					cvMessage.AddButton(txtNo, (int)DialogResult.No, false, true);
					break;
				case MessageBoxButtons.YesNoCancel:
					cvMessage.AddButton(txtYes, (int)DialogResult.Yes, true);
					cvMessage.AddButton(txtNo, (int)DialogResult.No);
					cvMessage.AddButton(txtCancel, (int)DialogResult.Cancel, false, true);
					break;
				case MessageBoxButtons.AbortRetryIgnore:
					cvMessage.AddButton(CVResourceLoader.LoadString("str_abort"), (int)DialogResult.Abort, true);
					cvMessage.AddButton(CVResourceLoader.LoadString("str_retry"), (int)DialogResult.Retry);
					cvMessage.AddButton(CVResourceLoader.LoadString("str_ignore"), (int)DialogResult.Ignore, false, true);
					break;
				case MessageBoxButtons.RetryCancel:
					cvMessage.AddButton(CVResourceLoader.LoadString("str_retry"), (int)DialogResult.Retry, true);
					cvMessage.AddButton(txtCancel, (int)DialogResult.Cancel, false, true);
					break;
			}

			// This runs after AddButton, so it overrides the default chosen there.
			if (defbtn == MessageBoxDefaultButton.Button2 && cvMessage._iNumButtons > 1)
				cvMessage.DefaultButton = 1;
			else if (defbtn == MessageBoxDefaultButton.Button3 && cvMessage._iNumButtons > 2)
				cvMessage.DefaultButton = 2;
			else
				cvMessage.DefaultButton = 0;

			// Any icon not listed leaves Image null, so the message moves left into the image's
			// place.
			switch (icon)
			{
				case MessageBoxIcon.Hand:
					cvMessage.Image = Images.Critical;
					break;
				case MessageBoxIcon.Exclamation:
					cvMessage.Image = Images.Exclamation;
					break;
				case MessageBoxIcon.Asterisk:
					cvMessage.Image = Images.Information;
					break;
				case MessageBoxIcon.Question:
					cvMessage.Image = Images.Question;
					break;
			}

			cvMessage.Message = message;
			cvMessage.Text = title;
			cvMessage.Details = details;
			cvMessage.ForceWidth = forcewidth;
			// Replaces the CenterWithText default for every dialog built here.
			cvMessage.CenterMode = ecv_CenterButtonsMode.CenterInForm;
			return cvMessage;
		}

		private static DialogResult Run(MessageBox box, IWin32Window owner, MessageBoxIcon icon)
		{
			// Raised before the dialog appears, with the message text, and only for Hand.
			if (icon == MessageBoxIcon.Hand && ErrorShown != null)
			{
				ErrorShown(owner, box.Message);
			}
			// The box is disposed once Display returns, even when it throws.
			using (box)
			{
				int result = box.Display(owner);
				// Closing from the title bar counts as Cancel, as in the system message box.
				return result == -1 ? DialogResult.Cancel : (DialogResult)result;
			}
		}

		public static DialogResult Show(IWin32Window owner, string message, string title, MessageBoxButtons buttons, MessageBoxIcon icon,
			MessageBoxDefaultButton defbtn = MessageBoxDefaultButton.Button1, string details = null, int forcewidth = 400, bool bLeftAlign = false)
		{
			// With no value given, the message is capped at 400 pixels wide.
			return Run(Create(message, title, buttons, icon, defbtn, details, forcewidth, bLeftAlign), owner, icon);
		}

		public static DialogResult Show(IWin32Window owner, string message, string title, System.Windows.Forms.MessageBoxButtons buttons, System.Windows.Forms.MessageBoxIcon icon,
			MessageBoxDefaultButton defbtn = MessageBoxDefaultButton.Button1, string details = null, int forcewidth = 400, bool bLeftAlign = false)
		{
			// The casts convert by underlying value, so each System.Windows.Forms member becomes
			// the member of this namespace's enum that has the same number.
			return Show(owner, message, title, (MessageBoxButtons)buttons, (MessageBoxIcon)icon, defbtn, details, forcewidth, bLeftAlign);
		}

		public static DialogResult Show(string message, string title, MessageBoxButtons buttons = MessageBoxButtons.OK, MessageBoxIcon icon = MessageBoxIcon.None)
		{
			// With a null owner, Display calls ShowDialog with no owner; the form is TopMost and
			// centred on the screen.
			return Show(null, message, title, buttons, icon);
		}

		public static DialogResult Show(string message, string title, System.Windows.Forms.MessageBoxButtons buttons, System.Windows.Forms.MessageBoxIcon icon = System.Windows.Forms.MessageBoxIcon.None)
		{
			return Show(null, message, title, (MessageBoxButtons)buttons, (MessageBoxIcon)icon);
		}

		public static DialogResult Show(IWin32Window owner, string message, string title)
		{
			// A single OK button with no icon.
			return Show(owner, message, title, MessageBoxButtons.OK, MessageBoxIcon.None);
		}

		/// <summary>
		/// Show with the message and title given as string resource names.
		/// </summary>
		public static DialogResult ShowRes(IWin32Window owner, string sMsgName, string sTitleName, MessageBoxButtons buttons, MessageBoxIcon icon,
			MessageBoxDefaultButton defbtn = MessageBoxDefaultButton.Button1, string details = null, int forcewidth = 400, bool bLeftAlign = false)
		{
			// Both names are resolved through LoadString before the text is shown.
			return Show(owner, CVResourceLoader.LoadString(sMsgName), CVResourceLoader.LoadString(sTitleName), buttons, icon, defbtn, details, forcewidth, bLeftAlign);
		}

		public static DialogResult ShowRes(IWin32Window owner, string sMsgName, string sTitleName, System.Windows.Forms.MessageBoxButtons buttons, System.Windows.Forms.MessageBoxIcon icon,
			MessageBoxDefaultButton defbtn = MessageBoxDefaultButton.Button1, string details = null, int forcewidth = 400, bool bLeftAlign = false)
		{
			return ShowRes(owner, sMsgName, sTitleName, (MessageBoxButtons)buttons, (MessageBoxIcon)icon, defbtn, details, forcewidth, bLeftAlign);
		}

		/// <summary>
		/// Show with the message and title given as error string resource names.
		/// </summary>
		public static DialogResult ShowErrRes(IWin32Window owner, string sMsgName, string sTitleName, MessageBoxButtons buttons, MessageBoxIcon icon,
			MessageBoxDefaultButton defbtn = MessageBoxDefaultButton.Button1, string details = null, int forcewidth = 400, bool bLeftAlign = false)
		{
			// Like ShowRes, but the names are resolved through LoadErrorString.
			return Show(owner, CVResourceLoader.LoadErrorString(sMsgName), CVResourceLoader.LoadErrorString(sTitleName), buttons, icon, defbtn, details, forcewidth, bLeftAlign);
		}

		public static DialogResult ShowErrRes(IWin32Window owner, string sMsgName, string sTitleName, System.Windows.Forms.MessageBoxButtons buttons, System.Windows.Forms.MessageBoxIcon icon,
			MessageBoxDefaultButton defbtn = MessageBoxDefaultButton.Button1, string details = null, int forcewidth = 400, bool bLeftAlign = false)
		{
			return ShowErrRes(owner, sMsgName, sTitleName, (MessageBoxButtons)buttons, (MessageBoxIcon)icon, defbtn, details, forcewidth, bLeftAlign);
		}

		/// <summary>
		/// Show with a check box under the message (suppressText) the user ticks to not be asked
		/// again; suppress tells whether it was ticked.
		/// </summary>
		public static void ShowWithSuppressOption(IWin32Window owner, string message, string title, string suppressText,
			MessageBoxButtons buttons, MessageBoxIcon icon, out DialogResult result, out bool suppress)
		{
			// Button 1 is the default, there are no details, the width cap is 400 and the text is
			// centred.
			MessageBox box = Create(message, title, buttons, icon, MessageBoxDefaultButton.Button1, null, 400, false);
			CheckBox chkSuppress = new CheckBox();
			chkSuppress.Name = "chkSuppress";
			chkSuppress.Text = suppressText;
			chkSuppress.AutoSize = true;
			// In the bottom row the check box sits just under the message, centred.
			box.AddControl(chkSuppress, ecv_ControlPosition.Bottom);
			result = Run(box, owner, icon);
			// Run has already disposed the box by now; the check box's state is read afterwards.
			suppress = chkSuppress.Checked;
		}

		public static void ShowWithSuppressOption(IWin32Window owner, string message, string title, string suppressText,
			System.Windows.Forms.MessageBoxButtons buttons, System.Windows.Forms.MessageBoxIcon icon, out DialogResult result, out bool suppress)
		{
			// The casts convert the System.Windows.Forms enums by underlying value.
			ShowWithSuppressOption(owner, message, title, suppressText, (MessageBoxButtons)buttons, (MessageBoxIcon)icon, out result, out suppress);
		}

		#endregion
	}
}
