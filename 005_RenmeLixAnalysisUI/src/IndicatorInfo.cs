/*
 * A dialog that shows one analysis element: its name, description, category, formula in a
 * read-only formula box, and a grid of the assumptions it depends on. The constructors build the
 * designer controls, then Initialize adds the grid and, if an element was given, the formula box.
 * OnLoad then fills everything through ShowElement. The Indicator setter refills at once, while
 * the Element setter only stores. Modify Assumptions closes the dialog and passes the element's
 * precedent assumptions to the assumption window held by the forms manager.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI
{
	/// <summary>
	/// Summary description for IndicatorInfo.
	/// </summary>
	public class IndicatorInfo : Form
	{
		/// <summary>
		/// Refers to the same object as _element when that element is an indicator, and is null
		/// otherwise; the constructors and both setters keep the pair in step.
		/// </summary>
		private ICVIndicator        _Indicator = null;
		internal System.Windows.Forms.Label lblIndicatorName;
		internal System.Windows.Forms.Label lblFormula;
		internal System.Windows.Forms.Panel pnlFormula;
		internal System.Windows.Forms.Panel pnlAssumptions;
		internal System.Windows.Forms.Button btnOK;
		private CVGridControl       grdAssumptions;
		private FormulaEditBox	    txtFormula;
		internal System.Windows.Forms.Button btnModifyAssumptions;
		internal System.Windows.Forms.Label lblCategoryLabel;
		internal System.Windows.Forms.Label lblCategory;
		internal System.Windows.Forms.Label lblAssumptions;
		internal System.Windows.Forms.Button btnHelp;
		internal System.Windows.Forms.TextBox lblDescription;
		private ICVFormsManager     _FormsMgr = null;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;
		private ICVElement _element;

		public IndicatorInfo(ICVIndicator indicator, ICVFormsManager formsmgr)
		{
			_Indicator = indicator;
			_element = indicator;
			_FormsMgr = formsmgr;

			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			Initialize();
		}
		public IndicatorInfo(ICVElement element, ICVFormsManager formsmgr)
		{
			// The as-cast leaves _Indicator null for attributes, so indicator-only code tests the
			// type of _element instead.
			_Indicator = element as ICVIndicator;
			_element = element;
			_FormsMgr = formsmgr;

			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			Initialize();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			_Indicator = null;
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(IndicatorInfo));
			this.lblIndicatorName = new System.Windows.Forms.Label();
			this.pnlFormula = new System.Windows.Forms.Panel();
			this.lblFormula = new System.Windows.Forms.Label();
			this.lblAssumptions = new System.Windows.Forms.Label();
			this.pnlAssumptions = new System.Windows.Forms.Panel();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnModifyAssumptions = new System.Windows.Forms.Button();
			this.lblCategoryLabel = new System.Windows.Forms.Label();
			this.lblCategory = new System.Windows.Forms.Label();
			this.btnHelp = new System.Windows.Forms.Button();
			this.lblDescription = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// lblIndicatorName
			// 
			this.lblIndicatorName.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblIndicatorName.ForeColor = System.Drawing.Color.Gray;
			this.lblIndicatorName.Location = new System.Drawing.Point(8, 4);
			this.lblIndicatorName.Name = "lblIndicatorName";
			this.lblIndicatorName.Size = new System.Drawing.Size(280, 48);
			this.lblIndicatorName.TabIndex = 5;
			this.lblIndicatorName.Text = "IndicatorName";
			// 
			// pnlFormula
			// 
			this.pnlFormula.Location = new System.Drawing.Point(8, 156);
			this.pnlFormula.Name = "pnlFormula";
			this.pnlFormula.Size = new System.Drawing.Size(276, 96);
			this.pnlFormula.TabIndex = 7;
			// 
			// lblFormula
			// 
			this.lblFormula.Location = new System.Drawing.Point(8, 140);
			this.lblFormula.Name = "lblFormula";
			this.lblFormula.Size = new System.Drawing.Size(116, 16);
			this.lblFormula.TabIndex = 8;
			this.lblFormula.Text = "Formula";
			// 
			// lblAssumptions
			// 
			this.lblAssumptions.Location = new System.Drawing.Point(8, 264);
			this.lblAssumptions.Name = "lblAssumptions";
			this.lblAssumptions.Size = new System.Drawing.Size(204, 16);
			this.lblAssumptions.TabIndex = 9;
			this.lblAssumptions.Text = "Assumptions that Affect this Indicator:";
			// 
			// pnlAssumptions
			// 
			this.pnlAssumptions.Location = new System.Drawing.Point(8, 280);
			this.pnlAssumptions.Name = "pnlAssumptions";
			this.pnlAssumptions.Size = new System.Drawing.Size(272, 84);
			this.pnlAssumptions.TabIndex = 10;
			// 
			// btnOK
			// 
			this.btnOK.BackColor = System.Drawing.SystemColors.Control;
			this.btnOK.Location = new System.Drawing.Point(204, 372);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(76, 24);
			this.btnOK.TabIndex = 11;
			this.btnOK.Text = "&OK";
			this.btnOK.UseVisualStyleBackColor = false;
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnModifyAssumptions
			// 
			this.btnModifyAssumptions.BackColor = System.Drawing.SystemColors.Control;
			this.btnModifyAssumptions.DialogResult = System.Windows.Forms.DialogResult.Abort;
			this.btnModifyAssumptions.Location = new System.Drawing.Point(48, 372);
			this.btnModifyAssumptions.Name = "btnModifyAssumptions";
			this.btnModifyAssumptions.Size = new System.Drawing.Size(134, 24);
			this.btnModifyAssumptions.TabIndex = 12;
			this.btnModifyAssumptions.Text = "&Modify Assumptions...";
			this.btnModifyAssumptions.UseVisualStyleBackColor = false;
			this.btnModifyAssumptions.Click += new System.EventHandler(this.btnModifyAssumptions_Click);
			// 
			// lblCategoryLabel
			// 
			this.lblCategoryLabel.Location = new System.Drawing.Point(8, 120);
			this.lblCategoryLabel.Name = "lblCategoryLabel";
			this.lblCategoryLabel.Size = new System.Drawing.Size(72, 16);
			this.lblCategoryLabel.TabIndex = 13;
			this.lblCategoryLabel.Text = "Category:";
			// 
			// lblCategory
			// 
			this.lblCategory.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblCategory.Location = new System.Drawing.Point(80, 120);
			this.lblCategory.Name = "lblCategory";
			this.lblCategory.Size = new System.Drawing.Size(208, 16);
			this.lblCategory.TabIndex = 14;
			// 
			// btnHelp
			// 
			this.btnHelp.BackColor = System.Drawing.SystemColors.Control;
			this.btnHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
			this.btnHelp.Location = new System.Drawing.Point(12, 368);
			this.btnHelp.Name = "btnHelp";
			this.btnHelp.Size = new System.Drawing.Size(28, 28);
			this.btnHelp.TabIndex = 116;
			this.btnHelp.UseVisualStyleBackColor = false;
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
			this.lblDescription.TabIndex = 117;
			// 
			// IndicatorInfo
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnOK;
			this.ClientSize = new System.Drawing.Size(294, 400);
			this.Controls.Add(this.lblDescription);
			this.Controls.Add(this.btnHelp);
			this.Controls.Add(this.lblCategory);
			this.Controls.Add(this.lblCategoryLabel);
			this.Controls.Add(this.btnModifyAssumptions);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.pnlAssumptions);
			this.Controls.Add(this.pnlFormula);
			this.Controls.Add(this.lblIndicatorName);
			this.Controls.Add(this.lblFormula);
			this.Controls.Add(this.lblAssumptions);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Name = "IndicatorInfo";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Indicator Info";
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		public ICVIndicator Indicator
		{
			set
			{
				// Both fields are replaced together so that ShowElement's indicator branch reads a
				// matching _Indicator.
				_Indicator = value;
				_element = value;
				// Setting the indicator repaints at once.
				ShowElement();
			}
			get
			{
				return _Indicator;
			}
		}

		public ICVElement Element
		{
			set
			{
				// Stores without redrawing; the new element appears only the next time ShowElement
				// runs, such as in OnLoad.
				_element = value;
				_Indicator = value as ICVIndicator;
			}
			get
			{
				return _element;
			}
		}
		
		private void Initialize()
		{
			// The element constructor lets this form show any ICVElement.
			// Indicators and attributes are supported.

			//	Set the icon for the form
			this.Icon = CVResourceLoader.LoadIcon("CV.ico");
			this.BackColor = CVResourceLoader.GetColor("formbg");

			//Create the grids.
			grdAssumptions = new CVGridControl();

			// Two columns fill the panel: assumption names in column 0 (150 px) and their formats
			// in column 1 (100 px).
			grdAssumptions.DataType = CVGridControlDataType.Assumption;
			grdAssumptions.SetColumnField(0, CVGridControlField.Name);
			grdAssumptions.SetColumnField(1, CVGridControlField.Format);
			grdAssumptions.SetColumnWidth(0, 150);
			grdAssumptions.SetColumnWidth(1, 100);
			grdAssumptions.Dock = System.Windows.Forms.DockStyle.Fill;

			pnlAssumptions.Controls.Add(grdAssumptions);

			// The formula box needs the element's Analysis, so it is built only when an element
			// exists at construction time.
			if (_element != null)
			{
				this.txtFormula	            = new FormulaEditBox(_element.Analysis);
				this.txtFormula.ReadOnly    = true;
				this.txtFormula.Dock        = DockStyle.Fill;
				this.pnlFormula.Controls.Add(txtFormula);
			}
			lblCategoryLabel.Text = CVResourceLoader.LoadString("str_category");
			lblAssumptions.Text = CVResourceLoader.LoadString("str_assumptionsaffectindicator");
			lblFormula.Text = CVResourceLoader.LoadString("str_formula");
			btnModifyAssumptions.Text = CVResourceLoader.LoadString("btn_modifyassumptions");
			btnOK.Text = CVResourceLoader.LoadString("btn_ok");
		}

		/// <summary>
		/// Shows the assumptions and other info for the indicator
		/// </summary>
		private void ShowElement()
		{
			if (_element == null)
				return;

			lblIndicatorName.Text = _element.Name;
			lblDescription.Text = _element.Description;
			lblCategory.Text = _element.Category;
			// Here _Indicator is the same object as _element, so its formula string can be read
			// directly.
			if (_element is ICVIndicator)
			{
				this.Text = "Indicator Info";
				lblAssumptions.Text = CVResourceLoader.LoadString("str_assumptionsaffectindicator");
				txtFormula.Text = _Indicator.FormulaString;
			}
			else if (_element is ICVAttribute)
			{
				ICVAttribute attr = _element as ICVAttribute;
				this.Text = "Attribute Info";
				lblIndicatorName.Text = attr.Layer.Name + ":" + attr.Name;
				// The test ignores case, but Replace swaps only the exact lowercase word. A label
				// with no match is given a fixed English text instead.
				string s = lblAssumptions.Text;
				if (s.ToLower().Contains("indicator"))
				{
					s = s.Replace("indicator", "attribute");
				}
				else
				{
					s = "Assumptions that affect this attribute";
				}
				lblAssumptions.Text = s;
				txtFormula.Text = attr.FormulaString;

			}

			//Populate the grids.

			try
			{
				// Fills the grid with the element's precedent links, filtered to assumptions. On
				// failure, a message box with the stack trace is shown and the dialog stays open.
				grdAssumptions.Data = _element.GetLinked(ecv_LinkType.Precedents, null, 
                    ecv_ComponentType.Assumption).GetComponentList();
			
			}
			catch(Exception e)
			{
				RenmeLix.BasicUI.MessageBox.Show(this, "Error displaying indicators: " + e.Message, "Indicator List", 
					MessageBoxButtons.OK, 
					MessageBoxIcon.Exclamation, 
					MessageBoxDefaultButton.Button1, 
                    e.StackTrace, 400, true);
			}

			// Modify Assumptions is enabled only when the grid has at least one row.
			this.btnModifyAssumptions.Enabled = grdAssumptions.ListView.Items.Count > 0;
		}

		private void ViewAssumptions()
		{
			// Closes this dialog first, then shows the assumption form. It fetches that form back,
			// casts it and passes it a freshly queried precedent list.
			this.Close();
			_FormsMgr.ShowForm(ecv_Form.AssumptionControl);
			((AssumptionControlWindow)_FormsMgr.GetForm(ecv_Form.AssumptionControl)).ShowAssumptions(_element.GetLinked(ecv_LinkType.Precedents, null, ecv_ComponentType.Assumption).GetComponentList());
		}	

		private void OnOK()
		{
			// Gives a modal caller OK as the result.
			this.DialogResult = DialogResult.OK;
			this.Close();
		}

		private void OnHelp(int iTopic)
		{
			CVHtmlHelper.DisplayTopic(iTopic);
		}

		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);

			if (_element != null)
			{
				// Populate the controls.
				ShowElement();
			}
		}

		protected override void OnClosed(EventArgs e)
		{
            GUIHelper.SetArcMapForeground();
			
			base.OnClosed (e);
		}


		/// <summary>
		/// OK is both the AcceptButton and the CancelButton, so Enter and Escape both end up here
		/// and return OK.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			this.OnOK();
		}

		private void btnHelp_Click(object sender, System.EventArgs e)
		{
			// Topic 112 is used for indicators; every other element, attributes included, gets
			// topic 78.
			int topic = 112;
			if ((_element is ICVIndicator) == false)
			{
				topic = 78;
			}
			OnHelp(topic);
		}

		/// <summary>
		/// The button's designer DialogResult of Abort means a modal caller sees Abort when this
		/// path closes the dialog.
		/// </summary>
		private void btnModifyAssumptions_Click(object sender, System.EventArgs e)
		{
			this.ViewAssumptions();
		}
	}
}
