/*
 * Dialog that asks the user to pick one value from a drop-down list and returns it through Choice.
 * Set Choices first, because any bool in that list switches the dialog into yes/no mode and is
 * shown as localised yes or no text. DefaultSelection and Choice depend on that mode to select the
 * matching text. OK converts the selected text back to a bool in yes/no mode and closes with
 * DialogResult.OK, while Cancel closes with DialogResult.Cancel.
 */
using System;
using System.Windows.Forms;
using System.Collections;
using RenmeLix.Utility;

namespace RenmeLix.BasicUI
{
	public class UserChoice : Form
	{
		private object _Choice;
		private System.Windows.Forms.Label lblWarning;
		/// <summary>
		/// Becomes true once any bool appears in Choices and is never reset, even if Choices is set
		/// again.
		/// </summary>
		private bool _bYesNo = false;

		private System.ComponentModel.IContainer components;
		internal System.Windows.Forms.Button btnOK;
		internal System.Windows.Forms.Label lblMessage;
		internal System.Windows.Forms.ComboBox cboChoices;
		internal System.Windows.Forms.Button btnCancel;
		internal System.Windows.Forms.Label lblUnits;

		public UserChoice()
		{

			InitializeComponent();

			//Load the icon for the dialog
			Icon = CVResourceLoader.LoadIcon( "CV.ico" ) ;
			//Load the background color for the dialog
			this.BackColor = CVResourceLoader.GetColor( "formbg" ) ;

		}

		#region " Dispose"

		protected override void Dispose(bool disposing)
		{
			if (disposing) {
				if (!(components == null)) {
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#endregion " Dispose"
		#region " Windows Form Designer generated code"

		//Required by the Windows Form Designer
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			lblMessage = new System.Windows.Forms.Label();
			cboChoices = new System.Windows.Forms.ComboBox();
			btnOK = new System.Windows.Forms.Button();
			btnCancel = new System.Windows.Forms.Button();
			lblUnits = new System.Windows.Forms.Label();
			lblWarning = new System.Windows.Forms.Label();
			SuspendLayout();
			// 
			// lblMessage
			// 
			lblMessage.Location = new System.Drawing.Point(8, 8);
			lblMessage.Name = "lblMessage";
			lblMessage.Size = new System.Drawing.Size(272, 48);
			lblMessage.TabIndex = 0;
			lblMessage.Text = "lblMessage";
			// 
			// cboChoices
			// 
			cboChoices.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			cboChoices.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			cboChoices.Location = new System.Drawing.Point(32, 64);
			cboChoices.Name = "cboChoices";
			cboChoices.Size = new System.Drawing.Size(224, 21);
			cboChoices.TabIndex = 0;
			// 
			// btnOK
			// 
			btnOK.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			btnOK.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			btnOK.Location = new System.Drawing.Point(56, 96);
			btnOK.Name = "btnOK";
			btnOK.Size = new System.Drawing.Size(80, 24);
			btnOK.TabIndex = 1;
			btnOK.Text = "OK";
			btnOK.Click += new EventHandler(btnOK_Click);
			// 
			// btnCancel
			// 
			btnCancel.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			btnCancel.Location = new System.Drawing.Point(144, 96);
			btnCancel.Name = "btnCancel";
			btnCancel.Size = new System.Drawing.Size(80, 24);
			btnCancel.TabIndex = 2;
			btnCancel.Text = "Cancel";
			btnCancel.Click += new EventHandler(btnCancel_Click);
			// 
			// lblUnits
			// 
			lblUnits.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			lblUnits.Location = new System.Drawing.Point(200, 64);
			lblUnits.Name = "lblUnits";
			lblUnits.Size = new System.Drawing.Size(80, 24);
			lblUnits.TabIndex = 3;
			// 
			// lblWarning
			// 
			lblWarning.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, (System.Drawing.FontStyle) (System.Drawing.FontStyle.Bold), System.Drawing.GraphicsUnit.Point, (byte) (0));
			lblWarning.Location = new System.Drawing.Point(8, 58);
			lblWarning.Name = "lblWarning";
			lblWarning.Size = new System.Drawing.Size(272, 23);
			lblWarning.TabIndex = 4;
			lblWarning.Visible = false;
			// 
			// UserChoice
			// 
			AcceptButton = btnOK;
			AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			CancelButton = btnCancel;
			ClientSize = new System.Drawing.Size(282, 128);
			ControlBox = false;
			this.Controls.Add(btnCancel);
			this.Controls.Add(btnOK);
			this.Controls.Add(cboChoices);
			this.Controls.Add(lblMessage);
			this.Controls.Add(lblUnits);
			this.Controls.Add(lblWarning);
			FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			MaximizeBox = false;
			MinimizeBox = false;
			Name = "UserChoice";
			StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			Text = "Choose a Value";
			this.ResumeLayout(false);

		}

		#endregion " Windows Form Designer generated code"

		public string ScenarioName
		{
			set { this.Text = "Choose a Value for Scenario " + value; }
		}

		public string Title
		{
			set { this.Text = value; }
		}

		public string Message
		{
			set { lblMessage.Text = value; }
		}

		public string DefaultSelection
		{
			set {
				if (_bYesNo) {
					// The comparison ignores case, so "True" and "TRUE" both select the yes text;
					// any other string selects the no text.
					if (value.ToLower() == "true") {
						cboChoices.Text = CVResourceLoader.LoadString( "str_yes" ) ;
					} else {
						cboChoices.Text = CVResourceLoader.LoadString( "str_no" );
					}
				} else {
					cboChoices.Text = value;
				}
			}
		}

		public string Units
		{
			set {
				// Non-empty unit text narrows the list from 224 to 168 pixels so the units label
				// at x 200 is not covered.
				if (value.Length > 0) {
					lblUnits.Text = value;
					cboChoices.Width = 168;
				} else {
					lblUnits.Text = "";
					cboChoices.Width = 224;
				}
			}
		}

		public string WarningMessage
		{
			set {
				if (!string.IsNullOrEmpty(value)) {
					lblWarning.Text = value;
					lblWarning.Visible = true;
					// The form grows by the label height plus 2 pixels when a warning is shown.
					// Clearing shrinks it by the same amount only if the label was visible, so
					// repeated clears do not shrink it twice.
					ClientSize = new System.Drawing.Size(ClientSize.Width, ClientSize.Height + lblWarning.Height + 2);
				} else {
					lblWarning.Text = "";
					if (lblWarning.Visible) {
						lblWarning.Visible = false;
						ClientSize = new System.Drawing.Size(ClientSize.Width, ClientSize.Height - lblWarning.Height - 2);
					}
				}
			}
		}

		public ArrayList Choices
		{
			set {
				cboChoices.Items.Clear();
				foreach (object o in value)
				{
					object itemToAdd = null;
					if (o is bool) {
						_bYesNo = true;
						if (Convert.ToBoolean(o)) {
							itemToAdd = CVResourceLoader.LoadString( "str_yes" ) ;
						} else {
							itemToAdd = CVResourceLoader.LoadString( "str_no" );
						}
					} else {
						itemToAdd = o;
					}
					cboChoices.Items.Add(itemToAdd);
				}
				// The first item is preselected so OK has an item to return whenever the list is
				// not empty.
				if (cboChoices.Items.Count > 0) {
					cboChoices.SelectedIndex = 0;
				}
			}
		}

		public object Choice
		{
			get { return _Choice; }
			set {
				if (value is bool) {
					if (Convert.ToBoolean(value)) {
						value = CVResourceLoader.LoadString( "str_yes" ) ;
					} else {
						value = CVResourceLoader.LoadString( "str_no" );
					}
				}
				// SelectedItem needs an equal item in the list, so bools are first turned into the
				// same localised text that Choices stored.
				cboChoices.SelectedItem = value;
			}
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// _Choice is set only here. Only the localised yes and no texts become bools; any other item
			// is returned as it was selected.
			_Choice = cboChoices.SelectedItem;
			if (_bYesNo) {
				// The selected item is compared by its text with the localised strings loaded
				// again here, so they must match what Choices added.
				if (_Choice.ToString() == CVResourceLoader.LoadString( "str_yes" )) {
					_Choice = true;
				} else if (_Choice.ToString() == CVResourceLoader.LoadString( "str_no" )) {
					_Choice = false;
				}
			}
			DialogResult = DialogResult.OK;
			Close();
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			DialogResult = DialogResult.Cancel;
			Close();
		}
	}
}
