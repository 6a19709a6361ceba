/*
 * A DataGrid column style that paints each cell as plain text and, while a cell is being edited,
 * places one shared ComboBox over that cell. Edit loads the row's value into the box and
 * subscribes to its change events. Those events set the editing flag and notify the grid. Commit
 * writes the selected item, or the typed text, back to the row, while Abort drops the edit. Both
 * Commit and Abort unsubscribe the handlers that Edit attached.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace RenmeLix.AnalysisUI
{
	/// <summary>
	/// A DataGridTextboxColumn with a ComboBox instead of a textbox.
	/// </summary>
	
	public class DataGridComboboxColumn : DataGridColumnStyle
	{	
		/// <summary>
		/// One ComboBox serves every row of the column; SetDataGridInColumn moves it into whichever
		/// grid owns the column.
		/// </summary>
		protected ComboBox _cbx;
		/// <summary>
		/// Only the change handlers set this, so Commit writes back only after the user actually
		/// changed the selection or text.
		/// </summary>
		protected bool _bIsEditing;
		/// <summary>
		/// NotApplicable and Disabled exclude each other: setting either one to true clears the
		/// other.
		/// </summary>
		protected bool _bNA; // N/A
		protected bool _bDisabled;
		
		public DataGridComboboxColumn()
		{
			_cbx = new ComboBox();
			_cbx.Visible = false;
			_cbx.DropDownStyle = ComboBoxStyle.DropDownList;
		}

		public DataGridComboboxColumn(object[] Items):this()
		{
			_cbx.Items.AddRange(Items);
			MeasureItems();
		}

		public DataGridComboboxColumn(object datasource, string displaymember):this()
		{
			_cbx.DataSource = datasource;
			_cbx.DisplayMember = displaymember;
            MeasureItems();
		}
		
		/// <summary>
		/// Widens the dropdown to the widest item text plus 20 pixels, capped at 400, and never
		/// narrows it. For example, a widest item of 150.4 gives 170.4, which rounds to 170; a
		/// current DropDownWidth of 121 then becomes 170.
		/// </summary>
		public void MeasureItems()
		{
			string ItemText = null;
			Graphics g = null;
			SizeF s = new SizeF();
			double maxwidth = 0;
            g = _cbx.CreateGraphics();
            foreach (var Item in _cbx.Items)
			{
                    ItemText = Item.ToString();

				s = g.MeasureString(ItemText, _cbx.Font);
				if (s.Width > maxwidth)
				{
					maxwidth = s.Width;
				}

			}

			maxwidth += 20;
			if (maxwidth > 400)
			{
				maxwidth = 400;
			}
			if (Convert.ToInt32(maxwidth) > _cbx.DropDownWidth)
			{
				_cbx.DropDownWidth = Convert.ToInt32(maxwidth);
			}
			g.Dispose();
		}

		public bool NotApplicable
		{
			get
			{
				return _bNA;
			}
			set
			{
				_bNA = value;
				if (_bNA)
				{
					_bDisabled = false;
				}
			}
		}

		public bool Disabled
		{
			get
			{
				return _bDisabled;
			}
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
			get
			{
				return _cbx.DropDownStyle;
			}
			set
			{
				_cbx.DropDownStyle = value;
			}
		}

		public ComboBox ComboBox
		{
			get
			{
				return _cbx;
			}
		}

		protected override void Abort(int rowNum)
		{
			_bIsEditing = false;
			// Edit adds these handlers each time a visible cell is edited, so removing them here
			// and in Commit keeps them from stacking up.
			_cbx.SelectedValueChanged -= new EventHandler(CbxSelectedValueChanged);
			_cbx.TextChanged -= new EventHandler(CbxTextChanged);
			this.Invalidate();
		}

		protected override bool Commit(System.Windows.Forms.CurrencyManager dataSource, int rowNum)
		{
			// Empty bounds moves the box out of view without changing Visible.
			_cbx.Bounds = System.Drawing.Rectangle.Empty;
			
			_cbx.SelectedValueChanged -= new EventHandler(CbxSelectedValueChanged);
			_cbx.TextChanged -= new EventHandler(CbxTextChanged);

			if (_bIsEditing)
			{
				try
				{

					// With no selected item, for example when text was typed in an editable style,
					// the column stores the box's Text instead.
					object o = _cbx.SelectedItem;
					
					if (o == null)
					{
						o = _cbx.Text;
					}
					
					// A failure to write the value returns false, so the grid does not treat the
					// edit as committed.
					this.SetColumnValueAtRow(dataSource, rowNum, o);
				}
				catch (Exception)
				{
					return false;
				}
                _bIsEditing = false;
				this.Invalidate();
			}
			return true;
		}
		protected override void Edit(System.Windows.Forms.CurrencyManager dataSource, int rowNum, System.Drawing.Rectangle bounds, bool readOnly, string instantText, bool cellIsVisible)
		{
			// In these cases no handlers are attached, so _bIsEditing stays false and Commit
			// writes nothing.
			if ((readOnly) || (this.ReadOnly) || (_bNA) || (_bDisabled))
			{
				return;   // don't make cbx visible if readonly / na / disabled
			}
			object o = GetColumnValueAtRow(dataSource, rowNum);
			// The row value is loaded before the handlers are subscribed, so this assignment does
			// not count as a user edit.
			_cbx.SelectedItem = o;

			if (cellIsVisible)
			{
				MeasureItems();
				_cbx.Visible = true;
				// Insets the box by 2 pixels on each side: bounds at (10,50) sized 100x24 become
				// (12,52) sized 96x20.
				_cbx.Bounds = new Rectangle(bounds.X + 2, bounds.Y + 2, bounds.Width - 4, bounds.Height - 4);   // fill control without borders
				_cbx.SelectedValueChanged += new EventHandler(CbxSelectedValueChanged);
				_cbx.TextChanged += new EventHandler(CbxTextChanged);
			}
			else
			{
				_cbx.Visible = false;
			}
			if (_cbx.Visible)
			{
				this.DataGridTableStyle.DataGrid.Invalidate(bounds); // this will cause the datagrid to repaint
			}
		}
		protected override System.Drawing.Size GetPreferredSize(System.Drawing.Graphics g, object value)
		{
			// The preferred width is a fixed 100 pixels, whatever the value.
			return  new Size(100, _cbx.PreferredHeight + 4);   // make room for a 1-pixel border on top and bottom
		}

		protected override int GetMinimumHeight()
		{
			return _cbx.PreferredHeight + 4;
		}

		protected override int GetPreferredHeight(System.Drawing.Graphics g, object value)
		{
			return _cbx.PreferredHeight + 4; // make room for a 1-pixel border on top and bottom
		}
		protected override void Paint(System.Drawing.Graphics g, System.Drawing.Rectangle bounds, System.Windows.Forms.CurrencyManager dataSource, int rowNum)
		{
			Paint(g, bounds, dataSource, rowNum, false);
		}

		protected override void Paint(System.Drawing.Graphics g, System.Drawing.Rectangle bounds, System.Windows.Forms.CurrencyManager dataSource, int rowNum, bool alignToRight)
		{
			// Calls that pass no brushes paint with a red background and blue text.
			Paint(g, bounds, dataSource, rowNum, Brushes.Red, Brushes.Blue, alignToRight);
		}
		protected override void Paint(System.Drawing.Graphics g, System.Drawing.Rectangle bounds, System.Windows.Forms.CurrencyManager dataSource, int rowNum, System.Drawing.Brush backBrush, System.Drawing.Brush foreBrush, bool alignToRight)
		{
			
			object o = GetColumnValueAtRow(dataSource, rowNum);
			string s = null;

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

			// A read-only column always shows "*" on light gray, which overrides the N/A text.
			if (ReadOnly)
			{
				backBrush = Brushes.LightGray;
				s = "*";
			}
			g.FillRectangle(backBrush, r);
			// add a little indent to better align with the cbx
			r.Offset(0, 2);
			r.Height -= 2;
			g.DrawString(s, this.DataGridTableStyle.DataGrid.Font, foreBrush, RectangleF.FromLTRB(r.X, r.Y, r.Right, r.Bottom));

		}

		protected override void SetDataGridInColumn(DataGrid value)
		{
			base.SetDataGridInColumn(value);
			// The box must be a child control of the grid to appear over its cells, so it is first
			// detached from any earlier parent.
			if (_cbx.Parent != null)
			{
				_cbx.Parent.Controls.Remove(_cbx);
			}
			if (value != null)
			{
				value.Controls.Add(_cbx);
			}
		}

		protected virtual void CbxSelectedValueChanged(object sender, EventArgs e)
		{
			_bIsEditing = true;

			// This notifies the grid that the cell changed, so the grid later calls Commit for it.
			this.ColumnStartedEditing((Control) _cbx);
		}

		protected virtual void CbxTextChanged(object sender, EventArgs e)
		{
            _bIsEditing = true;

			this.ColumnStartedEditing((Control) _cbx);
		}
	}
}
