/*
 * Edits a calculation as a vertical stack of CalculationRow controls, one per operand. The rows
 * sit inside pnlCalculations, which VScroll moves up and down within the clipping pnlScroll.
 * Setting Calculation splits the string with a regular expression into one row per operand, and
 * reading it joins each row's text with spaces in list order. _Rows is the shared list that
 * layout, selection and removal walk; Row_SelectedChanged keeps a single row selected, and Remove
 * acts on that row. Row edits and added rows are passed outward through CalculationChanged.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Text.RegularExpressions;

using RenmeLix.Utility;
using RenmeLix.Analysis;

namespace RenmeLix.AnalysisUI
{
	public class CalculationPanel : System.Windows.Forms.UserControl
	{
		public delegate void CalculationChangedEventHandler(object sender, EventArgs e);
		public event CalculationChangedEventHandler CalculationChanged;

		private string _sLayer;
		private RenmeLix.Analysis.ICVAnalysis _Analysis;
		private System.ComponentModel.IContainer components;
		internal System.Windows.Forms.Button btnAdd;
		internal System.Windows.Forms.Button btnRemove;
		internal System.Windows.Forms.Panel pnlScroll;
		internal System.Windows.Forms.VScrollBar VScroll;

		/// <summary>
		/// Rows in display order; this order is both the operand order in the Calculation string
		/// and the top-to-bottom order LayoutRows stacks them in.
		/// </summary>
		private ArrayList _Rows = ArrayList.Synchronized(new ArrayList());
		internal System.Windows.Forms.Panel pnlCalculations;
		/// <summary>
		/// Fixed height given to each row in AddRow, also used to count the visible rows and to
		/// turn scroll positions into pixels.
		/// </summary>
		private int _iRowHeight = 31;

		public CalculationPanel(RenmeLix.Analysis.ICVAnalysis analysis)
		{
			_Analysis = analysis;
			InitializeComponent();
		}

		protected override void Dispose(bool disposing)
		{
			// Rows are removed first so each one is unhooked from this panel's handlers and
			// disposed before the base control tears down its children.
			ClearRows();
            if (disposing && components != null)
            {
                components.Dispose();
            }
			base.Dispose(disposing);
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.btnAdd = new System.Windows.Forms.Button();
			this.btnRemove = new System.Windows.Forms.Button();
			this.pnlScroll = new System.Windows.Forms.Panel();
			this.pnlCalculations = new System.Windows.Forms.Panel();
			this.VScroll = new System.Windows.Forms.VScrollBar();
			this.pnlScroll.SuspendLayout();
			this.SuspendLayout();
			// 
			// btnAdd
			// 
			this.btnAdd.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right));
			this.btnAdd.BackColor = System.Drawing.SystemColors.Control;
			this.btnAdd.Location = new System.Drawing.Point(328, 4);
			this.btnAdd.Name = "btnAdd";
			this.btnAdd.Size = new System.Drawing.Size(66, 23);
			this.btnAdd.TabIndex = 12;
			this.btnAdd.Text = "Add Line";
			// 
			// btnRemove
			// 
			this.btnRemove.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right));
			this.btnRemove.BackColor = System.Drawing.SystemColors.Control;
			this.btnRemove.Location = new System.Drawing.Point(328, 32);
			this.btnRemove.Name = "btnRemove";
			this.btnRemove.Size = new System.Drawing.Size(66, 23);
			this.btnRemove.TabIndex = 13;
			this.btnRemove.Text = "Remove";
			// 
			// pnlScroll
			// 
			this.pnlScroll.Anchor = (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.pnlScroll.Controls.AddRange(new System.Windows.Forms.Control[] {
																					this.pnlCalculations});
			this.pnlScroll.Name = "pnlScroll";
			this.pnlScroll.Size = new System.Drawing.Size(304, 132);
			this.pnlScroll.TabIndex = 14;
			// 
			// pnlCalculations
			// 
			this.pnlCalculations.Name = "pnlCalculations";
			this.pnlCalculations.Size = new System.Drawing.Size(304, 104);
			this.pnlCalculations.TabIndex = 0;
			// 
			// VScroll
			// 
			this.VScroll.Anchor = (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.VScroll.Enabled = false;
			this.VScroll.LargeChange = 1;
			this.VScroll.Location = new System.Drawing.Point(304, 0);
			this.VScroll.Name = "VScroll";
			this.VScroll.Size = new System.Drawing.Size(17, 132);
			this.VScroll.TabIndex = 15;
			// 
			// CalculationPanel
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.VScroll,
																		  this.pnlScroll,
																		  this.btnAdd,
																		  this.btnRemove});
			this.Name = "CalculationPanel";
			this.Size = new System.Drawing.Size(400, 132);
			this.pnlScroll.ResumeLayout(false);
			this.ResumeLayout(false);
			this.VScroll.ValueChanged += new System.EventHandler(this.VScroll_ValueChanged);
			this.btnRemove.Click += new System.EventHandler(this.btnRemove_Click);
			this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);

		}
		#endregion

		/// <summary>
		/// Gets the layer from which attributes will be populated.
		/// </summary>
		public string LayerName
		{
			get{return _sLayer;}
			set{_sLayer = value;}
		}

		/// <summary>
		/// Gets or sets the calculation string.
		/// </summary>
		public string Calculation
		{
			get
			{
				string s = "";
				// Example: rows holding " 5" and "+ [ Attribute:Area ]" give " 5 + [
				// Attribute:Area ]"; an empty panel gives an empty string.
				lock (_Rows.SyncRoot)
				{
					foreach(CalculationRow cr in _Rows)
					{
						if (s.Length == 0)
							s = cr.Calculation;
						else
							s = s + " " + cr.Calculation;
					}//foreach															
				}//lock
				return(s);
			}
			set{SetRows(value);}
		}

		/// <summary>
		/// Gets the RenmeLix analysis associated with this panel.
		/// </summary>
		private RenmeLix.Analysis.ICVAnalysis Analysis
		{
			get{return _Analysis;}
		}

		/// <summary>
		/// Sets an existing calculation string for editing.
		/// </summary>
		/// <param name="sCalc">Calculation string.</param>
		private void SetRows(string sCalc)
		{
			//Place rows in an array list
			ArrayList o = new ArrayList();
			// Each match is one operand with any leading " op " prefix: for "[ Attribute:A ] + 2 *
			// -3" the matches are "[ Attribute:A ]", " + 2" and " * -3". Text outside these
			// patterns produces no row.
			Regex myReg = new Regex(@"(( [\+\-\*\/] )*\[[^\]]+\])|(( [\+\-\*\/] )*\-?[0123456789\.][^\s]*)");//matches attribute/assumption/constant sentences
			ClearRows();
			foreach (Match myMatch in myReg.Matches(sCalc))
				o.Add(myMatch.Value);

			//Build each row
			foreach (string sRow in o)
			{
				CalculationRow row = new CalculationRow(this.Analysis);
				row.LayerName = _sLayer;
				row.Calculation = sRow;
				this.AddRow(row);
			}
			// Selecting the first row also deselects every other row through Row_SelectedChanged.
			if (_Rows.Count > 0)
				((CalculationRow)_Rows[0]).Selected = true;
		}//SetRows()

		/// <summary>
		/// Updates the layout of calculation rows.
		/// </summary>
		private void LayoutRows()
		{
			int iMax = 0, iTop = 0;
			pnlCalculations.Width = pnlScroll.Width;
			foreach (CalculationRow row in _Rows)
			{
				// The top row never carries an operator, so after a removal the new first row
				// loses its operator.
				if (iTop == 0)
					row.Operator = ecv_CalculationOperator.None;

				row.Width = pnlCalculations.Width;
				row.Top = iTop;
				iTop = iTop + row.Height;
			}
			pnlCalculations.Height = iTop;
			
			// Number of whole rows that fit: with the designer height of 132 and row height 31
			// this is 4, so a fifth row enables the scrollbar with Maximum 1.
			iMax = Convert.ToInt32(Math.Floor((double)pnlScroll.Height / (double)_iRowHeight));
			if (_Rows.Count > iMax)
			{
				int iMore = _Rows.Count - iMax;
				// The current position is clamped before Maximum shrinks, so Value never ends up
				// past it.
				if (VScroll.Value.CompareTo(iMore) > 0)
					VScroll.Value = iMore;
				VScroll.Maximum = iMore;
				VScroll.Enabled = true;
			}
			else
			{
				// Resetting both Value and Top keeps the rows at the top when they all fit.
				VScroll.Value = 0;
				pnlCalculations.Top = 0;
				VScroll.Enabled = false;
			}
		}//LayoutRows()

		/// <summary>
		/// Clears calculation editor and starts fresh.
		/// </summary>
		public void ClearRows()
		{
			// Each RemoveRow call removes the selected row and selects a neighbour, so the loop
			// drains the list one row at a time.
			while(_Rows.Count > 0)
				this.RemoveRow();
		}//ClearRows()

		/// <summary>
		/// Removes selected calculation row.
		/// </summary>
		private void RemoveRow()
		{
			CalculationRow rowSelected = null;
			int iIndex = 0;
			lock(_Rows.SyncRoot)
			{
				// If several rows report Selected, the last one in the list wins.
				foreach(CalculationRow cr in _Rows)
				{
					if (cr.Selected)
						rowSelected = cr;
				}//foreach
			}//lock
			if (rowSelected != null)
			{
				// Handlers are detached before disposal so the removed row can no longer raise
				// events into this panel.
				rowSelected.SelectedChanged -= new CalculationRow.SelectedChangedEventHandler(this.Row_SelectedChanged);
				rowSelected.CalculationChanged -= new CalculationRow.CalculationChangedEventHandler(this.Row_CalculationChanged);
				iIndex = _Rows.IndexOf(rowSelected);
				_Rows.Remove(rowSelected);
				pnlCalculations.Controls.Remove(rowSelected);
				rowSelected.Dispose();
				this.LayoutRows();
				
				// Selection moves to the row above the removed one, or to the new first row when
				// the top row was removed.
				if (_Rows.Count > 0)
				{
					if (iIndex > 0)
						((CalculationRow)_Rows[iIndex - 1]).Selected = true;
					else
						((CalculationRow)_Rows[0]).Selected = true;
				}
			}
			// With one row left Remove is disabled; AddRow enables it again once there are two.
			if (_Rows.Count == 1)
				btnRemove.Enabled = false;
		}//RemoveRow()

		/// <summary>
		/// Adds calculation row.
		/// </summary>
		/// <param name="row"></param>
		private void AddRow(CalculationRow row)
		{
			row.Size = new Size(pnlCalculations.Width, _iRowHeight);
			row.CalculationChanged += new CalculationRow.CalculationChangedEventHandler(this.Row_CalculationChanged);
			row.SelectedChanged += new CalculationRow.SelectedChangedEventHandler(this.Row_SelectedChanged);
			pnlCalculations.Controls.Add(row);		
			// Rows built by SetRows already carry a layer; new rows inherit the panel's layer.
			if (row.LayerName == null)
				row.LayerName = _sLayer;		
			_Rows.Add(row);
			LayoutRows();
			if (_Rows.Count > 1)
				btnRemove.Enabled = true;
			if (CalculationChanged != null)
				CalculationChanged(this, EventArgs.Empty);
		}//AddRow()

		public void NewRow()
		{
			CalculationRow row = new CalculationRow(this.Analysis);
			this.AddRow(row);
			// The count already includes the new row, so any row after the first defaults to Add.
			if (_Rows.Count > 1)
				row.Operator = ecv_CalculationOperator.Add;
			else
				row.Operator = ecv_CalculationOperator.None;	
			row.Selected = true;
		}//NewRow()

		/// <summary>
		/// Ensures the specified row is visible.
		/// </summary>
		/// <param name="iRow">Index (0-based) of the row to make visible.</param>
		private void EnsureVisible(int iRow)
		{
			// Scrolls up when the row is above the visible window, and clamps the new value to the
			// scrollbar range when the row is below it.
			int iMax = Convert.ToInt32(Math.Floor((double)pnlScroll.Height / (double)_iRowHeight));
			if (iRow < VScroll.Value)
				VScroll.Value = iRow;
			else
				if (iRow >= VScroll.Value + iMax)
				VScroll.Value = Math.Max(VScroll.Minimum, Math.Min(VScroll.Maximum, VScroll.Value + iRow - 3));
		}//EnsureVisible()
		

		/// <summary>
		/// Handles CalculationRow.CalculationChanged event.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void Row_CalculationChanged(object sender, EventArgs e)
		{
			if (CalculationChanged != null)
				CalculationChanged(this, EventArgs.Empty);
		}//Row_CalculationChanged()

		/// <summary>
		/// Handles CalculationRow.SelectedChanged event.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void Row_SelectedChanged(object sender, EventArgs e)
		{
			CalculationRow selectedRow = (CalculationRow)sender;
			// Deselection events are ignored, so clearing the other rows' Selected below raises
			// their SelectedChanged without recursing further; rows not yet in _Rows are ignored
			// too.
			if (selectedRow.Selected && _Rows.Contains(selectedRow))
			{
				lock(_Rows.SyncRoot)
				{
					foreach(CalculationRow row in _Rows)
					{
						selectedRow = row;
						//Deselect all other rows, but not current row...
						if (row != sender)
							row.Selected = false;
					}//foreach
				}//lock
				EnsureVisible(_Rows.IndexOf(sender));
			}//if
		}//Row_SelectedChanged()

		protected override void OnSizeChanged(EventArgs e)
		{
			// Row widths and the visible row count depend on the panel size, so layout is redone
			// first.
			this.LayoutRows();
			base.OnSizeChanged (e);
		}//OnSizeChanged()

		private void VScroll_ValueChanged(object sender, System.EventArgs e) {
			// Each scroll step moves the row panel up by one row height, e.g. Value 2 sets Top to
			// -62.
			pnlCalculations.Top = - (VScroll.Value * _iRowHeight);
		}//VScroll_ValueChanged()

		private void btnRemove_Click(object sender, System.EventArgs e) {
			this.RemoveRow();
		}

		private void btnAdd_Click(object sender, System.EventArgs e) {
			this.NewRow();
		}
	}//CalculationPanel
}//RenmeLix.AnalysisUI
