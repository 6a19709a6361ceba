/*
 * Asks, for one named layer, whether its data is copied or kept in its database. The caller shows
 * the form modally, where OK and Cancel set the DialogResult, and then reads CopyToGDB, which
 * mirrors the copy radio button.
 */
using System;
using System.Windows.Forms;
using RenmeLix.Utility;

namespace RenmeLix.Analysis
{
	/// <summary>
	/// Asks how a layer from a remote database becomes dynamic: its data copied into the
	/// analysis geodatabase, or the scenario rows kept in the database itself.
	/// </summary>
	public class MakeDynamicDialog : Form
	{
		private System.ComponentModel.IContainer components = null;
		internal System.Windows.Forms.Label lblMessage;
		internal System.Windows.Forms.RadioButton rbCopy;
		internal System.Windows.Forms.RadioButton rbInPlace;
		internal System.Windows.Forms.Button btnOK;
		internal System.Windows.Forms.Button btnCancel;

		public MakeDynamicDialog(string LayerName)
		{
			InitializeComponent();
			this.BackColor = CVResourceLoader.GetColor("formbg");
			lblMessage.Text = "The layer " + LayerName + " comes from a database server. How should it be made dynamic?";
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
			rbCopy = new System.Windows.Forms.RadioButton();
			rbInPlace = new System.Windows.Forms.RadioButton();
			btnOK = new System.Windows.Forms.Button();
			btnCancel = new System.Windows.Forms.Button();
			SuspendLayout();
			// 
			// lblMessage
			// 
			lblMessage.Location = new System.Drawing.Point(8, 8);
			lblMessage.Name = "lblMessage";
			lblMessage.Size = new System.Drawing.Size(320, 40);
			lblMessage.TabIndex = 0;
			// 
			// rbCopy
			// 
			rbCopy.Checked = true;
			rbCopy.Location = new System.Drawing.Point(16, 52);
			rbCopy.Name = "rbCopy";
			rbCopy.Size = new System.Drawing.Size(312, 20);
			rbCopy.TabIndex = 1;
			rbCopy.TabStop = true;
			rbCopy.Text = "Copy the data into the analysis geodatabase";
			// 
			// rbInPlace
			// 
			rbInPlace.Location = new System.Drawing.Point(16, 76);
			rbInPlace.Name = "rbInPlace";
			rbInPlace.Size = new System.Drawing.Size(312, 20);
			rbInPlace.TabIndex = 2;
			rbInPlace.Text = "Keep the data in its database";
			// 
			// btnOK
			// 
			btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			btnOK.Location = new System.Drawing.Point(168, 108);
			btnOK.Name = "btnOK";
			btnOK.Size = new System.Drawing.Size(76, 24);
			btnOK.TabIndex = 3;
			btnOK.Text = "OK";
			// 
			// btnCancel
			// 
			btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			btnCancel.Location = new System.Drawing.Point(252, 108);
			btnCancel.Name = "btnCancel";
			btnCancel.Size = new System.Drawing.Size(76, 24);
			btnCancel.TabIndex = 4;
			btnCancel.Text = "Cancel";
			// 
			// MakeDynamicDialog
			// 
			AcceptButton = btnOK;
			CancelButton = btnCancel;
			ClientSize = new System.Drawing.Size(336, 140);
			Controls.Add(lblMessage);
			Controls.Add(rbCopy);
			Controls.Add(rbInPlace);
			Controls.Add(btnOK);
			Controls.Add(btnCancel);
			FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			Name = "MakeDynamicDialog";
			StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			Text = "Make Layer Dynamic";
			ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// True when the data is to be copied into the analysis geodatabase.
		/// </summary>
		public bool CopyToGDB
		{
			// rbCopy starts checked and shares its container with rbInPlace, so only one of them
			// is checked; this is true unless the user picks the other option.
			get { return rbCopy.Checked; }
		}
	}
}
