/*
 * A DataGrid column that draws each cell's value as text and, while a cell is edited, shows one
 * hidden ComboBox over that cell to pick the value. Edit places the combo and hooks its change
 * events. Those handlers mark the column as editing and notify the grid. Commit then writes the
 * selected item, or the typed text, back through the CurrencyManager, while Abort drops the edit.
 * SetDataGridInColumn must run first so the combo is a child of the grid and shares its binding
 * context.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;


namespace RenmeLix.BuildOut
{
    public class BODataGridComboBoxColumn : DataGridColumnStyle
    {
        /// <summary>
        /// One combo box serves every row of the column; it is moved over whichever cell is being
        /// edited.
        /// </summary>
        protected System.Windows.Forms.ComboBox _cbx;
        /// <summary>
        /// Set only by the change handlers, so Commit writes back only when the user actually
        /// changed the combo.
        /// </summary>
        protected bool _bIsEditing;
        protected bool _bNA;
        protected bool _bDisabled;

        public BODataGridComboBoxColumn()
        {
            _cbx = new System.Windows.Forms.ComboBox();
            _cbx.Visible = false;
            _cbx.DropDownStyle = ComboBoxStyle.DropDownList;
        }

        public BODataGridComboBoxColumn(Object[] Items) : this()
        {
            _cbx.Items.AddRange(Items);
            MeasureItems();
        }

        //use this constructor for combo boxes whose items are database connection objects
        public BODataGridComboBoxColumn(Object datasource, string displaymember) : this()
        {
            _cbx.DataSource = datasource;
            _cbx.DisplayMember = displaymember;
            MeasureItems();
        }

        /// <summary>
        /// Measures each item's ToString text (not DisplayMember text) in the combo's font, adds 20
        /// pixels of padding and caps the result at 400. For example, a widest item of 150.4 gives
        /// 170.4, which rounds to 170; a widest item of 500 is capped at 400.
        /// </summary>
        public void MeasureItems()
        {
            string stritem;
            Graphics graphics = null;
            SizeF maxsize;
            double maxwidth = 0;

            // A Graphics for the screen is enough here, because only text measurement is needed;
            // it is disposed at the end.
            graphics = Graphics.FromHwnd(IntPtr.Zero);

            foreach (Object item in _cbx.Items)
            {
                stritem = item.ToString();

                maxsize = new SizeF();
                maxsize = graphics.MeasureString(stritem, _cbx.Font);
                if (maxsize.Width > maxwidth)
                {
                    maxwidth = maxsize.Width;
                }
            }

            maxwidth = maxwidth + 20;
            if (maxwidth > 400)
            {
                maxwidth = 400;
            }
            //only resize the dropdown column if we're making it wider
            //not if we are making it narrower (to save space)
            if (Convert.ToInt32(maxwidth) > _cbx.DropDownWidth)
            {
                _cbx.DropDownWidth = Convert.ToInt32(maxwidth);
            }
            graphics.Dispose();
        }


        /// <summary>
        /// Setting NotApplicable true clears Disabled, so the two flags are never both set through
        /// these setters; setting it false leaves Disabled as it was.
        /// </summary>
        public bool NotApplicable
        {
            get { return _bNA; }
            set
            {
                _bNA = value;
                if (_bNA)
                {
                    _bDisabled = false;
                }
            }
        }

        //disabled cell cannot be edited
        public bool Disabled
        {
            get { return _bDisabled; }
            // Setting Disabled true clears NotApplicable; either flag makes Edit return without
            // showing the combo.
            set
            {
                _bDisabled = value;
                if (_bDisabled)
                {
                    _bNA = false;
                }
            }
        }
        public ComboBoxStyle DropDownStyle
        {
            set { _cbx.DropDownStyle = value; }
            get { return _cbx.DropDownStyle; }
        }

        public ComboBox ComboBox
        {
            get
            {
                return _cbx;
            }
        }

        /// <summary>
        /// Unhooking the handlers means later changes to the combo no longer mark the column as
        /// editing.
        /// </summary>
        protected override void Abort(int rowNum)
        {
            _bIsEditing = false;
            _cbx.SelectedValueChanged -= new EventHandler(CbxSelectedValueChanged);
            _cbx.TextChanged -= new EventHandler(CbxTextChanged);
            this.Invalidate();
        }

        /// <summary>
        /// Collapses the combo to an empty rectangle and unhooks its events before writing. It
        /// returns true in every case, even when the write throws.
        /// </summary>
        protected override bool Commit(CurrencyManager dataSource, int rowNum)
        {
            _cbx.Bounds = Rectangle.Empty;
            _cbx.SelectedValueChanged -= new EventHandler(CbxSelectedValueChanged);
            _cbx.TextChanged -= new EventHandler(CbxTextChanged);

            if (_bIsEditing)
            {
                try
                {
                    // A null SelectedItem means no list entry matches, so the raw text is stored
                    // instead.
                    Object o = _cbx.SelectedItem;
                    if (o == null) // for when DropDownStyle == DropDown and a new value is added
                        o = _cbx.Text;
                    SetColumnValueAtRow(dataSource, rowNum, o);

                }
                catch (Exception)
                {
                    //do nothing
                    //the original value in this cell will be retained
                }

                _bIsEditing = false;
                this.Invalidate();
            }

            return true;
        }

        protected override void Edit(System.Windows.Forms.CurrencyManager dataSource,
                                                                               int rowNum,
                                                                               Rectangle bounds,
                                                                               bool readOnly,
                                                                               string instantText,
                                                                               bool cellIsVisible)
        {
            if (readOnly || this.ReadOnly || _bNA || _bDisabled)
                return;

            // The current value is selected before the handlers are attached below, so this
            // assignment does not itself count as an edit.
            Object o = GetColumnValueAtRow(dataSource, rowNum);
            _cbx.SelectedItem = o;

            if (cellIsVisible)
            {
                // Measured again on each edit so that items added to a bound data source since
                // construction still widen the drop-down.
                MeasureItems();
                _cbx.Visible = true;
                // Insets the combo 2 pixels on every side: a 100x24 cell at (10,50) gives a combo
                // at (12,52) sized 96x20.
                _cbx.Bounds = new Rectangle(bounds.X + 2, bounds.Y + 2,
                    bounds.Width - 4, bounds.Height - 4);

                // Each Edit adds one pair of handlers, and Commit and Abort each remove that pair.
                _cbx.SelectedValueChanged += new EventHandler(this.CbxSelectedValueChanged);
                _cbx.TextChanged += new EventHandler(this.CbxTextChanged);

            }
            else
            {
                _cbx.Visible = false;
            }

            if (_cbx.Visible)
                this.DataGridTableStyle.DataGrid.Invalidate(bounds);
        }

        /// <summary>
        /// The +4 matches the 2-pixel inset above and below the combo used in Edit; the width is a
        /// fixed 100.
        /// </summary>
        protected override Size GetPreferredSize(Graphics g, object value)
        {
            return new Size(100, (_cbx.PreferredHeight + 4));
        }

        protected override int GetMinimumHeight()
        {
            return this._cbx.PreferredHeight + 4;
        }

        protected override int GetPreferredHeight(Graphics g, object value)
        {
            return _cbx.PreferredHeight + 4;
        }

        protected override void Paint(Graphics g, Rectangle bounds, CurrencyManager dataSource, int rowNum)
        {
            Paint(g, bounds, dataSource, rowNum, false);
        }


        protected override void Paint(Graphics g, Rectangle bounds, CurrencyManager dataSource, int rowNum, bool alignToRight)
        {
            // Without caller brushes, cells are drawn with a red background and blue text.
            Paint(g, bounds, dataSource, rowNum, System.Drawing.Brushes.Red, System.Drawing.Brushes.Blue, alignToRight);
        }

        protected override void Paint(Graphics g, Rectangle bounds, CurrencyManager dataSource, int rowNum, Brush backBrush, Brush foreBrush, bool alignToRight)
        {
            Object o = GetColumnValueAtRow(dataSource, rowNum);
            string s = null;
            // N/A wins over the stored value, and a null value prints as empty. ReadOnly below
            // overrides both, showing "*" on light gray.
            if (_bNA)
            {
                s = "N/A";
            }
            else if (o == null)
            {
                s = "";
            }
            else
            {
                s = o.ToString();
            }

            Rectangle r = bounds;

            if (this.ReadOnly)
            {
                backBrush = System.Drawing.Brushes.LightGray;
                s = "*";
            }

            g.FillRectangle(backBrush, r);

            // Moves the text 2 pixels down and shrinks the box by the same amount so it stays
            // inside the cell.
            r.Offset(0, 2);
            r.Height -= 2;

            g.DrawString(s, DataGridTableStyle.DataGrid.Font, foreBrush, RectangleF.FromLTRB(r.X, r.Y, r.Right, r.Bottom));
        }

        /// <summary>
        /// Moves the combo from its previous parent to the new grid; a null grid leaves it
        /// detached. Sharing the grid's BindingContext makes a data-bound combo use the same
        /// currency managers as the grid.
        /// </summary>
        protected override void SetDataGridInColumn(DataGrid value)
        {
            base.SetDataGridInColumn(value);
            if (_cbx.Parent != null)
            {
                this._cbx.Parent.Controls.Remove(_cbx);
            }

            if (value != null)
            {
                value.Controls.Add(_cbx);
                _cbx.BindingContext = value.BindingContext;
            }
        }

        /// <summary>
        /// Both events mark the edit and tell the grid the cell has changed, so that the grid will
        /// call Commit.
        /// </summary>
        protected virtual void CbxSelectedValueChanged(object sender, EventArgs e)
        {
            _bIsEditing = true;
            ColumnStartedEditing((Control)_cbx);
        }
        protected virtual void CbxTextChanged(object sender, EventArgs e)
        {
            _bIsEditing = true;
            ColumnStartedEditing((Control)_cbx);
        }
    }
}
