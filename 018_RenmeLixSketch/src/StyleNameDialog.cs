/*
 * A modal dialog asks for a name in an editable combo box, prefilled with a starting name and a
 * list of suggestions. Each Show call builds and disposes its own dialog. It returns the trimmed
 * text on OK and "" otherwise. With allowCancel false, the Cancel button and the control box are
 * hidden.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace RenmeLix.Sketch
{
	/// <summary>
	/// Asks for a style name: the prompt, an editable list of suggested names, OK and (when allowed)
	/// Cancel. Show returns the name typed, or "" when cancelled.
	/// </summary>
	public class StyleNameDialog : Form
	{
		private Label lblPrompt;
		private ComboBox cboName;
		private Button btnOK;
		private Button btnCancel;

		public StyleNameDialog()
		{
			InitializeComponent();
		}

		private void InitializeComponent()
		{
			this.lblPrompt = new Label();
			this.cboName = new ComboBox();
			this.btnOK = new Button();
			this.btnCancel = new Button();
			this.SuspendLayout();
			this.lblPrompt.Location = new Point(12, 9);
			this.lblPrompt.Name = "lblPrompt";
			this.lblPrompt.Size = new Size(336, 48);
			this.cboName.DropDownStyle = ComboBoxStyle.DropDown;
			this.cboName.Location = new Point(12, 60);
			this.cboName.Name = "cboName";
			this.cboName.Size = new Size(336, 21);
			this.btnOK.DialogResult = DialogResult.OK;
			this.btnOK.Location = new Point(192, 92);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new Size(75, 23);
			this.btnOK.Text = "OK";
			this.btnCancel.DialogResult = DialogResult.Cancel;
			this.btnCancel.Location = new Point(273, 92);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new Size(75, 23);
			this.btnCancel.Text = "Cancel";
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new Size(360, 127);
			this.Controls.AddRange(new Control[] { this.lblPrompt, this.cboName, this.btnOK, this.btnCancel });
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "StyleNameDialog";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.ResumeLayout(false);
		}

		public static string Show(IWin32Window owner, string prompt, string title, string name, string[] suggestions)
		{
			return Show(owner, prompt, title, name, suggestions, true);
		}

		public static string Show(IWin32Window owner, string prompt, string title, string name, string[] suggestions, bool allowCancel)
		{
			using (StyleNameDialog dlg = new StyleNameDialog())
			{
				dlg.Text = title;
				dlg.lblPrompt.Text = prompt;
				dlg.cboName.Items.AddRange(suggestions);
				dlg.cboName.Text = name;
				dlg.btnCancel.Visible = allowCancel;
				dlg.ControlBox = allowCancel;
				if (dlg.ShowDialog(owner) != DialogResult.OK)
					return "";
				// Because the text is trimmed, an entry of only spaces also returns "", the same
				// as a cancel.
				return dlg.cboName.Text.Trim();
			}
		}
	}
}
