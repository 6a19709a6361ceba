using System;
using System.Windows.Forms;
using System.Drawing;
using System.Windows.Forms.VisualStyles;

namespace RenmeLix.AnalysisUI
{
    /// <summary>
    /// This is what the columns are. It creates and destroy cells
    /// </summary>
    public class CVDGVCustomCheckBoxColumn : DataGridViewCheckBoxColumn
    {
        private bool _twoClickState;
        private bool _hideCellIfDisabled;

        /// <summary>
        /// constructor
        /// </summary>
        public CVDGVCustomCheckBoxColumn() : base()
        {
            // The template must be in place before TwoClickState is set, because that setter casts
            // CellTemplate.
            this.CellTemplate = new CVDGVCustomCheckBoxCell();
            TwoClickState = true;

        }

        /// <summary>
        /// set all cells to regular state for normal two click toggle behavoir
        /// </summary>
        public bool TwoClickState
        {
            get { return _twoClickState; }
            set 
            { 
                // Only the template changes, so only rows created from it later pick up the new
                // setting. Cells already in the grid keep their own value.
                _twoClickState = value;
                ((CVDGVCustomCheckBoxCell)(this.CellTemplate)).TwoClickState = value;
            }
        }
        /// <summary>
        /// set all cells to hide cell if disabled
        /// </summary>
        public bool HideCellIfDisabled
        {
            get { return _hideCellIfDisabled; }
            set
            { 
                _hideCellIfDisabled = value;

                ((CVDGVCustomCheckBoxCell)(this.CellTemplate)).HideIfDisabled = value;
            }
        }
    }
    /// <summary>
    /// Adds a semi transparent check box (to look like itis disabled) to the datagridview cell
    /// </summary>
    public class CVDGVCustomCheckBoxCell : DataGridViewCheckBoxCell
    {
        private bool _enabled; // whether to use s tandard behavoir or draw a semi transparent checkbox looking thing
        private bool _twoClickState; // something like tri state but with 2 clicks (so not in every case, depending on what is in the indeterminate column
        private bool _hideDisabled; // when false, overlays the check box that looks semi disabked and covers the underlying one

        public CVDGVCustomCheckBoxCell()
            : base()
        {
            _enabled = true; 
            _twoClickState = true; 
            _hideDisabled = false; 
        }

        /// <summary>
        /// The three flags are copied by hand because the base Clone knows nothing about them.
        /// </summary>
        public override object Clone()
        {
            CVDGVCustomCheckBoxCell c =
                base.Clone() as CVDGVCustomCheckBoxCell;
            c.Enabled = _enabled;
            c.TwoClickState = _twoClickState;
            c.HideIfDisabled = _hideDisabled;
            return c;
        }

        #region Properties

        /// <summary>
        /// true for standard behavior, false for semi-transparent box overlay
        /// </summary>
        public Boolean Enabled
        {
            get
            {
                return _enabled;
            }
            set
            {
                _enabled = value;
            }
        }

        /// <summary>
        /// true for user to toggle between checked and unchecked only, ignoring indeterminate behavoir as a
        /// toggler, false to toggl between undefined, checked, unchecked when the checkbox is clicked on
        /// </summary>
        public Boolean TwoClickState
        {
            get
            {
                return _twoClickState;
            }
            set
            {
                _twoClickState = value;
            }
        }
        /// <summary>
        /// when true will not paint the the second translucent check box, false will paint the box after painting the real check box
        /// </summary>
        public Boolean HideIfDisabled
        {
            get
            {
                return _hideDisabled;
            }
            set
            {
                _hideDisabled = value;
            }
        }
        #endregion
        #region Tools
             protected override void Paint(Graphics graphics, Rectangle clipBounds, Rectangle cellBounds, int rowIndex,
            DataGridViewElementStates elementState, object value,
            object formattedValue, string errorText,
            DataGridViewCellStyle cellStyle,
            DataGridViewAdvancedBorderStyle advancedBorderStyle,
            DataGridViewPaintParts paintParts)
        {
            if (_enabled) // just paint like a regular classb
            {
                base.Paint(graphics, clipBounds, cellBounds, rowIndex, elementState,
                   value, formattedValue, errorText, cellStyle,
                   advancedBorderStyle, paintParts);
            }
            else
            {
                // we've got to mimic paint with some alterations
                if ((paintParts & DataGridViewPaintParts.Background) ==
                    DataGridViewPaintParts.Background)
                {
                    // The selection color follows the row's selected state, not the cell's own
                    // state.
                    SolidBrush cellBackground;
                    if (this.OwningRow.Selected)
                        cellBackground = new SolidBrush(cellStyle.SelectionBackColor);
                    else
                        cellBackground = new SolidBrush(cellStyle.BackColor);
                    graphics.FillRectangle(cellBackground, cellBounds);
                    cellBackground.Dispose();
                }

                // Paint the cell borders.
                if ((paintParts & DataGridViewPaintParts.Border) ==
                    DataGridViewPaintParts.Border)
                {
                    PaintBorder(graphics, clipBounds, cellBounds, cellStyle, advancedBorderStyle);
                }

                // When hidden, a disabled cell shows only its background and border, with no check
                // box at all.
                if (!_hideDisabled)
                { // box content
                    CheckBoxState state;

                    // for this we overlay an extra check box, translucent when disabled
                    bool val = true;
                    // "True" and "False" parse directly. CheckState names do not, so they take the
                    // CheckState branch, where Indeterminate draws as checked. Any other value
                    // that does not parse draws unchecked, because TryParse leaves val false.
                    if ((!Boolean.TryParse(Convert.ToString(value), out val)) && (value is CheckState))
                    { // okay, the only time this fails is if it's a CheckState
                        val = ((CheckState)value == CheckState.Unchecked ? false : true);
                    }
                    if (val)
                        state = CheckBoxState.CheckedDisabled;
                    else
                        state = CheckBoxState.UncheckedDisabled;

                    // The glyph is centered inside the cell minus its borders. For example, an
                    // inner width of 60 and a glyph width of 13 gives an X offset of 30 - 6 = 24.
                    Rectangle adjBounds = cellBounds;
                    Rectangle borders = BorderWidths(advancedBorderStyle);
                    adjBounds.X += borders.X;
                    adjBounds.Y += borders.Y;
                    adjBounds.Height -= borders.Height;
                    adjBounds.Width -= borders.Width;
                    Point pt = new Point();
                    Size sz = CheckBoxRenderer.GetGlyphSize(graphics, state);
                    pt.X = adjBounds.X + (adjBounds.Width / 2) - (sz.Width / 2);
                    pt.Y = adjBounds.Y + (adjBounds.Height / 2) - (sz.Height / 2);
                    CheckBoxRenderer.DrawCheckBox(graphics, pt, state);
                }
            }
        }
        /// <summary>
        /// With ThreeState on and two-click mode, any value other than Checked, including
        /// Indeterminate, becomes Checked. Checked becomes Unchecked, so a click never lands on
        /// Indeterminate.
        /// </summary>
        protected override void OnContentClick(DataGridViewCellEventArgs e)
        {
            // toggle between checked and unchecked only regardless of the waypoint check box property
            if (!_enabled)
                return;
            if ((ThreeState) && (_twoClickState))
            {
                if ((this.Value is CheckState && (CheckState)this.Value == CheckState.Checked) || (this.Value is bool && (bool)this.Value))
                    this.Value = CheckState.Unchecked;
                else
                    this.Value = CheckState.Checked;
                // Raised here so CellValueChanged listeners see the value set above.
                RaiseCellValueChanged(e);
            }
            base.OnContentClick(e);
        }
        #endregion
    }
}
