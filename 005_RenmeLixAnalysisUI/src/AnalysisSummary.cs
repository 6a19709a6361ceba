/*
 * A read-only Windows Forms dialog that shows one analysis's name, description, location, author
 * and scenarios. The constructor builds the designer controls, then Initialize stores the analysis
 * and replaces the designer's placeholder text and images with resources from CVResourceLoader.
 * The analysis data itself is filled in only when the form loads, where OnLoad calls ShowAnalysis.
 * Scenario names are made bold by recording their character ranges while the text is built, then
 * selecting each range and applying a bold font.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using RenmeLix.Analysis;
using RenmeLix.Utility;
using CharacterRange = System.Drawing.CharacterRange;

namespace RenmeLix.AnalysisUI
{
	public class AnalysisSummary : Form
	{
		private System.ComponentModel.IContainer components;
		internal System.Windows.Forms.PictureBox pctLogo;
		internal System.Windows.Forms.Label lblScreenTitle;
		internal System.Windows.Forms.PictureBox pctGridType;
		internal System.Windows.Forms.Label lblAnalysisDescription;
		internal System.Windows.Forms.Label lblAnalysisPath;
		internal System.Windows.Forms.Label lblOwner;
		internal System.Windows.Forms.Label lblScenarios;
		internal System.Windows.Forms.Label lblAnalysisPathDisplay;
		internal System.Windows.Forms.Label lblOwnerDisplay;
		internal System.Windows.Forms.Button btnClose;
		internal System.Windows.Forms.TextBox txtDescription;
		internal System.Windows.Forms.RichTextBox txtScenarios;
		internal System.Windows.Forms.Button btnHelp;

		/// <summary>
		/// Set once in Initialize and read in OnLoad; it must not be null, because ShowAnalysis
		/// reads its members directly.
		/// </summary>
		private ICVAnalysis _Analysis;

		// A parameter is used to pass in the main analysis object rather than relying on
		// the singleton in case we can abstract this gui class at some point.
		public AnalysisSummary(ICVAnalysis analysis)
		{
			InitializeComponent();
			// Must run after InitializeComponent, or the designer's placeholder text and images
			// would overwrite the loaded resources.
			Initialize(analysis);
		}
	
		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region WinForms Designer generated code
		[System.Diagnostics.DebuggerStepThrough()]private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(AnalysisSummary));
			this.pctLogo = new System.Windows.Forms.PictureBox();
			this.lblScreenTitle = new System.Windows.Forms.Label();
			this.pctGridType = new System.Windows.Forms.PictureBox();
			this.lblAnalysisDescription = new System.Windows.Forms.Label();
			this.lblAnalysisPath = new System.Windows.Forms.Label();
			this.lblOwner = new System.Windows.Forms.Label();
			this.lblScenarios = new System.Windows.Forms.Label();
			this.txtDescription = new System.Windows.Forms.TextBox();
			this.lblAnalysisPathDisplay = new System.Windows.Forms.Label();
			this.lblOwnerDisplay = new System.Windows.Forms.Label();
			this.btnClose = new System.Windows.Forms.Button();
			this.txtScenarios = new System.Windows.Forms.RichTextBox();
			this.btnHelp = new System.Windows.Forms.Button();
			this.SuspendLayout();
			//
			//pctLogo
			//
			this.pctLogo.Image = (System.Drawing.Image) (resources.GetObject("pctLogo.Image"));
			this.pctLogo.Location = new System.Drawing.Point(484, 0);
			this.pctLogo.Name = "pctLogo";
			this.pctLogo.Size = new System.Drawing.Size(45, 45);
			this.pctLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pctLogo.TabIndex = 12;
			this.pctLogo.TabStop = false;
			//
			//lblScreenTitle
			//
			this.lblScreenTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 12, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, Convert.ToByte(0));
			this.lblScreenTitle.ForeColor = System.Drawing.Color.Gray;
			this.lblScreenTitle.Location = new System.Drawing.Point(36, 4);
			this.lblScreenTitle.Name = "lblScreenTitle";
			this.lblScreenTitle.Size = new System.Drawing.Size(464, 22);
			this.lblScreenTitle.TabIndex = 11;
			this.lblScreenTitle.Text = "Summary of [Analysis Name]";
			//
			//pctGridType
			//
			this.pctGridType.Image = (System.Drawing.Image) (resources.GetObject("pctGridType.Image"));
			this.pctGridType.Location = new System.Drawing.Point(4, 4);
			this.pctGridType.Name = "pctGridType";
			this.pctGridType.Size = new System.Drawing.Size(32, 32);
			this.pctGridType.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pctGridType.TabIndex = 13;
			this.pctGridType.TabStop = false;
			//
			//lblAnalysisDescription
			//
			this.lblAnalysisDescription.Location = new System.Drawing.Point(6, 50);
			this.lblAnalysisDescription.Name = "lblAnalysisDescription";
			this.lblAnalysisDescription.Size = new System.Drawing.Size(68, 23);
			this.lblAnalysisDescription.TabIndex = 14;
			this.lblAnalysisDescription.Text = "Description";
			//
			//lblAnalysisPath
			//
			this.lblAnalysisPath.Location = new System.Drawing.Point(6, 142);
			this.lblAnalysisPath.Name = "lblAnalysisPath";
			this.lblAnalysisPath.Size = new System.Drawing.Size(66, 18);
			this.lblAnalysisPath.TabIndex = 15;
			this.lblAnalysisPath.Text = "Location";
			//
			//lblOwner
			//
			this.lblOwner.Location = new System.Drawing.Point(6, 164);
			this.lblOwner.Name = "lblOwner";
			this.lblOwner.Size = new System.Drawing.Size(66, 18);
			this.lblOwner.TabIndex = 16;
			this.lblOwner.Text = "Author";
			//
			//lblScenarios
			//
			this.lblScenarios.Location = new System.Drawing.Point(6, 186);
			this.lblScenarios.Name = "lblScenarios";
			this.lblScenarios.Size = new System.Drawing.Size(66, 18);
			this.lblScenarios.TabIndex = 17;
			this.lblScenarios.Text = "Scenarios";
			//
			//txtDescription
			//
			this.txtDescription.BackColor = System.Drawing.SystemColors.Control;
			this.txtDescription.Location = new System.Drawing.Point(84, 48);
			this.txtDescription.Multiline = true;
			this.txtDescription.Name = "txtDescription";
			this.txtDescription.ReadOnly = true;
			this.txtDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.txtDescription.Size = new System.Drawing.Size(436, 84);
			this.txtDescription.TabIndex = 18;
			this.txtDescription.Text = "";
			//
			//lblAnalysisPathDisplay
			//
			this.lblAnalysisPathDisplay.Location = new System.Drawing.Point(86, 142);
			this.lblAnalysisPathDisplay.Name = "lblAnalysisPathDisplay";
			this.lblAnalysisPathDisplay.Size = new System.Drawing.Size(434, 18);
			this.lblAnalysisPathDisplay.TabIndex = 19;
			this.lblAnalysisPathDisplay.Text = "Path displays here.";
			//
			//lblOwnerDisplay
			//
			this.lblOwnerDisplay.Location = new System.Drawing.Point(86, 164);
			this.lblOwnerDisplay.Name = "lblOwnerDisplay";
			this.lblOwnerDisplay.Size = new System.Drawing.Size(434, 18);
			this.lblOwnerDisplay.TabIndex = 20;
			this.lblOwnerDisplay.Text = "Owner displays here.";
			//
			//btnClose
			//
			this.btnClose.BackColor = System.Drawing.SystemColors.Control;
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnClose.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, Convert.ToByte(0));
			this.btnClose.Image = (System.Drawing.Image) (resources.GetObject("btnClose.Image"));
			this.btnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.btnClose.Location = new System.Drawing.Point(440, 310);
			this.btnClose.Name = "btnClose";
			this.btnClose.Size = new System.Drawing.Size(80, 24);
			this.btnClose.TabIndex = 22;
			this.btnClose.Text = "Close";
			//
			//txtScenarios
			//
			this.txtScenarios.BackColor = System.Drawing.SystemColors.Control;
			this.txtScenarios.Location = new System.Drawing.Point(84, 186);
			this.txtScenarios.Name = "txtScenarios";
			this.txtScenarios.ReadOnly = true;
			this.txtScenarios.Size = new System.Drawing.Size(436, 112);
			this.txtScenarios.TabIndex = 23;
			this.txtScenarios.Text = "";
			//
			//btnHelp
			//
			this.btnHelp.BackColor = System.Drawing.SystemColors.Control;
			this.btnHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, Convert.ToByte(0));
			this.btnHelp.Image = (System.Drawing.Image) (resources.GetObject("btnHelp.Image"));
			this.btnHelp.Location = new System.Drawing.Point(8, 306);
			this.btnHelp.Name = "btnHelp";
			this.btnHelp.Size = new System.Drawing.Size(28, 28);
			this.btnHelp.TabIndex = 24;
			//
			//AnalysisSummary
			//
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.BackColor = System.Drawing.Color.FromArgb((int) (Convert.ToByte(241)), (int) (Convert.ToByte(246)), (int) (Convert.ToByte(253)));
			this.CancelButton = this.btnClose;
			this.ClientSize = new System.Drawing.Size(528, 340);
			this.Controls.Add(this.btnHelp);
			this.Controls.Add(this.txtScenarios);
			this.Controls.Add(this.btnClose);
			this.Controls.Add(this.lblOwnerDisplay);
			this.Controls.Add(this.lblAnalysisPathDisplay);
			this.Controls.Add(this.txtDescription);
			this.Controls.Add(this.lblScenarios);
			this.Controls.Add(this.lblOwner);
			this.Controls.Add(this.lblAnalysisPath);
			this.Controls.Add(this.lblAnalysisDescription);
			this.Controls.Add(this.pctGridType);
			this.Controls.Add(this.pctLogo);
			this.Controls.Add(this.lblScreenTitle);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Icon = (System.Drawing.Icon) (resources.GetObject("$this.Icon"));
			this.Name = "AnalysisSummary";
			this.Text = "Analysis Summary";
			this.ResumeLayout(false);

			this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
		}
		#endregion

		#region Initialization and loading
		private void Initialize(ICVAnalysis analysis)
		{
			_Analysis = analysis;

			// load resources
			this.Text = CVResourceLoader.LoadString("title_analysissummary");
			this.Icon = CVResourceLoader.LoadIcon("CV.ico");
			this.BackColor = CVResourceLoader.GetColor("formbg");

			pctGridType.Image = CVResourceLoader.LoadBitmap("Analysis-32.gif");
			pctLogo.Image = CVResourceLoader.LoadBitmap("CV-Logo-2-Tone-32.gif");

			lblAnalysisDescription.Text = CVResourceLoader.LoadString("str_description");
			lblAnalysisPath.Text = CVResourceLoader.LoadString("str_location");
			lblOwner.Text = CVResourceLoader.LoadString("str_author");
			lblScenarios.Text = CVResourceLoader.LoadString("str_scenarios", true);				
			
			btnClose.Text = CVResourceLoader.LoadString("btn_close");
			btnClose.Image = CVResourceLoader.LoadBitmap("Close-16.gif");
			btnHelp.Image = CVResourceLoader.LoadBitmap("Help-16.gif");
		}

		// displays the name and description of the analysis
		// as well as the scenarios in the analysis
		private void ShowAnalysis(ICVAnalysis an)
		{
			ArrayList arrSelToBold = new ArrayList();
			Font fontBold = null;
			CharacterRange charRange;
			charRange = new CharacterRange();
			string strInfo = "";
			int iStart = 0;

			lblScreenTitle.Text = CVResourceLoader.CreateString("str_summaryof", an.Name);
			txtDescription.Text = an.Description;
			lblAnalysisPathDisplay.Text = an.Path;

			lblOwnerDisplay.Text = an.Author;

			// With no scenarios, the text stays empty and no ranges are made bold.
			foreach(ICVScenario sc in an.Scenarios)
			{
				charRange = new CharacterRange();
				charRange.First = iStart;
				charRange.Length = sc.Name.Length;
				arrSelToBold.Add(charRange);
				strInfo += sc.Name + System.Environment.NewLine + "\t" + sc.Description + System.Environment.NewLine + System.Environment.NewLine;

				// The offset counts the newline after the name, the tab and the two newlines after
				// the description as one character each, so it lines up with how the rich text box
				// indexes its text. For example, name "A" and description "xy" starting at 0 give
				// a next start of 0+1+1+1+2+1+1 = 7.
				iStart = iStart + sc.Name.Length + 1 + 1 + sc.Description.Length + 1 + 1;
			}

			txtScenarios.Text = strInfo;

			// One font, one point larger than the box's own, is shared by every bold range.
			fontBold = new Font(txtScenarios.Font.FontFamily, txtScenarios.Font.Size + 1, FontStyle.Bold);
			foreach(CharacterRange cr in arrSelToBold)
			{
				charRange = cr;
				txtScenarios.Select(cr.First, cr.Length);
				txtScenarios.SelectionFont = fontBold;
			}

			// reset selection
			txtScenarios.Select(0,0);			
		}

		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			ShowAnalysis(_Analysis);
		}
 		
		private void OnHelp(int iTopic)
		{
			CVHtmlHelper.DisplayTopic(iTopic);
		}

		private void btnHelp_Click(object sender, EventArgs e)
		{
			// Topic 561 is passed unchanged to CVHtmlHelper.DisplayTopic.
			OnHelp(561);
		}
		#endregion
	}
}
