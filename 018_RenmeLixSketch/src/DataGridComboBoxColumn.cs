using System;
using System.Drawing;
using System.Windows.Forms;

namespace RenmeLix.Sketch
{
    /// <summary>
    ///  A Windows DataGridColumnStyle subclass that allows choosing strings from 
    /// a drop down list in place in the cell. Can be either a true combo 
    /// or can be a find-as-you-type entry mode. 
    /// </summary>
    public class DataGridComboBoxColumn : DataGridColumnStyle
    {
        private ComboBox cbo;
        private bool _Editing;

        /// <summary>
        /// default ctor
        /// </summary>
        public DataGridComboBoxColumn()
        {
            cbo = new ComboBox();
            cbo.Visible = false;
            cbo.DropDownStyle = ComboBoxStyle.DropDownList;
        }

        /// <summary>
        /// ctor that takes a list of items to populate the combo with.
        /// </summary>
        /// <param name="items"></param>
        public DataGridComboBoxColumn(object[] items)
            : this()
        {
            cbo.Items.AddRange(items);
            MeasureItems();
        }

        /// <summary>
        /// Gets or sets the combo's drop down style, which enables 
        /// the control's find-as-you-type feature (DropDown) 
        /// or disables it (DropDownList).
        /// </summary>
        public ComboBoxStyle DropDownStyle
        {
            get { return cbo.DropDownStyle; }
            set { cbo.DropDownStyle = value; }
        }

        /// <summary>
        /// expose the combobox so that consumers can add event handlers, etc..
        /// </summary>
        public ComboBox Combo
        {
            get { return cbo; }
        }

        /// <summary>
        /// This method calculates the widest item in the combolist
        /// and sets the drop down such that it does not truncate
        /// any items.
        /// </summary>
        private void MeasureItems()
        {
            string s;
            Graphics g;
            SizeF sf;

            double n = 0;

            // This creates the combo's window handle if it does not exist yet. The measuring uses
            // the combo's font, not the grid's.
            g = cbo.CreateGraphics();
            foreach (object i in cbo.Items)
            {
                s = i.ToString();
                sf = g.MeasureString(s, cbo.Font);
                if (sf.Width > n)
                {
                    n = sf.Width;
                }

            }
            g.Dispose();
            // 20 pixels are added beyond the widest text. The result is capped at 400 and never
            // less than the combo's own width. For example, a widest item of 150 gives 170, and
            // one of 500 gives 400.
            n += 20;
            if (n > 400)
            {
                n = 400;
            }


            if ((int)n < cbo.Width)
            {
                n = cbo.Width;
            }
            // The drop-down width only ever grows, so measuring items again never narrows it.
            if ((int)n > cbo.DropDownWidth)
            {
                cbo.DropDownWidth = (int)n;
            }


        }

        /// <summary>
        /// keep track of the fact that the user has changed the value
        /// of the cell, although the actual change to the datagrid does 
        /// not occur until the edit is committed
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void cbo_SelectedValueChanged(object sender, EventArgs e)
        {
            _Editing = true;
            ColumnStartedEditing(cbo);
        }

        private void cbo_TextChanged(object sender, EventArgs e)
        {
            _Editing = true;
            ColumnStartedEditing(cbo);
        }

        protected override void Abort(int rowNum)
        {
            _Editing = false;
            cbo.SelectedValueChanged -= new EventHandler(cbo_SelectedValueChanged);
            cbo.TextChanged -= new EventHandler(cbo_TextChanged);
            Invalidate();

        }

        protected override bool Commit(CurrencyManager dataSource, int rowNum)
        {
            // The combo is shrunk to nothing, not hidden, so the next Edit can show it again just
            // by setting Bounds.
            cbo.Bounds = Rectangle.Empty;
            // Handlers are attached on each visible Edit and detached here and in Abort. Without
            // this pairing, every Edit would add another copy of each handler.
            cbo.SelectedValueChanged -= new EventHandler(cbo_SelectedValueChanged);
            cbo.TextChanged -= new EventHandler(cbo_TextChanged);
            bool committed = true;
            // Both handlers set the flag, so any change since the last Edit is written back. An
            // edit with no change writes nothing and the row keeps its value.
            if (_Editing)
            {
                try
                {
                    // SelectedValue is null unless the combo is bound with a ValueMember, and in
                    // DropDown mode a typed entry need not match any item. In either case the
                    // visible text is stored instead.
                    object v = cbo.SelectedValue;
                    if (v == null)
                    {
                        v = cbo.Text;
                    }
                    SetColumnValueAtRow(dataSource, rowNum, v);

                }
                catch
                {
                    committed = false;
                }
                // The flag is cleared even when the write fails, so the next commit does not retry
                // a stale value; the failure is reported to the grid as an edit not committed.
                _Editing = false;

                Invalidate();
            }
            return committed;
        }

        protected override void Edit(CurrencyManager source, int rowNum, Rectangle bounds, bool readOnly, string instantText,
           bool cellIsVisible)
        {
            // A read-only column or cell opens no editor. No handlers are attached, so the next
            // Commit writes nothing.
            if (ReadOnly | readOnly)
            {
                return;
            }

            object v = GetColumnValueAtRow(source, rowNum);
            // If the stored value is not among the items, the combo shows no selection.
            cbo.SelectedItem = v;

            if (cellIsVisible)
            {
                MeasureItems();
                cbo.Visible = true;
                // The combo is inset 2 pixels on every side so the cell's grid lines stay visible.
                cbo.Bounds = new Rectangle(bounds.X + 2, bounds.Y + 2, bounds.Width - 4, bounds.Height - 4);
                cbo.SelectedValueChanged += new EventHandler(cbo_SelectedValueChanged);
                cbo.TextChanged += new EventHandler(cbo_TextChanged);

            }
            else
            {
                cbo.Visible = false;
            }

            if (cbo.Visible)
                DataGridTableStyle.DataGrid.Invalidate(bounds);
        }

        protected override int GetMinimumHeight()
        {
            // 4 pixels make room for the 2-pixel inset above and below the combo.
            return cbo.PreferredHeight + 4;
        }

        protected override int GetPreferredHeight(Graphics g, object value)
        {
            return cbo.PreferredHeight + 4;
        }

        protected override Size GetPreferredSize(Graphics g, object value)
        {
            return new Size(100, cbo.PreferredHeight + 4);
        }

        protected override void Paint(Graphics g, Rectangle bounds, CurrencyManager source, int rowNum)
        {
            Paint(g, bounds, source, rowNum, false);
        }

        protected override void Paint(Graphics g, Rectangle bounds, CurrencyManager source, int rowNum, bool alignToRight)
        {
            Paint(g, bounds, source, rowNum, Brushes.Red, Brushes.Blue, alignToRight);
        }

        protected override void Paint(Graphics g, Rectangle bounds,
          CurrencyManager source, int rowNum,
          Brush backBrush, Brush foreBrush,
          bool alignToRight)
        {
            Rectangle r = bounds;
            string s = Convert.ToString(GetColumnValueAtRow(source, rowNum));

            g.FillRectangle(backBrush, r);
            // The text is drawn 2 pixels lower so it sits near where the combo text appears during
            // an edit.
            r.Offset(0, 2);
            r.Height -= 2;
            g.DrawString(s, DataGridTableStyle.DataGrid.Font, foreBrush,
              RectangleF.FromLTRB(r.X, r.Y, r.Right, r.Bottom));

        }

        protected override void SetDataGridInColumn(DataGrid value)
        {
            base.SetDataGridInColumn(value);
            // The combo is moved so it is a child of the current grid only. It is removed from any
            // earlier parent first, and with no grid it stays detached.
            if (cbo.Parent != null)
            {
                cbo.Parent.Controls.Remove(cbo);
            }
            if (value != null)
            {
                value.Controls.Add(cbo);
            }
        }

    }
}
