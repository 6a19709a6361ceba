using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace RenmeLix.CommonImpacts
{
	/// <summary>
	/// Read-only layer name cell. A name too long for the cell is cut and ends in "...";
	/// LayerNames maps each painted name to the text shown, so the wizard can show the whole
	/// name as a tooltip where they differ.
	/// </summary>
	public class DataGridLayerNameColumn : DataGridTextBoxColumn
	{
		private Hashtable _layerNames = new Hashtable();

		public DataGridLayerNameColumn()
		{
			ReadOnly = true;
		}

		public Hashtable LayerNames { get { return _layerNames; } }

		protected override void Edit(CurrencyManager source, int rowNum, Rectangle bounds, bool readOnly, string instantText, bool cellIsVisible)
		{
		}

		protected override void Paint(Graphics g, Rectangle bounds, CurrencyManager source, int rowNum, Brush backBrush, Brush foreBrush, bool alignToRight)
		{
			string sName = Convert.ToString(GetColumnValueAtRow(source, rowNum));
			Font font = DataGridTableStyle.DataGrid.Font;
			string sShown = sName;
			while (sShown.Length > 0 && g.MeasureString(sShown + (sShown == sName ? "" : "..."), font).Width > bounds.Width - 2)
			{
				sShown = sShown.Substring(0, sShown.Length - 1);
			}
			if (sShown != sName)
			{
				sShown += "...";
			}
			_layerNames[sName] = sShown;
			g.FillRectangle(backBrush, bounds);
			g.DrawString(sShown, font, foreBrush, bounds.X + 1, bounds.Y + 2);
		}
	}

	/// <summary>
	/// Where condition of a layer row, typed into the cell.
	/// </summary>
	public class DataGridWhereClauseColumn : DataGridTextBoxColumn
	{
		private RenmeLix.Analysis.ICVFormsManager _FormsMgr;
		private ToolTip _toolTip;

		public DataGridWhereClauseColumn(RenmeLix.Analysis.ICVFormsManager formsMgr, ToolTip toolTip)
		{
			_FormsMgr = formsMgr;
			_toolTip = toolTip;
		}
	}

	/// <summary>
	/// Proximity of a sensitive-lands row; rows whose layer has no valid geometry are gray and
	/// not edited.
	/// </summary>
	public class DataGridBufferColumn : DataGridTextBoxColumn
	{
		protected override void Edit(CurrencyManager source, int rowNum, Rectangle bounds, bool readOnly, string instantText, bool cellIsVisible)
		{
			if (((CILayerItem)source.List[rowNum]).GeometryIsValid)
				base.Edit(source, rowNum, bounds, readOnly, instantText, cellIsVisible);
		}

		protected override void Paint(Graphics g, Rectangle bounds, CurrencyManager source, int rowNum, Brush backBrush, Brush foreBrush, bool alignToRight)
		{
			if (!((CILayerItem)source.List[rowNum]).GeometryIsValid)
				backBrush = Brushes.LightGray;
			base.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight);
		}
	}

	/// <summary>
	/// Units of a sensitive-lands row's proximity, chosen from the units offered.
	/// </summary>
	public class DataGridBufferUnitsColumn : RenmeLix.AnalysisUI.DataGridComboboxColumn
	{
		public DataGridBufferUnitsColumn(object[] units) : base(units)
		{
		}
	}
}
