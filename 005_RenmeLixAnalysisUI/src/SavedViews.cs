/*
 * A dialog that lists the analysis's category names in one list and its saved view states in
 * another, and hands the chosen view to the forms manager as a dictionary. On load, ListViews
 * fills both lists, and _Views mirrors lstViews index for index. Every add, delete, rename and
 * move changes lstViews, _Views and Analysis.ViewStates together so that those indices stay
 * aligned. Saving asks the forms manager to fill a ListDictionary with the current state,
 * serializes it to text and stores it as a new view state. Loading unserializes that text, or
 * builds a dictionary from a category's assumptions, charts and indicators. _ActiveList records
 * which list last got focus, and Load uses it to decide which selection to act on.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;
using System.Configuration.Assemblies;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using System.Collections.Specialized;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI
{
	/// <summary>
	/// Lists category views and saved views, and lets the user load,
	/// save, edit, reorder and delete them.
	/// </summary>
	public class SavedViews : System.Windows.Forms.Form
	{
        #region members

	    /// <summary>
	    /// ICVViewState objects in the same order as the lstViews items, so an index from
	    /// lstViews.SelectedIndices picks the matching view state. ListViews holds its SyncRoot
	    /// lock while refilling it.
	    /// </summary>
	    ArrayList _Views = ArrayList.Synchronized(new ArrayList());
        /// <summary>
        /// Set in OnLoad and in both Enter handlers. btnLoad_Click compares it with lstViews to
        /// choose between a saved view and a category view.
        /// </summary>
        ListView _ActiveList = null;
        /// <summary>
        /// Copied from the forms manager in the constructor and read through the Analysis property.
        /// </summary>
        ICVAnalysis _Analysis = null;
        internal System.Windows.Forms.PictureBox pctGridType;
        internal System.Windows.Forms.PictureBox pctLogo;
        internal System.Windows.Forms.Label lblScreenTitle;
        internal System.Windows.Forms.ColumnHeader colView;
        internal System.Windows.Forms.Button btnCancel;
        internal System.Windows.Forms.ListView lstViews;
        internal System.Windows.Forms.Label lblYourViews;
        internal System.Windows.Forms.ColumnHeader colCategory;
        internal System.Windows.Forms.Label lblCatViews;
        internal System.Windows.Forms.ListView lstCatViews;
        internal System.Windows.Forms.Button btnLoad;
        internal System.Windows.Forms.Button btnProperties;
        internal System.Windows.Forms.Button btnDelete;
        internal System.Windows.Forms.Button btnSaveCurrent;
        internal System.Windows.Forms.Button btnHelp;
        internal System.Windows.Forms.Button btnMoveUp;
        internal System.Windows.Forms.Button btnMoveDown;
        private System.Windows.Forms.ToolTip toolTip1;
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Fills a dictionary with the current view state when saving, and applies a dictionary
        /// when loading.
        /// </summary>
        ICVFormsManager _FormsMgr = null;
        
        #endregion

        /// <summary>
        /// formsmgr is dereferenced before any control exists, so it must not be null.
        /// </summary>
        public SavedViews(ICVFormsManager formsmgr)
        {
		    _FormsMgr = formsmgr;
            _Analysis = formsmgr.Analysis;
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			// Must run after InitializeComponent, because it sets images, text and tooltips on
			// controls that call creates, replacing the designer's values.
			Initialize();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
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
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SavedViews));
            this.pctGridType = new System.Windows.Forms.PictureBox();
            this.pctLogo = new System.Windows.Forms.PictureBox();
            this.lblScreenTitle = new System.Windows.Forms.Label();
            this.lstViews = new System.Windows.Forms.ListView();
            this.colView = new System.Windows.Forms.ColumnHeader();
            this.btnCancel = new System.Windows.Forms.Button();
            this.lblYourViews = new System.Windows.Forms.Label();
            this.lblCatViews = new System.Windows.Forms.Label();
            this.lstCatViews = new System.Windows.Forms.ListView();
            this.colCategory = new System.Windows.Forms.ColumnHeader();
            this.btnHelp = new System.Windows.Forms.Button();
            this.btnMoveUp = new System.Windows.Forms.Button();
            this.btnMoveDown = new System.Windows.Forms.Button();
            this.btnLoad = new System.Windows.Forms.Button();
            this.btnProperties = new System.Windows.Forms.Button();
            this.btnDelete = new System.Windows.Forms.Button();
            this.btnSaveCurrent = new System.Windows.Forms.Button();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.pctGridType)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pctLogo)).BeginInit();
            this.SuspendLayout();
            // 
            // pctGridType
            // 
            this.pctGridType.Image = ((System.Drawing.Image)(resources.GetObject("pctGridType.Image")));
            this.pctGridType.Location = new System.Drawing.Point(0, 0);
            this.pctGridType.Name = "pctGridType";
            this.pctGridType.Size = new System.Drawing.Size(32, 32);
            this.pctGridType.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pctGridType.TabIndex = 15;
            this.pctGridType.TabStop = false;
            // 
            // pctLogo
            // 
            this.pctLogo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.pctLogo.Image = ((System.Drawing.Image)(resources.GetObject("pctLogo.Image")));
            this.pctLogo.Location = new System.Drawing.Point(217, 0);
            this.pctLogo.Name = "pctLogo";
            this.pctLogo.Size = new System.Drawing.Size(32, 32);
            this.pctLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pctLogo.TabIndex = 14;
            this.pctLogo.TabStop = false;
            // 
            // lblScreenTitle
            // 
            this.lblScreenTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblScreenTitle.ForeColor = System.Drawing.Color.Gray;
            this.lblScreenTitle.Location = new System.Drawing.Point(36, 4);
            this.lblScreenTitle.Name = "lblScreenTitle";
            this.lblScreenTitle.Size = new System.Drawing.Size(206, 22);
            this.lblScreenTitle.TabIndex = 1000;
            this.lblScreenTitle.Text = "Saved Views";
            // 
            // lstViews
            // 
            this.lstViews.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lstViews.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colView});
            this.lstViews.FullRowSelect = true;
            this.lstViews.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.lstViews.HideSelection = false;
            this.lstViews.Location = new System.Drawing.Point(8, 191);
            this.lstViews.MultiSelect = false;
            this.lstViews.Name = "lstViews";
            this.lstViews.Size = new System.Drawing.Size(231, 134);
            this.lstViews.TabIndex = 1;
            this.lstViews.UseCompatibleStateImageBehavior = false;
            this.lstViews.View = System.Windows.Forms.View.Details;
            this.lstViews.SelectedIndexChanged += new System.EventHandler(this.lstViews_SelectedIndexChanged);
            this.lstViews.DoubleClick += new System.EventHandler(this.lstViews_DoubleClick);
            this.lstViews.Enter += new System.EventHandler(this.lstViews_Enter);
            // 
            // colView
            // 
            this.colView.Text = "View";
            this.colView.Width = 206;
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(169, 377);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(70, 24);
            this.btnCancel.TabIndex = 101;
            this.btnCancel.Text = "Close";
            this.btnCancel.UseVisualStyleBackColor = false;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // lblYourViews
            // 
            this.lblYourViews.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblYourViews.Location = new System.Drawing.Point(10, 175);
            this.lblYourViews.Name = "lblYourViews";
            this.lblYourViews.Size = new System.Drawing.Size(229, 16);
            this.lblYourViews.TabIndex = 1002;
            this.lblYourViews.Text = "Your Saved Views";
            // 
            // lblCatViews
            // 
            this.lblCatViews.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblCatViews.Location = new System.Drawing.Point(10, 50);
            this.lblCatViews.Name = "lblCatViews";
            this.lblCatViews.Size = new System.Drawing.Size(229, 16);
            this.lblCatViews.TabIndex = 1001;
            this.lblCatViews.Text = "Category Views";
            // 
            // lstCatViews
            // 
            this.lstCatViews.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lstCatViews.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colCategory});
            this.lstCatViews.FullRowSelect = true;
            this.lstCatViews.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.lstCatViews.Location = new System.Drawing.Point(8, 68);
            this.lstCatViews.MultiSelect = false;
            this.lstCatViews.Name = "lstCatViews";
            this.lstCatViews.Size = new System.Drawing.Size(231, 84);
            this.lstCatViews.TabIndex = 0;
            this.lstCatViews.UseCompatibleStateImageBehavior = false;
            this.lstCatViews.View = System.Windows.Forms.View.Details;
            this.lstCatViews.SelectedIndexChanged += new System.EventHandler(this.lstViews_SelectedIndexChanged);
            this.lstCatViews.DoubleClick += new System.EventHandler(this.lstCatViews_DoubleClick);
            this.lstCatViews.Enter += new System.EventHandler(this.lstCatViews_Enter);
            // 
            // colCategory
            // 
            this.colCategory.Text = "Category";
            this.colCategory.Width = 208;
            // 
            // btnHelp
            // 
            this.btnHelp.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnHelp.BackColor = System.Drawing.SystemColors.Control;
            this.btnHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
            this.btnHelp.Location = new System.Drawing.Point(8, 373);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(28, 28);
            this.btnHelp.TabIndex = 1003;
            this.btnHelp.UseVisualStyleBackColor = false;
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
            // 
            // btnMoveUp
            // 
            this.btnMoveUp.BackColor = System.Drawing.SystemColors.Control;
            this.btnMoveUp.Enabled = false;
            this.btnMoveUp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnMoveUp.Image = ((System.Drawing.Image)(resources.GetObject("btnMoveUp.Image")));
            this.btnMoveUp.Location = new System.Drawing.Point(8, 331);
            this.btnMoveUp.Name = "btnMoveUp";
            this.btnMoveUp.Size = new System.Drawing.Size(28, 28);
            this.btnMoveUp.TabIndex = 1004;
            this.btnMoveUp.UseVisualStyleBackColor = false;
            this.btnMoveUp.Click += new System.EventHandler(this.btnMoveUp_Click);
            // 
            // btnMoveDown
            // 
            this.btnMoveDown.BackColor = System.Drawing.SystemColors.Control;
            this.btnMoveDown.Enabled = false;
            this.btnMoveDown.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnMoveDown.Image = ((System.Drawing.Image)(resources.GetObject("btnMoveDown.Image")));
            this.btnMoveDown.Location = new System.Drawing.Point(40, 331);
            this.btnMoveDown.Name = "btnMoveDown";
            this.btnMoveDown.Size = new System.Drawing.Size(28, 28);
            this.btnMoveDown.TabIndex = 1005;
            this.btnMoveDown.UseVisualStyleBackColor = false;
            this.btnMoveDown.Click += new System.EventHandler(this.btnMoveDown_Click);
            // 
            // btnLoad
            // 
            this.btnLoad.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnLoad.BackColor = System.Drawing.SystemColors.Control;
            this.btnLoad.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnLoad.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btnLoad.Location = new System.Drawing.Point(90, 377);
            this.btnLoad.Name = "btnLoad";
            this.btnLoad.Size = new System.Drawing.Size(70, 24);
            this.btnLoad.TabIndex = 1010;
            this.btnLoad.Text = "Load View";
            this.btnLoad.UseVisualStyleBackColor = false;
            this.btnLoad.Click += new System.EventHandler(this.btnLoad_Click);
            // 
            // btnProperties
            // 
            this.btnProperties.BackColor = System.Drawing.SystemColors.Control;
            this.btnProperties.Enabled = false;
            this.btnProperties.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnProperties.Image = ((System.Drawing.Image)(resources.GetObject("btnProperties.Image")));
            this.btnProperties.Location = new System.Drawing.Point(179, 163);
            this.btnProperties.Name = "btnProperties";
            this.btnProperties.Size = new System.Drawing.Size(28, 28);
            this.btnProperties.TabIndex = 1008;
            this.btnProperties.UseVisualStyleBackColor = false;
            this.btnProperties.Click += new System.EventHandler(this.btnProperties_Click);
            // 
            // btnDelete
            // 
            this.btnDelete.BackColor = System.Drawing.SystemColors.Control;
            this.btnDelete.Enabled = false;
            this.btnDelete.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnDelete.Image = ((System.Drawing.Image)(resources.GetObject("btnDelete.Image")));
            this.btnDelete.Location = new System.Drawing.Point(211, 163);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new System.Drawing.Size(28, 28);
            this.btnDelete.TabIndex = 1009;
            this.btnDelete.UseVisualStyleBackColor = false;
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // btnSaveCurrent
            // 
            this.btnSaveCurrent.BackColor = System.Drawing.SystemColors.Control;
            this.btnSaveCurrent.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnSaveCurrent.Image = ((System.Drawing.Image)(resources.GetObject("btnSaveCurrent.Image")));
            this.btnSaveCurrent.Location = new System.Drawing.Point(147, 163);
            this.btnSaveCurrent.Name = "btnSaveCurrent";
            this.btnSaveCurrent.Size = new System.Drawing.Size(28, 28);
            this.btnSaveCurrent.TabIndex = 1007;
            this.btnSaveCurrent.UseVisualStyleBackColor = false;
            this.btnSaveCurrent.Click += new System.EventHandler(this.btnSaveCurrent_Click);
            // 
            // SavedViews
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(249, 409);
            this.Controls.Add(this.btnLoad);
            this.Controls.Add(this.btnProperties);
            this.Controls.Add(this.btnDelete);
            this.Controls.Add(this.btnSaveCurrent);
            this.Controls.Add(this.btnMoveDown);
            this.Controls.Add(this.btnMoveUp);
            this.Controls.Add(this.btnHelp);
            this.Controls.Add(this.lblCatViews);
            this.Controls.Add(this.lstCatViews);
            this.Controls.Add(this.lblYourViews);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.lstViews);
            this.Controls.Add(this.pctGridType);
            this.Controls.Add(this.pctLogo);
            this.Controls.Add(this.lblScreenTitle);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SavedViews";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Saved Views";
            ((System.ComponentModel.ISupportInitialize)(this.pctGridType)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pctLogo)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        #region Public Methods and Properties

        #endregion

        #region Private Methods and Properties
        /// <summary>
        /// Resource keys are passed exactly as written. Each loaded image or string replaces what
        /// the designer set.
        /// </summary>
        private void Initialize()
        {
            // use the custom form background color
            BackColor = CVResourceLoader.GetColor("formbg");

            // set title
            Icon = CVResourceLoader.LoadIcon("CV.ico");
            Text = CVResourceLoader.LoadString("title_savedviews");
            
            // The header label repeats the window title loaded just above.
            lblScreenTitle.Text = Text;

            // image controls
            pctGridType.Image = (Image)CVResourceLoader.LoadBitmap("SavedViews-32.gif");
            pctLogo.Image = (Image)CVResourceLoader.LoadBitmap("CV-Logo-2-Tone-32.gif");
            btnSaveCurrent.Image = (Image)CVResourceLoader.LoadBitmap("New-16.gif");
            btnProperties.Image = (Image)CVResourceLoader.LoadBitmap("Properties-16.gif");
            btnDelete.Image = (Image)CVResourceLoader.LoadBitmap("Delete-16.gif");
            btnHelp.Image = (Image)CVResourceLoader.LoadBitmap("Help-16.gif");
            
            // tooltips
            toolTip1.SetToolTip(btnSaveCurrent, CVResourceLoader.LoadString("tip_newview"));
            toolTip1.SetToolTip(btnProperties, CVResourceLoader.LoadString("tip_properties"));
            toolTip1.SetToolTip(btnDelete, CVResourceLoader.LoadString("tip_delete"));
            toolTip1.SetToolTip(btnLoad, CVResourceLoader.LoadString("tip_loadview"));
        }

        ICVAnalysis Analysis
        {
            get { return _Analysis; }
        }

        /// <summary>
        /// Clears and refills both lists from the analysis. lstViews is filled by walking _Views
        /// after AddRange, so item n of the list is always _Views[n]. Category items hold only the
        /// category name, and CreateCategoryView later uses that text as its lookup key.
        /// </summary>
        private void ListViews()
        {
            _Views.Clear();
            lstViews.Items.Clear();
            lstCatViews.Items.Clear();

            foreach (string s in Analysis.Categories.CategoryNames)
            {
                lstCatViews.Items.Add(s);
            }

            // The lock covers both filling _Views and reading it back into the list, so the two
            // are built from one consistent snapshot.
            lock (_Views.SyncRoot)
            {
                // get a list of all saved view states
                _Views.AddRange(Analysis.ViewStates);

                foreach (ICVViewState viewState in _Views)
                {
                    lstViews.Items.Add(viewState.Name);
                }
            }
        }

        /// <summary>
        /// Saves the current state of the application
        /// </summary>
        private void SaveCurrent()
        {
            // An empty name makes the overload fall back to the resource default name.
            SaveCurrent("");
        }

        /// <summary>
        /// Show the Save Current Settings dialog and saves the current state
        /// of the application.  If a name is passed, it is used as the view name.
        /// </summary>
        /// <param name="sName"></param>
        private void SaveCurrent(string sName)
        {
            // Starts empty and is filled by the forms manager only if the user confirms the
            // dialog.
            ListDictionary stateView = new ListDictionary();
            ICVViewState newState = null;
            string sState = null;

            // display the Save Current Settings form
            NewSavedView frm = new NewSavedView(Analysis);

            // if no name is passed, get the default from resources
            if (sName == "")
            {
                // Only an exactly empty string takes the default; any other name is kept and then
                // made unique.
                sName = CVResourceLoader.LoadString("str_newview");
            }

            // if a view already exists with this name,
            // find the next valid name
            sName = Analysis.ViewStates.GetValidName(sName);
            
            // display the name in the available controls
            frm.ViewName = sName;

            // Cancelling leaves the project and both lists untouched.
            if (frm.ShowDialog(this)== DialogResult.OK)
            {
                // serialized the result back into a string
                sName = frm.ViewName;

                // The forms manager writes the current window state into stateView, using the
                // symbol layers and extent layer picked in the dialog. The dictionary is then
                // turned into the text stored on the view state.
                _FormsMgr.SaveCurrentView(stateView, frm.SymbolLayers, frm.ExtentLayerId);
                sState = ListDictionarySerializer.Serialize(stateView);

                // save the view state object to the project
                newState = Analysis.ViewStates.NewViewState(sName, "", sState);

                // The name and the view state are appended to the ends of lstViews and _Views,
                // which keeps index n pointing to the same view. The new row is not selected.
                lstViews.Items.Add(sName);
                _Views.Add(newState);
            }
        }

        /// <summary>
        /// listIndex is a lstViews index and is applied directly to _Views, which depends on the
        /// two staying aligned. The dialog opens on the existing view. _Views needs no update
        /// afterwards because it already holds this same object, whose state and name are changed
        /// in place.
        /// </summary>
        private void EditView(int listIndex)
        {
            ICVViewState view = (ICVViewState) _Views[listIndex];
            string sState = null;
            NewSavedView frm = new NewSavedView(Analysis);

            frm.View = view;

            if (frm.ShowDialog(this) == DialogResult.OK)
            {
                // serialized the result back into a string
                string s = frm.ViewName;
                    
                // Without EditSettings, the stored state text is kept and only the name can
                // change.
                if (frm.EditSettings)
                {
                    // if the edit also involves reloading current state,
                    // get the current app state and store it away

                    ListDictionary stateView = new ListDictionary();

                    _FormsMgr.SaveCurrentView(stateView, frm.SymbolLayers, frm.ExtentLayerId);
                    sState = ListDictionarySerializer.Serialize(stateView);
                    view.StateText = sState;
                }
                // The rename goes through the ViewStates collection first, and then the list row's
                // text is updated to match.
                if (s != view.Name)
                {
                    Analysis.ViewStates.RenameView(view, s);
                    lstViews.Items[listIndex].Text = s;
                }
            }
        }

        /// <summary>
        /// Calls the app object with the loaded view settings;
        /// </summary>
        /// <param name="view"></param>
        private void LoadView(IDictionary view, ICVViewState viewComp )
        {
            // Category views arrive with a null viewComp, so ViewLoaded is raised only for saved
            // views.
            _FormsMgr.LoadSavedView(view);
            
             if (viewComp != null)
                _FormsMgr.RaiseViewLoaded(this, viewComp);
        }

        /// <summary>
        /// Permanently deletes the given saved view
        /// </summary>
        /// <param name="view"></param>
        private void DeleteView(ICVViewState view)
        {
            int index;
            
            // Finds the view by position in _Views. A view that is not present leaves everything
            // unchanged.
            index = _Views.IndexOf(view);
            
            if (index >= 0)
            {
                // Removing at the same index from lstViews and _Views keeps them aligned before
                // the view is removed from the project.
                lstViews.Items.RemoveAt(index);
                _Views.RemoveAt(index);

                Analysis.ViewStates.Remove(view);
            }
        }

        /// <summary>
        /// Builds one nested dictionary per window, keyed by window name. Example: a category with
        /// 2 assumptions, 0 charts and 1 indicator gives AssumptionControlWindow {Visible=true,
        /// Category, AssumptionCount=2, Assumption0, Assumption1}, ChartsWindow {Visible=false} and
        /// IndicatorListView {Visible=true, Category, IndicatorCount=1, Indicator0}.
        /// </summary>
        private ListDictionary CreateCategoryView(string sCat)
        {
            ListDictionary container = new ListDictionary();
            ListDictionary view = null;
            ICollection comps = null;
            int i = 0;
            ICVCategory cat = null;

            // assumption window
            view = new ListDictionary();
            container["AssumptionControlWindow"] = view;
            // sCat is the text of a lstCatViews item, which ListViews took from CategoryNames.
            cat = Analysis.Categories[sCat];
            comps = cat.GetAssumptions();
            if (comps.Count == 0)
            {
                view["Visible"] = false;
            }
            else
            {
                view["Visible"] = true;
                view["Category"] = sCat;
                view["AssumptionCount"] = comps.Count;
                // The counter restarts at 0 for each window, so the keys in every window are
                // numbered from 0.
                i = 0;
                foreach (ICVAssumption comp in comps)
                {
                    view["Assumption" + i.ToString()] = comp.Name;
                    i++;
                }
            }
            
            // chart window
            view = new ListDictionary();
            // This window gets a fresh dictionary, so entries from the assumption window do not
            // carry over.
            container["ChartsWindow"] = view;
            comps = cat.GetCharts();
            if (comps.Count == 0)
            {
                view["Visible"] = false;
            }
            else
            {
                view["Visible"] = true;
                view["Category"] = sCat;
                view["ChartCount"] = comps.Count;
                i = 0;
                foreach (ICVChart comp in comps)
                {
                    view["Chart" + i.ToString()] = comp.Name;
                    i++;
                }
            }
            
            // indicators window
            view = new ListDictionary();
            // Same pattern as the other two windows, with the keys IndicatorCount and Indicator0,
            // Indicator1, and so on.
            container["IndicatorListView"] = view;
            comps = cat.GetIndicators();
            if (comps.Count == 0)
            {
                view["Visible"] = false;
            }
            else
            {
                view["Visible"] = true;
                view["Category"] = sCat;
                view["IndicatorCount"] = comps.Count;
                i = 0;
                foreach (ICVIndicator comp in comps)
                {
                    view["Indicator" + i.ToString()] = comp.Name;
                    i++;
                }
            }

            return container;
        }

        #endregion

        #region Event Handlers

        /// <summary>
        /// The lists are filled only once the form loads. The category list is then made active,
        /// and its first row is selected when one exists, which raises SelectedIndexChanged and
        /// enables Load.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad (e);
            ListViews();

            // set active list
            _ActiveList = lstCatViews;
            lstCatViews.Select();
            if (lstCatViews.Items.Count > 0)
            {
                lstCatViews.Items[0].Selected = true;
            }
        }


        private void btnSaveCurrent_Click(object sender, System.EventArgs e)
        {
            SaveCurrent();
        }

        private void btnProperties_Click(object sender, System.EventArgs e)
        {
            // MultiSelect is false, so this test only guards against there being no selection.
            if (lstViews.SelectedIndices.Count == 1)
            {
                EditView(lstViews.SelectedIndices[0]);
            }
        }

        private void btnDelete_Click(object sender, System.EventArgs e)
        {
            if (lstViews.SelectedItems.Count > 0)
            {
                // The selected index also indexes _Views. The view's name is inserted into the
                // confirmation message.
                ICVViewState viewState = (ICVViewState) _Views[lstViews.SelectedIndices[0]];
                if (RenmeLix.BasicUI.MessageBox.Show(this, CVResourceLoader.CreateString("msg_confirmviewdelete", new string[]{viewState.Name}), CVResourceLoader.LoadString("title_deletesavedview"), MessageBoxButtons.YesNo, MessageBoxIcon.Question)== DialogResult.Yes)
                {
                    // confirm delete
                    DeleteView (viewState);

                    // select the first item if any are left in the list
                    if (lstViews.Items.Count > 0)
                    {
                        // Selecting the first remaining row raises SelectedIndexChanged, which
                        // refreshes the button states. When the list is empty, Delete keeps the
                        // enabled state it had.
                        lstViews.Items[0].Selected = true;
                    }
                }
            }
        }


        /// <summary>
        /// A saved view is loaded only when lstViews is the active list and has a selection.
        /// Otherwise a selected category is loaded. The form closes in every case, even when
        /// nothing was loaded.
        /// </summary>
        private void btnLoad_Click(object sender, System.EventArgs e)
        {
            ListDictionary view = null;
            
            // convert state text into a Dictionary object
            if (_ActiveList == lstViews && lstViews.SelectedItems.Count > 0)
            {
                if (lstViews.SelectedItems.Count > 0)
                {
                    ICVViewState viewComp = (ICVViewState)_Views[lstViews.SelectedIndices[0]];
                    // Turns the stored state text back into the dictionary shape that SaveCurrent
                    // serialized.
                    view = ListDictionarySerializer.UnSerialize(viewComp.StateText);
                    LoadView(view, viewComp);
                }
            }
            else if (lstCatViews.SelectedItems.Count > 0)
            {
                view = CreateCategoryView(lstCatViews.SelectedItems[0].Text);
                LoadView(view, null);
            
            }
            Close();
        }

        private void btnCancel_Click(object sender, System.EventArgs e)
        {
            Close();
        }

        /// <summary>
        /// Loads the stored state directly and closes the dialog. The current state is not saved
        /// first.
        /// </summary>
        private void lstViews_DoubleClick(object sender, System.EventArgs e)
        {
            if (lstViews.SelectedItems.Count > 0)
            {
                // user is loading state
                ListDictionary view = null;
            
                // do not save the current state, just load the saved state
                ICVViewState viewComp = (ICVViewState)_Views[lstViews.SelectedIndices[0]];
                view = ListDictionarySerializer.UnSerialize(viewComp.StateText);
                LoadView(view, viewComp);
                Close();
            }
        }

        private void lstCatViews_DoubleClick(object sender, System.EventArgs e)
        {
            if (lstCatViews.SelectedItems.Count > 0)
            {
                // A category view is built fresh from the category on each load, and no ViewLoaded
                // event is raised for it.
                LoadView(CreateCategoryView(lstCatViews.SelectedItems[0].Text),null);
                Close();
            }
        }

        protected override void OnClosed(EventArgs e)
        {
            // Runs before the base close handling.
            GUIHelper.SetArcMapForeground();
            base.OnClosed (e);
        }

        /// <summary>
        /// Clearing the other list's selection means at most one list shows a selection, matching
        /// what _ActiveList says Load will use.
        /// </summary>
        private void lstCatViews_Enter(object sender, System.EventArgs e)
        {
            // deselect other list
            if (lstViews.SelectedItems.Count > 0)
            {
                lstViews.SelectedItems[0].Selected = false;
            }
            _ActiveList = lstCatViews;
        }

        /// <summary>
        /// This is the mirror of lstCatViews_Enter, making the saved view list the active one.
        /// </summary>
        private void lstViews_Enter(object sender, System.EventArgs e)
        {
            // deselect other list
            if (lstCatViews.SelectedItems.Count > 0)
            {
                lstCatViews.SelectedItems[0].Selected = false;
            }
            _ActiveList = lstViews;
        }

        /// <summary>
        /// Both lists share this handler. Load is enabled when either list has a selection. The
        /// move buttons depend on the position in the saved view list: with 3 views, index 0
        /// enables only Down, index 2 enables only Up, and index 1 enables both.
        /// </summary>
        private void lstViews_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (lstViews.SelectedItems.Count == 0 && lstCatViews.SelectedItems.Count == 0)
            {
                btnLoad.Enabled = false;
            }
            else
            {
                btnLoad.Enabled = true;
            }

            // delete and move buttons are only available
            // if View list is active
            if (lstViews.SelectedItems.Count == 0)
            {
                btnDelete.Enabled = false;
            }
            else 
            {
                int i = lstViews.SelectedIndices[0];
                btnMoveUp.Enabled = i > 0;
                btnMoveDown.Enabled = i < lstViews.Items.Count-1;
                btnDelete.Enabled = true;
            }
            // Properties needs exactly one saved view selected.
            btnProperties.Enabled = (lstViews.SelectedItems.Count == 1);
        }
        #endregion

        private void btnHelp_Click(object sender, System.EventArgs e)
        {
            OnHelp(87);
        }

        private void OnHelp(int iTopic)
        {
            CVHtmlHelper.DisplayTopic(iTopic);
        }

        /// <summary>
        /// Moves the selected view one place earlier in the project collection, in _Views and in
        /// lstViews, keeping all three in the same order. Example: i=2 moves the view to index 1.
        /// The row is reinserted at the new position and selected again, which re-runs
        /// SelectedIndexChanged so the move buttons match the new position.
        /// </summary>
        private void btnMoveUp_Click(object sender, System.EventArgs e)
        {
            int i = 0;
            ICVViewState view = null;
            ListViewItem itm = null;

            if (lstViews.SelectedIndices.Count > 0)
            {
                i = lstViews.SelectedIndices[0];
                if (i > 0)
                {
                    // swap the in-memory object
                    view = (ICVViewState)_Views[i];
                    // The new index is given to the project collection before the local copies are
                    // reordered.
                    Analysis.ViewStates.SetIndex(view, i-1);
                    _Views.RemoveAt(i);
                    _Views.Insert(i-1, view);

                    // modify the List control
                    itm = lstViews.Items[i];
                    lstViews.Items.RemoveAt(i);
                    lstViews.Items.Insert(i-1, itm);
                    itm.Selected = true;
                }
            }
        }

        /// <summary>
        /// Moves the selected view one place later in the same three places. Example: with 4 views,
        /// i=1 moves it to index 2, while i=3 does nothing because it is already last.
        /// </summary>
        private void btnMoveDown_Click(object sender, System.EventArgs e)
        {
            int i = 0;
            ICVViewState view = null;
            ListViewItem itm = null;

            if (lstViews.SelectedIndices.Count > 0)
            {
                i = lstViews.SelectedIndices[0];
                if (i < lstViews.Items.Count-1)
                {
                    // swap the in-memory object
                    view = (ICVViewState)_Views[i];
                    // The project collection is told the target index i+1 before _Views and
                    // lstViews are reordered.
                    Analysis.ViewStates.SetIndex(view, i+1);
                    _Views.RemoveAt(i);
                    _Views.Insert(i+1, view);

                    // modify the List control
                    itm = lstViews.Items[i];
                    lstViews.Items.RemoveAt(i);
                    lstViews.Items.Insert(i+1, itm);
                    itm.Selected = true;
                }
            }
        }
	}
}
