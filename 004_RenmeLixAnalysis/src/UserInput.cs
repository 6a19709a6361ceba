/*
 * A modal prompt for one text value. The caller sets ScenarioName, Message and Units, shows it,
 * and reads Value once OK closes it with DialogResult.OK; with the control box off, only OK,
 * Cancel or Esc close it.
 */
using System;
using System.Windows.Forms;
using RenmeLix.Utility;

namespace RenmeLix.Analysis
{
	/// <summary>
	/// Dialog of the UserInput functions: shows the formula's message and takes one value as
	/// text, for a scenario.
	/// </summary>
	public class UserInput : Form
	{
		private System.ComponentModel.IContainer components = null;
		internal System.Windows.Forms.Label lblMessage;
		internal System.Windows.Forms.TextBox txtValue;
		internal System.Windows.Forms.Label lblUnits;
		internal System.Windows.Forms.Button btnOK;
		internal System.Windows.Forms.Button btnCancel;

		public UserInput()
		{
			InitializeComponent();
			this.BackColor = CVResourceLoader.GetColor("formbg");
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
				components.Dispose();
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			lblMessage = new System.Windows.Forms.Label();
			txtValue = new System.Windows.Forms.TextBox();
			lblUnits = new System.Windows.Forms.Label();
			btnOK = new System.Windows.Forms.Button();
			btnCancel = new System.Windows.Forms.Button();
			SuspendLayout();
			// 
			// lblMessage
			// 
			lblMessage.Location = new System.Drawing.Point(8, 8);
			lblMessage.Name = "lblMessage";
			lblMessage.Size = new System.Drawing.Size(272, 48);
			lblMessage.TabIndex = 0;
			// 
			// txtValue
			// 
			txtValue.Location = new System.Drawing.Point(32, 64);
			txtValue.Name = "txtValue";
			txtValue.Size = new System.Drawing.Size(224, 20);
			txtValue.TabIndex = 1;
			// 
			// lblUnits
			// 
			lblUnits.Location = new System.Drawing.Point(200, 64);
			lblUnits.Name = "lblUnits";
			lblUnits.Size = new System.Drawing.Size(80, 24);
			lblUnits.TabIndex = 4;
			// 
			// btnOK
			// 
			btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			btnOK.Location = new System.Drawing.Point(56, 96);
			btnOK.Name = "btnOK";
			btnOK.Size = new System.Drawing.Size(80, 24);
			btnOK.TabIndex = 2;
			btnOK.Text = "OK";
			// 
			// btnCancel
			// 
			btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			btnCancel.Location = new System.Drawing.Point(144, 96);
			btnCancel.Name = "btnCancel";
			btnCancel.Size = new System.Drawing.Size(80, 24);
			btnCancel.TabIndex = 3;
			btnCancel.Text = "Cancel";
			// 
			// UserInput
			// 
			AcceptButton = btnOK;
			CancelButton = btnCancel;
			ClientSize = new System.Drawing.Size(282, 128);
			ControlBox = false;
			Controls.Add(lblMessage);
			Controls.Add(txtValue);
			Controls.Add(lblUnits);
			Controls.Add(btnOK);
			Controls.Add(btnCancel);
			FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			MaximizeBox = false;
			MinimizeBox = false;
			Name = "UserInput";
			StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			Text = "Enter a Value";
			ResumeLayout(false);
			PerformLayout();
		}
		#endregion

		public string ScenarioName
		{
			set { this.Text = "Enter a Value for Scenario " + value; }
		}

		public string Message
		{
			set { lblMessage.Text = value; }
		}

		public string Value
		{
			// Gives the text exactly as typed, possibly empty; any conversion is left to the
			// caller.
			get { return txtValue.Text; }
			set { txtValue.Text = value; }
		}

		/// <summary>
		/// Narrows the text box to leave room for the units label.
		/// </summary>
		public string Units
		{
			set
			{
				// The box starts at x 32, so at 224 wide it would run to 256, over the units label
				// at x 200; with units it is cut to 168 and ends at 200.
				if (value != null && value.Length > 0)
				{
					lblUnits.Text = value;
					txtValue.Width = 168;
				}
				else
				{
					lblUnits.Text = "";
					txtValue.Width = 224;
				}
			}
		}
	}
}
