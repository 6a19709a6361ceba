/*
 * Supplies three WinForms controls and a palette store. BackColorTabControl draws its own tabs in
 * each page's colours, and paints the empty strip beside the tabs to match its parent. ColorCombo
 * lists colour swatches followed by a "Custom..." entry that opens a colour picker. CVColorSchemes
 * lazily builds four named schemes on first use and serves lookups; CVColorScheme holds one
 * ordered colour list and answers out-of-range indexes by wrapping or by falling back to the
 * "Default" scheme.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using MSDataVisualization = System.Windows.Forms.DataVisualization;
using MSDataVisualizationCharting = System.Windows.Forms.DataVisualization.Charting;
namespace RenmeLix.BasicUI
{
    /// <summary>
    /// Owner-drawn tab control that fills each tab with its page's BackColor and writes the page's
    /// ForeColor text centred on it.
    /// </summary>
    public class BackColorTabControl : TabControl
    {
        public BackColorTabControl()
        {
            InitializeComponent();
            DrawMode = TabDrawMode.OwnerDrawFixed;
            // The handler only runs because DrawMode was switched to owner drawing on the line
            // above.
            DrawItem += new DrawItemEventHandler(BackColorTabControl_DrawItem);
        }

        private void BackColorTabControl_DrawItem(System.Object sender, DrawItemEventArgs e)
        {
            // The strip to the right of the last tab is repainted on every tab draw, so it keeps
            // showing the parent's background instead of the default header colour.
            System.Drawing.Rectangle r = GetTabRect(TabPages.Count - 1);
            int extra = r.Y - 5;
            // The strip starts 5 pixels above the tab row, clamped at 0. For example, a tab at Y=2
            // gives -3, which becomes 0.
            extra = Convert.ToInt32(Math.Max(extra, 0));
            System.Drawing.RectangleF rft = new RectangleF(r.X + r.Width, extra, this.Width - (r.X + r.Width), r.Height + 5);
            if (this.Parent.BackgroundImage != null)
            {
                // The source rectangle is shifted by the control's Left/Top, so the part of the
                // parent's image that lies behind the strip is copied into it.
                RectangleF dest = new RectangleF(rft.X + this.Left, rft.Y + this.Top, rft.Width, rft.Height);
                e.Graphics.DrawImage(this.Parent.BackgroundImage, rft, dest, GraphicsUnit.Pixel);
            }
            else
            {
                Brush cc = new SolidBrush(this.Parent.BackColor);
                e.Graphics.FillRectangle(cc, rft);
                cc.Dispose();
            }
            TabPage page = TabPages[e.Index];
            var b = new SolidBrush(page.BackColor);
            var br = new SolidBrush(page.ForeColor);
            string sText = page.Text;
            Rectangle rect = e.Bounds;

            e.Graphics.FillRectangle(b, rect);
            // Text is moved down by half of Padding.Y using integer division. A Padding.Y of 3
            // gives a 1-pixel shift, and the text rectangle shrinks by the same amount.
            int skew = Convert.ToInt32(Padding.Y / 2);
            Rectangle rct = new Rectangle(rect.X, rect.Y + skew, rect.Width, rect.Height - skew);

            StringFormat sf = new StringFormat();
            sf.Alignment = StringAlignment.Center;
            sf.LineAlignment = StringAlignment.Center;

            e.Graphics.DrawString(sText, e.Font, br, rct, sf);
            sf.Dispose();
            b.Dispose();
            br.Dispose();
        }

        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
        }
        private void InitializeComponent()
        {
        }
    }

    /// <summary>
    /// Drop-down colour picker. Items holds one empty string per colour, with "Custom..." always
    /// last. Item index i maps to _Colors[i] and _Brushes[i], because AddColor inserts just before
    /// the last item.
    /// </summary>
    public class ColorCombo : ComboBox
    {
        private System.Collections.ArrayList _Colors = new System.Collections.ArrayList();
        private System.Collections.ArrayList _Brushes = new System.Collections.ArrayList();
        /// <summary>
        /// Index of the last real colour chosen. It is used to restore the selection after the
        /// custom dialog closes, and to read SelectedColor.
        /// </summary>
        private int _iSelected = -1;

        public ColorCombo() : base()
        {
            ForeColor = Color.Black;
            DropDownStyle = ComboBoxStyle.DropDownList;
            DrawMode = DrawMode.OwnerDrawFixed;
            FillDefaultColors();
        }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            Rectangle rect = default(System.Drawing.Rectangle);

            rect = e.Bounds;
            // The last item is always the "Custom..." entry, drawn as text rather than as a
            // swatch.
            if (e.Index == Items.Count - 1)
            {
                e.DrawBackground();
                e.Graphics.DrawString("Custom...", this.Font, Brushes.Black, rect.Left, rect.Top);
                return;
            }
            else if (e.Index >= 0 & e.Index < _Brushes.Count)
            {
                e.DrawBackground();
                // The swatch is inset 4 pixels horizontally and 1 vertically, so the highlight
                // drawn by DrawBackground stays visible around it.
                rect.Inflate(-4, -1);
                e.Graphics.FillRectangle((Brush)_Brushes[e.Index], rect);
                e.Graphics.DrawRectangle(Pens.Black, rect);
            }
        }

        /// <summary>
        /// Rebuilds the default list of 19 colours plus "Custom..." at index 19. Selecting index 0
        /// (White) raises OnSelectedIndexChanged, which sets _iSelected to 0.
        /// </summary>
        private void FillDefaultColors()
        {
            Clear();
            Items.Add("Custom...");
            AddColor(Color.White);
            AddColor(Color.Pink);
            AddColor(Color.Red);
            AddColor(Color.DarkRed);
            AddColor(Color.Brown);
            AddColor(Color.Purple);
            AddColor(Color.LightBlue);
            AddColor(Color.Turquoise);
            AddColor(Color.Blue);
            AddColor(Color.DarkBlue);
            AddColor(Color.Yellow);
            AddColor(Color.LightGreen);
            AddColor(Color.Green);
            AddColor(Color.DarkGreen);
            AddColor(Color.LightGray);
            AddColor(Color.Gray);
            AddColor(Color.DarkGray);
            AddColor(Color.DimGray);
            AddColor(Color.Black);
            SelectedIndex = 0;
        }

        public Color GetColor(int iIndex)
        {
            return (Color)(_Colors[iIndex]);
        }

        public void SetColor(int iIndex, Color Value)
        {
            _Colors[iIndex] = Value;
            _Brushes[iIndex] = new SolidBrush(Value);
        }

        /// <summary>
        /// The getter reads _Colors at _iSelected. The setter picks the first existing colour whose
        /// R, G and B match, ignoring alpha; otherwise it appends the colour and selects the new
        /// entry.
        /// </summary>
        public Color SelectedColor
        {
            get { return (Color)(_Colors[_iSelected]); }
            set
            {
                int i = 0;
                for (i = 0; i < _Colors.Count; i++)
                {
                    var c = (Color)_Colors[i];
                    if (c.R == value.R & c.G == value.G & c.B == value.B)
                    {
                        SelectedIndex = i;
                        return;
                    }
                }

                AddColor(value);
                // After AddColor, _Colors.Count - 1 equals Items.Count - 2, the swatch just
                // inserted before "Custom...".
                SelectedIndex = _Colors.Count - 1;
            }
        }

        public void AddColor(Color c)
        {
            _Colors.Add(c);
            _Brushes.Add(new SolidBrush(c));
            // Inserting at Count - 1 keeps "Custom..." last and keeps item indexes aligned with
            // _Colors.
            Items.Insert(Items.Count - 1, "");
        }

        private void AddCustomColor()
        {
            ColorDialog dlg = new ColorDialog();
            dlg.Color = Color.Black;
            if (dlg.ShowDialog() == DialogResult.OK)
            {
                AddColor(dlg.Color);
                // Points _iSelected at the new swatch, which now sits just before "Custom...". If
                // the dialog is cancelled, _iSelected keeps the previous choice.
                _iSelected = Items.Count - 2;
            }
        }


        protected override void OnSelectedIndexChanged(System.EventArgs e)
        {
            if (SelectedIndex == Items.Count - 1)
            {
                AddCustomColor();
                // Setting SelectedIndex here re-enters this method through the else branch, so the
                // selection moves back onto a real colour and never stays on "Custom...".
                SelectedIndex = _iSelected;
            }
            else
            {
                _iSelected = SelectedIndex;
            }

            base.OnSelectedIndexChanged(e);
        }

        protected override void OnCreateControl()
        {
            // The list is refilled when the control is created. Any colours added after
            // construction but before creation are cleared at that point.
            FillDefaultColors();
        }

        private void Clear()
        {
            Items.Clear();
            _Colors.Clear();
            _Brushes.Clear();
        }
    }

    /// <summary>
    /// Static registry of the built-in schemes. Each public method calls CreateSchemes on first
    /// use, guarded by _bFirst.
    /// </summary>
    public class CVColorSchemes
    {
        private static System.Collections.ArrayList _Schemes = new System.Collections.ArrayList();
        private static bool _bFirst = true;

        public static System.Collections.ArrayList GetSchemeNames()
        {
            var names = new System.Collections.ArrayList();
            if (_bFirst)
                CreateSchemes();
            foreach (CVColorScheme scheme in _Schemes)
                names.Add(scheme.Name);
            return names;
        }
        public static System.Collections.ArrayList GetSchemes()
        {
            if (_bFirst)
                CreateSchemes();
            // Returns a new list, but it holds the same scheme objects, so changing a returned
            // scheme changes the registry's copy.
            return new System.Collections.ArrayList(_Schemes);
        }
        public static CVColorScheme FindMatch(CVColorScheme scheme)
        {
            if (_bFirst)
                CreateSchemes();

            foreach (CVColorScheme m in _Schemes)
            {
                if (m.Matches(scheme))
                    return m;
            }
            // Returns the first built-in scheme that Matches the argument. If none does, the
            // argument itself comes back, so callers always get a scheme.
            return scheme;
        }

        private static void CreateSchemes()
        {
            // Registers four schemes of 15 colours each. "Default" must stay at index 0, because
            // GetScheme falls back to it and CVColorScheme.GetColor asks for it by name.
            _Schemes.Add(new CVColorScheme("Default", Color.FromArgb(81, 121, 214), Color.FromArgb(102, 204, 102), Color.FromArgb(239, 47, 65), Color.FromArgb(255, 199, 0), Color.FromArgb(97, 189, 242), Color.FromArgb(255, 121, 0), Color.FromArgb(117, 136, 221), Color.FromArgb(47, 94, 140), Color.FromArgb(7, 186, 206), Color.FromArgb(186, 229, 92), Color.FromArgb(186, 24, 113), Color.FromArgb(255, 255, 204), Color.FromArgb(189, 230, 252), Color.FromArgb(199, 199, 199), Color.FromArgb(173, 168, 255)));
            _Schemes.Add(new CVColorScheme("Earth Tones", Color.FromArgb(102, 204, 102), Color.FromArgb(255, 199, 0), Color.FromArgb(255, 255, 204), Color.FromArgb(200, 154, 58), Color.FromArgb(239, 47, 65), Color.FromArgb(115, 30, 5), Color.FromArgb(227, 252, 167), Color.FromArgb(65, 130, 148), Color.FromArgb(186, 229, 92), Color.FromArgb(168, 168, 168), Color.FromArgb(245, 167, 51), Color.FromArgb(7, 186, 206), Color.FromArgb(47, 166, 117), Color.FromArgb(102, 102, 102), Color.FromArgb(255, 231, 132)));
            _Schemes.Add(new CVColorScheme("Pastel", Color.FromArgb(247, 196, 192), Color.FromArgb(181, 205, 212), Color.FromArgb(191, 224, 192), Color.FromArgb(223, 168, 255), Color.FromArgb(255, 210, 207), Color.FromArgb(168, 175, 255), Color.FromArgb(128, 159, 207), Color.FromArgb(255, 239, 176), Color.FromArgb(255, 232, 160), Color.FromArgb(245, 202, 149), Color.FromArgb(255, 216, 176), Color.FromArgb(239, 216, 191), Color.FromArgb(255, 215, 175), Color.FromArgb(223, 196, 144), Color.FromArgb(184, 216, 184)));
            _Schemes.Add(new CVColorScheme("Alt. Pastel", Color.FromArgb(255, 239, 143), Color.FromArgb(128, 159, 207), Color.FromArgb(160, 216, 191), Color.FromArgb(247, 180, 251), Color.FromArgb(255, 232, 160), Color.FromArgb(169, 175, 255), Color.FromArgb(128, 255, 128), Color.FromArgb(223, 176, 255), Color.FromArgb(245, 202, 149), Color.FromArgb(149, 173, 197), Color.FromArgb(191, 224, 192), Color.FromArgb(207, 135, 255), Color.FromArgb(255, 255, 175), Color.FromArgb(181, 205, 212), Color.FromArgb(143, 199, 160)));
            _bFirst = false;
        }

        public static CVColorScheme GetScheme(string sName)
        {
            if (_bFirst)
                CreateSchemes();
            // Names are compared in lower case, so "pastel" finds "Pastel". Unknown names return
            // the first scheme.
            sName = sName.ToLower();
            foreach (CVColorScheme cloop in _Schemes)
            {
                if (cloop.Name.ToLower() == sName)
                    return cloop;
            }
            return (CVColorScheme)(_Schemes[0]);
        }
    }

    /// <summary>
    /// Named, ordered list of colours used as a palette. Indexes past the end are still answered by
    /// GetColor.
    /// </summary>
    public class CVColorScheme
    {
        private System.Collections.ArrayList _Colors;
        private string _sName;

        public CVColorScheme()
        {
            _Colors = new System.Collections.ArrayList();
            _sName = "~TEMP";
        }

        public CVColorScheme(string sName)
        {
            _Colors = new System.Collections.ArrayList();
            _sName = sName;
        }

        public CVColorScheme(string sName, params Color[] colors)
        {
            _Colors = new System.Collections.ArrayList();
            foreach (var c in colors)
                _Colors.Add(c);
            _sName = sName;
        }

        /// <summary>
        /// Copies the given list, so later changes to the source list do not affect this scheme.
        /// </summary>
        public CVColorScheme(string sName, System.Collections.IList colors)
        {
            _Colors = new System.Collections.ArrayList(colors);
            _sName = sName;
        }

        public CVColorScheme Clone()
        {
            // Passing _Colors through the IList constructor gives the clone its own copy of the
            // colours.
            return new CVColorScheme("Copy of " + _sName, _Colors);
        }

        public string Name
        {
            get { return _sName; }
        }

        public Color GetColor(int iIndex)
        {
            if (iIndex < _Colors.Count)
                return (Color)(_Colors[iIndex]);

            // Schemes with more than 6 colours wrap around. With 15 colours, index 17 returns
            // colour 2. Smaller schemes borrow from "Default" instead, which has 15 colours and
            // wraps the same way.
            if (_Colors.Count > 6)
                return (Color)(_Colors[iIndex % _Colors.Count]);

            return CVColorSchemes.GetScheme("Default").GetColor(iIndex);
        }

        public void SetColor(int iIndex, Color value)
        {
            // Pads with Gray up to the requested index. For example, SetColor(5, c) on a 3-colour
            // scheme adds Gray at 3 and 4, then places c at 5.
            while (_Colors.Count <= iIndex)
                _Colors.Add(Color.Gray);
            _Colors[iIndex] = value;
        }

        public int Count
        {
            get { return _Colors.Count; }
        }

        /// <summary>
        /// Prefix match: true when every colour of the argument equals the colour at the same
        /// position here. An argument with fewer colours can therefore match, and an empty one
        /// matches any scheme. The comparison uses Color.Equals, which also tells named colours
        /// apart from equal ARGB values.
        /// </summary>
        public bool Matches(CVColorScheme scheme)
        {
            int i = 0;
            if (scheme._Colors.Count > _Colors.Count)
                return false;

            for (i = 0; i < scheme._Colors.Count; i++)
            {
                if (!((Color)(scheme._Colors[i])).Equals(_Colors[i]))
                    return false;
            }
            return true;
        }

        public void Clear()
        {
            _Colors.Clear();
        }
    }
}
