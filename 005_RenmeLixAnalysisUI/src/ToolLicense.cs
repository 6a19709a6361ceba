/*
 * A dialog that shows the license state of the main product and of each decision tool. OnLoad
 * reloads license settings, then fills the tool list and the license details from the license
 * provider passed in through the constructor. ListTools takes tools from the active analysis, or
 * from a factory over the tool folder when there is none. ListTool checks each tool that needs a
 * license by requesting and then releasing a tool license. The change-license button needs the
 * administrator role, runs a wizard, reloads the settings and refreshes both views.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Security.Principal;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI
{
    public class ToolLicense : System.Windows.Forms.Form
    {
        /// <summary>
        /// Receives each tool that ListTools puts in the list, in the order it was listed.
        /// </summary>
        private System.Collections.ArrayList _Tools = new System.Collections.ArrayList();
        private ICVLicenseProvider _License;
        private System.Windows.Forms.Label lblLicenseTip;
        private ICVAnalysis _Analysis;
        /// <summary>
        /// ListTool writes this text as a tool's status, and lstTools_SelectedIndexChanged compares
        /// against it to decide whether to show the tip, so both stay in step through this one
        /// constant.
        /// </summary>
        private const string _notActivatedText = "Activation Required";
        internal System.Windows.Forms.ColumnHeader colToolName;
        internal System.Windows.Forms.ColumnHeader colLicense;
        internal System.Windows.Forms.ListView lstTools;
        internal System.Windows.Forms.Label Label2;
        internal System.Windows.Forms.TextBox txtLicID;
        internal System.Windows.Forms.Label Label3;
        internal System.Windows.Forms.Label lblLicType;
        internal System.Windows.Forms.PictureBox pctLogo;
        internal System.Windows.Forms.Label lblScreenTitle;
        internal System.Windows.Forms.Button btnClose;
        internal System.Windows.Forms.TabControl Tabs;
        internal System.Windows.Forms.TabPage tabCVLicense;
        internal System.Windows.Forms.TabPage tabTools;
        internal System.Windows.Forms.GroupBox grpLicenseDetails;
        internal System.Windows.Forms.TextBox txtDetails;
        internal System.Windows.Forms.Button btnCVLicense;
        internal System.Windows.Forms.Button btnHelp;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Reads the active analysis and license provider from ext before the controls are built.
        /// _Analysis may be null, in which case ListTools loads tools from the folder instead. No
        /// license calls happen until OnLoad.
        /// </summary>
        public ToolLicense(ICVApplication ext)
        {
            _Analysis = ext.ActiveAnalysis;
            _License = ext.LicenseProvider;
            InitializeComponent();
            Initialize();
        }

        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if(components != null)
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ToolLicense));
            this.lstTools = new System.Windows.Forms.ListView();
            this.colToolName = new System.Windows.Forms.ColumnHeader();
            this.colLicense = new System.Windows.Forms.ColumnHeader();
            this.Label2 = new System.Windows.Forms.Label();
            this.txtLicID = new System.Windows.Forms.TextBox();
            this.Label3 = new System.Windows.Forms.Label();
            this.lblLicType = new System.Windows.Forms.Label();
            this.pctLogo = new System.Windows.Forms.PictureBox();
            this.lblScreenTitle = new System.Windows.Forms.Label();
            this.btnClose = new System.Windows.Forms.Button();
            this.Tabs = new System.Windows.Forms.TabControl();
            this.tabCVLicense = new System.Windows.Forms.TabPage();
            this.btnCVLicense = new System.Windows.Forms.Button();
            this.grpLicenseDetails = new System.Windows.Forms.GroupBox();
            this.txtDetails = new System.Windows.Forms.TextBox();
            this.tabTools = new System.Windows.Forms.TabPage();
            this.lblLicenseTip = new System.Windows.Forms.Label();
            this.btnHelp = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.pctLogo)).BeginInit();
            this.Tabs.SuspendLayout();
            this.tabCVLicense.SuspendLayout();
            this.grpLicenseDetails.SuspendLayout();
            this.tabTools.SuspendLayout();
            this.SuspendLayout();
            // 
            // lstTools
            // 
            this.lstTools.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colToolName,
            this.colLicense});
            this.lstTools.FullRowSelect = true;
            this.lstTools.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.lstTools.HideSelection = false;
            this.lstTools.Location = new System.Drawing.Point(8, 8);
            this.lstTools.MultiSelect = false;
            this.lstTools.Name = "lstTools";
            this.lstTools.ShowItemToolTips = true;
            this.lstTools.Size = new System.Drawing.Size(416, 144);
            this.lstTools.Sorting = System.Windows.Forms.SortOrder.Ascending;
            this.lstTools.TabIndex = 2;
            this.lstTools.UseCompatibleStateImageBehavior = false;
            this.lstTools.View = System.Windows.Forms.View.Details;
            this.lstTools.SelectedIndexChanged += new System.EventHandler(this.lstTools_SelectedIndexChanged);
            // 
            // colToolName
            // 
            this.colToolName.Text = "Tool";
            this.colToolName.Width = 131;
            // 
            // colLicense
            // 
            this.colLicense.Text = "License Status";
            this.colLicense.Width = 264;
            // 
            // Label2
            // 
            this.Label2.Location = new System.Drawing.Point(8, 8);
            this.Label2.Name = "Label2";
            this.Label2.Size = new System.Drawing.Size(100, 20);
            this.Label2.TabIndex = 4;
            this.Label2.Text = "Your License ID";
            this.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtLicID
            // 
            this.txtLicID.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.txtLicID.Location = new System.Drawing.Point(112, 8);
            this.txtLicID.Name = "txtLicID";
            this.txtLicID.ReadOnly = true;
            this.txtLicID.Size = new System.Drawing.Size(100, 13);
            this.txtLicID.TabIndex = 1;
            // 
            // Label3
            // 
            this.Label3.Location = new System.Drawing.Point(8, 32);
            this.Label3.Name = "Label3";
            this.Label3.Size = new System.Drawing.Size(100, 20);
            this.Label3.TabIndex = 6;
            this.Label3.Text = "License Type";
            this.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblLicType
            // 
            this.lblLicType.Location = new System.Drawing.Point(112, 32);
            this.lblLicType.Name = "lblLicType";
            this.lblLicType.Size = new System.Drawing.Size(316, 20);
            this.lblLicType.TabIndex = 7;
            this.lblLicType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pctLogo
            // 
            this.pctLogo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.pctLogo.Location = new System.Drawing.Point(396, 0);
            this.pctLogo.Name = "pctLogo";
            this.pctLogo.Size = new System.Drawing.Size(45, 45);
            this.pctLogo.TabIndex = 8;
            this.pctLogo.TabStop = false;
            // 
            // lblScreenTitle
            // 
            this.lblScreenTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblScreenTitle.ForeColor = System.Drawing.Color.Gray;
            this.lblScreenTitle.Location = new System.Drawing.Point(8, 4);
            this.lblScreenTitle.Name = "lblScreenTitle";
            this.lblScreenTitle.Size = new System.Drawing.Size(384, 28);
            this.lblScreenTitle.TabIndex = 9;
            this.lblScreenTitle.Text = "RenmeLix License Information";
            this.lblScreenTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnClose
            // 
            this.btnClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom)));
            this.btnClose.BackColor = System.Drawing.SystemColors.Control;
            this.btnClose.Location = new System.Drawing.Point(180, 244);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new System.Drawing.Size(75, 23);
            this.btnClose.TabIndex = 0;
            this.btnClose.Text = "Close";
            this.btnClose.UseVisualStyleBackColor = false;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // Tabs
            // 
            this.Tabs.Controls.Add(this.tabCVLicense);
            this.Tabs.Controls.Add(this.tabTools);
            this.Tabs.Location = new System.Drawing.Point(0, 32);
            this.Tabs.Name = "Tabs";
            this.Tabs.SelectedIndex = 0;
            this.Tabs.Size = new System.Drawing.Size(440, 204);
            this.Tabs.TabIndex = 11;
            // 
            // tabCVLicense
            // 
            this.tabCVLicense.Controls.Add(this.btnCVLicense);
            this.tabCVLicense.Controls.Add(this.grpLicenseDetails);
            this.tabCVLicense.Controls.Add(this.Label2);
            this.tabCVLicense.Controls.Add(this.Label3);
            this.tabCVLicense.Controls.Add(this.lblLicType);
            this.tabCVLicense.Controls.Add(this.txtLicID);
            this.tabCVLicense.Location = new System.Drawing.Point(4, 22);
            this.tabCVLicense.Name = "tabCVLicense";
            this.tabCVLicense.Size = new System.Drawing.Size(432, 178);
            this.tabCVLicense.TabIndex = 0;
            this.tabCVLicense.Text = "RenmeLix License";
            // 
            // btnCVLicense
            // 
            this.btnCVLicense.Location = new System.Drawing.Point(232, 4);
            this.btnCVLicense.Name = "btnCVLicense";
            this.btnCVLicense.Size = new System.Drawing.Size(192, 23);
            this.btnCVLicense.TabIndex = 9;
            this.btnCVLicense.Text = "Change RenmeLix License...";
            this.btnCVLicense.Visible = false;
            this.btnCVLicense.Click += new System.EventHandler(this.btnCVLicense_Click);
            // 
            // grpLicenseDetails
            // 
            this.grpLicenseDetails.Controls.Add(this.txtDetails);
            this.grpLicenseDetails.Location = new System.Drawing.Point(8, 56);
            this.grpLicenseDetails.Name = "grpLicenseDetails";
            this.grpLicenseDetails.Size = new System.Drawing.Size(420, 116);
            this.grpLicenseDetails.TabIndex = 8;
            this.grpLicenseDetails.TabStop = false;
            this.grpLicenseDetails.Text = "License Details";
            // 
            // txtDetails
            // 
            this.txtDetails.Location = new System.Drawing.Point(4, 16);
            this.txtDetails.Multiline = true;
            this.txtDetails.Name = "txtDetails";
            this.txtDetails.ReadOnly = true;
            this.txtDetails.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.txtDetails.Size = new System.Drawing.Size(412, 96);
            this.txtDetails.TabIndex = 0;
            // 
            // tabTools
            // 
            this.tabTools.Controls.Add(this.lblLicenseTip);
            this.tabTools.Controls.Add(this.lstTools);
            this.tabTools.Location = new System.Drawing.Point(4, 22);
            this.tabTools.Name = "tabTools";
            this.tabTools.Size = new System.Drawing.Size(432, 178);
            this.tabTools.TabIndex = 1;
            this.tabTools.Text = "Decision Tools";
            // 
            // lblLicenseTip
            // 
            this.lblLicenseTip.AutoSize = true;
            this.lblLicenseTip.Location = new System.Drawing.Point(8, 157);
            this.lblLicenseTip.Name = "lblLicenseTip";
            this.lblLicenseTip.Size = new System.Drawing.Size(318, 13);
            this.lblLicenseTip.TabIndex = 3;
            this.lblLicenseTip.Text = "Selected tool is available with certain RenmeLix license levels.";
            // 
            // btnHelp
            // 
            this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
            this.btnHelp.Location = new System.Drawing.Point(4, 240);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(28, 28);
            this.btnHelp.TabIndex = 1005;
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
            // 
            // ToolLicense
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(440, 272);
            this.Controls.Add(this.btnHelp);
            this.Controls.Add(this.btnClose);
            this.Controls.Add(this.lblScreenTitle);
            this.Controls.Add(this.pctLogo);
            this.Controls.Add(this.Tabs);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ToolLicense";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "RenmeLix License Information";
            ((System.ComponentModel.ISupportInitialize)(this.pctLogo)).EndInit();
            this.Tabs.ResumeLayout(false);
            this.tabCVLicense.ResumeLayout(false);
            this.tabCVLicense.PerformLayout();
            this.grpLicenseDetails.ResumeLayout(false);
            this.grpLicenseDetails.PerformLayout();
            this.tabTools.ResumeLayout(false);
            this.tabTools.PerformLayout();
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// Loads the window icon and logo, and hides the tip until a tool showing the not-activated
        /// status is selected.
        /// </summary>
        private void Initialize()
        {
            Icon = CVResourceLoader.LoadIcon("CV.ico");
            pctLogo.Image = CVResourceLoader.LoadBitmap("45x45.gif");
            lblLicenseTip.Visible = false;

        }

        /// <summary>
        /// Clears the rows, picks the tool source and lists every tool except the placeholder
        /// entry. The wait cursor is reset on both the success and error paths. On an exception the
        /// error and its stack trace are shown, and any rows already added stay in the list.
        /// </summary>
        private void ListTools()
        {
            ICollection tools = null;
            Cursor.Current = Cursors.WaitCursor;
            try
            {
                lstTools.Items.Clear();
                if (_Analysis == null)
                {
                    tools = new CVDecisionToolFactory(CVInfo.DecisionToolFolder).GetTools();
                }
                else
                {
                    tools = _Analysis.Tools;
                }
                foreach (ICVDecisionTool tool in tools)
                {
                    // Entries with this exact name are skipped, so they get no row and no license
                    // check.
                    if (tool.Name != "Missing Tool Settings Holder")
                    {
                        _Tools.Add(tool);
                        ListTool(tool);
                    }
                }
            }
            catch (Exception eX)
            {
                Cursor.Current = Cursors.Default;
                RenmeLix.BasicUI.MessageBox.Show(this, eX.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, eX.StackTrace, 400, true);
                return;
            }					
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Reuses the row whose Tag is this same tool object, or adds a new row tagged with the
        /// tool. It then sets the second column to the tool's license status.
        /// </summary>
        private void ListTool(ICVDecisionTool tool)
        {
            ListViewItem li = null;
            string sStatus = null;

            li = GetToolItem(tool);
            if (li == null)
            {
                li = lstTools.Items.Add(tool.Name);
                li.Tag = tool;
            }

            if (tool.RequiresLicense)
            {
                // The request exists only to test validity; the release that follows runs whether
                // or not the request was valid.
                if (_License.RequestToolLicense(tool).IsValid)
                {
                    sStatus = "Valid";
                }
                else
                {
                    sStatus = _notActivatedText;
                }
                _License.ReleaseToolLicense(tool);
            }
            else
            {
                sStatus = "Valid (No license required)";
            }
    
            // A row created by Items.Add(name) has one subitem, its own text. Two subitems means a
            // status is already shown and is overwritten in place; otherwise the status becomes
            // the second column.
            if (li.SubItems.Count == 2)
            {
                li.SubItems[1].Text = sStatus;
            }
            else
            {
                li.SubItems.Add(sStatus);
            }
        }

        /// <summary>
        /// Linear scan comparing each row's Tag with the tool by reference; returns null when no
        /// row holds this tool object.
        /// </summary>
        private ListViewItem GetToolItem(ICVDecisionTool tool)
        {
            foreach (ListViewItem li in lstTools.Items)
            {
                if (li.Tag == tool)
                {
                    return li;
                }
            }
            return null;
        }

        /// <summary>
        /// Fills the ID, type and details controls from the provider. An ID of 0 is shown as N/A. A
        /// type outside the listed cases leaves sLicenseData null, so the type label is blank.
        /// </summary>
        private void ShowLicenseInfo()
        {
            string sLicenseData = null;

            if (_License.LicenseID == 0)
            {
                txtLicID.Text = "N/A";
            }
            else
            {
                txtLicID.Text = _License.LicenseID.ToString();
            }

			if (_License.LicenseType == ecv_LicenseType.SingleSeat)
			{
				sLicenseData = "Single-seat fixed license";
            }
            else if (_License.LicenseType == ecv_LicenseType.NetworkClient)
            {
                sLicenseData = "Network license";
            }
			else if (_License.LicenseType == ecv_LicenseType.FloatingClient)
			{
				sLicenseData = "Floating license";
			}
			else if (_License.LicenseType == ecv_LicenseType.Volume)
			{
				sLicenseData = "Volume license";
			}
            else if (_License.LicenseType == ecv_LicenseType.Unknown)
            {
                sLicenseData = "Unknown license";
			}
			else if (_License.LicenseType == ecv_LicenseType.Trial)
			{
				sLicenseData = "Trial license";
			}
			lblLicType.Text = sLicenseData;

			// For an Unknown type the details box is not written at all, so it keeps whatever text
			// it already had.
			if (_License.LicenseType != ecv_LicenseType.Unknown)
			{
				string txt = "";
				string sLicenseFile = null;
				string sLicenseServerAddr = null;
				int iLicenseServerPort = 0;

                sLicenseFile = _License.LicenseFile;
                sLicenseServerAddr = _License.LicenseServer;
                iLicenseServerPort = _License.ServerPort;

                // The first line depends on the type. A floating license gets none, so its text
                // starts with the newline added by the status step below.
                if (_License.LicenseType == ecv_LicenseType.SingleSeat 
                    || _License.LicenseType == ecv_LicenseType.Volume)
                {
        			if (sLicenseFile == "")
        			{
        				txt = "License file location unknown.";
        			}
        			else
        			{
        				txt = "License file: " + sLicenseFile;
        			}
            	}
                else if (_License.LicenseType == ecv_LicenseType.NetworkClient)
                {
        			if (sLicenseServerAddr == "")
        			{
        				txt = "License server information unknown.";
        			}
        			else
        			{
        				txt = "Server address: " + sLicenseServerAddr + Environment.NewLine + "Server port: " + iLicenseServerPort;
        			}
        		}
				else if (_License.LicenseType == ecv_LicenseType.Trial)
				{
					txt = "You are currently using a trial license for Scenario 360.";
				}

				// The status line is appended after the type line. Example: NetworkClient with
				// server "host1" and port 5000 and a valid status gives "Server address: host1",
				// "Server port: 5000", "License activated.", with no expiration text, because
				// network clients are excluded from it.
				if (_License.LicenseStatus == null)
				{
					txt = txt + Environment.NewLine + "License NOT activated.";
				}
				else if (_License.LicenseStatus.IsValid)
				{
					txt = txt + Environment.NewLine + "License activated.";
					// A valid trial shows its user reason on the same line. Other valid
					// non-network types show any expiration information after a blank line
					// instead.
					if (_License.LicenseType == ecv_LicenseType.Trial && !String.IsNullOrEmpty(_License.LicenseStatus.UserReason))
					{
						txt = txt + "  " + _License.LicenseStatus.UserReason;
					}
					else if (_License.LicenseType != ecv_LicenseType.NetworkClient && !String.IsNullOrEmpty(_License.LicenseStatus.ExpirationInformation))
					{
						txt = txt + Environment.NewLine + Environment.NewLine + _License.LicenseStatus.ExpirationInformation;
					}
				}
				else
				{
					txt = txt + Environment.NewLine + "License NOT activated: ";
					// This result code gets a fixed message, and the ID box is reset to N/A,
					// overriding the value set at the top of this method.
					if (_License.LicenseStatus.ResultCode == 0x0F)
					{
						txt = txt + "license file not found.";
                        txtLicID.Text = "N/A";
					}
					else
					{
						txt = txt + _License.LicenseStatus.UserReason;
					}
				}
                txtDetails.Text = txt;
            }
        }

		/// <summary>
		/// Settings are reloaded before ListTools and ShowLicenseInfo, so the tool checks and the
		/// details both read the current license state.
		/// </summary>
		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			if (_License.ReloadLicenseSettings(false))
			{
				// This will happen if license settings were recreated by this call, and if
				// this is the case, a License has not yet been requested.    This very
				// "rough" line of code below is meant to request a license so that the
				// the Lease License number that is created will display on the dialog
				// when ConfigureLicenseUsingAS returns.    If we don't request the
				// license here, we will have to request it from Activation Surrogate,
				// which will spawn a second license request dialog.
				_License.RequestLicense(0);
				// The request is released right away; it is made only so that the license number
				// exists while the dialog is shown.
				_License.ReleaseLicense(0);
			}
			ListTools();
			ShowLicenseInfo();
		}

		/// <summary>
		/// Shows the tip only when exactly one row is selected, its tool needs a license, and its
		/// status column holds the not-activated text. The count check guards rows that have no
		/// status column.
		/// </summary>
		private void lstTools_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			bool bShowTip = false;
			if (lstTools.SelectedIndices.Count == 1)
			{
				if (((ICVDecisionTool) lstTools.SelectedItems[0].Tag).RequiresLicense)
				{
					ListViewItem li = lstTools.SelectedItems[0];
					if (li.SubItems.Count >= 2 && li.SubItems[1].Text == _notActivatedText)
					{
						bShowTip = true;
					}
				}
			}
			lblLicenseTip.Visible = bShowTip;
		}

		private void btnClose_Click(object sender, System.EventArgs e)
		{
			Close();
		}

		/// <summary>
		/// Users without the administrator role get a message and nothing changes. A cancelled
		/// wizard also changes nothing. After OK, the settings are reloaded and a license is
		/// requested to check the new license, and then the details and tool list are refreshed in
		/// that order.
		/// </summary>
		private void btnCVLicense_Click(object sender, System.EventArgs e)
		{
			WindowsPrincipal princ = new WindowsPrincipal(WindowsIdentity.GetCurrent());

			if (! princ.IsInRole(WindowsBuiltInRole.Administrator))
			{
				System.Windows.Forms.MessageBox.Show("Please run ArcMap as Administrator to change your license information", "RenmeLix License Message", MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}
			else
			{
				RenmeLix.License.LicenseWizard wizard = new RenmeLix.License.LicenseWizard();
				wizard.ShowServer = false;
				wizard.AdvancedOptions = false;
				if (wizard.ShowDialog(this) == DialogResult.OK)
				{
					// This placeholder text stays visible while the reload and request run.
					// ShowLicenseInfo replaces it unless the license type is Unknown.
					txtDetails.Text = "Refreshing...";
					_License.ReloadLicenseSettings(true);
					if (! _License.RequestLicense(0).IsValid)
					{
                        System.Windows.Forms.MessageBox.Show("Your new license is not valid.  You will not be able to use Scenario 360 until you have a valid license.", "RenmeLix License Message", MessageBoxButtons.OK, MessageBoxIcon.Error);
					}
					ShowLicenseInfo();
					ListTools();
					return;
				}
			}
		}

        /// <summary>
        /// Show the help file for software licensing
        /// </summary>
        private void btnHelp_Click(object sender, System.EventArgs e)
        {
            // Opens a fixed licensing topic through the shared HTML help helper.
            RenmeLix.Utility.CVHtmlHelper.DisplayTopic("Getting_started/licensing_renmelix_products.htm");
        }

    }
}
