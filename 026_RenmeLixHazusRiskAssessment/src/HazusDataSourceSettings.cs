/*
 * A Windows Forms dialog that edits a clone of the risk assessment settings: the SQL Server
 * instance, the authentication mode with user ID and password, and the inventory and regions
 * directories. The constructor clones the settings and binds the text boxes to the clone. The SQL
 * fields are bound through a BindingSource and the directories directly. It then starts a worker
 * thread that finds SQL instances and marshals the list back to the UI thread to fill the server
 * combo box. Each edit path sets a shared dirty flag, and Reset restores defaults on the clone and
 * rereads the bound controls. OK applies the clone to the original settings when the flag is set,
 * and Cancel just closes, so the original is untouched.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using RenmeLix.BasicUI;
using RenmeLix.TemplateUtil;
using RenmeLix.Utility;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using CVAnalysis = RenmeLix.Analysis;

namespace RenmeLix.HazusRiskAssessment
{
    /// <summary>
    /// New Risk assessment data source screen
    /// </summary>
    public class HazusDataSourceSettings : CVBasicForm
    {
        #region Private Members
        /// <summary>
        /// Every edit on the form goes to this copy, so the caller's object changes only through
        /// ApplySettings in btnOK_Click.
        /// </summary>
        private RiskAssessmentSettings _raSettingsClone;
        private RiskAssessmentSettings _raSettings;
        private ManualResetEvent _resetEvent;
        /// <summary>
        /// Dirty flag set by every edit path; it starts as true.
        /// </summary>
        private bool _sqlSettingsChanged = true;
        /// <summary>
        /// True while AddServerInstances rebuilds the combo, so bndSrcSqlInfo_ListChanged skips
        /// refreshing the Reset button.
        /// </summary>
        private bool _loadingSQLInstances = false;
        private bool _loading = false;
        #endregion

        #region Designer Members
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnBrowseRegDir;
        private System.Windows.Forms.TextBox txtRegionsDir;
        private System.Windows.Forms.Label lblRegionsDir;
        private System.Windows.Forms.Button btnResetDataSrc;
        private System.Windows.Forms.RadioButton optWinAuth;
        private System.Windows.Forms.RadioButton optSQLAuth;
        private System.Windows.Forms.Button btnBrowseDataDir;
        private System.Windows.Forms.TextBox txtDataDir;
        private System.Windows.Forms.Label lblDataDir;
        private System.Windows.Forms.Label lblServerPW;
        private System.Windows.Forms.Label lblServerID;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox txtServerPW;
        private System.Windows.Forms.TextBox txtServerID;
        private System.Windows.Forms.ComboBox cmbServer;
        private System.Windows.Forms.Label lblLoadingServer;
        private System.Windows.Forms.BindingSource bndSrcSqlInfo;
        private System.Windows.Forms.ToolTip toolTip1;
        #endregion

        #region Constructor
        /// <summary>
        /// Constructor 
        /// </summary>
	    /// <param name="riskAssessmentSettingsObj">risk Assessment Settings Object</param>
        public HazusDataSourceSettings(RiskAssessmentSettings riskAssessmentSettingsObj)
        {
            // Must run first, because Initialize and LoadSettings use the controls it creates.
            InitializeComponent();
            _raSettings = riskAssessmentSettingsObj;
            // The clone is made before Initialize, so all bindings point at the copy rather than
            // the caller's object.
            _raSettingsClone = (RiskAssessmentSettings)(riskAssessmentSettingsObj.Clone());
            Initialize();
        }


        /// <summary>
        /// Init data bindings
        /// </summary>
        private void Initialize()
        {
            // AddServerInstances later casts this DataSource back to HazusSQLServerInfo to read
            // the current instance name.
            bndSrcSqlInfo.DataSource = _raSettingsClone.SQLConnectionInfo;

            //Initialize with a temporary instance name. 
            //SQL instances will be loaded (and added) in a separate thread
            lblLoadingServer.Visible = true;            
            // Stays disabled until AddServerInstances re-enables it on the UI thread once
            // discovery finishes.
            cmbServer.Enabled = false;
            // Instance discovery can be slow, so it runs off the UI thread; its result comes back
            // through AddServerInstances.
            System.Threading.Thread loadInstancenames = new System.Threading.Thread(PopulateSQLInstances);
            loadInstancenames.Start();

            //Hook up tooltip text
            toolTip1.SetToolTip(btnResetDataSrc, RAResourceLoader.LoadString("tip_ResetSQLSource"));
            toolTip1.SetToolTip(btnBrowseDataDir, RAResourceLoader.LoadString("tip_DataDirBrowse"));

            //Hook up Data Binding
            //SQL Info
            txtServerID.DataBindings.Add("Text", bndSrcSqlInfo, "UserID");
            // Both SQL credential boxes go through bndSrcSqlInfo, which lets btnResetDataSrc_Click
            // refresh them with a single ResetBindings call.
            txtServerPW.DataBindings.Add("Text", bndSrcSqlInfo, "Password");

            //Texts
            txtDataDir.DataBindings.Add("Text", _raSettingsClone, "HazusDataDirectory");
            txtRegionsDir.DataBindings.Add("Text", _raSettingsClone, "HazusRegionsPath");

            // Validated runs after the binding has pushed the typed path into the clone, so
            // AreDefaultDataValues sees the new value.
            txtDataDir.Validated += new EventHandler(txtDataDir_Validated);
            txtRegionsDir.Validated += new EventHandler(txtRegionsDir_Validated);

            //Basic display
            LoadSettings();
        }


        /// <summary>
        /// Updated the instances list. 
        /// </summary>
        /// <param name="instanceNames">The Instance names</param>
        private void AddServerInstances(ArrayList instanceNames)
        {
            //Can't change UI from other thread:
            if (cmbServer.InvokeRequired)
            {
                //call this function from the main form thread
                //thus avoiding a "control accessed from thread that didn't create it" exception
                try
                {
                    // Invoke blocks the worker until the UI thread reruns this method with the
                    // same list; exceptions such as those raised once the form is gone are
                    // swallowed.
                    Invoke(new AddServerInstancesCallback(AddServerInstances), new Object[] { instanceNames });
                }
                catch (Exception)
                {
                    //probably occurs after the form has closed; ignore
                }
            }
            else
            {
                // Set while the combo is rebuilt so ListChanged notifications raised meanwhile do
                // not touch the Reset button.
                _loadingSQLInstances = true;
                //Add Default Instance
                string currInstance = ((HazusSQLServerInfo) bndSrcSqlInfo.DataSource).InstanceName;
                // Avoids a duplicate entry. If LoadSettings already inserted the current name "A"
                // and discovery found ["A","B"], "A" is dropped from the list and the combo ends
                // as ["A","B"]. If "A" was found but the combo lacks it, or was not found at all,
                // the combo is cleared first; with ["B","C"] found, the combo becomes ["B","C"].
                if (instanceNames.Contains(currInstance))  //Can only happen if default is current too
                {
                    if (cmbServer.Items.Contains(currInstance))
                        instanceNames.Remove(currInstance);
                    else
                        cmbServer.Items.Clear();
                }
                else //Remove any temporary value 
                {
                    cmbServer.Items.Clear();
                }
                // ToArray(typeof(string)) throws InvalidCastException if any element of the list
                // is not a string.
                cmbServer.Items.AddRange((string[])instanceNames.ToArray(typeof(string)));

                //Set default value to current value
                int keepCurrIndex = cmbServer.Items.IndexOf(currInstance);
                // Selects the current name only when it is in the list and not already selected;
                // IndexOf gives -1 when it is missing.
                if (keepCurrIndex != cmbServer.SelectedIndex
                    && keepCurrIndex >= 0)
                    cmbServer.SelectedIndex = keepCurrIndex;


                //Turn combo back on
                cmbServer.Enabled = true;
                lblLoadingServer.Visible = false;
                _loadingSQLInstances = false;

                // Attached only after loading, so selection changes made by LoadSettings and by
                // the line above do not write to the clone or set the dirty flag.
                cmbServer.SelectedIndexChanged += new EventHandler(cmbServer_SelectedIndexChanged);
            }
        }


        /// <summary>
        /// Set the information in the clone
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void cmbServer_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Writes to the clone and sets the dirty flag only when the text really differs from
            // the stored instance name.
            if (_raSettingsClone.SQLConnectionInfo.InstanceName != cmbServer.Text)
            {
                _raSettingsClone.SQLConnectionInfo.InstanceName = cmbServer.Text;
                _sqlSettingsChanged = true;
            }
        }


        /// <summary>
        /// populate the combo box. 
        /// </summary>
        private void PopulateSQLInstances()
        {
            // Runs on the worker thread; AddServerInstances handles the switch to the UI thread.
            ArrayList instanceNames = HazusSQLServer.FindSQLInstances();
            AddServerInstances(instanceNames);
        } // end PopulateSQLInstances()


        /// <summary>
        /// Load the current settings into the form
        /// </summary>
        private void LoadSettings()
        {
            //Add server instance text if we have a value
            string instanceName = _raSettingsClone.SQLConnectionInfo.InstanceName;
            // Shows the saved server right away as a temporary first item while discovery runs;
            // skipped for a null or empty name or one already listed.
            if (!String.IsNullOrEmpty(instanceName)
                && !cmbServer.Items.Contains(instanceName))
            {
                cmbServer.Items.Insert(0, instanceName);
                cmbServer.SelectedIndex = 0;
            }

            // Any mode other than SQLServer is shown as Windows authentication.
            if (_raSettingsClone.SQLConnectionInfo.AuthenticationMode == ecv_RA_SQLAuthenticationMode.SQLServer)
                optSQLAuth.Checked = true;
            else //default to win auth
                optWinAuth.Checked = true;
            // Called directly because setting Checked raises CheckedChanged only on a real change.
            // When optWinAuth is chosen, optSQLAuth's handler may never fire, leaving the enabled
            // states and the clone's mode unsynced.
            optSQLAuth_CheckedChanged(null, null);

            // Reset is offered only when the clone differs from the default data values.
            btnResetDataSrc.Enabled = !_raSettingsClone.AreDefaultDataValues();
            // Subscribed after the initial values are loaded, so loading them does not run the
            // handler.
            bndSrcSqlInfo.ListChanged += new ListChangedEventHandler(bndSrcSqlInfo_ListChanged);
        } // end LoadSettings()


        /// <summary>
        /// If the SQL Auth changes, handle changes in UI
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void optSQLAuth_CheckedChanged(object sender, EventArgs e)
        {
            //Handle layout
            lblServerID.Enabled = optSQLAuth.Checked;
            // The ID and password boxes are usable only under SQL Server authentication.
            txtServerID.Enabled = optSQLAuth.Checked;
            lblServerPW.Enabled = optSQLAuth.Checked;
            txtServerPW.Enabled = optSQLAuth.Checked;

            //Set Data
            ecv_RA_SQLAuthenticationMode authMode = _raSettingsClone.SQLConnectionInfo.AuthenticationMode;
            _raSettingsClone.SQLConnectionInfo.AuthenticationMode = 
                optSQLAuth.Checked ? ecv_RA_SQLAuthenticationMode.SQLServer 
                                   : ecv_RA_SQLAuthenticationMode.Windows;
            if (authMode != _raSettingsClone.SQLConnectionInfo.AuthenticationMode)
                _sqlSettingsChanged = true;
        } // end optSQLAuth_CheckedChanged()
        

        /// <summary>
        /// File validated; only path to enable DS
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void txtDataDir_Validated(object sender, EventArgs e)
        {
            // Same refresh as for the regions box, since either path can make the clone differ
            // from or match the defaults.
            btnResetDataSrc.Enabled = !_raSettingsClone.AreDefaultDataValues();
        }


        /// <summary>
        /// regions dir validated; only path to enable DS
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void txtRegionsDir_Validated(object sender, EventArgs e)
        {
            btnResetDataSrc.Enabled = !_raSettingsClone.AreDefaultDataValues();
        }


        /// <summary>
        /// Handle Changes; mark as dirty
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void bndSrcSqlInfo_ListChanged(object sender, ListChangedEventArgs e)
        {
            // The flag is set even during instance loading; only the Reset button refresh waits
            // until loading is done.
            _sqlSettingsChanged = true;
            if (!_loadingSQLInstances) //we don't want to hear this yet
                btnResetDataSrc.Enabled = !_raSettingsClone.AreDefaultDataValues();
        }
        #endregion

        #region UI Events
        /// <summary>
        /// UI event to use folder browser to set the data dir
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnBrowseDataDir_Click(object sender, EventArgs e)
        {
            // An empty result (browser cancelled) or the same path leaves the box and the dirty
            // flag unchanged.
            string sPath = FolderBrowser.Browse(this,
                txtDataDir.Text, ecv_FolderBrowserMode.AllFolders);
            if (!String.IsNullOrEmpty(sPath) && sPath != txtDataDir.Text)
            {
                txtDataDir.Text = sPath;
                _sqlSettingsChanged = true;
            }
        }


        /// <summary>
        /// UI to use folder browser to set the regions dir
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnBrowseRegDir_Click(object sender, EventArgs e)
        {
            // Same rule as the data directory: an empty or unchanged selection is ignored.
            string sPath = FolderBrowser.Browse(this,
                txtRegionsDir.Text, ecv_FolderBrowserMode.AllFolders);
            if (!String.IsNullOrEmpty(sPath) && sPath != txtRegionsDir.Text)
            {
                txtRegionsDir.Text = sPath;
                _sqlSettingsChanged = true;
            }
        }



        /// <summary>
        /// Reset Settings
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnResetDataSrc_Click(object sender, EventArgs e)
        {
            //Temporarily shut off binding while we update the item
            bndSrcSqlInfo.SuspendBinding();
            _raSettingsClone.RestoreDefaultDataValues();
            bndSrcSqlInfo.ResumeBinding();
            // Passing false tells the controls that only values changed, not the structure, so
            // they reread the SQL credentials.
            bndSrcSqlInfo.ResetBindings(false);          

            //make sure all controls are updated
            foreach(Control control in this.Controls)
            {
                // Controls bound directly to the clone are not refreshed by ResetBindings, so
                // their first binding is reread. Only top-level controls and only binding index 0
                // are checked.
                if (control.DataBindings != null 
                    && control.DataBindings.Count > 0 
                    && control.DataBindings[0].DataSource != bndSrcSqlInfo)
                {
                    control.DataBindings[0].ReadValue();
                }
            }

            //Set combo (won't set value from databinding)
            string instanceName = _raSettingsClone.SQLConnectionInfo.InstanceName;
            int instanceIndex = cmbServer.Items.IndexOf(instanceName);
            if (instanceIndex != -1)
                cmbServer.SelectedIndex = instanceIndex;
            else
                cmbServer.Text = instanceName;

            _sqlSettingsChanged = true;
        }


        /// <summary>
        /// OK. Apply changes to underlying config object if dirty
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnOK_Click(object sender, EventArgs e)
        {
            // With nothing changed, the OK result set by the button's DialogResult is cleared
            // before closing.
            if (_sqlSettingsChanged)
                _raSettings.ApplySettings(_raSettingsClone);
            else
                DialogResult = DialogResult.None;
            Close();
        } // end btnOK_Click()


        /// <summary>
        /// Close dialog
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            //No action, Just close
            Close();
        }


        /// <summary>
        /// Launch help topic
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnHelp_Click(object sender, EventArgs e)
        {
            CVHtmlHelper.DisplayTopic(79);
        }
        #endregion

        #region Designer
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed</param>
        protected override void Dispose(bool disposing)
        {
            // components owns the binding source and tooltip created in InitializeComponent.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }


        /// <summary>
        /// Build the form layout
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(HazusDataSourceSettings));
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnBrowseRegDir = new System.Windows.Forms.Button();
            this.txtRegionsDir = new System.Windows.Forms.TextBox();
            this.lblRegionsDir = new System.Windows.Forms.Label();
            this.btnResetDataSrc = new System.Windows.Forms.Button();
            this.optWinAuth = new System.Windows.Forms.RadioButton();
            this.optSQLAuth = new System.Windows.Forms.RadioButton();
            this.btnBrowseDataDir = new System.Windows.Forms.Button();
            this.txtDataDir = new System.Windows.Forms.TextBox();
            this.lblDataDir = new System.Windows.Forms.Label();
            this.lblServerPW = new System.Windows.Forms.Label();
            this.lblServerID = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.txtServerPW = new System.Windows.Forms.TextBox();
            this.txtServerID = new System.Windows.Forms.TextBox();
            this.cmbServer = new System.Windows.Forms.ComboBox();
            this.lblLoadingServer = new System.Windows.Forms.Label();
            this.bndSrcSqlInfo = new System.Windows.Forms.BindingSource(this.components);
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.pctLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bndSrcSqlInfo)).BeginInit();
            this.SuspendLayout();
            // 
            // pctLogo
            // 
            this.pctLogo.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left;
            this.pctLogo.Location = new System.Drawing.Point(590, 3);
            // 
            // btnHelp
            // 
            this.btnHelp.Location = new System.Drawing.Point(8, 177);
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
            // 
            // btnOK
            // 
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.Location = new System.Drawing.Point(455, 180);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 1;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(541, 180);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnBrowseRegDir
            // 
            this.btnBrowseRegDir.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnBrowseRegDir.Image = ((System.Drawing.Image)(resources.GetObject("btnBrowseRegDir.Image")));
            this.btnBrowseRegDir.Location = new System.Drawing.Point(520, 118);
            this.btnBrowseRegDir.Name = "btnBrowseRegDir";
            this.btnBrowseRegDir.Padding = new System.Windows.Forms.Padding(2, 0, 0, 0);
            this.btnBrowseRegDir.Size = new System.Drawing.Size(28, 28);
            this.btnBrowseRegDir.TabIndex = 46;
            this.btnBrowseRegDir.UseVisualStyleBackColor = true;
            this.btnBrowseRegDir.Click += new System.EventHandler(this.btnBrowseRegDir_Click);
            // 
            // txtRegionsDir
            // 
            this.txtRegionsDir.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtRegionsDir.Location = new System.Drawing.Point(120, 123);
            this.txtRegionsDir.Name = "txtRegionsDir";
            this.txtRegionsDir.Size = new System.Drawing.Size(394, 20);
            this.txtRegionsDir.TabIndex = 45;
            // 
            // lblRegionsDir
            // 
            this.lblRegionsDir.AutoSize = true;
            this.lblRegionsDir.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblRegionsDir.Location = new System.Drawing.Point(13, 127);
            this.lblRegionsDir.Name = "lblRegionsDir";
            this.lblRegionsDir.Size = new System.Drawing.Size(91, 13);
            this.lblRegionsDir.TabIndex = 44;
            this.lblRegionsDir.Text = "Regions Directory";
            // 
            // btnResetDataSrc
            // 
            this.btnResetDataSrc.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnResetDataSrc.Location = new System.Drawing.Point(44, 180);
            this.btnResetDataSrc.Name = "btnResetDataSrc";
            this.btnResetDataSrc.Size = new System.Drawing.Size(75, 23);
            this.btnResetDataSrc.TabIndex = 43;
            this.btnResetDataSrc.Text = "Reset";
            this.btnResetDataSrc.UseVisualStyleBackColor = true;
            this.btnResetDataSrc.Click += new System.EventHandler(this.btnResetDataSrc_Click);
            // 
            // optWinAuth
            // 
            this.optWinAuth.AutoSize = true;
            this.optWinAuth.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.optWinAuth.Location = new System.Drawing.Point(56, 39);
            this.optWinAuth.Name = "optWinAuth";
            this.optWinAuth.Size = new System.Drawing.Size(140, 17);
            this.optWinAuth.TabIndex = 41;
            this.optWinAuth.TabStop = true;
            this.optWinAuth.Text = "Windows Authentication";
            this.optWinAuth.UseVisualStyleBackColor = true;
            // 
            // optSQLAuth
            // 
            this.optSQLAuth.AutoSize = true;
            this.optSQLAuth.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.optSQLAuth.Location = new System.Drawing.Point(56, 60);
            this.optSQLAuth.Name = "optSQLAuth";
            this.optSQLAuth.Size = new System.Drawing.Size(151, 17);
            this.optSQLAuth.TabIndex = 40;
            this.optSQLAuth.TabStop = true;
            this.optSQLAuth.Text = "SQL Server Authentication";
            this.optSQLAuth.UseVisualStyleBackColor = true;
            this.optSQLAuth.CheckedChanged += new System.EventHandler(this.optSQLAuth_CheckedChanged);
            // 
            // btnBrowseDataDir
            // 
            this.btnBrowseDataDir.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnBrowseDataDir.Image = ((System.Drawing.Image)(resources.GetObject("btnBrowseDataDir.Image")));
            this.btnBrowseDataDir.Location = new System.Drawing.Point(520, 79);
            this.btnBrowseDataDir.Name = "btnBrowseDataDir";
            this.btnBrowseDataDir.Padding = new System.Windows.Forms.Padding(2, 0, 0, 0);
            this.btnBrowseDataDir.Size = new System.Drawing.Size(28, 28);
            this.btnBrowseDataDir.TabIndex = 39;
            this.btnBrowseDataDir.UseVisualStyleBackColor = true;
            this.btnBrowseDataDir.Click += new System.EventHandler(this.btnBrowseDataDir_Click);
            // 
            // txtDataDir
            // 
            this.txtDataDir.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtDataDir.Location = new System.Drawing.Point(120, 84);
            this.txtDataDir.Name = "txtDataDir";
            this.txtDataDir.Size = new System.Drawing.Size(394, 20);
            this.txtDataDir.TabIndex = 38;
            // 
            // lblDataDir
            // 
            this.lblDataDir.AutoSize = true;
            this.lblDataDir.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblDataDir.Location = new System.Drawing.Point(13, 88);
            this.lblDataDir.Name = "lblDataDir";
            this.lblDataDir.Size = new System.Drawing.Size(96, 13);
            this.lblDataDir.TabIndex = 37;
            this.lblDataDir.Text = "Inventory Directory";
            // 
            // lblServerPW
            // 
            this.lblServerPW.AutoSize = true;
            this.lblServerPW.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblServerPW.Location = new System.Drawing.Point(365, 62);
            this.lblServerPW.Name = "lblServerPW";
            this.lblServerPW.Size = new System.Drawing.Size(53, 13);
            this.lblServerPW.TabIndex = 36;
            this.lblServerPW.Text = "Password";
            // 
            // lblServerID
            // 
            this.lblServerID.AutoSize = true;
            this.lblServerID.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblServerID.Location = new System.Drawing.Point(233, 62);
            this.lblServerID.Name = "lblServerID";
            this.lblServerID.Size = new System.Drawing.Size(18, 13);
            this.lblServerID.TabIndex = 35;
            this.lblServerID.Text = "ID";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(13, 18);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(38, 13);
            this.label1.TabIndex = 34;
            this.label1.Text = "Server";
            // 
            // txtServerPW
            // 
            this.txtServerPW.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtServerPW.Location = new System.Drawing.Point(421, 58);
            this.txtServerPW.Name = "txtServerPW";
            this.txtServerPW.Size = new System.Drawing.Size(100, 20);
            this.txtServerPW.TabIndex = 33;
            // 
            // txtServerID
            // 
            this.txtServerID.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtServerID.Location = new System.Drawing.Point(253, 58);
            this.txtServerID.Name = "txtServerID";
            this.txtServerID.Size = new System.Drawing.Size(100, 20);
            this.txtServerID.TabIndex = 32;
            // 
            // cmbServer
            // 
            this.cmbServer.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cmbServer.FormattingEnabled = true;
            this.cmbServer.Location = new System.Drawing.Point(56, 14);
            this.cmbServer.Name = "cmbServer";
            this.cmbServer.Size = new System.Drawing.Size(206, 21);
            this.cmbServer.TabIndex = 31;
            // 
            // lblLoadingServer
            // 
            this.lblLoadingServer.AutoSize = true;
            this.lblLoadingServer.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblLoadingServer.Location = new System.Drawing.Point(281, 18);
            this.lblLoadingServer.Name = "lblLoadingServer";
            this.lblLoadingServer.Size = new System.Drawing.Size(147, 13);
            this.lblLoadingServer.TabIndex = 42;
            this.lblLoadingServer.Text = "Loading all server instances...";
            // 
            // HazusDataSourceSettings
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(623, 208);
            this.Controls.Add(this.btnBrowseRegDir);
            this.Controls.Add(this.txtRegionsDir);
            this.Controls.Add(this.lblRegionsDir);
            this.Controls.Add(this.btnResetDataSrc);
            this.Controls.Add(this.optWinAuth);
            this.Controls.Add(this.optSQLAuth);
            this.Controls.Add(this.btnBrowseDataDir);
            this.Controls.Add(this.txtDataDir);
            this.Controls.Add(this.lblDataDir);
            this.Controls.Add(this.lblServerPW);
            this.Controls.Add(this.lblServerID);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.txtServerPW);
            this.Controls.Add(this.txtServerID);
            this.Controls.Add(this.cmbServer);
            this.Controls.Add(this.lblLoadingServer);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "HazusDataSourceSettings";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Set Hazus Database Location";
            this.Controls.SetChildIndex(this.btnOK, 0);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.lblLoadingServer, 0);
            this.Controls.SetChildIndex(this.cmbServer, 0);
            this.Controls.SetChildIndex(this.txtServerID, 0);
            this.Controls.SetChildIndex(this.txtServerPW, 0);
            this.Controls.SetChildIndex(this.label1, 0);
            this.Controls.SetChildIndex(this.lblServerID, 0);
            this.Controls.SetChildIndex(this.lblServerPW, 0);
            this.Controls.SetChildIndex(this.lblDataDir, 0);
            this.Controls.SetChildIndex(this.txtDataDir, 0);
            this.Controls.SetChildIndex(this.btnBrowseDataDir, 0);
            this.Controls.SetChildIndex(this.optSQLAuth, 0);
            this.Controls.SetChildIndex(this.optWinAuth, 0);
            this.Controls.SetChildIndex(this.btnResetDataSrc, 0);
            this.Controls.SetChildIndex(this.lblRegionsDir, 0);
            this.Controls.SetChildIndex(this.btnHelp, 0);
            this.Controls.SetChildIndex(this.txtRegionsDir, 0);
            this.Controls.SetChildIndex(this.pctLogo, 0);
            this.Controls.SetChildIndex(this.btnBrowseRegDir, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pctLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bndSrcSqlInfo)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion


        /// <summary>
        /// Matches AddServerInstances so Invoke can call it back on the UI thread.
        /// </summary>
        private delegate void AddServerInstancesCallback(ArrayList instanceNames);
    } // end HazusDataSourceSettings
}
