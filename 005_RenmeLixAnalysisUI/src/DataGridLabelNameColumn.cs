using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace RenmeLix.AnalysisUI
{
    /// <summary>
    /// A read-only text column of a DataGrid that shows a name or label, shortened with an ellipsis
    /// where it overflows. LabelNames maps each value to the text painted for it, so a caller can
    /// show the whole value as a tool tip where the two differ.
    /// </summary>
    public class DataGridLabelNameColumn : DataGridTextBoxColumn
    {
        private Hashtable _htLabelNames = new Hashtable();

        /// <summary>The owner (a form or forms manager) is not needed to paint.</summary>
        public DataGridLabelNameColumn(object owner)
        {
            this.ReadOnly = true;
        }

        public Hashtable LabelNames
        {
            get { return _htLabelNames; }
        }

        protected override void Edit(CurrencyManager source, int rowNum, Rectangle bounds, bool readOnly, string displayText, bool cellIsVisible)
        {
            // Labels are not edited in the grid.
        }

        protected override void Paint(Graphics g, Rectangle bounds, CurrencyManager source, int rowNum, Brush backBrush, Brush foreBrush, bool alignToRight)
        {
            string sValue = Convert.ToString(GetColumnValueAtRow(source, rowNum));
            string sPaint = sValue;
            Font font = this.DataGridTableStyle.DataGrid.Font;
            if (g.MeasureString(sPaint, font).Width > Width - 4)
            {
                while (sPaint.Length > 0 && g.MeasureString(sPaint + "...", font).Width > Width - 4)
                {
                    sPaint = sPaint.Substring(0, sPaint.Length - 1);
                }
                sPaint += "...";
            }
            _htLabelNames[sValue] = sPaint;
            g.FillRectangle(backBrush, bounds);
            Rectangle rect = bounds;
            rect.Offset(0, 2);
            rect.Height -= 2;
            g.DrawString(sPaint, font, foreBrush, RectangleF.FromLTRB(rect.Left, rect.Top, rect.Right, rect.Bottom));
        }
    }
}
