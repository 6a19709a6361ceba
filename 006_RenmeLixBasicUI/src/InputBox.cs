/*
 * Asks for one line of text in a small modal form. The constructor sets the icon, back colour and
 * button captions from resources, and Show fills in the title, prompt, starting text and length
 * limit before showing it. OK and Cancel close the form through their DialogResult, and Enter and
 * Escape reach them through AcceptButton and CancelButton.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using RenmeLix.Utility;

namespace RenmeLix.BasicUI
{
	/// <summary>
	/// Asks the user for one line of text. Show returns the text entered, or the str_CANCELLED
	/// resource string when the user cancels.
	/// </summary>
	public class InputBox : System.Windows.Forms.Form
	{
		internal System.Windows.Forms.Label lblPrompt;
		internal System.Windows.Forms.TextBox txtInput;
		internal System.Windows.Forms.Button btnOK;
		internal System.Windows.Forms.Button btnCancel;

		public InputBox()
		{
			InitializeComponent();
			Icon = CVResourceLoader.LoadIcon("CV.ico");
			BackColor = CVResourceLoader.GetColor("formbg");
			btnOK.Text = CVResourceLoader.LoadString("str_ok");
			btnCancel.Text = CVResourceLoader.LoadString("str_cancel");
		}

		private void InitializeComponent()
		{
			this.lblPrompt = new System.Windows.Forms.Label();
			this.txtInput = new System.Windows.Forms.TextBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lblPrompt
			// 
			this.lblPrompt.Location = new System.Drawing.Point(10, 10);
			this.lblPrompt.Name = "lblPrompt";
			this.lblPrompt.Size = new System.Drawing.Size(360, 60);
			this.lblPrompt.TabIndex = 0;
			// 
			// txtInput
			// 
			this.txtInput.Location = new System.Drawing.Point(10, 75);
			this.txtInput.Name = "txtInput";
			this.txtInput.Size = new System.Drawing.Size(360, 20);
			this.txtInput.TabIndex = 1;
			// 
			// btnOK
			// 
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.Location = new System.Drawing.Point(214, 105);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(75, 23);
			this.btnOK.TabIndex = 2;
			this.btnOK.Text = "OK";
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(295, 105);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 3;
			this.btnCancel.Text = "Cancel";
			// 
			// InputBox
			// 
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(380, 138);
			this.Controls.Add(this.lblPrompt);
			this.Controls.Add(this.txtInput);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnCancel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "InputBox";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		/// <summary>
		/// Shows the dialog with a title, a prompt and the text to start with; the entry is limited
		/// to maxLength characters (0 for no limit).
		/// </summary>
		public static string Show(IWin32Window owner, string title, string prompt, string defaultText, int maxLength)
		{
			using (InputBox box = new InputBox())
			{
				box.Text = title;
				box.lblPrompt.Text = prompt;
				// A limit of 0 or below leaves the TextBox's own default MaxLength in place.
				if (maxLength > 0)
				{
					box.txtInput.MaxLength = maxLength;
				}
				box.txtInput.Text = defaultText;
				// With the starting text selected, the first keystroke replaces it.
				box.txtInput.SelectAll();
				DialogResult result = (owner == null) ? box.ShowDialog() : box.ShowDialog(owner);
				// Cancel, Escape and closing from the caption bar all give a result other than OK.
				if (result != DialogResult.OK)
				{
					return CVResourceLoader.LoadString("str_CANCELLED");
				}
				return box.txtInput.Text;
			}
		}

		public static string Show(IWin32Window owner, string title, string prompt, string defaultText)
		{
			// Passing 0 keeps the TextBox's default length.
			return Show(owner, title, prompt, defaultText, 0);
		}
	}
}
