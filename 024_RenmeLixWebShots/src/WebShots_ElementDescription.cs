using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using RenmeLix.Analysis;

namespace RenmeLix.WebShots
{
	/// <summary>
	/// Panel for one analysis element. It shows the element's name and description, can revert the
	/// text, and offers a checkbox for replacing the element's default description.
	/// </summary>
	public class WebShots_ElementDescription : System.Windows.Forms.UserControl
	{
		private ICVAnalysisComponent	_element;			// the associated com object (always null before assumption initialization)
		private bool							_modified;		// flag for whether description is changed

		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Label lblName;
		private System.Windows.Forms.Label lblDesc;
		private System.Windows.Forms.TextBox txtDesc;
		internal System.Windows.Forms.Button btnRevertDesc;
		internal System.Windows.Forms.CheckBox chkbxDesc;
		private System.Windows.Forms.Label lblSeparator;

		#region public functions

		/// <summary>
		/// Leaves _element null and skips Initialize, so the labels keep their designer text and
		/// edits never change the checkbox.
		/// </summary>
		public WebShots_ElementDescription()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			// Our locals
			_element = null;
		}

		public WebShots_ElementDescription(ICVAnalysisComponent analysisComponent) : this()
		{
			// Save the element
			_element = analysisComponent;

			// Needs a non-null element, because every member read in Initialize is used without a
			// check.
			Initialize();
		}

		#endregion
		#region private functions
		#region Initialization

		private void Initialize()
		{
			//
			// Initialize our name
			// Do NOT display the name if we are an expression object
			//
			if(_element.ComponentType == (ecv_ComponentType)0) // 004 has no expression components
			{
				lblName.Text = "";
			}
			else
			{
				lblName.Text = _element.Name;
			}

			//
			// Initialize text labels based on element type
			//
			string sComponentType = System.Enum.GetName(typeof(ecv_ComponentType), _element.ComponentType).ToLower();
			// The enum name is lowercased before it is inserted, so cvExpression gives
			// "cvexpression".
			chkbxDesc.Text  = WSResourceLoader.CreateString("str_chkbxDesc",  new string[]{sComponentType});

			//
			// Initial check is NOT set
			//
			chkbxDesc.Checked = false;

			//
			// Initialize the description
			//
			txtDesc.Text = _element.Description;
			// Setting txtDesc.Text above can raise TextChanged, which sets _modified. It is
			// cleared here so the starting text does not count as an edit.
			_modified = false;

			//
			// Initialize the "undo" button
			//
			btnRevertDesc.Image = WSResourceLoader.LoadBitmap("images.Undo-16.gif");

			//
			// Set control transparency
			//
			this.BackColor         = System.Drawing.Color.Transparent;		// control group box
			chkbxDesc.BackColor    = System.Drawing.Color.Transparent;
			lblDesc.BackColor      = System.Drawing.Color.Transparent;
			lblName.BackColor      = System.Drawing.Color.Transparent;
			lblSeparator.BackColor = System.Drawing.Color.Transparent;
		}
		#endregion

		private void btnRevertDesc_Click(object sender, System.EventArgs e)
		{
			if(_element != null)
			{
				// When the text differs, this raises TextChanged, so the checkbox is unchecked and
				// disabled and DescriptionModified becomes true.
				txtDesc.Text = _element.Description;
			}
		}

		/// <summary>
		/// The analysis component associated with this assumption
		/// </summary>
		public ICVAnalysisComponent AnalysisComponent
		{
			get
			{
				return _element;
			}
		}

		/// <summary>
		/// The description text
		/// </summary>
		public string Description
		{
			get
			{
				return txtDesc.Text;
			}

			set
			{
				// Assigning an equal string raises no TextChanged, so the handler is called
				// directly to still flag the change and refresh the checkbox.
				if(txtDesc.Text == value)
				{
					//
					// Force an update
					//
					txtDesc_TextChanged(null, null);
				}
				else
				{
					//
					// Set the new text
					//
					txtDesc.Text = value;
				}
			}
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WebShots_ElementDescription));
			this.lblName = new System.Windows.Forms.Label();
			this.lblDesc = new System.Windows.Forms.Label();
			this.txtDesc = new System.Windows.Forms.TextBox();
			this.btnRevertDesc = new System.Windows.Forms.Button();
			this.chkbxDesc = new System.Windows.Forms.CheckBox();
			this.lblSeparator = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// lblName
			// 
			this.lblName.AutoSize = true;
			this.lblName.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblName.Location = new System.Drawing.Point(3, 3);
			this.lblName.Name = "lblName";
			this.lblName.Size = new System.Drawing.Size(88, 13);
			this.lblName.TabIndex = 1;
			this.lblName.Text = "Element Name";
			// 
			// lblDesc
			// 
			this.lblDesc.AutoSize = true;
			this.lblDesc.Location = new System.Drawing.Point(18, 21);
			this.lblDesc.Name = "lblDesc";
			this.lblDesc.Size = new System.Drawing.Size(63, 13);
			this.lblDesc.TabIndex = 2;
			this.lblDesc.Text = "Description:";
			// 
			// txtDesc
			// 
			this.txtDesc.Location = new System.Drawing.Point(35, 37);
			this.txtDesc.Multiline = true;
			this.txtDesc.Name = "txtDesc";
			this.txtDesc.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.txtDesc.Size = new System.Drawing.Size(396, 46);
			this.txtDesc.TabIndex = 3;
			this.txtDesc.Text = "By default this box uses the text from the associated element description.";
			this.txtDesc.TextChanged += new System.EventHandler(this.txtDesc_TextChanged);
			// 
			// btnRevertDesc
			// 
			this.btnRevertDesc.BackColor = System.Drawing.SystemColors.Control;
			this.btnRevertDesc.Image = ((System.Drawing.Image)(resources.GetObject("btnRevertDesc.Image")));
			this.btnRevertDesc.Location = new System.Drawing.Point(437, 46);
			this.btnRevertDesc.Name = "btnRevertDesc";
			this.btnRevertDesc.Size = new System.Drawing.Size(28, 28);
			this.btnRevertDesc.TabIndex = 5;
			this.btnRevertDesc.UseVisualStyleBackColor = false;
			this.btnRevertDesc.Click += new System.EventHandler(this.btnRevertDesc_Click);
			// 
			// chkbxDesc
			// 
			this.chkbxDesc.AutoSize = true;
			this.chkbxDesc.Location = new System.Drawing.Point(35, 86);
			this.chkbxDesc.Name = "chkbxDesc";
			this.chkbxDesc.Size = new System.Drawing.Size(266, 17);
			this.chkbxDesc.TabIndex = 6;
			this.chkbxDesc.Text = "Use this text to replace my existing <1> description.";
			// 
			// lblSeparator
			// 
			this.lblSeparator.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.lblSeparator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblSeparator.Location = new System.Drawing.Point(13, 115);
			this.lblSeparator.Name = "lblSeparator";
			this.lblSeparator.Size = new System.Drawing.Size(445, 2);
			this.lblSeparator.TabIndex = 7;
			// 
			// WebShots_ElementDescription
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.lblSeparator);
			this.Controls.Add(this.btnRevertDesc);
			this.Controls.Add(this.chkbxDesc);
			this.Controls.Add(this.txtDesc);
			this.Controls.Add(this.lblDesc);
			this.Controls.Add(this.lblName);
			this.Name = "WebShots_ElementDescription";
			this.Size = new System.Drawing.Size(471, 120);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		/// <summary>
		/// Set revert button tooltip
		/// </summary>
		public void SetRevertToolTip(ToolTip toolTip, string tip)
		{
			toolTip.SetToolTip(btnRevertDesc, tip);
		}

		public bool DescriptionModified
		{
			get
			{
				return _modified;
			}
		}

		public bool ReplaceDefaultDescription
		{
			get
			{
				return chkbxDesc.Checked;
			}

			// Writes Checked directly, even while the checkbox is disabled.
			set
			{
				chkbxDesc.Checked = value;
			}
		}

		/// <summary>
		/// _modified is set on every change, and only Initialize clears it.
		/// </summary>
		private void txtDesc_TextChanged(object sender, System.EventArgs e)
		{
			if(_element != null)
			{
				//
				// Check/uncheck only if we have the element
				// If the element has not been set then we will not know 
				// the default description to compare against
				//
				bool bUncheck = txtDesc.Text == _element.Description;
				// The comparison is exact and case-sensitive, so one trailing space counts as a
				// difference.
				if(bUncheck)
				{
					chkbxDesc.Checked = false;
				}

				//
				// Disable the checkbox if there is no difference from the element description
				//
				chkbxDesc.Enabled = !bUncheck;
			}

			//
			// Set the modified flag always!
			//
			_modified = true;
		}

		/// <summary>
		/// Set whether this is the last element or not
		/// </summary>
		public bool IsLastControl
		{
			set
			{
				// The separator divides stacked panels and is hidden under the last one.
				lblSeparator.Visible = !value;
			}
		}
		#endregion
	}
}
