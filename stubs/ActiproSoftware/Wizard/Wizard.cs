// Stand-in for the Actipro Wizard control (the wizard product can't be had here): a container that
// shows one WizardPage at a time under a header (caption, description, image) above a row of
// Back/Next/Finish/Cancel/Help buttons, and raises the page events. Written from the parts' calls.
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace ActiproSoftware.Wizard
{
    public class Wizard : ContainerControl
    {
        private const int HeaderHeight = 64;
        private const int ButtonAreaHeight = 40;

        private readonly Button _back, _next, _finish, _cancel, _help;
        private WizardPage _selected;
        private Image _headerImage;
        private Font _captionFont;
        private Color _buttonAreaBackColor = SystemColors.Control;
        private Color _captionColor = Color.Black, _descriptionColor = Color.Black;
        private bool _helpAlignLeft;
        private int _captionOffset = 16, _descriptionOffset = 24;
        private WizardAcceptButtonDefault _formAccept = WizardAcceptButtonDefault.Next;
        private WizardCancelButtonDefault _formCancel = WizardCancelButtonDefault.Cancel;

        public Wizard()
        {
            Pages = new WizardPageCollection(this);
            _back = NewButton("< &Back", 1, (s, e) => PerformBackButtonClick());
            _next = NewButton("&Next >", 2, (s, e) => PerformNextButtonClick());
            _finish = NewButton("&Finish", 3, (s, e) => PerformFinishButtonClick());
            _cancel = NewButton("Cancel", 4, (s, e) => PerformCancelButtonClick());
            // The Help button gets no click handler, and this stub declares no HelpButtonClick
            // event, so clicking Help does nothing. Actipro's Wizard, by contrast, raises
            // HelpButtonClick for it.
            _help = NewButton("&Help", 5, null);
            _back.Name = "backButton"; _next.Name = "nextButton"; _finish.Name = "finishButton"; _cancel.Name = "cancelButton"; _help.Name = "helpButton";
            Size = new Size(520, 400);
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer, true);
            UpdateButtons();
        }

        private Button NewButton(string text, int tabIndex, EventHandler click)
        {
            var b = new Button { Text = text, Size = new Size(75, 23), TabIndex = tabIndex, FlatStyle = FlatStyle.System };
            if (click != null) b.Click += click;
            Controls.Add(b);
            return b;
        }

        public event WizardPageCancelEventHandler NextButtonClick;
        public event WizardPageCancelEventHandler BackButtonClick;
        public event EventHandler FinishButtonClick;
        public event EventHandler CancelButtonClick;
        public event WizardPageCancelEventHandler BeforePageSelect;
        public event EventHandler AfterPageSelect;

        public WizardPageCollection Pages { get; }

        /// <summary>The page showing; setting it raises BeforePageSelect (which may cancel) and AfterPageSelect.</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public WizardPage SelectedPage
        {
            get => _selected;
            set
            {
                if (value == _selected) return;
                if (value != null)
                {
                    var e = new WizardPageCancelEventArgs(value);
                    BeforePageSelect?.Invoke(this, e);
                    if (e.Cancel) return;
                }
                ShowPage(value);
                AfterPageSelect?.Invoke(this, EventArgs.Empty);
            }
        }

        public WizardPage ActivePage => _selected;

        /// <summary>The page shown first, chosen before the wizard is displayed (no page events).</summary>
        public WizardPage StartAtPage
        {
            get => _selected;
            set => ShowPage(value);
        }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public int SelectedIndex
        {
            get => _selected == null ? -1 : Pages.IndexOf(_selected);
            set => SelectedPage = value >= 0 && value < Pages.Count ? Pages[value] : null;
        }

        public Image HeaderImage { get => _headerImage; set { _headerImage = value; Invalidate(); } }
        public Font PageCaptionFont { get => _captionFont ?? new Font(Font, FontStyle.Bold); set { _captionFont = value; Invalidate(); } }
        public int PageCaptionOffset { get => _captionOffset; set { _captionOffset = value; Invalidate(); } }
        public int PageDescriptionOffset { get => _descriptionOffset; set { _descriptionOffset = value; Invalidate(); } }
        public Color PageCaptionColor { get => _captionColor; set { _captionColor = value; Invalidate(); } }
        public Color PageDescriptionColor { get => _descriptionColor; set { _descriptionColor = value; Invalidate(); } }
        public Color ButtonAreaBackColor { get => _buttonAreaBackColor; set { _buttonAreaBackColor = value; Invalidate(); } }

        public FlatStyle ButtonFlatStyle
        {
            get => _next.FlatStyle;
            set { foreach (var b in new[] { _back, _next, _finish, _cancel, _help }) b.FlatStyle = value; }
        }

        public string BackButtonText { get => _back.Text; set => _back.Text = value; }
        public string NextButtonText { get => _next.Text; set => _next.Text = value; }
        public string FinishButtonText { get => _finish.Text; set => _finish.Text = value; }
        public Color BackButtonBackColor { get => _back.BackColor; set => _back.BackColor = value; }
        public Color NextButtonBackColor { get => _next.BackColor; set => _next.BackColor = value; }
        public Color FinishButtonBackColor { get => _finish.BackColor; set => _finish.BackColor = value; }
        public Color CancelButtonBackColor { get => _cancel.BackColor; set => _cancel.BackColor = value; }
        public Color HelpButtonBackColor { get => _help.BackColor; set => _help.BackColor = value; }
        public int BackButtonTabIndex { get => _back.TabIndex; set => _back.TabIndex = value; }
        public int NextButtonTabIndex { get => _next.TabIndex; set => _next.TabIndex = value; }
        public int FinishButtonTabIndex { get => _finish.TabIndex; set => _finish.TabIndex = value; }
        public int CancelButtonTabIndex { get => _cancel.TabIndex; set => _cancel.TabIndex = value; }
        public int HelpButtonTabIndex { get => _help.TabIndex; set => _help.TabIndex = value; }
        public int BackButtonWidth { get => _back.Width; set { _back.Width = value; PerformLayout(); } }
        public int NextButtonWidth { get => _next.Width; set { _next.Width = value; PerformLayout(); } }
        public int FinishButtonWidth { get => _finish.Width; set { _finish.Width = value; PerformLayout(); } }
        public int CancelButtonWidth { get => _cancel.Width; set { _cancel.Width = value; PerformLayout(); } }
        public int HelpButtonWidth { get => _help.Width; set { _help.Width = value; PerformLayout(); } }
        public bool HelpButtonTabStop { get => _help.TabStop; set => _help.TabStop = value; }
        public bool NextButtonTabStop { get => _next.TabStop; set => _next.TabStop = value; }
        public bool HelpButtonAlignLeft { get => _helpAlignLeft; set { _helpAlignLeft = value; PerformLayout(); } }

        /// <summary>Enabled state of the Next button showing now; a page selected next starts from its own True/False setting or its place in the wizard.</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool NextButtonEnabled { get => _next.Enabled; set => _next.Enabled = Set(WizardButtonType.Next, value); }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool FinishButtonEnabled { get => _finish.Enabled; set => _finish.Enabled = Set(WizardButtonType.Finish, value); }

        public WizardAcceptButtonDefault FormAcceptButton { get => _formAccept; set { _formAccept = value; ApplyFormButtons(); } }
        public WizardCancelButtonDefault FormCancelButton { get => _formCancel; set { _formCancel = value; ApplyFormButtons(); } }

        /// <summary>Next: the page's and the wizard's NextButtonClick, then the following page unless cancelled.</summary>
        public void PerformNextButtonClick()
        {
            var page = _selected;
            var e = new WizardPageCancelEventArgs(page);
            page?.RaiseNextButtonClick(e);
            if (!e.Cancel) NextButtonClick?.Invoke(this, e);
            if (e.Cancel || page != _selected) return;
            int i = Pages.IndexOf(page);
            if (i + 1 < Pages.Count) SelectedPage = Pages[i + 1];
            else if (page != null && !page.FinishButtonVisible) PerformFinishButtonClick();
        }

        /// <summary>Back: the page's and the wizard's BackButtonClick, then the page before unless cancelled.</summary>
        public void PerformBackButtonClick()
        {
            var page = _selected;
            var e = new WizardPageCancelEventArgs(page);
            page?.RaiseBackButtonClick(e);
            if (!e.Cancel) BackButtonClick?.Invoke(this, e);
            if (e.Cancel || page != _selected) return;
            int i = Pages.IndexOf(page);
            if (i > 0) SelectedPage = Pages[i - 1];
        }

        public void PerformFinishButtonClick()
        {
            _selected?.RaiseFinishButtonClick(EventArgs.Empty);
            FinishButtonClick?.Invoke(this, EventArgs.Empty);
        }

        public void PerformCancelButtonClick()
        {
            CancelButtonClick?.Invoke(this, EventArgs.Empty);
        }

        internal void PageAdded(WizardPage page)
        {
            page.Owner = this;
            if (!Controls.Contains(page)) Controls.Add(page);
            if (_selected == null) ShowPage(page);
            else page.Visible = false;
        }

        internal void PageRemoved(WizardPage page)
        {
            page.Owner = null;
            if (_selected == page) ShowPage(Pages.Count > 0 ? Pages[0] : null);
        }

        private void ShowPage(WizardPage page)
        {
            if (_selected != null && _selected != page) _selected.Visible = false;
            if (page != _selected) Array.Clear(_setAt, 0, _setAt.Length); // the wizard's settings were for the page left
            _selected = page;
            if (page != null)
            {
                page.Visible = true;
                // Placed in the wizard's interior, below the header and above the buttons, whatever its designer location.
                page.Bounds = new Rectangle(0, HeaderHeight + 1, ClientSize.Width, Math.Max(0, ClientSize.Height - HeaderHeight - 1 - ButtonAreaHeight));
                page.BringToFront();
                var form = FindForm();
                if (form != null && page.PageTitleBarText.Length > 0) form.Text = page.PageTitleBarText;
            }
            UpdateButtons();
            Invalidate();
        }

        /// <summary>Sets each button's visibility and enabled state from the selected page and its place in Pages.</summary>
        internal void UpdateButtons()
        {
            var p = _selected;
            int i = p == null ? -1 : Pages.IndexOf(p);
            bool last = i == Pages.Count - 1;
            _back.Visible = p == null || p.BackButtonVisible;
            _next.Visible = p == null || p.NextButtonVisible;
            _finish.Visible = p == null || p.FinishButtonVisible;
            _help.Visible = p != null && p.HelpButtonVisible;
            _back.Enabled = Resolve(p, WizardButtonType.Back, p?.BackButtonEnabled, i > 0);
            _next.Enabled = Resolve(p, WizardButtonType.Next, p?.NextButtonEnabled, i >= 0 && (!last || !p.FinishButtonVisible));
            _finish.Enabled = Resolve(p, WizardButtonType.Finish, p?.FinishButtonEnabled, last);
            _cancel.Enabled = Resolve(p, WizardButtonType.Cancel, p?.CancelButtonEnabled, true);
            _help.Enabled = Resolve(p, WizardButtonType.Help, p?.HelpButtonEnabled, true);
            PerformLayout();
        }

        private bool Resolve(WizardPage p, WizardButtonType button, WizardButtonEnabledDefault? setting, bool byStructure)
        {
            int b = (int)button;
            if (_setAt[b] > (p?.SetAt[b] ?? 0)) return _set[b];
            if (setting == WizardButtonEnabledDefault.True) return true;
            if (setting == WizardButtonEnabledDefault.False) return false;
            return byStructure;
        }

        private void ApplyFormButtons()
        {
            var form = FindForm();
            if (form == null) return;
            if (_formAccept == WizardAcceptButtonDefault.Next) form.AcceptButton = _next;
            else if (_formAccept == WizardAcceptButtonDefault.Finish) form.AcceptButton = _finish;
            if (_formCancel == WizardCancelButtonDefault.Cancel) form.CancelButton = _cancel;
        }

        protected override void OnParentChanged(EventArgs e)
        {
            base.OnParentChanged(e);
            ApplyFormButtons();
        }

        protected override void OnCreateControl()
        {
            base.OnCreateControl();
            ApplyFormButtons();
            if (_selected != null) ShowPage(_selected);
        }

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            if (_help == null) return;
            int y = ClientSize.Height - ButtonAreaHeight + (ButtonAreaHeight - _next.Height) / 2;
            int x = ClientSize.Width - 8;
            foreach (var b in new[] { _cancel, _finish, _next, _back })
            {
                if (!b.Visible) continue;
                x -= b.Width;
                b.Location = new Point(x, y);
                b.BringToFront(); // above a page that reaches into the button area
                x -= b == _next ? 0 : 8;
            }
            if (_help.Visible)
                _help.Location = _helpAlignLeft ? new Point(8, y) : new Point(x - 8 - _help.Width, y);
            _help.BringToFront();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var g = e.Graphics;
            int w = ClientSize.Width;
            using (var header = new SolidBrush(_headerBackColor)) g.FillRectangle(header, 0, 0, w, HeaderHeight);
            g.DrawLine(SystemPens.ControlDark, 0, HeaderHeight, w, HeaderHeight);
            using (var area = new SolidBrush(_buttonAreaBackColor))
                g.FillRectangle(area, 0, ClientSize.Height - ButtonAreaHeight, w, ButtonAreaHeight);
            g.DrawLine(SystemPens.ControlDark, 0, ClientSize.Height - ButtonAreaHeight, w, ClientSize.Height - ButtonAreaHeight);
            int textRight = w - 8;
            if (_headerImage != null)
            {
                int ih = Math.Min(_headerImage.Height, HeaderHeight - 8);
                int iw = _headerImage.Height == 0 ? 0 : _headerImage.Width * ih / _headerImage.Height;
                g.DrawImage(_headerImage, w - iw - 8, (HeaderHeight - ih) / 2, iw, ih);
                textRight = w - iw - 16;
            }
            if (_selected == null) return;
            using (var caption = new SolidBrush(_captionColor))
                g.DrawString(_selected.PageCaption, PageCaptionFont, caption, _captionOffset, 10);
            var descRect = new RectangleF(_descriptionOffset, 28, Math.Max(0, textRight - _descriptionOffset), HeaderHeight - 30);
            using (var description = new SolidBrush(_descriptionColor))
                g.DrawString(_selected.PageDescription, Font, description, descRect);
        }

        // What the code set last while the page shows decides a button: the wizard's own setting, or the page's set after it.
        private readonly bool[] _set = new bool[5];
        private readonly int[] _setAt = new int[5];
        private static int _settings;

        internal static int Stamp() => ++_settings;

        private bool Set(WizardButtonType button, bool value)
        {
            _setAt[(int)button] = Stamp();
            return _set[(int)button] = value;
        }

        /// <summary>Colour of the header band behind the page caption.</summary>
        public Color HeaderBackColor { get => _headerBackColor; set { _headerBackColor = value; Invalidate(); } }
        private Color _headerBackColor = Color.White;

        /// <summary>Kept; the stand-in's buttons stay as they are while a page changes.</summary>
        public bool DisableButtonsDuringPageChange { get; set; }

        /// <summary>Enabled state of the Back button, as NextButtonEnabled.</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool BackButtonEnabled { get => _back.Enabled; set => _back.Enabled = Set(WizardButtonType.Back, value); }
    }

    /// <summary>The wizard's pages in order; a page added here also becomes a child control of the wizard.</summary>
    public class WizardPageCollection : Collection<WizardPage>
    {
        private readonly Wizard _owner;

        internal WizardPageCollection(Wizard owner)
        {
            _owner = owner;
        }

        public void AddRange(WizardPage[] pages)
        {
            foreach (var p in pages) Add(p);
        }

        protected override void InsertItem(int index, WizardPage item)
        {
            base.InsertItem(index, item);
            _owner.PageAdded(item);
        }

        protected override void RemoveItem(int index)
        {
            var p = this[index];
            base.RemoveItem(index);
            _owner.PageRemoved(p);
        }
    }
}
