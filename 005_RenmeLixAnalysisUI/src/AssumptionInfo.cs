/*
 * Shows a read-only dialog that describes one ICVAssumption: its name, category, description and
 * format, plus either its numeric range or its list of choices. The caller assigns the Assumption
 * property before the form loads. OnLoad then calls ShowAssumption, which reads every value from
 * _Assumption, so a form loaded with no assumption set would fail there. The two group boxes share
 * one position and size, and only the one that matches the range type is made visible.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using RenmeLix.Utility;
using RenmeLix.Analysis;




namespace RenmeLix.AnalysisUI
{
	/// <summary>
	/// Summary description for CVAssumptionInfo.
	/// </summary>
	public class AssumptionInfo : System.Windows.Forms.Form
	{
		/// <summary>
		/// Held only for display while the dialog is open; Dispose sets it to null.
		/// </summary>
		private ICVAssumption _Assumption;
		internal System.Windows.Forms.Label lblCategory;
		internal System.Windows.Forms.Label lblCategoryLabel;
		internal System.Windows.Forms.Label lblName;
		internal System.Windows.Forms.Label lblType;
		internal System.Windows.Forms.Label lblTypeLabel;
		internal System.Windows.Forms.Button btnOK;
		internal System.Windows.Forms.GroupBox grpNumber;
		internal System.Windows.Forms.GroupBox grpList;
		internal System.Windows.Forms.ListView lstChoices;
		internal System.Windows.Forms.ColumnHeader colChoice;
		internal System.Windows.Forms.Button btnHelp;
		internal System.Windows.Forms.Label lblUnitsLabel;
		internal System.Windows.Forms.Label lblDefaultLabel;
		internal System.Windows.Forms.Label lblMaxLabel;
		internal System.Windows.Forms.Label lblMinLabel;
		internal System.Windows.Forms.Label lblListDefaultLabel;
		internal System.Windows.Forms.Label lblMin;
		internal System.Windows.Forms.Label lblMax;
		internal System.Windows.Forms.Label lblDefault;
		internal System.Windows.Forms.Label lblUnits;
		internal System.Windows.Forms.Label lblListDefault;
		internal System.Windows.Forms.TextBox lblDescription;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public AssumptionInfo()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// Runs after InitializeComponent so that the resource colour replaces the designer's
			// WhiteSmoke background rather than being overwritten by it.
			Initialize();
			
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			_Assumption = null;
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
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(AssumptionInfo));
			this.lblCategory = new System.Windows.Forms.Label();
			this.lblCategoryLabel = new System.Windows.Forms.Label();
			this.lblName = new System.Windows.Forms.Label();
			this.lblType = new System.Windows.Forms.Label();
			this.lblTypeLabel = new System.Windows.Forms.Label();
			this.grpNumber = new System.Windows.Forms.GroupBox();
			this.lblUnitsLabel = new System.Windows.Forms.Label();
			this.lblDefaultLabel = new System.Windows.Forms.Label();
			this.lblMaxLabel = new System.Windows.Forms.Label();
			this.lblMinLabel = new System.Windows.Forms.Label();
			this.lblMin = new System.Windows.Forms.Label();
			this.lblUnits = new System.Windows.Forms.Label();
			this.lblDefault = new System.Windows.Forms.Label();
			this.lblMax = new System.Windows.Forms.Label();
			this.btnOK = new System.Windows.Forms.Button();
			this.grpList = new System.Windows.Forms.GroupBox();
			this.lblListDefaultLabel = new System.Windows.Forms.Label();
			this.lstChoices = new System.Windows.Forms.ListView();
			this.colChoice = new System.Windows.Forms.ColumnHeader();
			this.lblListDefault = new System.Windows.Forms.Label();
			this.btnHelp = new System.Windows.Forms.Button();
			this.lblDescription = new System.Windows.Forms.TextBox();
			this.grpNumber.SuspendLayout();
			this.grpList.SuspendLayout();
			this.SuspendLayout();
			// 
			// lblCategory
			// 
			this.lblCategory.Location = new System.Drawing.Point(80, 116);
			this.lblCategory.Name = "lblCategory";
			this.lblCategory.Size = new System.Drawing.Size(208, 16);
			this.lblCategory.TabIndex = 18;
			// 
			// lblCategoryLabel
			// 
			this.lblCategoryLabel.Location = new System.Drawing.Point(8, 116);
			this.lblCategoryLabel.Name = "lblCategoryLabel";
			this.lblCategoryLabel.Size = new System.Drawing.Size(72, 16);
			this.lblCategoryLabel.TabIndex = 17;
			this.lblCategoryLabel.Text = "Category:";
			// 
			// lblName
			// 
			this.lblName.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblName.ForeColor = System.Drawing.Color.Gray;
			this.lblName.Location = new System.Drawing.Point(8, 4);
			this.lblName.Name = "lblName";
			this.lblName.Size = new System.Drawing.Size(284, 48);
			this.lblName.TabIndex = 15;
			this.lblName.Text = "Assumption Name";
			// 
			// lblType
			// 
			this.lblType.Location = new System.Drawing.Point(80, 136);
			this.lblType.Name = "lblType";
			this.lblType.Size = new System.Drawing.Size(208, 16);
			this.lblType.TabIndex = 20;
			// 
			// lblTypeLabel
			// 
			this.lblTypeLabel.Location = new System.Drawing.Point(8, 136);
			this.lblTypeLabel.Name = "lblTypeLabel";
			this.lblTypeLabel.Size = new System.Drawing.Size(72, 16);
			this.lblTypeLabel.TabIndex = 19;
			this.lblTypeLabel.Text = "Format:";
			// 
			// grpNumber
			// 
			this.grpNumber.Controls.Add(this.lblUnitsLabel);
			this.grpNumber.Controls.Add(this.lblDefaultLabel);
			this.grpNumber.Controls.Add(this.lblMaxLabel);
			this.grpNumber.Controls.Add(this.lblMinLabel);
			this.grpNumber.Controls.Add(this.lblMin);
			this.grpNumber.Controls.Add(this.lblUnits);
			this.grpNumber.Controls.Add(this.lblDefault);
			this.grpNumber.Controls.Add(this.lblMax);
			this.grpNumber.Location = new System.Drawing.Point(12, 156);
			this.grpNumber.Name = "grpNumber";
			this.grpNumber.Size = new System.Drawing.Size(276, 116);
			this.grpNumber.TabIndex = 21;
			this.grpNumber.TabStop = false;
			this.grpNumber.Text = "Range";
			// 
			// lblUnitsLabel
			// 
			this.lblUnitsLabel.Location = new System.Drawing.Point(148, 28);
			this.lblUnitsLabel.Name = "lblUnitsLabel";
			this.lblUnitsLabel.Size = new System.Drawing.Size(48, 20);
			this.lblUnitsLabel.TabIndex = 7;
			this.lblUnitsLabel.Text = "Units:";
			// 
			// lblDefaultLabel
			// 
			this.lblDefaultLabel.Location = new System.Drawing.Point(8, 80);
			this.lblDefaultLabel.Name = "lblDefaultLabel";
			this.lblDefaultLabel.Size = new System.Drawing.Size(56, 20);
			this.lblDefaultLabel.TabIndex = 5;
			this.lblDefaultLabel.Text = "Default:";
			this.lblDefaultLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblMaxLabel
			// 
			this.lblMaxLabel.Location = new System.Drawing.Point(8, 52);
			this.lblMaxLabel.Name = "lblMaxLabel";
			this.lblMaxLabel.Size = new System.Drawing.Size(56, 20);
			this.lblMaxLabel.TabIndex = 3;
			this.lblMaxLabel.Text = "Maximum:";
			this.lblMaxLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblMinLabel
			// 
			this.lblMinLabel.Location = new System.Drawing.Point(8, 24);
			this.lblMinLabel.Name = "lblMinLabel";
			this.lblMinLabel.Size = new System.Drawing.Size(56, 20);
			this.lblMinLabel.TabIndex = 1;
			this.lblMinLabel.Text = "Minimum:";
			this.lblMinLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblMin
			// 
			this.lblMin.Location = new System.Drawing.Point(68, 24);
			this.lblMin.Name = "lblMin";
			this.lblMin.Size = new System.Drawing.Size(72, 20);
			this.lblMin.TabIndex = 8;
			this.lblMin.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblUnits
			// 
			this.lblUnits.Location = new System.Drawing.Point(200, 28);
			this.lblUnits.Name = "lblUnits";
			this.lblUnits.Size = new System.Drawing.Size(64, 36);
			this.lblUnits.TabIndex = 11;
			// 
			// lblDefault
			// 
			this.lblDefault.Location = new System.Drawing.Point(68, 80);
			this.lblDefault.Name = "lblDefault";
			this.lblDefault.Size = new System.Drawing.Size(72, 20);
			this.lblDefault.TabIndex = 10;
			this.lblDefault.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblMax
			// 
			this.lblMax.Location = new System.Drawing.Point(68, 52);
			this.lblMax.Name = "lblMax";
			this.lblMax.Size = new System.Drawing.Size(72, 20);
			this.lblMax.TabIndex = 9;
			this.lblMax.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// btnOK
			// 
			this.btnOK.BackColor = System.Drawing.SystemColors.Control;
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnOK.Location = new System.Drawing.Point(212, 280);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(76, 24);
			this.btnOK.TabIndex = 22;
			this.btnOK.Text = "&OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// grpList
			// 
			this.grpList.Controls.Add(this.lblListDefaultLabel);
			this.grpList.Controls.Add(this.lstChoices);
			this.grpList.Controls.Add(this.lblListDefault);
			this.grpList.Location = new System.Drawing.Point(12, 156);
			this.grpList.Name = "grpList";
			this.grpList.Size = new System.Drawing.Size(276, 116);
			this.grpList.TabIndex = 23;
			this.grpList.TabStop = false;
			this.grpList.Text = "Choices";
			// 
			// lblListDefaultLabel
			// 
			this.lblListDefaultLabel.Location = new System.Drawing.Point(8, 96);
			this.lblListDefaultLabel.Name = "lblListDefaultLabel";
			this.lblListDefaultLabel.Size = new System.Drawing.Size(52, 16);
			this.lblListDefaultLabel.TabIndex = 1;
			this.lblListDefaultLabel.Text = "Default:";
			this.lblListDefaultLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lstChoices
			// 
			this.lstChoices.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
																						  this.colChoice});
			this.lstChoices.FullRowSelect = true;
			this.lstChoices.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
			this.lstChoices.Location = new System.Drawing.Point(8, 20);
			this.lstChoices.MultiSelect = false;
			this.lstChoices.Name = "lstChoices";
			this.lstChoices.Size = new System.Drawing.Size(260, 72);
			this.lstChoices.TabIndex = 0;
			this.lstChoices.View = System.Windows.Forms.View.Details;
			// 
			// colChoice
			// 
			this.colChoice.Width = 230;
			// 
			// lblListDefault
			// 
			this.lblListDefault.Location = new System.Drawing.Point(64, 96);
			this.lblListDefault.Name = "lblListDefault";
			this.lblListDefault.Size = new System.Drawing.Size(204, 16);
			this.lblListDefault.TabIndex = 9;
			this.lblListDefault.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// btnHelp
			// 
			this.btnHelp.BackColor = System.Drawing.SystemColors.Control;
			this.btnHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
			this.btnHelp.Location = new System.Drawing.Point(8, 276);
			this.btnHelp.Name = "btnHelp";
			this.btnHelp.Size = new System.Drawing.Size(28, 28);
			this.btnHelp.TabIndex = 24;
			this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
			// 
			// lblDescription
			// 
			this.lblDescription.Location = new System.Drawing.Point(16, 52);
			this.lblDescription.Multiline = true;
			this.lblDescription.Name = "lblDescription";
			this.lblDescription.ReadOnly = true;
			this.lblDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.lblDescription.Size = new System.Drawing.Size(272, 61);
			this.lblDescription.TabIndex = 25;
			this.lblDescription.Text = "";
			// 
			// AssumptionInfo
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.BackColor = System.Drawing.Color.WhiteSmoke;
			this.CancelButton = this.btnOK;
			this.ClientSize = new System.Drawing.Size(296, 308);
			this.Controls.Add(this.lblDescription);
			this.Controls.Add(this.btnHelp);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.lblType);
			this.Controls.Add(this.lblTypeLabel);
			this.Controls.Add(this.lblCategory);
			this.Controls.Add(this.lblCategoryLabel);
			this.Controls.Add(this.lblName);
			this.Controls.Add(this.grpNumber);
			this.Controls.Add(this.grpList);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Name = "AssumptionInfo";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Assumption Information";
			this.grpNumber.ResumeLayout(false);
			this.grpList.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		public ICVAssumption Assumption
		{
			get
			{
				return _Assumption;
			}
			set
			{
				_Assumption = value;
			}
		}

		#region Initialization
		private void Initialize()
		{
			this.Icon = CVResourceLoader.LoadIcon("CV.ico");
			this.BackColor = CVResourceLoader.GetColor("formbg");
		}
		
		#endregion //Initialization

		private void ShowAssumption()
		{
			
			lblName.Text = _Assumption.Name;		
			lblCategory.Text = _Assumption.Category;
			lblDescription.Text = _Assumption.Description;
			
			
			// Continuous ranges show minimum, maximum, default and units; every other range type
			// is treated as a discrete list and cast to ICVDiscreteRange.
			if(_Assumption.Range.Type == ecv_RangeType.Continuous)
			{
				grpList.Visible = false;
				grpNumber.Visible = true;
				ICVContinuousRange v = (ICVContinuousRange)_Assumption.Range;
				lblMax.Text = v.Maximum.ToString();
				lblMin.Text = v.Minimum.ToString();
				lblDefault.Text = v.Default.ToString();
				lblUnits.Text = _Assumption.Units;
			}
			else
			{
				grpNumber.Visible = false;
				grpList.Visible = true;
				ICVDiscreteRange v = (ICVDiscreteRange)_Assumption.Range;
				// Boolean choices have no list of their own here, so the two localized yes/no
				// strings stand in as the choices, and AsBoolean on the default picks which of
				// them is shown as the default.
				if(v.Type == ecv_RangeType.ChoiceBoolean)
				{
					// NOTE:  parse of yesno as string removes => string = true number = 1
					lstChoices.Items.Add(CVResourceLoader.LoadString("str_yes"));
					lstChoices.Items.Add(CVResourceLoader.LoadString("str_no"));
					if( v.Default.AsBoolean())
				{
						lblListDefault.Text = CVResourceLoader.LoadString("str_yes");
					}
					else
					{
						lblListDefault.Text = CVResourceLoader.LoadString("str_no");
					}
				}
				else
				{
					// Number and string choices are listed using ToString on each item, and the
					// default is shown in its string form.
					lstChoices.Items.Clear();
					foreach(object o in v.Choices)
					{
						lstChoices.Items.Add(o.ToString());
					}
					lblListDefault.Text = v.Default.AsString();
				}
			}

			// A range type outside these four leaves the Format label blank.
			if(_Assumption.Range.Type == ecv_RangeType.ChoiceBoolean)
			{
				lblType.Text = CVResourceLoader.LoadString("str_yesno");
			}
			else if(_Assumption.Range.Type == ecv_RangeType.ChoiceNumber)
			{
				lblType.Text = CVResourceLoader.LoadString("str_listofnumbers");
			}
			else if(_Assumption.Range.Type == ecv_RangeType.ChoiceString)
			{
				lblType.Text = CVResourceLoader.LoadString("str_listofstrings");
			}
			else if(_Assumption.Range.Type == ecv_RangeType.Continuous)
			{
				lblType.Text = CVResourceLoader.LoadString("str_number");
			}
		} // ShowAssumption

		/// <summary>
		/// This button is also the form's AcceptButton and CancelButton, so Enter and Escape close
		/// the dialog the same way a click does.
		/// </summary>
		private void btnOK_Click(object sender, EventArgs e)
		{
			Close();
		}

		/// <summary>
		/// Filling the controls before base.OnLoad puts the values in place before any Load
		/// handlers run and before the form is first shown.
		/// </summary>
		protected override void OnLoad(EventArgs e)
		{
			ShowAssumption();
			base.OnLoad (e);
		}

		private void btnHelp_Click(object sender, System.EventArgs e)
		{
			int iTopic = 66;
			CVHtmlHelper.DisplayTopic(iTopic);
		}

	}
}
