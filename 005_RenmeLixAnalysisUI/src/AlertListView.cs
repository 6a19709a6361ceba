/*
 * Shows the alerts of an analysis for one chosen scenario in a form, grouped into three
 * collapsible sections (attribute, indicator and assumption alerts), each a panel stacked inside a
 * scrolled panel that a separate scroll bar moves. Scenario choice in the combo box, the "all" or
 * "active only" filter and analysis events (alerts activated or cleared, components added, removed
 * or renamed, active map changed) all funnel into ShowScenario, ShowAlerts or RemoveAlerts. These
 * methods add or remove CVAlertRow controls and then call LayoutPanels, which recomputes every
 * row's position, order and scroll value. Ticking an attribute row draws or clears that alert on
 * the map through the alerts drawing manager. Closing only hides the form unless the analysis
 * itself is closing.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Diagnostics;

using AO_Geometry = ESRI.ArcGIS.Geometry;
using RenmeLix.Utility;
using RenmeLix.BasicUI;
using RenmeLix.Analysis;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI {

	public class AlertListView : System.Windows.Forms.Form
	{
		#region Designer class code
		private System.ComponentModel.Container components = null;
		internal System.Windows.Forms.Button btnRunAllAlerts;
		internal System.Windows.Forms.RadioButton rdoRunAlertsManually;
		internal System.Windows.Forms.RadioButton rdoRunAlertsAutomatically;
		internal System.Windows.Forms.Button btnClearAllAlerts;
		internal System.Windows.Forms.PictureBox pctLogo;
		internal System.Windows.Forms.Label lblScreenTitle;
		internal System.Windows.Forms.Label lblScenario;
		internal System.Windows.Forms.ComboBox cboScenario;
		internal System.Windows.Forms.Button btnClose;
		/// <summary>
		/// pnlAlerts sits inside this panel and is scrolled by giving it a negative Top; the
		/// panel's own size sets how much of the list can be seen.
		/// </summary>
		internal System.Windows.Forms.Panel pnlScroll;
		internal System.Windows.Forms.VScrollBar VScroll;
		internal System.Windows.Forms.Panel pnlAlerts;
		internal System.Windows.Forms.Panel pnlAttribute;
		internal System.Windows.Forms.Panel pnlIndicator;
		internal System.Windows.Forms.Panel pnlAssumption;
		internal System.Windows.Forms.PictureBox pctAttrExpand;
		internal System.Windows.Forms.Label lblAttribute;
		internal System.Windows.Forms.Label lblIndicator;
		internal System.Windows.Forms.PictureBox pctIndExpand;
		internal System.Windows.Forms.Label lblAssumption;
		internal System.Windows.Forms.PictureBox pctAsmpExpand;
		internal System.Windows.Forms.Label lblIndLine;
		internal System.Windows.Forms.Label lblAsmpLine;
		internal System.Windows.Forms.Label lblShow;
		internal System.Windows.Forms.Label lblAuto;
		internal System.Windows.Forms.Label lblManual;
		internal System.Windows.Forms.Button btnHelp;
		internal System.Windows.Forms.PictureBox pctGridType;
		internal System.Windows.Forms.RadioButton rdoAllAlerts;
		internal System.Windows.Forms.RadioButton rdoActiveAlerts;
		internal System.Windows.Forms.Panel pnlAlertsOn;

		/// <summary>
		/// Runs the same cleanup whether or not disposing is true: unhooks the analysis events,
		/// disposes every row and takes it out of all three section panels, then empties the row
		/// collections, so no event from the analysis can reach a disposed form.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			this.RemoveAnalysisEventHandlers();
			_scenario = null;
			_analysis = null;
			_formsMgr = null;
			foreach (CVAlertRow row in _rows) {
				row.Dispose();
				pnlAttribute.Controls.Remove(row);
				pnlIndicator.Controls.Remove(row);
				pnlAssumption.Controls.Remove(row);
			}
			_ordered.Clear();
			_rows.Clear();
			_rowCheckState.Clear();
			if (disposing) {
				if (components != null) {
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Event handlers are attached only after ResumeLayout, so the property values set here,
		/// such as rdoActiveAlerts.Checked = true, do not run any handler.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough()]private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(AlertListView));
			this.btnRunAllAlerts = new System.Windows.Forms.Button();
			this.rdoRunAlertsManually = new System.Windows.Forms.RadioButton();
			this.rdoRunAlertsAutomatically = new System.Windows.Forms.RadioButton();
			this.btnClearAllAlerts = new System.Windows.Forms.Button();
			this.btnClose = new System.Windows.Forms.Button();
			this.pctLogo = new System.Windows.Forms.PictureBox();
			this.lblScreenTitle = new System.Windows.Forms.Label();
			this.lblScenario = new System.Windows.Forms.Label();
			this.cboScenario = new System.Windows.Forms.ComboBox();
			this.pnlScroll = new System.Windows.Forms.Panel();
			this.pnlAlerts = new System.Windows.Forms.Panel();
			this.pnlAssumption = new System.Windows.Forms.Panel();
			this.lblAsmpLine = new System.Windows.Forms.Label();
			this.lblAssumption = new System.Windows.Forms.Label();
			this.pctAsmpExpand = new System.Windows.Forms.PictureBox();
			this.pnlIndicator = new System.Windows.Forms.Panel();
			this.lblIndLine = new System.Windows.Forms.Label();
			this.lblIndicator = new System.Windows.Forms.Label();
			this.pctIndExpand = new System.Windows.Forms.PictureBox();
			this.pnlAttribute = new System.Windows.Forms.Panel();
			this.lblAttribute = new System.Windows.Forms.Label();
			this.lblShow = new System.Windows.Forms.Label();
			this.pctAttrExpand = new System.Windows.Forms.PictureBox();
			this.VScroll = new System.Windows.Forms.VScrollBar();
			this.lblAuto = new System.Windows.Forms.Label();
			this.lblManual = new System.Windows.Forms.Label();
			this.btnHelp = new System.Windows.Forms.Button();
			this.pctGridType = new System.Windows.Forms.PictureBox();
			this.rdoAllAlerts = new System.Windows.Forms.RadioButton();
			this.rdoActiveAlerts = new System.Windows.Forms.RadioButton();
			this.pnlAlertsOn = new System.Windows.Forms.Panel();
			this.pnlScroll.SuspendLayout();
			this.pnlAlerts.SuspendLayout();
			this.pnlAssumption.SuspendLayout();
			this.pnlIndicator.SuspendLayout();
			this.pnlAttribute.SuspendLayout();
			this.lblAttribute.SuspendLayout();
			this.pnlAlertsOn.SuspendLayout();
			this.SuspendLayout();
			//
			//btnRunAllAlerts
			//
			this.btnRunAllAlerts.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.btnRunAllAlerts.BackColor = System.Drawing.SystemColors.Control;
			this.btnRunAllAlerts.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnRunAllAlerts.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, (byte)0);
			this.btnRunAllAlerts.Image = ((System.Drawing.Image)resources.GetObject("btnRunAllAlerts.Image"));
			this.btnRunAllAlerts.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.btnRunAllAlerts.Location = new System.Drawing.Point(10, 452);
			this.btnRunAllAlerts.Name = "btnRunAllAlerts";
			this.btnRunAllAlerts.Size = new System.Drawing.Size(116, 23);
			this.btnRunAllAlerts.TabIndex = 117;
			this.btnRunAllAlerts.Text = "Run All Alerts";
			//
			//rdoRunAlertsManually
			//
			this.rdoRunAlertsManually.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.rdoRunAlertsManually.Location = new System.Drawing.Point(2, 38);
			this.rdoRunAlertsManually.Name = "rdoRunAlertsManually";
			this.rdoRunAlertsManually.Size = new System.Drawing.Size(158, 24);
			this.rdoRunAlertsManually.TabIndex = 116;
			this.rdoRunAlertsManually.Text = "Run alerts manually";
			//
			//rdoRunAlertsAutomatically
			//
			this.rdoRunAlertsAutomatically.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.rdoRunAlertsAutomatically.Location = new System.Drawing.Point(2, 2);
			this.rdoRunAlertsAutomatically.Name = "rdoRunAlertsAutomatically";
			this.rdoRunAlertsAutomatically.Size = new System.Drawing.Size(158, 24);
			this.rdoRunAlertsAutomatically.TabIndex = 115;
			this.rdoRunAlertsAutomatically.Text = "Run alerts automatically";
			//
			//btnClearAllAlerts
			//
			this.btnClearAllAlerts.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.btnClearAllAlerts.BackColor = System.Drawing.SystemColors.Control;
			this.btnClearAllAlerts.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnClearAllAlerts.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, (byte)0);
			this.btnClearAllAlerts.Image = ((System.Drawing.Image)resources.GetObject("btnClearAllAlerts.Image"));
			this.btnClearAllAlerts.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.btnClearAllAlerts.Location = new System.Drawing.Point(134, 452);
			this.btnClearAllAlerts.Name = "btnClearAllAlerts";
			this.btnClearAllAlerts.Size = new System.Drawing.Size(116, 23);
			this.btnClearAllAlerts.TabIndex = 120;
			this.btnClearAllAlerts.Text = "Clear All Alerts";
			//
			//btnClose
			//
			this.btnClose.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.btnClose.BackColor = System.Drawing.SystemColors.Control;
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnClose.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, (byte)0);
			this.btnClose.Location = new System.Drawing.Point(340, 452);
			this.btnClose.Name = "btnClose";
			this.btnClose.TabIndex = 122;
			this.btnClose.Text = "Close";
			//
			//pctLogo
			//
			this.pctLogo.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.pctLogo.Image = ((System.Drawing.Image)resources.GetObject("pctLogo.Image"));
			this.pctLogo.Location = new System.Drawing.Point(392, 0);
			this.pctLogo.Name = "pctLogo";
			this.pctLogo.Size = new System.Drawing.Size(32, 32);
			this.pctLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pctLogo.TabIndex = 124;
			this.pctLogo.TabStop = false;
			//
			//lblScreenTitle
			//
			this.lblScreenTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 12.0f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, (byte)0);
			this.lblScreenTitle.ForeColor = System.Drawing.Color.Gray;
			this.lblScreenTitle.Location = new System.Drawing.Point(40, 8);
			this.lblScreenTitle.Name = "lblScreenTitle";
			this.lblScreenTitle.Size = new System.Drawing.Size(256, 22);
			this.lblScreenTitle.TabIndex = 123;
			this.lblScreenTitle.Text = "Active Alerts ";
			//
			//lblScenario
			//
			this.lblScenario.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)0);
			this.lblScenario.Location = new System.Drawing.Point(8, 78);
			this.lblScenario.Name = "lblScenario";
			this.lblScenario.Size = new System.Drawing.Size(62, 20);
			this.lblScenario.TabIndex = 126;
			this.lblScenario.Text = "Scenario:";
			//
			//cboScenario
			//
			this.cboScenario.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboScenario.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)0);
			this.cboScenario.Location = new System.Drawing.Point(76, 74);
			this.cboScenario.Name = "cboScenario";
			this.cboScenario.Size = new System.Drawing.Size(196, 24);
			this.cboScenario.TabIndex = 125;
			//
			//pnlScroll
			//
			this.pnlScroll.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			this.pnlScroll.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.pnlScroll.Controls.Add(this.pnlAlerts);
			this.pnlScroll.Location = new System.Drawing.Point(8, 102);
			this.pnlScroll.Name = "pnlScroll";
			this.pnlScroll.Size = new System.Drawing.Size(384, 266);
			this.pnlScroll.TabIndex = 127;
			//
			//pnlAlerts
			//
			this.pnlAlerts.Controls.Add(this.pnlAssumption);
			this.pnlAlerts.Controls.Add(this.pnlIndicator);
			this.pnlAlerts.Controls.Add(this.pnlAttribute);
			this.pnlAlerts.Location = new System.Drawing.Point(0, 0);
			this.pnlAlerts.Name = "pnlAlerts";
			this.pnlAlerts.Size = new System.Drawing.Size(384, 256);
			this.pnlAlerts.TabIndex = 129;
			//
			//pnlAssumption
			//
			this.pnlAssumption.Controls.Add(this.lblAsmpLine);
			this.pnlAssumption.Controls.Add(this.lblAssumption);
			this.pnlAssumption.Controls.Add(this.pctAsmpExpand);
			this.pnlAssumption.Location = new System.Drawing.Point(0, 96);
			this.pnlAssumption.Name = "pnlAssumption";
			this.pnlAssumption.Size = new System.Drawing.Size(200, 48);
			this.pnlAssumption.TabIndex = 2;
			//
			//lblAsmpLine
			//
			this.lblAsmpLine.BackColor = System.Drawing.Color.FromArgb(255, 128, 128);
			this.lblAsmpLine.Location = new System.Drawing.Point(0, 0);
			this.lblAsmpLine.Name = "lblAsmpLine";
			this.lblAsmpLine.Size = new System.Drawing.Size(200, 1);
			this.lblAsmpLine.TabIndex = 130;
			this.lblAsmpLine.Text = "Label1";
			//
			//lblAssumption
			//
			this.lblAssumption.BackColor = System.Drawing.SystemColors.Control;
			this.lblAssumption.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.0f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, (byte)0);
			this.lblAssumption.Location = new System.Drawing.Point(16, 0);
			this.lblAssumption.Name = "lblAssumption";
			this.lblAssumption.Size = new System.Drawing.Size(184, 16);
			this.lblAssumption.TabIndex = 3;
			this.lblAssumption.Text = "Assumption Alerts";
			//
			//pctAsmpExpand
			//
			this.pctAsmpExpand.Location = new System.Drawing.Point(0, 0);
			this.pctAsmpExpand.Name = "pctAsmpExpand";
			this.pctAsmpExpand.Size = new System.Drawing.Size(16, 16);
			this.pctAsmpExpand.TabIndex = 2;
			this.pctAsmpExpand.TabStop = false;
			//
			//pnlIndicator
			//
			this.pnlIndicator.Controls.Add(this.lblIndLine);
			this.pnlIndicator.Controls.Add(this.lblIndicator);
			this.pnlIndicator.Controls.Add(this.pctIndExpand);
			this.pnlIndicator.Location = new System.Drawing.Point(0, 48);
			this.pnlIndicator.Name = "pnlIndicator";
			this.pnlIndicator.Size = new System.Drawing.Size(200, 48);
			this.pnlIndicator.TabIndex = 1;
			//
			//lblIndLine
			//
			this.lblIndLine.BackColor = System.Drawing.Color.FromArgb(255, 128, 128);
			this.lblIndLine.Location = new System.Drawing.Point(0, 0);
			this.lblIndLine.Name = "lblIndLine";
			this.lblIndLine.Size = new System.Drawing.Size(200, 1);
			this.lblIndLine.TabIndex = 129;
			this.lblIndLine.Text = "Label1";
			//
			//lblIndicator
			//
			this.lblIndicator.BackColor = System.Drawing.SystemColors.Control;
			this.lblIndicator.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.0f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, (byte)0);
			this.lblIndicator.Location = new System.Drawing.Point(16, 0);
			this.lblIndicator.Name = "lblIndicator";
			this.lblIndicator.Size = new System.Drawing.Size(184, 16);
			this.lblIndicator.TabIndex = 3;
			this.lblIndicator.Text = "Indicator Alerts";
			//
			//pctIndExpand
			//
			this.pctIndExpand.Location = new System.Drawing.Point(0, 0);
			this.pctIndExpand.Name = "pctIndExpand";
			this.pctIndExpand.Size = new System.Drawing.Size(16, 16);
			this.pctIndExpand.TabIndex = 2;
			this.pctIndExpand.TabStop = false;
			//
			//pnlAttribute
			//
			this.pnlAttribute.Controls.Add(this.lblAttribute);
			this.pnlAttribute.Controls.Add(this.pctAttrExpand);
			this.pnlAttribute.Location = new System.Drawing.Point(0, 0);
			this.pnlAttribute.Name = "pnlAttribute";
			this.pnlAttribute.Size = new System.Drawing.Size(200, 48);
			this.pnlAttribute.TabIndex = 0;
			//
			//lblAttribute
			//
			this.lblAttribute.BackColor = System.Drawing.SystemColors.Control;
			this.lblAttribute.Controls.Add(this.lblShow);
			this.lblAttribute.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.0f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, (byte)0);
			this.lblAttribute.Location = new System.Drawing.Point(16, 0);
			this.lblAttribute.Name = "lblAttribute";
			this.lblAttribute.Size = new System.Drawing.Size(184, 16);
			this.lblAttribute.TabIndex = 1;
			this.lblAttribute.Text = "Attribute Alerts";
			//
			//lblShow
			//
			this.lblShow.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.lblShow.Location = new System.Drawing.Point(74, 0);
			this.lblShow.Name = "lblShow";
			this.lblShow.Size = new System.Drawing.Size(100, 16);
			this.lblShow.TabIndex = 2;
			this.lblShow.Text = "View On Map";
			//
			//pctAttrExpand
			//
			this.pctAttrExpand.Location = new System.Drawing.Point(0, 0);
			this.pctAttrExpand.Name = "pctAttrExpand";
			this.pctAttrExpand.Size = new System.Drawing.Size(16, 16);
			this.pctAttrExpand.TabIndex = 0;
			this.pctAttrExpand.TabStop = false;
			//
			//VScroll
			//
			this.VScroll.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.VScroll.Enabled = false;
			this.VScroll.LargeChange = 1;
			this.VScroll.Location = new System.Drawing.Point(392, 102);
			this.VScroll.Maximum = 0;
			this.VScroll.Name = "VScroll";
			this.VScroll.Size = new System.Drawing.Size(17, 266);
			this.VScroll.TabIndex = 128;
			//
			//lblAuto
			//
			this.lblAuto.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.lblAuto.Location = new System.Drawing.Point(162, 2);
			this.lblAuto.Name = "lblAuto";
			this.lblAuto.Size = new System.Drawing.Size(228, 36);
			this.lblAuto.TabIndex = 129;
			this.lblAuto.Text = "Run alerts immediately when an assumption or feature value changes.";
			//
			//lblManual
			//
			this.lblManual.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.lblManual.Location = new System.Drawing.Point(162, 38);
			this.lblManual.Name = "lblManual";
			this.lblManual.Size = new System.Drawing.Size(228, 36);
			this.lblManual.TabIndex = 130;
			this.lblManual.Text = "Only run alerts when you push the \"Run All Alerts\" button.";
			//
			//btnHelp
			//
			this.btnHelp.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.btnHelp.BackColor = System.Drawing.SystemColors.Control;
			this.btnHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, (byte)0);
			this.btnHelp.Image = ((System.Drawing.Image)resources.GetObject("btnHelp.Image"));
			this.btnHelp.Location = new System.Drawing.Point(266, 452);
			this.btnHelp.Name = "btnHelp";
			this.btnHelp.Size = new System.Drawing.Size(28, 28);
			this.btnHelp.TabIndex = 131;
			//
			//pctGridType
			//
			this.pctGridType.Image = ((System.Drawing.Image)resources.GetObject("pctGridType.Image"));
			this.pctGridType.Location = new System.Drawing.Point(0, 0);
			this.pctGridType.Name = "pctGridType";
			this.pctGridType.Size = new System.Drawing.Size(32, 32);
			this.pctGridType.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pctGridType.TabIndex = 132;
			this.pctGridType.TabStop = false;
			//
			//rdoAllAlerts
			//
			this.rdoAllAlerts.Location = new System.Drawing.Point(8, 34);
			this.rdoAllAlerts.Name = "rdoAllAlerts";
			this.rdoAllAlerts.Size = new System.Drawing.Size(408, 18);
			this.rdoAllAlerts.TabIndex = 133;
			this.rdoAllAlerts.Text = "Show all alerts";
			//
			//rdoActiveAlerts
			//
			this.rdoActiveAlerts.Checked = true;
			this.rdoActiveAlerts.Location = new System.Drawing.Point(8, 54);
			this.rdoActiveAlerts.Name = "rdoActiveAlerts";
			this.rdoActiveAlerts.Size = new System.Drawing.Size(408, 18);
			this.rdoActiveAlerts.TabIndex = 134;
			this.rdoActiveAlerts.TabStop = true;
			this.rdoActiveAlerts.Text = "Show only alerts that are currently active";
			//
			//pnlAlertsOn
			//
			this.pnlAlertsOn.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.pnlAlertsOn.Controls.Add(this.rdoRunAlertsAutomatically);
			this.pnlAlertsOn.Controls.Add(this.rdoRunAlertsManually);
			this.pnlAlertsOn.Controls.Add(this.lblAuto);
			this.pnlAlertsOn.Controls.Add(this.lblManual);
			this.pnlAlertsOn.Location = new System.Drawing.Point(10, 374);
			this.pnlAlertsOn.Name = "pnlAlertsOn";
			this.pnlAlertsOn.Size = new System.Drawing.Size(398, 74);
			this.pnlAlertsOn.TabIndex = 135;
			//
			//AlertListView
			//
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.BackColor = System.Drawing.SystemColors.ControlLightLight;
			this.CancelButton = this.btnClose;
			this.ClientSize = new System.Drawing.Size(424, 482);
			this.Controls.Add(this.rdoActiveAlerts);
			this.Controls.Add(this.rdoAllAlerts);
			this.Controls.Add(this.pctGridType);
			this.Controls.Add(this.btnHelp);
			this.Controls.Add(this.VScroll);
			this.Controls.Add(this.pnlScroll);
			this.Controls.Add(this.lblScenario);
			this.Controls.Add(this.cboScenario);
			this.Controls.Add(this.pctLogo);
			this.Controls.Add(this.lblScreenTitle);
			this.Controls.Add(this.btnClose);
			this.Controls.Add(this.btnClearAllAlerts);
			this.Controls.Add(this.btnRunAllAlerts);
			this.Controls.Add(this.pnlAlertsOn);
			this.MinimumSize = new System.Drawing.Size(400, 330);
			this.Name = "AlertListView";
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.Text = "Active Alerts";
			this.pnlScroll.ResumeLayout(false);
			this.pnlAlerts.ResumeLayout(false);
			this.pnlAssumption.ResumeLayout(false);
			this.pnlIndicator.ResumeLayout(false);
			this.pnlAttribute.ResumeLayout(false);
			this.lblAttribute.ResumeLayout(false);
			this.pnlAlertsOn.ResumeLayout(false);
			this.ResumeLayout(false);
			this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
			this.btnClearAllAlerts.Click += new System.EventHandler(this.btnClearAllAlerts_Click);
			this.btnRunAllAlerts.Click += new System.EventHandler(this.btnRunAllAlerts_Click);
			this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
			this.cboScenario.SelectedIndexChanged += new System.EventHandler(this.cboScenario_SelectedIndexChanged);
			this.rdoRunAlertsAutomatically.CheckedChanged += new System.EventHandler(this.rdoRunAlerts_CheckedChanged);
			this.rdoRunAlertsManually.CheckedChanged += new System.EventHandler(this.rdoRunAlerts_CheckedChanged);
			this.pnlScroll.SizeChanged += new System.EventHandler(this.pnlScroll_SizeChanged);
			this.VScroll.ValueChanged += new System.EventHandler(this.VScroll_ValueChanged);
			this.pctAttrExpand.Click += new System.EventHandler(this.pctAttrExpand_Click);
			this.pctIndExpand.Click += new System.EventHandler(this.pctIndExpand_Click);
			this.pctAsmpExpand.Click += new System.EventHandler(this.pctAsmpExpand_Click);
			this.rdoAllAlerts.CheckedChanged += new System.EventHandler(this.rdoAllAlerts_CheckedChanged);
			this.rdoActiveAlerts.CheckedChanged += new System.EventHandler(this.rdoActiveAlerts_CheckedChanged);
		}


		#endregion

		#region Analysis

		//
		// Members
		//
		#region Member vars
		private ICVAnalysis _analysis;
		private ICVFormsManager _formsMgr;
		/// <summary>
		/// Background colours that LayoutPanels alternates between rows; the first row of each
		/// section gets _color1.
		/// </summary>
		private Color _color1 = CVResourceLoader.GetColor("formbg");
		private Color _color2 = CVResourceLoader.GetColor("logogrey");
		/// <summary>
		/// Expanded or collapsed state of each section; a collapsed section keeps its rows as child
		/// controls but shrinks to its header height.
		/// </summary>
		private bool _expandAssumption = true;
		private bool _expandAttribute = true;
		private bool _expandIndicator = true;
		private Image _imgMinus;
		private Image _imgPlus;
		/// <summary>
		/// Set at the end of OnLoad; until then the filter radio buttons do not rebuild the list.
		/// </summary>
		private bool _isLoaded;
		/// <summary>
		/// Rows of the expanded sections in display order, rebuilt by each LayoutPanels;
		/// VScroll_ValueChanged walks it from the top.
		/// </summary>
		private ArrayList _ordered = ArrayList.Synchronized(new ArrayList());
		private Analysis.ICVScenario _scenario;
		/// <summary>
		/// Every row currently shown for _scenario across all three panels; ClearRows and RemoveRow
		/// keep it in step with the panels' child controls.
		/// </summary>
		private ArrayList _rows = ArrayList.Synchronized(new ArrayList());
		/// <summary>
		/// Height given to a new row; LayoutPanels then uses each row's actual Height, which may
		/// change later.
		/// </summary>
		private int _rowHeight = 33;
		/// <summary>
		/// Last checked state per alert name, written by AlertRow_CheckedChanged and kept across
		/// ClearRows, so rebuilding a scenario restores what the user had ticked.
		/// </summary>
		private Hashtable _rowCheckState = Hashtable.Synchronized(new Hashtable());
		/// <summary>
		/// Number of rows in expanded sections after the last LayoutPanels; also serves as the
		/// running index while laying out.
		/// </summary>
		private int _visibleAlerts;
		private System.Collections.IList _cvExtension;
		/// <summary>
		/// When false, ticking a row is not written back to the alert's AlertOn; it is turned off
		/// while rows are rebuilt or replayed so that the rebuild cannot change the alerts.
		/// </summary>
		private bool _setAlertOnState = true;
		#endregion

		/// <summary>
		/// Read through the analysis document on each access rather than cached, so it follows
		/// whatever manager the document currently holds.
		/// </summary>
		private ICVAlertsDrawingManager AlertsDrawingManager
		{
			get
			{
				return _analysis.Document.AlertsDrawingManager;
			}
		}

		#endregion

		#region Constructor, etc.

		/// <summary>
		/// Needs a forms manager whose Analysis is set, since Initialize subscribes to it and fills
		/// the scenario list straight away.
		/// </summary>
		public AlertListView(ICVFormsManager formsmgr)
		{
			_analysis = formsmgr.Analysis;
			_formsMgr = formsmgr;
			// Window state is loaded and saved through these events, keyed by the form's Name.
			_formsMgr.LoadState += _FormsMgr_LoadState;
			_formsMgr.SaveState += _FormsMgr_SaveState;

			// Controls must exist before Initialize replaces their texts and images from
			// resources.
			InitializeComponent();
			Initialize();
		}
		#endregion

		#region Methods

		/// <summary>
		/// Replaces the designer texts and images with resource strings and bitmaps, and starts
		/// every section expanded with the minus icon.
		/// </summary>
		private void Initialize()
		{
			BackColor = CVResourceLoader.GetColor("formbg");
			Icon = CVResourceLoader.LoadIcon("CV.ico");
			Text = CVResourceLoader.LoadString("title_activealerts", true);
			lblScreenTitle.Text = Text;
			pctLogo.Image = CVResourceLoader.LoadBitmap("CV-Logo-2-Tone-32.gif");
			pctGridType.Image = CVResourceLoader.LoadBitmap("Alerts-32.gif");

			_imgPlus = CVResourceLoader.LoadBitmap("plus.gif");
			_imgMinus = CVResourceLoader.LoadBitmap("minus.gif");
			pctAttrExpand.Image = _imgMinus;
			pctIndExpand.Image = _imgMinus;
			pctAsmpExpand.Image = _imgMinus;
			lblIndLine.BackColor = CVResourceLoader.GetColor("cvorange");
			lblAsmpLine.BackColor = lblIndLine.BackColor;

			lblAttribute.Text = CVResourceLoader.LoadString("str_attributealerts");
			lblIndicator.Text = CVResourceLoader.LoadString("str_indicatoralerts");
			lblAssumption.Text = CVResourceLoader.LoadString("str_assumptionalerts");
			lblScenario.Text = CVResourceLoader.LoadString("str_scenario", true);

			rdoRunAlertsAutomatically.Text = CVResourceLoader.LoadString("str_runalertsauto");
			rdoRunAlertsManually.Text = CVResourceLoader.LoadString("str_runalertsmanual");
			lblAuto.Text = CVResourceLoader.LoadString("str_alertautodescription");
			lblManual.Text = CVResourceLoader.LoadString("str_alertmanualdescription");

			btnClearAllAlerts.Text = CVResourceLoader.LoadString("btn_clearallalerts");
			btnRunAllAlerts.Text = CVResourceLoader.LoadString("btn_runallalerts");
			btnClose.Text = CVResourceLoader.LoadString("btn_close");

			btnClearAllAlerts.Image = CVResourceLoader.LoadBitmap("Delete-16.gif");
			btnRunAllAlerts.Image = CVResourceLoader.LoadBitmap("Alerts-16.gif");
			btnHelp.Image = CVResourceLoader.LoadBitmap("Help-16.gif");

			AddAnalysisEventHandlers();
			// Setting SelectedIndex inside raises cboScenario_SelectedIndexChanged, which calls
			// ShowScenario, so the list is filled before the form is first shown.
			PopulateScenarios();
		}

		private void AddAnalysisEventHandlers()
		{
			_analysis.AnalysisClosed += _AppMan_AnalysisClosed;
			_analysis.ActiveMapChanged += _AnalysisEvents_ActiveMapChanged;
			_analysis.AlertsCleared += _AnalysisEvents_ClearAlerts;
			_analysis.AlertsActivated += _AnalysisEvents_AlertsActivated;
			_analysis.ComponentAdded += _Analysis_ComponentAdded;
			_analysis.ComponentRemoved += _Analysis_ComponentRemoved;
			_analysis.ComponentRenamed += _Analysis_ComponentRenamed;

			// The drawing manager handler is hooked only if a document and manager exist at
			// construction time.
			if (_analysis.Document != null && _analysis.Document.AlertsDrawingManager != null) {
				_analysis.Document.AlertsDrawingManager.AlertDrawingManagerLoaded += AlertsDrawingManager_Loaded;
			}

		}

		private void RemoveAnalysisEventHandlers()
		{
			// Guarded because Dispose can run after _analysis has been set to null.
			if (_analysis != null) {
				_analysis.AnalysisClosed -= _AppMan_AnalysisClosed;
				_analysis.ActiveMapChanged -= _AnalysisEvents_ActiveMapChanged;
				_analysis.AlertsCleared -= _AnalysisEvents_ClearAlerts;
				_analysis.AlertsActivated -= _AnalysisEvents_AlertsActivated;
				_analysis.ComponentAdded -= _Analysis_ComponentAdded;
				_analysis.ComponentRemoved -= _Analysis_ComponentRemoved;
				_analysis.ComponentRenamed -= _Analysis_ComponentRenamed;

				if (_analysis.Document != null && _analysis.Document.AlertsDrawingManager != null) {
					_analysis.Document.AlertsDrawingManager.AlertDrawingManagerLoaded -= AlertsDrawingManager_Loaded;
				}
			}
		}

		/// <summary>
		/// Switches to the alert's scenario, expands its section, makes sure it has a row and
		/// scrolls to it; the caller must pass a scenario known to the combo box.
		/// </summary>
		public void EnsureVisible(RenmeLix.Analysis.ICVAlert alert, RenmeLix.Analysis.ICVScenario scenario)
		{
			CVAlertRow row = null;

			if (scenario != _scenario) {
				// With a drop-down list, setting Text selects the matching item, which raises
				// SelectedIndexChanged and rebuilds the list for that scenario.
				cboScenario.Text = scenario.Name;
			}
			// Expanding goes through the click handler so the flag, the icon and the layout change
			// together.
			if (alert.LinkType == ecv_ComponentType.Assumption) {
				if (!_expandAssumption) {
					pctAsmpExpand_Click(pctAsmpExpand, EventArgs.Empty);
				}
			} else if (alert.LinkType == ecv_ComponentType.Attribute) {
				if (!_expandAttribute) {
					pctAttrExpand_Click(pctAttrExpand, EventArgs.Empty);
				}
			} else if (alert.LinkType == ecv_ComponentType.Indicator) {
				if (!_expandIndicator) {
					pctIndExpand_Click(pctIndExpand, EventArgs.Empty);
				}
			}

			// AddAlert only adds the row when scenario is the one shown, so row can still be null
			// here.
			row = this.GetRow(alert);
			if (row == null) {
				this.AddAlert(alert, scenario);
				row = this.GetRow(alert);
			}

			if (row != null) {
				// Setting the value raises VScroll_ValueChanged, which moves pnlAlerts so the row
				// comes into view.
				VScroll.Value = row.ScrollValue;
			}
		}

		private void OnHelp(int iTopic)
		{
			CVHtmlHelper.DisplayTopic(iTopic);
		}

		/// <summary>
		/// Copies the rows first because RemoveRow takes each row out of _rows, and changing a list
		/// while enumerating it would throw.
		/// </summary>
		private void ClearRows()
		{
			ArrayList rows = new ArrayList();

			lock (_rows.SyncRoot) {
				rows.AddRange(_rows);
				foreach (CVAlertRow row in rows) {
					this.RemoveRow(row);
				}
			}
		}

		/// <summary>
		/// Reverses AddRow for one row. Only attribute rows hook CheckedChanged and have a drawn
		/// map alert, so only they are unhooked and cleared; the row is then disposed.
		/// </summary>
		private void RemoveRow(CVAlertRow row)
		{
			if (row.Alert.LinkType == ecv_ComponentType.Attribute) {
				RenmeLix.Analysis.ICVAttribute attr = (Analysis.ICVAttribute)row.Alert.LinkElement;
				pnlAttribute.Controls.Remove(row);
				row.CheckedChanged -= AlertRow_CheckedChanged;
				// Clears the alert from the map for the scenario shown in the combo box.
				AlertsDrawingManager.ClearAlert(row.Alert.ID, attr.Layer.ArcLayerID, _scenario.Name);
			} else if (row.Alert.LinkType == ecv_ComponentType.Indicator) {
				pnlIndicator.Controls.Remove(row);
			} else if (row.Alert.LinkType == ecv_ComponentType.Assumption) {
				pnlAssumption.Controls.Remove(row);
			}

			row.HeightChanged -= AlertRow_HeightChanged;
			_rows.Remove(row);
			row.Dispose();
		}

		/// <summary>
		/// Only attribute rows are tickable: they get the CheckedChanged hook and their initial
		/// state, set after subscribing so that the initial value can draw or clear the alert.
		/// </summary>
		private void AddRow(CVAlertRow row, bool rowChecked)
		{
			_rows.Add(row);
			row.HeightChanged += AlertRow_HeightChanged;

			if (row.Alert.LinkType == ecv_ComponentType.Attribute) {
				pnlAttribute.Controls.Add(row);
				row.CheckedChanged += AlertRow_CheckedChanged;
				row.Checked = rowChecked;
			} else if (row.Alert.LinkType == ecv_ComponentType.Indicator) {
				pnlIndicator.Controls.Add(row);
			} else if (row.Alert.LinkType == ecv_ComponentType.Assumption) {
				pnlAssumption.Controls.Add(row);
			}
		}

		/// <summary>
		/// Adds a single row only when the alert belongs to the shown scenario and has no row yet,
		/// then relays out.
		/// </summary>
		private void AddAlert(RenmeLix.Analysis.ICVAlert alert, RenmeLix.Analysis.ICVScenario scenario)
		{
			if (_scenario == scenario) {
				if (this.GetRow(alert) == null) {
					ShowAlert(alert, scenario);
					LayoutPanels();
				}
			}
		}

		/// <summary>
		/// Creates the row without laying it out; callers must call LayoutPanels afterwards.
		/// </summary>
		private void ShowAlert(RenmeLix.Analysis.ICVAlert alert, RenmeLix.Analysis.ICVScenario scenario)
		{
			CVAlertRow row = new CVAlertRow(alert.Analysis);
			row.Alert = alert;
			row.Scenario = scenario;
			row.Size = new Size(pnlAlerts.Width, _rowHeight);

			// The remembered tick state by alert name wins over the alert's own AlertOn, so a
			// user's choice survives a rebuild.
			bool state = true;
			if (_rowCheckState.Contains(alert.Name)) {
				state = (bool)(_rowCheckState[alert.Name]);
			} else {
				state = alert.AlertOn;
			}
			this.AddRow(row, state);
		}

		/// <summary>
		/// Matches by reference and returns the first row for the alert, or null.
		/// </summary>
		private CVAlertRow GetRow(RenmeLix.Analysis.ICVAlert alert)
		{
			foreach (CVAlertRow row in _rows) {
				if (row.Alert == alert) {
					return row;
				}
			}

			return null;
		}

		/// <summary>
		/// The search runs under the list lock, but the removal runs outside it.
		/// </summary>
		private void RemoveAlertRow(RenmeLix.Analysis.ICVAlert alert)
		{
			CVAlertRow row = null;

			lock(_rows.SyncRoot) {
				foreach (CVAlertRow trow in _rows) {
					if (trow.Alert == alert) {
						row = trow;
						break;
					}
				}
			}

			if (row != null) {
				RemoveRow(row);
			}
		}

		/// <summary>
		/// Rebuilds all rows for the scenario. With "Show all alerts" every alert of the analysis
		/// gets a row; otherwise only alerts active in this scenario do.
		/// </summary>
		private void ShowScenario(Analysis.ICVScenario scenario)
		{
			bool all;
			bool alertOn;

			// _scenario is replaced before ClearRows, so the map alerts that RemoveRow clears are
			// cleared under the new scenario's name.
			_scenario = scenario;
			ClearRows();
			all = rdoAllAlerts.Checked;

			foreach (Analysis.ICVAlert alert in _analysis.Alerts) {
				alertOn = alert.GetIsActive(scenario);
				if (all | alertOn) {
					this.ShowAlert(alert, _scenario);
					// Marked active only when the alert is switched on and also active in this
					// scenario; for example, an alert that is active but has AlertOn false is
					// listed but shown inactive.
					this.GetRow(alert).AlertActive = alert.AlertOn & alertOn;
				}
			}

			LayoutPanels();
		}

		/// <summary>
		/// Item 0 is always the active-map label and each scenario name follows. The previous
		/// selection is kept by name; for example, with old selection "B" and scenarios A and B, B
		/// is reached when two items exist, so index 2 is selected. Otherwise index 0 is selected.
		/// </summary>
		private void PopulateScenarios()
		{
			int idx = 0;
			string oldScenario = null;

			if (cboScenario.Items.Count > 0) {
				oldScenario = cboScenario.Text;
			}

			cboScenario.Items.Clear();
			cboScenario.Items.Add(CVResourceLoader.CreateString("str_activecomboitem", _analysis.ActiveMapName));

			foreach (Analysis.ICVScenario scenario in _analysis.Scenarios) {
				if (scenario.Name == oldScenario) {
					idx = cboScenario.Items.Count;
				}
				cboScenario.Items.Add(scenario.Name);
			}
			cboScenario.SelectedIndex = idx;
		}

		/// <summary>
		/// Handles newly active alerts. Existing rows are refreshed and redrawn, and new rows are
		/// added only when the event is for the shown scenario.
		/// </summary>
		private void ShowAlerts(ArrayList alerts, RenmeLix.Analysis.ICVScenario scenario)
		{
			ArrayList newAlerts = new ArrayList();
			CVAlertRow row = null;

			foreach (Analysis.ICVAlert alert in alerts) {
				row = this.GetRow(alert);
				if (row == null) {
					newAlerts.Add(alert);
				} else {
					// A checked row is passed through the check handler again so that its map
					// alert is redrawn with the updated result.
					row.Refresh();
					if (scenario == _scenario) {
						row.AlertActive = true;
					}
					if (row.Checked) {
						AlertRow_CheckedChanged(row, EventArgs.Empty);
					}
				}
			}

			if (scenario == _scenario) {
				foreach (Analysis.ICVAlert alert in newAlerts) {
					ShowAlert(alert, scenario);
				}
				LayoutPanels();
			}
		}

		private void RemoveAlerts(ArrayList alerts, RenmeLix.Analysis.ICVScenario scenario)
		{
			RemoveAlerts(alerts, scenario, false);
			return;
		}

		private void RemoveAlerts(ArrayList alerts)
		{
			RemoveAlerts(alerts, null, false);
		}

		/// <summary>
		/// A null scenario repeats the call for every scenario, but only the shown scenario changes
		/// rows. In "active only" mode, or when forced, rows are removed; in "all" mode they stay
		/// and are only marked inactive.
		/// </summary>
		private void RemoveAlerts(ArrayList alerts, RenmeLix.Analysis.ICVScenario scenario, bool bForceRemoveRows)
		{
			CVAlertRow row = null;

			if (scenario == null) {
				foreach (Analysis.ICVScenario actScenario in _analysis.Scenarios) {
					RemoveAlerts(alerts, actScenario, bForceRemoveRows);
				}
			} else if (scenario == _scenario) {
				foreach (Analysis.ICVAlert alert in alerts) {
					if (rdoActiveAlerts.Checked | bForceRemoveRows) {
						this.RemoveAlertRow(alert);
					} else {
						row = this.GetRow(alert);
						if (row != null) {
							row.AlertActive = false;
						}
					}
				}
				LayoutPanels();
			}
		}

		/// <summary>
		/// Lays out the three sections top to bottom, rows inside each section top to bottom, and
		/// assigns each visible row its Index, scroll value and scroll offset (Tag).
		/// </summary>
		private void LayoutPanels()
		{
			CVAlertRow row = null;
			bool odd;
			int l = 0;
			int idx = 0;
			int total = 0;
			int panelHeight = 0;

			_ordered.Clear();
			_visibleAlerts = 0;

			pnlAttribute.Width = pnlScroll.Width;
			pnlIndicator.Width = pnlScroll.Width;
			pnlAssumption.Width = pnlScroll.Width;

			lblAttribute.Width = pnlScroll.Width;
			lblIndicator.Width = pnlScroll.Width;
			lblAssumption.Width = pnlScroll.Width;
			lblIndLine.Width = pnlScroll.Width;
			lblAsmpLine.Width = pnlScroll.Width;

			// panelHeight is the height inside the current section; l is the running offset from
			// the top of pnlAlerts, used for Tag.
			panelHeight = lblAttribute.Height;
			l = lblAttribute.Height;
			if (_expandAttribute) {
				odd = true;
				foreach (Control i in pnlAttribute.Controls) {
					if (i is CVAlertRow) {
						row = i as CVAlertRow;
						row.Index = _visibleAlerts;
						_ordered.Add(row);
						// The first row of a section stores the section's top, header included, so
						// scrolling to it also shows the header; later rows store their own
						// offset. With a 16-pixel header and 33-pixel rows, the attribute rows get
						// Tags 0, 49 and 82.
						if (panelHeight == lblAttribute.Height) {
							row.Tag = l - lblAttribute.Height;
						} else {
							row.Tag = l;
						}

						// Colours alternate within a section and restart with _color1 in each one.
						if (odd) { i.BackColor = _color1; } else { i.BackColor = _color2; }
						odd = !odd;
						i.Top = panelHeight;
						i.Width = pnlAttribute.Width;
						panelHeight += i.Height;
						l += i.Height;
						// ScrollValue is the row's position among all visible rows (0, 1, 2 and so
						// on across sections); SetScroll uses the largest one as the scroll bar
						// maximum.
						if (_visibleAlerts > 0) {
							idx += 1;
							row.ScrollValue = idx;
						} else {
							row.ScrollValue = 0;
						}
						_visibleAlerts += 1;
					}
				}
			} else {
				// Rows of a collapsed section all get scroll value 0, so the scroll bar cannot
				// select them.
				foreach (Control i in pnlAttribute.Controls) {
					if (i is CVAlertRow) {
						row = i as CVAlertRow;
						row.ScrollValue = 0;
					}
				}
			}
			// A collapsed section is only as tall as its header, which hides its rows by clipping.
			pnlAttribute.Height = panelHeight;

			total += panelHeight;
			// Each section panel starts where the previous one ends; l gains the header height so
			// Tags stay relative to pnlAlerts.
			pnlIndicator.Top = total;
			panelHeight = lblIndicator.Height;
			l += lblIndicator.Height;
			if (_expandIndicator) {
				odd = true;
				foreach (Control i in pnlIndicator.Controls) {
					if (i is CVAlertRow) {
						row = i as CVAlertRow;
						row.Index = _visibleAlerts;
						_ordered.Add(row);
						if (panelHeight == lblIndicator.Height) {
							row.Tag = l - lblIndicator.Height;
						} else {
							row.Tag = l;
						}

						if (odd) { i.BackColor = _color1; } else { i.BackColor = _color2; }
						odd = !odd;
						i.Top = panelHeight;
						i.Width = pnlAttribute.Width;
						panelHeight += i.Height;
						l += i.Height;
						if (_visibleAlerts > 0) {
							idx += 1;
							row.ScrollValue = idx;
						} else {
							row.ScrollValue = 0;
						}
						_visibleAlerts += 1;
					}
				}
			} else {
				foreach (Control i in pnlIndicator.Controls) {
					if (i is CVAlertRow) {
						row = i as CVAlertRow;
						row.ScrollValue = 0;
					}
				}
			}
			pnlIndicator.Height = panelHeight;

			total += panelHeight;
			pnlAssumption.Top = total;
			panelHeight = lblAssumption.Height;
			l += lblAssumption.Height;
			if (_expandAssumption) {
				odd = true;
				foreach (Control i in pnlAssumption.Controls) {
					if (i is CVAlertRow) {
						row = i as CVAlertRow;
						row.Index = _visibleAlerts;
						_ordered.Add(row);
						if (panelHeight == lblAssumption.Height) {
							row.Tag = l - lblAssumption.Height;
						} else {
							row.Tag = l;
						}

						if (odd) { i.BackColor = _color1; } else { i.BackColor = _color2; }
						odd = !odd;
						i.Top = panelHeight;
						i.Width = pnlAttribute.Width;
						panelHeight += i.Height;
						l += i.Height;
						if (_visibleAlerts > 0) {
							idx += 1;
							row.ScrollValue = idx;
						} else {
							row.ScrollValue = 0;
						}
						_visibleAlerts += 1;
					}
				}
			} else {
				foreach (Control i in pnlAssumption.Controls) {
					if (i is CVAlertRow) {
						row = i as CVAlertRow;
						row.ScrollValue = 0;
					}
				}
			}
			pnlAssumption.Height = panelHeight;

			total += panelHeight;
			pnlAlerts.Height = total;

			// SetScroll reads the scroll values just assigned, so it must run after them.
			SetScroll();
			CheckAlertCount();
		}

		/// <summary>
		/// A section with no rows shows no expander icon; otherwise the icon shows plus when
		/// collapsed and minus when expanded.
		/// </summary>
		private void CheckAlertCount()
		{
			bool show = false;
			show = false;
			foreach (Control i in pnlAttribute.Controls) {
				if (i is CVAlertRow) {
					show = true;
				}
			}
			if (show) {
				if (_expandAttribute) {
					pctAttrExpand.Image = _imgMinus;
				} else {
					pctAttrExpand.Image = _imgPlus;
				}
			} else {
				pctAttrExpand.Image = null;
			}

			show = false;
			foreach (Control i in pnlAssumption.Controls) {
				if (i is CVAlertRow) {
					show = true;
				}
			}
			if (show) {
				if (_expandAssumption) {
					pctAsmpExpand.Image = _imgMinus;
				} else {
					pctAsmpExpand.Image = _imgPlus;
				}
			} else {
				pctAsmpExpand.Image = null;
			}

			show = false;
			foreach (Control i in pnlIndicator.Controls) {
				if (i is CVAlertRow) {
					show = true;
				}
			}
			if (show) {
				if (_expandIndicator) {
					pctIndExpand.Image = _imgMinus;
				} else {
					pctIndExpand.Image = _imgPlus;
				}
			} else {
				pctIndExpand.Image = null;
			}
		}

		/// <summary>
		/// The scroll bar maximum is the largest row scroll value, so with five visible rows it is
		/// 4 and, with LargeChange 1, values 0 to 4 can be reached. With one row or none it is
		/// disabled and reset to 0.
		/// </summary>
		private void SetScroll()
		{
			int max = 0;

			lock (_rows.SyncRoot) {
				foreach (CVAlertRow row in _rows) {
					if (row.ScrollValue > max) {
						max = row.ScrollValue;
					}
				}
			}

			if (max > 0) {
				VScroll.Maximum = max;
				VScroll.Enabled = true;
			} else {
				VScroll.Value = 0;
				VScroll.Enabled = false;
			}
		}

		#endregion

		#region Event handlers

		/// <summary>
		/// Records the tick by alert name, optionally writes it to AlertOn, then draws or clears
		/// the alert on the map. The alert's link element is taken to be an attribute.
		/// </summary>
		private void AlertRow_CheckedChanged(object sender, EventArgs e)
		{
			CVAlertRow row = null;
			Analysis.ICVAlert alert = null;
			Analysis.ICVAttribute attr = null;

			row = (CVAlertRow)sender;
			alert = row.Alert;
			_rowCheckState[alert.Name] = row.Checked;

			if (_setAlertOnState) {
				alert.AlertOn = row.Checked;
			}

			// With no scenario shown, only the recorded state changes.
			if (_scenario == null) { return; }

			attr = (Analysis.ICVAttribute)alert.LinkElement;
			Analysis.ICVScenario scenario = _scenario;
			// When the active map is a scenario, the drawing uses that scenario rather than the
			// one chosen in the combo box.
			if (_analysis.ActiveMapIsScenario) {
				scenario = _analysis.Scenarios[_analysis.ActiveMapName];
			}

			try {
				if (row.Checked && alert.AlertOn) {
					// Dynamic layers get a query built for the scenario; other layers use the
					// query that does not take a scenario.
					if (attr.Layer.IsDynamic) {
						AlertsDrawingManager.ActivateAlert(alert.ID, attr.Layer.ArcLayerID, alert.GetAlertQuery(scenario), alert.Color.ToArgb(), scenario.Name);
					} else {
						AlertsDrawingManager.ActivateAlert(alert.ID, attr.Layer.ArcLayerID, alert.GetAlertQuery(), alert.Color.ToArgb(), scenario.Name);
					}
				} else {
					AlertsDrawingManager.ClearAlert(alert.ID, attr.Layer.ArcLayerID, scenario.Name);
				}
			} catch (Exception evt) {
				// Drawing errors are reported as critical errors and not rethrown, so one failing
				// row does not stop the caller.
				CVError.ShowError(this, new GuiException("Error drawing alerts", evt, ecv_ErrorLevel.Critical));
			}
		}

		private void AlertRow_HeightChanged(object sender, EventArgs e)
		{
			LayoutPanels();
		}

		/// <summary>
		/// The forms manager holds one sub-dictionary per form, keyed by Name; nothing is loaded if
		/// there is none yet.
		/// </summary>
		private void _FormsMgr_LoadState(System.Collections.IDictionary state)
		{
			if (state[this.Name] != null) {
				LoadState((System.Collections.IDictionary)state[this.Name]);
			}
		}

		private void _FormsMgr_SaveState(System.Collections.IDictionary state)
		{
			if (state[this.Name] == null) {
				state[this.Name] = new System.Collections.Specialized.ListDictionary();
			}
			SaveState((System.Collections.IDictionary)state[this.Name]);
		}

		public void LoadState()
		{
			LoadState(null);
		}

		/// <summary>
		/// A null state reads this window's stored state from the analysis.
		/// </summary>
		public void LoadState(System.Collections.IDictionary state)
		{
			if (state == null) {
				state = GUIHelper.LoadWindowState(this.Name, _analysis);
			}
			GUIHelper.LoadWindowPos(this, state);
		}

		public void SaveState()
		{
			SaveState(null);
		}

		/// <summary>
		/// A null state means the state is read from the analysis, updated with the window position
		/// and written back; a passed-in dictionary is only updated.
		/// </summary>
		public void SaveState(System.Collections.IDictionary state)
		{
			bool processedState = false;

			// Get state structure from analysis
			if (state == null) {
				state = GUIHelper.LoadWindowState(this.Name, _analysis);
				processedState = true;
			}

			GUIHelper.SaveWindowPos(this, state);

			if (processedState) {
				GUIHelper.SaveWindowState(this.Name, _analysis, state);
			}

			// Marks the analysis changed on every save, even when the position did not change.
			if (_analysis != null) {
				_analysis.Dirty = true;
			}
		}

		/// <summary>
		/// Moves one row per wheel event, whatever the delta. A positive delta (wheel up) lowers
		/// the value toward the top, and the value is kept within 0 to Maximum.
		/// </summary>
		protected override void OnMouseWheel(MouseEventArgs e)
		{
			int scrollValue = 0;

			if (e.Delta > 0) {
				scrollValue = 1;
			} else if (e.Delta < 0) {
				scrollValue = -1;
			} else {
				return;
			}

			// Assigns only when the value would really change, for example not when wheel up is
			// used at value 0.
			if ((VScroll.Value - scrollValue) < 0) {
				if (VScroll.Value.CompareTo(0) > 0) {
					VScroll.Value = 0;
				}
			} else if ((VScroll.Value - scrollValue) > VScroll.Maximum) {
				if (VScroll.Value.CompareTo(VScroll.Maximum) < 0) {
					VScroll.Value = VScroll.Maximum;
				}
			} else {
				VScroll.Value -= scrollValue;
			}
			base.OnMouseWheel(e);
		}

		private void btnHelp_Click(object sender, System.EventArgs e)
		{
			OnHelp(55);
		}

		/// <summary>
		/// Rows are not touched here; they change through the analysis event handlers.
		/// </summary>
		private void btnClearAllAlerts_Click(object sender, System.EventArgs e)
		{
			_analysis.Alerts.ClearAll();
		}

		/// <summary>
		/// Results come back through the AlertsActivated handler. Product exceptions use the common
		/// error display; any other exception is shown in a message box with its stack trace.
		/// </summary>
		private void btnRunAllAlerts_Click(object sender, System.EventArgs e)
		{
			try {
				_analysis.Alerts.EvaluateAll(true);
			} catch (CVException evt) {
				CVError.ShowError(this, evt);
			} catch (Exception evt) {
				RenmeLix.BasicUI.MessageBox.Show(this, evt.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1, evt.StackTrace, 400);
			}
		}


		private void btnClose_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		/// <summary>
		/// Turns the combo choice into a scenario and rebuilds the list. Item 0 means the active
		/// map: its scenario when the map is a scenario, else the base scenario.
		/// </summary>
		private void cboScenario_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			Analysis.ICVScenario scenario = null;

			if (_analysis.Scenarios.Count == 0) {
				return;
			}

			try {
				if (cboScenario.SelectedIndex == 0) {
					if (_analysis.ActiveMapIsScenario) {
						scenario = _analysis.Scenarios[_analysis.ActiveMapName];
					} else {
						scenario = _analysis.Scenarios.BaseScenario;
					}
				} else {
					scenario = _analysis.Scenarios[cboScenario.Text];
				}
			} catch {
				// If the lookup throws, the current list is kept unchanged.
				return;
			}
			ShowScenario(scenario);
		}

		/// <summary>
		/// Both radio buttons share this handler, which runs once for each when the choice changes;
		/// reading only the manual button makes both calls set the same value.
		/// </summary>
		private void rdoRunAlerts_CheckedChanged(object sender, EventArgs e)
		{
			if (rdoRunAlertsManually.Checked) {
				_analysis.AlertsSuspended = true;
			} else {
				_analysis.AlertsSuspended = false;
			}
		}

		#region Windows/Mouse events

		/// <summary>
		/// Lays out once the form is about to show, then mirrors the analysis' suspended flag in
		/// the radio buttons before enabling the filter handlers.
		/// </summary>
		protected override void OnLoad(EventArgs e)
		{
			GUIHelper.SetOwnerWindow(this, _formsMgr.AppWindowHandle);
			base.OnLoad(e);

			this.LoadState();
			this.LayoutPanels();

			// These assignments raise rdoRunAlerts_CheckedChanged, which writes back the same
			// value.
			rdoRunAlertsAutomatically.Checked = !_analysis.AlertsSuspended;
			rdoRunAlertsManually.Checked = _analysis.AlertsSuspended;
			_isLoaded = true;
		}

		protected override void OnClosed(EventArgs e)
		{
			base.OnClosed(e);
		}

		/// <summary>
		/// A normal close only hides the form, so this instance keeps its rows and event
		/// subscriptions; only when the analysis is closing is state saved and the close allowed.
		/// </summary>
		protected override void OnClosing(System.ComponentModel.CancelEventArgs e)
		{
			GUIHelper.ClearOwner(this);

			if (_formsMgr.AnalysisClosing) {
				// Save state first
				this.SaveState();
			} else {
				e.Cancel = true;
				this.Hide();
			}
			base.OnClosing(e);
		}

		/// <summary>
		/// Reattaches the owner window each time the form is shown, because OnClosing clears it
		/// before hiding.
		/// </summary>
		protected override void OnVisibleChanged(EventArgs e)
		{
			if (Visible) {
				GUIHelper.SetOwnerWindow(this, _formsMgr.AppWindowHandle);
				Refresh();
			}
		}

		/// <summary>
		/// Passes the new width to the panels, labels and rows, then relays out, since the row
		/// scroll offsets depend on the layout.
		/// </summary>
		private void pnlScroll_SizeChanged(object sender, EventArgs e)
		{
			int width = pnlScroll.Width;

			pnlAlerts.Width = width;

			pnlAttribute.Width = width;
			pnlIndicator.Width = width;
			pnlAssumption.Width = width;

			lblAttribute.Width = width;
			lblIndicator.Width = width;
			lblIndLine.Width = width;
			lblAssumption.Width = width;
			lblAsmpLine.Width = width;

			foreach (Control i in pnlAttribute.Controls) {
				if ((i is CVAlertRow)) {
					i.Width = width;
				}
			}

			foreach (Control i in pnlIndicator.Controls) {
				if ((i is CVAlertRow)) {
					i.Width = width;
				}
			}

			foreach (Control i in pnlAssumption.Controls) {
				if ((i is CVAlertRow)) {
					i.Width = width;
				}
			}

			LayoutPanels();
		}

		/// <summary>
		/// Maps the scroll value to the visible row with that ScrollValue and moves pnlAlerts up by
		/// the row's Tag. For example, value 1 with two attribute rows gives Tag 49 and Top -49;
		/// value 0 always shows the top.
		/// </summary>
		private void VScroll_ValueChanged(object sender, EventArgs e)
		{
			CVAlertRow row = null;
			CVAlertRow showRow = null;
			int i = 0;
			int h = 0;
			int o = 0;
			ScrollableControl c = null;
			int scrollValue = VScroll.Value;

			if (scrollValue == 0) {
				o = 0;
			} else {
				// Collapsed rows carry 0, so a nonzero value matches only visible rows; if several
				// match, the last one wins.
				foreach (CVAlertRow altRow in _rows) {
					row = altRow;
					if (altRow.ScrollValue == scrollValue) {
						if (altRow.Alert.LinkType == ecv_ComponentType.Assumption) {
							c = pnlAssumption;
						} else if (altRow.Alert.LinkType == ecv_ComponentType.Attribute) {
							c = pnlAttribute;
						} else if (altRow.Alert.LinkType == ecv_ComponentType.Indicator) {
							c = pnlIndicator;
						}

						// h is the row's top measured within pnlAlerts.
						h = altRow.Top + c.Top;
						o = Convert.ToInt32(altRow.Tag);
						showRow = altRow;
					}
				}

				if (showRow != null) {
					// A row above the current view is scrolled to its Tag; in the other branch o
					// already holds the same Tag unless the loop changes it.
					if (h < -pnlAlerts.Top) {
						o = Convert.ToInt32(showRow.Tag);
					} else {
						i = 0;
						row = (CVAlertRow)_ordered[0];
						// If the row's bottom would not fit in pnlScroll at offset o, the loop
						// walks _ordered from the first row, taking each row's Tag as the offset,
						// until the row fits or showRow is reached.
						while ((row != showRow) && (i < _ordered.Count) && (((h + showRow.Height) - o) > pnlScroll.Height)) {
							row = (CVAlertRow)_ordered[i];
							o = Convert.ToInt32(row.Tag);
							i += 1;
						}
					}
				}
			}

			// If no row matched, o stays 0 and the list returns to the top.
			pnlAlerts.Top = 0 - o;
		}

		/// <summary>
		/// The three expander handlers are alike: each flips its section's flag and icon and relays
		/// out. EnsureVisible calls them directly to expand a section.
		/// </summary>
		private void pctAttrExpand_Click(object sender, EventArgs e)
		{
			if (_expandAttribute) {
				pctAttrExpand.Image = _imgPlus;
				_expandAttribute = false;
			} else {
				pctAttrExpand.Image = _imgMinus;
				_expandAttribute = true;
			}
			LayoutPanels();
		}

		private void pctIndExpand_Click(object sender, EventArgs e)
		{
			if (_expandIndicator) {
				pctIndExpand.Image = _imgPlus;
				_expandIndicator = false;
			} else {
				pctIndExpand.Image = _imgMinus;
				_expandIndicator = true;
			}
			LayoutPanels();
		}

		private void pctAsmpExpand_Click(object sender, EventArgs e)
		{
			if (_expandAssumption) {
				pctAsmpExpand.Image = _imgPlus;
				_expandAssumption = false;
			} else {
				pctAsmpExpand.Image = _imgMinus;
				_expandAssumption = true;
			}
			LayoutPanels();
		}

		/// <summary>
		/// Both filter radio buttons rebuild the current scenario, once for each button whose
		/// Checked changes; before OnLoad nothing happens.
		/// </summary>
		private void rdoAllAlerts_CheckedChanged(object sender, System.EventArgs e)
		{
			if (_isLoaded) {
				ShowScenario(this._scenario);
			}
		}

		private void rdoActiveAlerts_CheckedChanged(object sender, System.EventArgs e)
		{
			if (_isLoaded) {
				ShowScenario(this._scenario);
			}
		}
		#endregion

		#region Analysis Events

		/// <summary>
		/// Close runs OnClosing, which saves state or only hides, depending on the forms manager's
		/// AnalysisClosing flag.
		/// </summary>
		private void _AppMan_AnalysisClosed(object sender)
		{
			Close();
		}

		private void _AnalysisEvents_ActiveMapChanged(string sCurrentMapName, string sLastMapName)
		{
			// The active-map label is rewritten even when the map is not a scenario.
			cboScenario.Items[0] = CVResourceLoader.CreateString("str_activecomboitem", sCurrentMapName);
			// If the active-map item is selected and the new map is a listed scenario, the
			// selection handler runs again so the list shows that scenario.
			if (cboScenario.SelectedIndex == 0 && cboScenario.Items.Contains(sCurrentMapName)) {
				cboScenario_SelectedIndexChanged(cboScenario, EventArgs.Empty);
			} else if (cboScenario.Items.Contains(sCurrentMapName)) {
				Analysis.ICVScenario scenario = _analysis.Scenarios[sCurrentMapName];
				try {
					Analysis.ICVAttribute attr;
					foreach (CVAlertRow row in _rows) {
						attr = row.Alert.LinkElement as Analysis.ICVAttribute;
						if (attr != null) {
							if (row.Checked && row.Alert.AlertOn) {
								if (attr.Layer.IsDynamic) {
									AlertsDrawingManager.ActivateAlert(row.Alert.ID, attr.Layer.ArcLayerID, row.Alert.GetAlertQuery(scenario), row.Alert.Color.ToArgb(), scenario.Name);
								} else {
									AlertsDrawingManager.ActivateAlert(row.Alert.ID, attr.Layer.ArcLayerID, row.Alert.GetAlertQuery(), row.Alert.Color.ToArgb(), scenario.Name);
								}
							} else {
								AlertsDrawingManager.ClearAlert(row.Alert.ID, attr.Layer.ArcLayerID, scenario.Name);
							}
						}
					}
				} catch (Exception evt) {
					CVError.ShowError(this, new GuiException("Error drawing alerts", evt, ecv_ErrorLevel.Critical));
				}
			}
		}

		/// <summary>
		/// Rebuilds the shown scenario with write-back switched off, so re-ticking rows from the
		/// remembered state does not turn the cleared alerts back on.
		/// </summary>
		private void _AnalysisEvents_ClearAlerts(RenmeLix.Analysis.ICVScenario scenario)
		{
			_setAlertOnState = false;
			if (_scenario == scenario) {
				ShowScenario((RenmeLix.Analysis.ICVScenario)scenario);
			}
			_setAlertOnState = true;
		}

		/// <summary>
		/// Inactive alerts are handled before active ones so that an alert in both lists ends up
		/// shown; the reporter then runs the media of the active alerts.
		/// </summary>
		private void _AnalysisEvents_AlertsActivated(ArrayList activeAlerts, ArrayList inactiveAlerts, RenmeLix.Analysis.ICVScenario scenario)
		{
			this.RemoveAlerts(inactiveAlerts, scenario);
			this.ShowAlerts(activeAlerts, scenario);
			_analysis.Alerts.Reporter.RunAlertsMedia(activeAlerts, scenario);
		}

		/// <summary>
		/// New scenarios are appended to the end of the combo list, after the existing items.
		/// </summary>
		private void _Analysis_ComponentAdded(object sender, RenmeLix.Analysis.ComponentEventArgs e)
		{
			if (e.ComponentType == ecv_ComponentType.Scenario) {
				cboScenario.Items.Add(e.Component.Name);
			}
		}

		private void _Analysis_ComponentRemoved(object sender, RenmeLix.Analysis.ComponentEventArgs e)
		{
			if (e.ComponentType == ecv_ComponentType.Alert) {
				ArrayList alerts = new ArrayList();
				alerts.Add(e.Component);
				// Forced removal because a deleted alert must lose its row even in "Show all
				// alerts" mode.
				RemoveAlerts(alerts, null, true);
			} else if (e.ComponentType == ecv_ComponentType.Scenario) {
				int idx = 0;
				// The index advances only when nothing was removed, because RemoveAt shifts the
				// next item into the current slot.
				while (idx < cboScenario.Items.Count) {
					if (Convert.ToString(cboScenario.Items[idx]) == e.Component.Name) {
						cboScenario.Items.RemoveAt(idx);
					} else {
						idx += 1;
					}
				}
			}

		}

		/// <summary>
		/// Every matching item is rewritten, not only the first.
		/// </summary>
		private void _Analysis_ComponentRenamed(object sender, RenmeLix.Analysis.ComponentRenamedEventArgs e)
		{
			if (e.ComponentType == ecv_ComponentType.Scenario) {
				string newName = null;
				int idx = 0;
				for (idx = 0; idx < cboScenario.Items.Count; idx++) {
					newName = Convert.ToString(cboScenario.Items[idx]);
					// Item 0 is matched by its whole label, which names the active map.
					if (idx == 0 ? newName == CVResourceLoader.CreateString("str_activecomboitem", e.OldName) : newName == e.OldName) {
						newName = idx == 0 ? CVResourceLoader.CreateString("str_activecomboitem", e.Component.Name) : e.Component.Name;
						cboScenario.Items[idx] = newName;
					}
				}
			}
		}

		/// <summary>
		/// Replays the check handler for every attribute row so that the newly loaded drawing
		/// manager redraws the ticked alerts, without writing the ticks back to AlertOn.
		/// </summary>
		private void AlertsDrawingManager_Loaded()
		{
			_setAlertOnState = false;
			foreach (CVAlertRow row in _rows) {
				if (row.Alert.LinkType == ecv_ComponentType.Attribute) {
					AlertRow_CheckedChanged(row, null);
				}
			}
			_setAlertOnState = true;
		}
		#endregion

		#endregion
	}
}
