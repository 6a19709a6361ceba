/*
 * Builds a fixed dialog around a caller's Form. The constructor sets the form's frame and puts in
 * a two-column table for fields and a bottom strip holding Cancel and OK. The caller then calls
 * Add once per field, in display order, and calls Done last; Done sizes the form from the row
 * heights and resumes the layout the constructor suspended. OK has no DialogResult of its own, so
 * callers hook its Click to validate and close; Cancel closes through its DialogResult. The static
 * helpers make ready-configured controls to pass to Add, and Refuse reports a failed check.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using RenmeLix.Utility;

namespace RenmeLix.AnalysisUI
{
    /// <summary>
    /// Lays out the plain property dialogs of this library: a column of labelled fields and an
    /// OK/Cancel row at the bottom.
    /// </summary>
    internal class DialogLayout
    {
        /// <summary>
        /// Kept so Done can resize the form and resume its layout.
        /// </summary>
        private Form _Form;
        private TableLayoutPanel _Table;
        private FlowLayoutPanel _Buttons;

        public Button OK;
        public Button Cancel;

        public DialogLayout(Form form, string sTitle, int iWidth)
        {
            _Form = form;
            form.SuspendLayout();
            form.Text = sTitle;
            form.FormBorderStyle = FormBorderStyle.FixedDialog;
            form.MaximizeBox = false;
            form.MinimizeBox = false;
            form.ShowInTaskbar = false;
            form.StartPosition = FormStartPosition.CenterParent;
            form.BackColor = CVResourceLoader.GetColor("formbg");
            form.ClientSize = new Size(iWidth, 100);

            // Column 0 holds labels at a fixed 110 pixels; column 1 takes the rest of the width
            // for the field.
            _Table = new TableLayoutPanel();
            _Table.ColumnCount = 2;
            _Table.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 110));
            _Table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
            _Table.Dock = DockStyle.Fill;
            _Table.Padding = new Padding(8);
            // Lets the rows scroll when Done caps the form height at 640 and they no longer fit.
            _Table.AutoScroll = true;

            _Buttons = new FlowLayoutPanel();
            _Buttons.Dock = DockStyle.Bottom;
            // Right to left, so Cancel, added first, sits at the right edge and OK to its left.
            _Buttons.FlowDirection = FlowDirection.RightToLeft;
            _Buttons.Height = 36;
            _Buttons.Padding = new Padding(4);

            Cancel = new Button();
            Cancel.Name = "btnCancel";
            Cancel.Text = CVResourceLoader.LoadString("btn_cancel");
            Cancel.DialogResult = DialogResult.Cancel;
            OK = new Button();
            OK.Name = "btnOK";
            OK.Text = CVResourceLoader.LoadString("btn_ok");
            _Buttons.Controls.Add(Cancel);
            _Buttons.Controls.Add(OK);

            // The table is added before the button strip, so the strip is docked to the bottom
            // first and the filling table gets the space above it.
            form.Controls.Add(_Table);
            form.Controls.Add(_Buttons);
            form.AcceptButton = OK;
            form.CancelButton = Cancel;
        }

        /// <summary>
        /// Adds a labelled field; a tall control takes the height it has.
        /// </summary>
        public T Add<T>(string sLabel, T control) where T : Control
        {
            Label label = new Label();
            label.Text = sLabel;
            label.AutoSize = true;
            label.Anchor = AnchorStyles.Left;
            control.Dock = DockStyle.Fill;
            // RowCount before the increment is the index of the new row, so each call appends one
            // row below the previous ones.
            int row = _Table.RowCount;
            _Table.RowCount = row + 1;
            // A control up to 22 pixels high gets a 28-pixel row; a MultiLine(64) box gets 64 + 6
            // = 70.
            _Table.RowStyles.Add(new RowStyle(SizeType.Absolute, Math.Max(28, control.Height + 6)));
            _Table.Controls.Add(label, 0, row);
            _Table.Controls.Add(control, 1, row);
            return control;
        }

        /// <summary>
        /// Sizes the form to its rows and finishes the layout.
        /// </summary>
        public void Done()
        {
            // For a name row (28) and a MultiLine(64) row (70), the height is 16 + 36 + 8 + 98 =
            // 158; the width set by the constructor is kept.
            int height = _Table.Padding.Vertical + _Buttons.Height + 8;
            foreach (RowStyle style in _Table.RowStyles) height += (int)style.Height;
            _Form.ClientSize = new Size(_Form.ClientSize.Width, Math.Min(height, 640));
            _Form.ResumeLayout(false);
        }

        public static TextBox MultiLine(int iHeight)
        {
            TextBox text = new TextBox();
            text.Multiline = true;
            text.ScrollBars = ScrollBars.Vertical;
            text.Height = iHeight;
            return text;
        }

        /// <summary>
        /// A category combo filled with the analysis's categories.
        /// </summary>
        public static ComboBox Categories(RenmeLix.Analysis.ICVAnalysis analysis)
        {
            // Default combo style, so a category name not in the list can also be typed.
            ComboBox combo = new ComboBox();
            foreach (string sName in analysis.Categories.CategoryNames)
                combo.Items.Add(sName);
            return combo;
        }

        public static ComboBox DropDown(params object[] items)
        {
            ComboBox combo = new ComboBox();
            combo.DropDownStyle = ComboBoxStyle.DropDownList;
            combo.Items.AddRange(items);
            // Selecting the first item keeps SelectedItem non-null whenever the list has items,
            // which callers cast without a check.
            if (combo.Items.Count > 0) combo.SelectedIndex = 0;
            return combo;
        }

        /// <summary>
        /// Tells the user a value is missing or wrong and puts the focus on its field.
        /// </summary>
        public static bool Refuse(Form form, Control field, string sMessage)
        {
            RenmeLix.BasicUI.MessageBox.Show(form, sMessage, form.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
            field.Focus();
            // Always false, so a validation routine can return this call's result.
            return false;
        }
    }
}
