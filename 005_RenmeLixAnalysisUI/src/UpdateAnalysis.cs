/*
 * A dialog that forces a recompute of an analysis, for one scenario or for all of them, limited to
 * the layers and indicators the user checks. The constructor builds the controls and applies
 * resource strings. OnLoad then fills the indicator list, the layer list and the scenario combo,
 * and pre-checks any initial layers. Checking a layer marks each indicator that depends on it as
 * forced: the indicator is checked, starred and cannot be unchecked. The shared fields
 * _bIgnoreCheck and _ForcedIndicators hold this state. Force Update asks for confirmation, hides
 * the dialog, runs either a full update or per-layer updates plus the scheduled indicator updates,
 * and then closes the dialog.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using MessageBox = RenmeLix.BasicUI.MessageBox;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI
{
	/// <summary>
	/// Summary description for UpdateAnalysis.
	/// </summary>
	public class UpdateAnalysis : System.Windows.Forms.Form
	{
        /// <summary>
        /// True while a Ctrl-click cascade or a layer's indicator marking sets other items.
        /// </summary>
        private bool _bIgnoreCheck = false;
        /// <summary>
        /// Set once by Initialize; every list-filling and update method reads it through the
        /// Analysis property.
        /// </summary>
        private ICVAnalysis _Analysis;
        /// <summary>
        /// Layer names to pre-check when the form loads. When null, every listed layer stays
        /// checked.
        /// </summary>
        private System.Collections.ICollection _InitialLayers;

		private ICVAnalysis Analysis 
		{
			get {return _Analysis;}
		}

		public System.Collections.ICollection InitialLayers
		{
			set {_InitialLayers = value;}
		}

        /// <summary>
        /// Indicators that depend on at least one checked layer. They are shown with a trailing
        /// "*", are held checked by lstIndicators_ItemCheck, and are left out of
        /// GetCheckedIndicators because the layer updates already recompute them.
        /// </summary>
        private System.Collections.ArrayList _ForcedIndicators = new System.Collections.ArrayList();

		#region UI Components
		private System.ComponentModel.IContainer components;
		internal System.Windows.Forms.PictureBox pctLogo;
		internal System.Windows.Forms.Button btnHelp;
		internal System.Windows.Forms.Label lblUpdateInstructions1;
		internal System.Windows.Forms.Button btnCancel;
		internal System.Windows.Forms.Label lblScreenTitle;
		internal System.Windows.Forms.Label lblUpdateInstructions2;
		internal System.Windows.Forms.Button btnForceUpdate;
		internal System.Windows.Forms.Label lblLayers;
		internal System.Windows.Forms.Label lblScenarios;
		internal System.Windows.Forms.ColumnHeader ColumnHeader1;
		internal System.Windows.Forms.ColumnHeader ColumnHeader2;
		internal System.Windows.Forms.ListView lstLayers;
		internal System.Windows.Forms.ComboBox cboScenario;
		internal System.Windows.Forms.ImageList ListImages;
		internal System.Windows.Forms.ListView lstIndicators;
		internal System.Windows.Forms.ColumnHeader ColumnHeader3;
		internal System.Windows.Forms.Label lblIndicators;
		internal System.Windows.Forms.Label Label1;
		#endregion

        /// <summary>
        /// InitializeComponent must run first, because Initialize writes into the controls it
        /// creates.
        /// </summary>
        public UpdateAnalysis(ICVAnalysis analysis)
		{
            InitializeComponent();
            Initialize(analysis);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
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
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(UpdateAnalysis));
			this.pctLogo = new System.Windows.Forms.PictureBox();
			this.btnHelp = new System.Windows.Forms.Button();
			this.lblUpdateInstructions1 = new System.Windows.Forms.Label();
			this.btnCancel = new System.Windows.Forms.Button();
			this.btnForceUpdate = new System.Windows.Forms.Button();
			this.lblScreenTitle = new System.Windows.Forms.Label();
			this.lblUpdateInstructions2 = new System.Windows.Forms.Label();
			this.lblLayers = new System.Windows.Forms.Label();
			this.lblScenarios = new System.Windows.Forms.Label();
			this.cboScenario = new System.Windows.Forms.ComboBox();
			this.lstLayers = new System.Windows.Forms.ListView();
			this.ColumnHeader1 = new System.Windows.Forms.ColumnHeader();
			this.ColumnHeader2 = new System.Windows.Forms.ColumnHeader();
			this.ListImages = new System.Windows.Forms.ImageList(this.components);
			this.lstIndicators = new System.Windows.Forms.ListView();
			this.ColumnHeader3 = new System.Windows.Forms.ColumnHeader();
			this.lblIndicators = new System.Windows.Forms.Label();
			this.Label1 = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// pctLogo
			// 
			this.pctLogo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.pctLogo.Image = ((System.Drawing.Image)(resources.GetObject("pctLogo.Image")));
			this.pctLogo.Location = new System.Drawing.Point(414, 0);
			this.pctLogo.Name = "pctLogo";
			this.pctLogo.Size = new System.Drawing.Size(45, 45);
			this.pctLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pctLogo.TabIndex = 111;
			this.pctLogo.TabStop = false;
			// 
			// btnHelp
			// 
			this.btnHelp.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.btnHelp.BackColor = System.Drawing.SystemColors.Control;
			this.btnHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
			this.btnHelp.Location = new System.Drawing.Point(6, 456);
			this.btnHelp.Name = "btnHelp";
			this.btnHelp.Size = new System.Drawing.Size(28, 28);
			this.btnHelp.TabIndex = 110;
			// 
			// lblUpdateInstructions1
			// 
			this.lblUpdateInstructions1.Location = new System.Drawing.Point(4, 46);
			this.lblUpdateInstructions1.Name = "lblUpdateInstructions1";
			this.lblUpdateInstructions1.Size = new System.Drawing.Size(446, 20);
			this.lblUpdateInstructions1.TabIndex = 106;
			this.lblUpdateInstructions1.Text = "Updating an analysis reruns all formulas in the analysis.";
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnCancel.Location = new System.Drawing.Point(378, 462);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 109;
			this.btnCancel.Text = "Cancel";
			// 
			// btnForceUpdate
			// 
			this.btnForceUpdate.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.btnForceUpdate.BackColor = System.Drawing.SystemColors.Control;
			this.btnForceUpdate.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnForceUpdate.Location = new System.Drawing.Point(260, 462);
			this.btnForceUpdate.Name = "btnForceUpdate";
			this.btnForceUpdate.Size = new System.Drawing.Size(112, 23);
			this.btnForceUpdate.TabIndex = 108;
			this.btnForceUpdate.Text = "Force Update";
			// 
			// lblScreenTitle
			// 
			this.lblScreenTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblScreenTitle.ForeColor = System.Drawing.Color.Gray;
			this.lblScreenTitle.Location = new System.Drawing.Point(4, 12);
			this.lblScreenTitle.Name = "lblScreenTitle";
			this.lblScreenTitle.Size = new System.Drawing.Size(306, 22);
			this.lblScreenTitle.TabIndex = 107;
			this.lblScreenTitle.Text = "Update [Analysis Name]";
			// 
			// lblUpdateInstructions2
			// 
			this.lblUpdateInstructions2.Location = new System.Drawing.Point(4, 68);
			this.lblUpdateInstructions2.Name = "lblUpdateInstructions2";
			this.lblUpdateInstructions2.Size = new System.Drawing.Size(446, 56);
			this.lblUpdateInstructions2.TabIndex = 113;
			this.lblUpdateInstructions2.Text = "A complete update is not normally necessary, since your analysis is dynamically updated as changes are made. Depending on the number of calculations and the number of datasets in your analysis, a complete update can take a long time. To save time, select only the scenarios and layers that you want to update.";
			// 
			// lblLayers
			// 
			this.lblLayers.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblLayers.Location = new System.Drawing.Point(4, 172);
			this.lblLayers.Name = "lblLayers";
			this.lblLayers.Size = new System.Drawing.Size(450, 16);
			this.lblLayers.TabIndex = 114;
			this.lblLayers.Text = "Layers to Update   (Use Ctrl-Click to check all layers on or off)";
			// 
			// lblScenarios
			// 
			this.lblScenarios.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblScenarios.Location = new System.Drawing.Point(4, 126);
			this.lblScenarios.Name = "lblScenarios";
			this.lblScenarios.Size = new System.Drawing.Size(190, 16);
			this.lblScenarios.TabIndex = 115;
			this.lblScenarios.Text = "Scenario to Update";
			// 
			// cboScenario
			// 
			this.cboScenario.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboScenario.Location = new System.Drawing.Point(4, 144);
			this.cboScenario.Name = "cboScenario";
			this.cboScenario.Size = new System.Drawing.Size(192, 21);
			this.cboScenario.TabIndex = 116;
			// 
			// lstLayers
			// 
			this.lstLayers.CheckBoxes = true;
			this.lstLayers.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
																																								this.ColumnHeader1,
																																								this.ColumnHeader2});
			this.lstLayers.FullRowSelect = true;
			this.lstLayers.GridLines = true;
			this.lstLayers.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.lstLayers.Location = new System.Drawing.Point(4, 188);
			this.lstLayers.MultiSelect = false;
			this.lstLayers.Name = "lstLayers";
			this.lstLayers.Size = new System.Drawing.Size(450, 142);
			this.lstLayers.SmallImageList = this.ListImages;
			this.lstLayers.TabIndex = 117;
			this.lstLayers.View = System.Windows.Forms.View.Details;
			// 
			// ColumnHeader1
			// 
			this.ColumnHeader1.Text = "Layer";
			this.ColumnHeader1.Width = 131;
			// 
			// ColumnHeader2
			// 
			this.ColumnHeader2.Text = "Source";
			this.ColumnHeader2.Width = 299;
			// 
			// ListImages
			// 
			this.ListImages.ImageSize = new System.Drawing.Size(16, 16);
			this.ListImages.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ListImages.ImageStream")));
			this.ListImages.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// lstIndicators
			// 
			this.lstIndicators.CheckBoxes = true;
			this.lstIndicators.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
																																										 this.ColumnHeader3});
			this.lstIndicators.FullRowSelect = true;
			this.lstIndicators.GridLines = true;
			this.lstIndicators.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
			this.lstIndicators.Location = new System.Drawing.Point(4, 350);
			this.lstIndicators.MultiSelect = false;
			this.lstIndicators.Name = "lstIndicators";
			this.lstIndicators.Size = new System.Drawing.Size(450, 84);
			this.lstIndicators.SmallImageList = this.ListImages;
			this.lstIndicators.TabIndex = 119;
			this.lstIndicators.View = System.Windows.Forms.View.Details;
			// 
			// ColumnHeader3
			// 
			this.ColumnHeader3.Text = "Assumption";
			this.ColumnHeader3.Width = 431;
			// 
			// lblIndicators
			// 
			this.lblIndicators.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblIndicators.Location = new System.Drawing.Point(4, 334);
			this.lblIndicators.Name = "lblIndicators";
			this.lblIndicators.Size = new System.Drawing.Size(450, 16);
			this.lblIndicators.TabIndex = 118;
			this.lblIndicators.Text = "Indicators to Update  (Use Ctrl-Click to check all indicators on or off)";
			// 
			// Label1
			// 
			this.Label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.Label1.Location = new System.Drawing.Point(6, 436);
			this.Label1.Name = "Label1";
			this.Label1.Size = new System.Drawing.Size(448, 16);
			this.Label1.TabIndex = 120;
			this.Label1.Text = "*: These indicators will be updated as a result of a layer update.";
			// 
			// UpdateAnalysis
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(241)), ((System.Byte)(246)), ((System.Byte)(253)));
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(458, 488);
			this.Controls.Add(this.Label1);
			this.Controls.Add(this.lstIndicators);
			this.Controls.Add(this.lblIndicators);
			this.Controls.Add(this.lstLayers);
			this.Controls.Add(this.cboScenario);
			this.Controls.Add(this.lblScenarios);
			this.Controls.Add(this.lblLayers);
			this.Controls.Add(this.lblUpdateInstructions2);
			this.Controls.Add(this.pctLogo);
			this.Controls.Add(this.btnHelp);
			this.Controls.Add(this.lblUpdateInstructions1);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnForceUpdate);
			this.Controls.Add(this.lblScreenTitle);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Name = "UpdateAnalysis";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Update Analysis Data";
			this.ResumeLayout(false);
			this.btnForceUpdate.Click += new System.EventHandler(this.btnForceUpdate_Click);
			this.lstLayers.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.lstLayers_ItemCheck);
			this.lstIndicators.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.lstIndicators_ItemCheck);
			this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);

		}
		#endregion
		#region Private Methods

        /// <summary>
        /// Stores the analysis and replaces the designer's images and texts with resource-loaded
        /// ones; the title embeds the analysis name.
        /// </summary>
        private void Initialize(ICVAnalysis analysis)
        {
            _Analysis = analysis;
            // apply the resource strings
            BackColor = CVResourceLoader.GetColor("formbg");
            Icon = CVResourceLoader.LoadIcon("CV.ico");
            pctLogo.Image = CVResourceLoader.LoadBitmap("45x45.gif");
            btnHelp.Image = CVResourceLoader.LoadBitmap("Help-16.gif");

            Text = CVResourceLoader.LoadString("title_updateanalysis");
            lblScreenTitle.Text = CVResourceLoader.CreateString("str_updateanalysis", analysis.Name);
            lblUpdateInstructions1.Text = CVResourceLoader.LoadString("str_updatedescription");
            lblUpdateInstructions2.Text = CVResourceLoader.LoadString("str_forceupdatewarning");
            lblScenarios.Text = CVResourceLoader.LoadString("str_scenariotoupdate");
            lblLayers.Text = CVResourceLoader.LoadString("str_layerstoupdate");
            lblIndicators.Text = CVResourceLoader.LoadString("str_indicatorstoupdate");
            lstLayers.Columns[0].Text = CVResourceLoader.LoadString("str_layer");
            lstLayers.Columns[1].Text = CVResourceLoader.LoadString("str_source");
            btnForceUpdate.Text = CVResourceLoader.LoadString("btn_forceupdate");
            btnCancel.Text = CVResourceLoader.LoadString("btn_cancel");
        }

        /// <summary>
        /// Adds one checked row per usable data layer of the base scenario's map, with the layer as
        /// the row's Tag and its source path as the second column.
        /// </summary>
        private void ListLayers()
        {
            ICVLayer lyr = null;
            ListViewItem item = null;
            IDictionary layernames = null;
            string name = null;

            // The names come from the base scenario's map only, and each one is resolved through
            // Analysis.Layers. Names with no matching layer are skipped.
            layernames = ArcHelper.GetDataLayerNames(Analysis.Scenarios.BaseScenario.Map);

            foreach (int key in layernames.Keys)
            {
                name = Convert.ToString(layernames[key]);
                lyr = Analysis.Layers[name];

                // The analysis creates a common layer for each service layer - if we list both the service layers and the common
                // layers, there will be duplicates. Since a common layer may be listed more than once - for each scenario it appears in -
                // this check makes sure that the layer objects haven't already added to the list
                if ((lyr != null) && ArcHelper.CanUseServiceLayerInFormulas(lyr))
                {
                    item = lstLayers.Items.Add(lyr.Name);
                    item.SubItems.Add(lyr.SourcePath);
                    item.Tag = lyr;
                    item.Checked = true;

                    // Image 0 marks a dynamic layer and image 1 any other layer; indicator rows
                    // use image 2.
                    if (lyr.IsDynamic)
                        item.ImageIndex = 0;
                    else
                        item.ImageIndex = 1;
                }
            }
        }

        /// <summary>
        /// Entry 0 is always the "all scenarios" item, so ForceUpdate treats a selected index of 0
        /// as no single scenario.
        /// </summary>
        private void ListScenarios()
        {
            cboScenario.Items.Clear();
            cboScenario.Items.Add(CVResourceLoader.LoadString("str_allscenarios"));
            foreach (string scen in ArcHelper.GetDataFrames(Analysis))
            {
                // Only data frames that are also scenarios of the analysis are offered.
                if (Analysis.Scenarios.Contains(scen))
                {
                    cboScenario.Items.Add(scen);
                }
            }
            cboScenario.SelectedIndex = 0;
        }

        private void ListIndicators()
        {
            lstIndicators.Items.Clear();
            foreach (ICVIndicator ind in Analysis.Indicators)
            {
                ListViewItem item = lstIndicators.Items.Add(ind.Name);
                item.Tag = ind;
                item.ImageIndex = 2;
                item.Checked = true;
            }
        }

        /// <summary>
        /// The overloads funnel into the three-argument version. A null currentItem excludes no row
        /// from the scan.
        /// </summary>
        private void EnableForce(ListViewItem currentItem)
        {
            EnableForce(currentItem, false);
        }

        private void EnableForce()
        {
            EnableForce(null, false);
        }

        /// <summary>
        /// Called from ItemCheck handlers, where the changing row's Checked property still holds
        /// its old value. For that reason the row is skipped and its new state is passed in.
        /// Example: the only checked layer is being unchecked, so no other row is checked and the
        /// button is disabled.
        /// </summary>
        private void EnableForce(ListViewItem currentItem, bool bCurrentChecked)
        {
            if (bCurrentChecked)
            {
                btnForceUpdate.Enabled = true;
                return;
            }

            foreach (ListViewItem item in lstLayers.Items)
            {
                if ((!(item == currentItem)) && (item.Checked))
                {
                    btnForceUpdate.Enabled = true;
                    return;
                }
            }

            foreach (ListViewItem item in lstIndicators.Items)
            {
                if ((!(item == currentItem)) && (item.Checked))
                {
                    btnForceUpdate.Enabled = true;
                    return;
                }
            }

            // Reached only when no row other than currentItem is checked in either list.
            btnForceUpdate.Enabled = false;
        }

        /// <summary>
        /// Layers are unchecked before indicators. Each layer uncheck releases its forced
        /// indicators through lstLayers_ItemCheck, so the indicator unchecks that follow are not
        /// overridden.
        /// </summary>
        private void CheckLayers(System.Collections.ICollection layernames)
        {
            ArrayList lowerNames = null;

            // Clears the checks when the component is reused for a new operation
            foreach (ListViewItem item in lstLayers.Items)
            {
                item.Checked = false;
            }

            foreach (ListViewItem item in lstIndicators.Items)
            {
                item.Checked = false;
            }

            // Matching ignores case: "Roads" checks a row shown as "ROADS". Names with no matching
            // row are ignored.
            lowerNames = new ArrayList();
            foreach (string name in layernames)
                lowerNames.Add(name.ToLower());

            foreach (ListViewItem item in lstLayers.Items)
            {
                if (lowerNames.Contains(item.Text.ToLower()))
                    item.Checked = true;
            }
        }

        /// <summary>
        /// True when every row in both lists is checked, including when both lists are empty.
        /// ForceUpdate then runs a whole-analysis update instead of the selective path.
        /// </summary>
        private bool AllChecked()
        {
            foreach (ListViewItem item in lstLayers.Items)
            {
                if (!item.Checked)
                    return false;
            }
            foreach (ListViewItem item in lstIndicators.Items)
            {
                if (!item.Checked)
                    return false;
            }
            return true;
        }

        /// <summary>
        /// Returns the Tag of each checked layer row, in list order.
        /// </summary>
        private ArrayList GetCheckedLayers()
        {
            ArrayList layers = new ArrayList();
            foreach (ListViewItem item in lstLayers.Items)
            {
                if (item.Checked)
                {
                    layers.Add(item.Tag);
                }
            }
            return layers;
        }

        private ArrayList GetCheckedIndicators()
        {
            ArrayList inds = new ArrayList();
            foreach (ListViewItem item in lstIndicators.Items)
            {
                // Forced indicators are skipped even though they are checked, because updating
                // their layers recomputes them.
                if (item.Checked && !(_ForcedIndicators.Contains(item.Tag)))
                {
                    inds.Add(item.Tag);
                }
            }
            return inds;
        }

        private void OnHelp(int iTopic)
        {
            CVHtmlHelper.DisplayTopic(iTopic);
        }

        /// <summary>
        /// Walks the layer's dependents and acts only on those whose component type is Indicator.
        /// When bUpdate is true, it checks the row, stars the name and records the indicator once.
        /// When bUpdate is false, it restores the plain name and removes the indicator from the
        /// forced list, leaving the check state as it is.
        /// </summary>
        private void CheckIndicators(ICVLayer layer, bool bUpdate)
        {
            ListViewItem item = null;

            ICVAnalysisComponent comp = null;
            foreach (ICVAnalysisComponent tempComp in layer.GetLinked(ecv_LinkType.Dependents))
            {
                comp = tempComp as ICVAnalysisComponent;
                if (comp.ComponentType == ecv_ComponentType.Indicator)
                {
                    item = GetIndicatorItem(comp as ICVIndicator);
                    if (bUpdate == true)
                    {
                        item.Checked = true;
                        item.Text = comp.Name + "*";
                        if (!(_ForcedIndicators.Contains(comp)))
                        {
                            _ForcedIndicators.Add(comp);
                        }
                    }
                    else
                    {
                        item.Text = comp.Name;
                        _ForcedIndicators.Remove(comp);
                    }
                }
            }
        }

        /// <summary>
        /// Finds an indicator's row by comparing the Tag reference; returns null when no row holds
        /// it.
        /// </summary>
        private ListViewItem GetIndicatorItem(ICVIndicator ind)
        {
            foreach (ListViewItem item in lstIndicators.Items)
            {
                if (item.Tag == ind)
                    return item;
            }
            return null;
        }

        /// <summary>
        /// Works out the target scenario, then asks for confirmation; nothing changes if the user
        /// answers No.
        /// </summary>
        private void ForceUpdate()
        {
            ICVScenario scen = null;
            CVDependencyList list = null;

            // Index 0 is the "all scenarios" entry, so scen stays null; any other index looks up
            // the scenario by its displayed text.
            if (cboScenario.SelectedIndex > 0)
            {
                scen = Analysis.Scenarios[cboScenario.Text];
            }

            if (MessageBox.ShowRes(this, "msg_forceupdate", "title_updateanalysis", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk) == DialogResult.Yes)
            {
                // Manually activate the ArcMap form - the wizards don't activate it when closed
                // user32 is a Windows DLL; where it is missing (mono) the update goes on without it.
                try { GUIHelper.SetForegroundWindow(Analysis.Application.FormsManager.AppWindowHandle); }
                catch (TypeLoadException) { }

                // The dialog is hidden before the update runs and is closed once the update
                // finishes.
                Visible = false;

                // Force explicit window refreshes after making the dialog invisible
                System.Threading.Thread.Sleep(0);
                // Processes pending window messages so the area behind the hidden dialog repaints
                // before the long update starts.
                Application.DoEvents();
                System.Threading.Thread.Sleep(0);

                if (scen == null)
                {
                    if (AllChecked())
                    {
                        Analysis.ForceFullUpdate();
                    }
                    else
                    {
                        // Each checked layer is fully updated on its own. The unforced checked
                        // indicators are then scheduled together.
                        foreach (ICVLayer lyr in GetCheckedLayers())
                        {
                            Analysis.ForceFullUpdate(lyr);
                        }

                        list = Analysis.Scheduler.ScheduleElements(GetCheckedIndicators(), null as CVScenarioList);
                        // Formulas are made to execute unconditionally for this pass, and the
                        // setting is returned to Automatic afterwards.
                        Analysis.CurrentExecutionConditions = ecv_FormulaExecutionCondition.AlwaysExecute;
                        if (list.Count > 0)
                        {
                            // Update is called once for each scenario in the analysis, with the
                            // same scheduled list each time.
                            foreach (ICVScenario tempScen in Analysis.Scenarios)
                            {
                                scen = tempScen;
                                Analysis.Scheduler.Update(list);
                            }
                        }
                        Analysis.CurrentExecutionConditions = ecv_FormulaExecutionCondition.Automatic;
                    }
                }
                else
                {
                    if (AllChecked())
                    {
                        Analysis.ForceFullUpdate(scen);
                    }
                    else
                    {
                        foreach (ICVLayer lyr in GetCheckedLayers())
                        {
                            Analysis.ForceFullUpdate(lyr, scen);
                        }
                        // The schedule is restricted to the selected scenario through a
                        // one-element scenario list.
                        list = Analysis.Scheduler.ScheduleElements(GetCheckedIndicators(), new CVScenarioList(scen));
                        Analysis.CurrentExecutionConditions = ecv_FormulaExecutionCondition.AlwaysExecute;
                        if (list.Count > 0)
                        {
                            Analysis.Scheduler.Update(list);
                        }
                        Analysis.CurrentExecutionConditions = ecv_FormulaExecutionCondition.Automatic;
                    }
                }
                Close();
            }
        }

        #endregion
        #region Event Handlers
        /// <summary>
        /// ListIndicators runs before ListLayers because lstLayers_ItemCheck looks up indicator
        /// rows, so those rows must exist by the time layer items are checked. EnableForce sets the
        /// button state for the initial checks, and CheckLayers then narrows the checks to the
        /// initial layers.
        /// </summary>
        protected override void OnLoad(System.EventArgs e)
        {
            ListIndicators();
            ListLayers();
            ListScenarios();
            EnableForce();

            if (_InitialLayers != null)
            {
                CheckLayers(_InitialLayers);
            }

            // make sure that any derived class' OnLoad gets called
            base.OnLoad(e);
        }

        private void btnForceUpdate_Click(System.Object sender, System.EventArgs e)
        {
            ForceUpdate();
        }

        /// <summary>
        /// CheckIndicators runs for every layer check change, including the ones made by a
        /// Ctrl-click cascade. This way each layer marks or releases its own dependent indicators.
        /// </summary>
        private void lstLayers_ItemCheck(System.Object sender, System.Windows.Forms.ItemCheckEventArgs e)
        {
            ListViewItem checkedItem = null;
            checkedItem = lstLayers.Items[e.Index];
            // The flag is raised while indicators are changed, so lstIndicators_ItemCheck skips
            // its own cascade and EnableForce. The earlier value is then restored rather than
            // cleared, because this handler may itself be running inside a cascade.
            bool bWasIgnoring = _bIgnoreCheck;
            _bIgnoreCheck = true;
            try
            {
                CheckIndicators(checkedItem.Tag as ICVLayer, (e.NewValue == CheckState.Checked));
            }
            finally
            {
                _bIgnoreCheck = bWasIgnoring;
            }
            // Inside a cascade, only the indicator marking above applies; the outer handler
            // finishes the rest.
            if (_bIgnoreCheck) return;
            // A Ctrl-click gives every other layer the new state. Each of those changes re-enters
            // this handler, which marks indicators and returns early.
            if ((ModifierKeys & Keys.Control) == Keys.Control)
            {
                _bIgnoreCheck = true;
                foreach (ListViewItem item in lstLayers.Items)
                {
                    if (item.Index != e.Index)
                    {
                        item.Checked = (e.NewValue == CheckState.Checked);
                        // don't update all the indicators as checking/unchecking all the indicators
                        // would also cause all of the indicators to be updated, defeating the
                        // purpose of checking just the layer in the first place
                    }
                }
                _bIgnoreCheck = false;
            }
            EnableForce(checkedItem, e.NewValue == CheckState.Checked);
        }

        /// <summary>
        /// A forced indicator cannot be unchecked: its new state is switched back to Checked before
        /// the cascade and EnableForce read it.
        /// </summary>
        private void lstIndicators_ItemCheck(System.Object sender, System.Windows.Forms.ItemCheckEventArgs e)
        {
            ListViewItem checkedItem = null;
            checkedItem = lstIndicators.Items[e.Index];
            if (_ForcedIndicators.Contains(checkedItem.Tag))
            {
                e.NewValue = CheckState.Checked;
            }
            if (_bIgnoreCheck) return;
            // A Ctrl-click copies the new state to every other indicator. A forced indicator
            // refuses an uncheck through the check at the top of this handler.
            if ((ModifierKeys & Keys.Control) == Keys.Control)
            {
                _bIgnoreCheck = true;
                foreach (ListViewItem item in lstIndicators.Items)
                {
                    if (item.Index != e.Index)
                    {
                        item.Checked = (e.NewValue == CheckState.Checked);
                    }
                }
                _bIgnoreCheck = false;
            }
            EnableForce(checkedItem, e.NewValue == CheckState.Checked);
        }

        private void btnHelp_Click(System.Object sender, System.EventArgs e)
        {
            OnHelp(565);
        }

		#endregion


	}
}
