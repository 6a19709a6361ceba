/*
 * A dialog for picking one chart of the current analysis. It shows the analysis's charts in a
 * CVGridControl and lets the user narrow the list by an assumption and an indicator. When OK is
 * taken, the picked name is returned through ChartName. The constructor builds the designer
 * controls, lets Initialize add and set up the grid, then subscribes to grid selection events and
 * to analysis component events so the list follows charts added, changed, removed or renamed while
 * the form is open; Dispose detaches those same handlers. OnLoad fills both filter combo boxes and
 * applies AllowNew, so AllowNew must be set before the form loads.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using RenmeLix.Utility;
using RenmeLix.Analysis;

namespace RenmeLix.AnalysisUI
{
	/// <summary>
	/// Summary description for SelectChart.
	/// </summary>
	public class SelectChart : System.Windows.Forms.Form
	{
		internal System.Windows.Forms.Label lblScreenTitle;
		internal System.Windows.Forms.Button btnNewChart;
		internal System.Windows.Forms.Button btnHelp;
		internal System.Windows.Forms.Button btnOK;
		internal System.Windows.Forms.Button btnCancel;
		internal System.Windows.Forms.GroupBox grpFilter;
        internal System.Windows.Forms.ComboBox cboSelectIndicator;
		internal System.Windows.Forms.Label lblFilterByIndicator;
		internal System.Windows.Forms.Label lblFilterByAssumption;
        internal System.Windows.Forms.ComboBox cboSelectAssumption;
		internal System.Windows.Forms.ToolTip ToolTip1;
		internal System.Windows.Forms.PictureBox pctLogo;

        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Created with the form and added to Controls by Initialize, not by the designer code; it
        /// holds the chart list and its selection decides whether OK is enabled.
        /// </summary>
        CVGridControl _Grid = new CVGridControl();

		/// <summary>
		/// Name of the chosen chart, written only by OnOK; it stays null after Cancel or a close
		/// without OK.
		/// </summary>
		private string _sChart;
        private ICVFormsManager _FormsMgr;
        /// <summary>
        /// Read once in OnLoad to show or hide the New Chart button, so later changes do not affect
        /// a loaded form.
        /// </summary>
        private bool _bAllowNew = true;
        private ICVAnalysis _Analysis;
    
		public SelectChart(ICVFormsManager formsmgr)
		{
			_FormsMgr = formsmgr;
            // Initialize reads Analysis.Charts without a null check, so the forms manager must
            // already hold an analysis when this form is built.
            _Analysis = formsmgr.Analysis;

			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
            // Must come after InitializeComponent, because it replaces designer captions and
            // images and uses ToolTip1, which the designer code creates.
            Initialize();

            if (_Grid != null)
            {
                _Grid.ItemSelect += new RenmeLix.AnalysisUI.CVGridControl.ItemSelectEventHandler(this._Grid_ItemSelect);
                _Grid.ItemDoubleClick += new RenmeLix.AnalysisUI.CVGridControl.ItemDoubleClickEventHandler(this._Grid_ItemDoubleClick);
            }
            if (null != _Analysis)
            {
                // While subscribed, the analysis's events hold a reference to this form until
                // Dispose removes them.
                _Analysis.ComponentAdded += new RenmeLix.Analysis.ComponentAddedEventHandler(this._Analysis_ComponentAdded);
                _Analysis.ComponentChanged += new RenmeLix.Analysis.ComponentChangedEventHandler(this._Analysis_ComponentChanged);
                _Analysis.ComponentRemoved += new RenmeLix.Analysis.ComponentRemovedEventHandler(this._Analysis_ComponentRemoved);
                _Analysis.ComponentRenamed += new RenmeLix.Analysis.ComponentRenamedEventHandler(this._Analysis_ComponentRenamed);
            }
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
            if (_Grid != null)
            {
                // Unsubscribing with a new delegate removes the handler added in the constructor,
                // because delegates compare equal when their target and method match.
                _Grid.ItemSelect -= new RenmeLix.AnalysisUI.CVGridControl.ItemSelectEventHandler(this._Grid_ItemSelect);
                _Grid.ItemDoubleClick -= new RenmeLix.AnalysisUI.CVGridControl.ItemDoubleClickEventHandler(this._Grid_ItemDoubleClick);
                _Grid.Dispose();
            }
            if (null != _Analysis)
            {
                _Analysis.ComponentAdded -= new RenmeLix.Analysis.ComponentAddedEventHandler(this._Analysis_ComponentAdded);
                _Analysis.ComponentChanged -= new RenmeLix.Analysis.ComponentChangedEventHandler(this._Analysis_ComponentChanged);
                _Analysis.ComponentRemoved -= new RenmeLix.Analysis.ComponentRemovedEventHandler(this._Analysis_ComponentRemoved);
                _Analysis.ComponentRenamed -= new RenmeLix.Analysis.ComponentRenamedEventHandler(this._Analysis_ComponentRenamed);
            }
            // Cleared so the private Analysis property returns null once the form is disposed.
            _Analysis = null;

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
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
            this.components = new Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager( typeof( SelectChart ) );
            this.lblScreenTitle = new System.Windows.Forms.Label();
            this.btnNewChart = new System.Windows.Forms.Button();
            this.btnHelp = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.grpFilter = new System.Windows.Forms.GroupBox();
            this.cboSelectIndicator = new System.Windows.Forms.ComboBox();
            this.lblFilterByIndicator = new System.Windows.Forms.Label();
            this.cboSelectAssumption = new System.Windows.Forms.ComboBox();
            this.lblFilterByAssumption = new System.Windows.Forms.Label();
            this.ToolTip1 = new System.Windows.Forms.ToolTip( this.components );
            this.pctLogo = new System.Windows.Forms.PictureBox();
            this.grpFilter.SuspendLayout();
            ( (System.ComponentModel.ISupportInitialize)( this.pctLogo ) ).BeginInit();
            this.SuspendLayout();
            // 
            // lblScreenTitle
            // 
            this.lblScreenTitle.Font = new System.Drawing.Font( "Microsoft Sans Serif", 12.0F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ( (byte)( 0 ) ) );
            this.lblScreenTitle.ForeColor = System.Drawing.Color.Gray;
            this.lblScreenTitle.Location = new System.Drawing.Point( 4, 12 );
            this.lblScreenTitle.Name = "lblScreenTitle";
            this.lblScreenTitle.Size = new System.Drawing.Size( 404, 22 );
            this.lblScreenTitle.TabIndex = 106;
            this.lblScreenTitle.Text = "Select Chart";
            // 
            // btnNewChart
            // 
            this.btnNewChart.BackColor = System.Drawing.SystemColors.Control;
            this.btnNewChart.Font = new System.Drawing.Font( "Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ( (byte)( 0 ) ) );
            this.btnNewChart.Location = new System.Drawing.Point( 144, 278 );
            this.btnNewChart.Name = "btnNewChart";
            this.btnNewChart.Size = new System.Drawing.Size( 128, 23 );
            this.btnNewChart.TabIndex = 103;
            this.btnNewChart.Text = "New &Chart...";
            this.btnNewChart.UseVisualStyleBackColor = false;
            this.btnNewChart.Click += new System.EventHandler( this.btnNewChart_Click );
            // 
            // btnHelp
            // 
            this.btnHelp.BackColor = System.Drawing.SystemColors.Control;
            this.btnHelp.Font = new System.Drawing.Font( "Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ( (byte)( 0 ) ) );
            this.btnHelp.Image = (( System.Drawing.Image)( resources.GetObject( "btnHelp.Image" ) ));
            this.btnHelp.Location = new System.Drawing.Point( 10, 278 );
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size( 24, 23 );
            this.btnHelp.TabIndex = 111;
            this.btnHelp.UseVisualStyleBackColor = false;
            this.btnHelp.Click += new System.EventHandler( this.btnHelp_Click );
            // 
            // btnOK
            // 
            this.btnOK.BackColor = System.Drawing.SystemColors.Control;
            this.btnOK.Enabled = false;
            this.btnOK.Font = new System.Drawing.Font( "Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ( (byte)( 0 ) ) );
            this.btnOK.Location = new System.Drawing.Point( 280, 278 );
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size( 70, 23 );
            this.btnOK.TabIndex = 109;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = false;
            this.btnOK.Click += new System.EventHandler( this.btnOK_Click );
            // 
            // btnCancel
            // 
            this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
            this.btnCancel.Font = new System.Drawing.Font( "Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ( (byte)( 0 ) ) );
            this.btnCancel.Location = new System.Drawing.Point( 352, 278 );
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size( 70, 23 );
            this.btnCancel.TabIndex = 110;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = false;
            this.btnCancel.Click += new System.EventHandler( this.btnCancel_Click );
            // 
            // grpFilter
            // 
            this.grpFilter.Controls.Add( this.cboSelectIndicator );
            this.grpFilter.Controls.Add( this.lblFilterByIndicator );
            this.grpFilter.Controls.Add( this.cboSelectAssumption );
            this.grpFilter.Controls.Add( this.lblFilterByAssumption );
            this.grpFilter.Location = new System.Drawing.Point( 8, 48 );
            this.grpFilter.Name = "grpFilter";
            this.grpFilter.Size = new System.Drawing.Size( 418, 54 );
            this.grpFilter.TabIndex = 105;
            this.grpFilter.TabStop = false;
            this.grpFilter.Text = "Filter List By";
            // 
            // cboSelectIndicator
            // 
            this.cboSelectIndicator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboSelectIndicator.Items.AddRange( new object[] {
            "All",
            "Indicator1",
            "Indicator2",
            "None"} );
            this.cboSelectIndicator.Location = new System.Drawing.Point( 270, 19 );
            this.cboSelectIndicator.Name = "cboSelectIndicator";
            this.cboSelectIndicator.Size = new System.Drawing.Size( 138, 21 );
            this.cboSelectIndicator.TabIndex = 2;
            this.cboSelectIndicator.SelectedIndexChanged += new System.EventHandler( this.cboSelectIndicator_SelectedIndexChanged );
            // 
            // lblFilterByIndicator
            // 
            this.lblFilterByIndicator.Location = new System.Drawing.Point( 212, 22 );
            this.lblFilterByIndicator.Name = "lblFilterByIndicator";
            this.lblFilterByIndicator.Size = new System.Drawing.Size( 52, 23 );
            this.lblFilterByIndicator.TabIndex = 0;
            this.lblFilterByIndicator.Text = "Indicator";
            this.lblFilterByIndicator.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // cboSelectAssumption
            // 
            this.cboSelectAssumption.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboSelectAssumption.ItemHeight = 13;
            this.cboSelectAssumption.Items.AddRange( new object[] {
            "All",
            "Category1",
            "Category2"} );
            this.cboSelectAssumption.Location = new System.Drawing.Point( 75, 19 );
            this.cboSelectAssumption.Name = "cboSelectAssumption";
            this.cboSelectAssumption.Size = new System.Drawing.Size( 131, 21 );
            this.cboSelectAssumption.TabIndex = 0;
            this.cboSelectAssumption.SelectedIndexChanged += new System.EventHandler( this.cboSelectAssumption_SelectedIndexChanged );
            // 
            // lblFilterByAssumption
            // 
            this.lblFilterByAssumption.Location = new System.Drawing.Point( 6, 22 );
            this.lblFilterByAssumption.Name = "lblFilterByAssumption";
            this.lblFilterByAssumption.Size = new System.Drawing.Size( 63, 23 );
            this.lblFilterByAssumption.TabIndex = 0;
            this.lblFilterByAssumption.Text = "Assumption";
            this.lblFilterByAssumption.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // pctLogo
            // 
            this.pctLogo.Image = (( System.Drawing.Image)( resources.GetObject( "pctLogo.Image" ) ));
            this.pctLogo.Location = new System.Drawing.Point( 383, 0 );
            this.pctLogo.Name = "pctLogo";
            this.pctLogo.Size = new System.Drawing.Size( 45, 45 );
            this.pctLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pctLogo.TabIndex = 112;
            this.pctLogo.TabStop = false;
            // 
            // SelectChart
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size( 5, 13 );
            this.BackColor = System.Drawing.Color.WhiteSmoke;
            this.ClientSize = new System.Drawing.Size( 428, 306 );
            this.Controls.Add( this.pctLogo );
            this.Controls.Add( this.lblScreenTitle );
            this.Controls.Add( this.btnNewChart );
            this.Controls.Add( this.btnHelp );
            this.Controls.Add( this.btnOK );
            this.Controls.Add( this.btnCancel );
            this.Controls.Add( this.grpFilter );
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Name = "SelectChart";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "SelectChart";
            this.grpFilter.ResumeLayout( false );
            ( (System.ComponentModel.ISupportInitialize)( this.pctLogo ) ).EndInit();
            this.ResumeLayout( false );

		}
		#endregion

        #region Initialization
        /// <summary>
        /// Replaces designer texts with resource strings and configures the grid. The grid sits at
        /// y 106 and is 166 high, so it ends at 272. That places it between the filter group, which
        /// ends at 48 + 54 = 102, and the button row at 278.
        /// </summary>
        private void Initialize()
        {
            this.SuspendLayout();
            this.Icon = CVResourceLoader.LoadIcon("CV.ico");
            this.Text = CVResourceLoader.LoadString("title_selectchart");
            this.BackColor = CVResourceLoader.GetColor("formbg");

            // The title label mirrors the localized window caption set just above.
            lblScreenTitle.Text = this.Text;
            btnNewChart.Text = CVResourceLoader.LoadString("btn_newchart");
            btnOK.Text = CVResourceLoader.LoadString("btn_ok");
            btnCancel.Text = CVResourceLoader.LoadString("str_cancel");
            btnHelp.Image = CVResourceLoader.LoadBitmap("Help-16.gif");
            ToolTip1.SetToolTip(btnHelp, CVResourceLoader.LoadString("tip_help"));

            grpFilter.Text = CVResourceLoader.LoadString("str_filterchartsby");
            lblFilterByAssumption.Text = CVResourceLoader.LoadString("str_assumption");
            lblFilterByIndicator.Text = CVResourceLoader.LoadString("str_indicator");

            _Grid.Location = new Point(8, 106);
            _Grid.Size = new Size(418, 166);
            _Grid.ListView.MultiSelect = false;
            _Grid.DataType = CVGridControlDataType.Chart;
            _Grid.SetColumnField(0, CVGridControlField.Name);
            _Grid.SetColumnField(1, CVGridControlField.Subtitle);
            _Grid.SetColumnWidth(0, 150);
            _Grid.SetColumnWidth(1, 200);
            _Grid.AllowColumnReorder = false;
            _Grid.AllowItemDrag = false;
            // Assigning Data loads the analysis's charts once; later changes reach the grid
            // through the component event handlers, not by rebinding.
            _Grid.Data = Analysis.Charts;
            _Grid.Anchor = AnchorStyles.Left | AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right;
            this.Controls.Add(_Grid);

            this.ResumeLayout();
        }

        #endregion

        #region Public interface
        public bool AllowNew
        {
            set {_bAllowNew = value;}
            get {return _bAllowNew;}
        }

        public string ChartName
        {
            get {return _sChart;}
        }
        #endregion // Public interface

        #region Internal
        private ICVAnalysis Analysis
        {
            get {return _Analysis;}
        }
        /// <summary>
        /// Clears any filter, then applies up to two linked filters. SelectedIndex 0 counts as no
        /// filter, and any later entry is looked up by its text. For example, assumption index 2
        /// with indicator index 0 gives exactly one FilterLinked call, for that assumption. When
        /// both are set, both calls follow the single clear; how they combine is up to the grid.
        /// </summary>
        private void Filter()
        {
            // clear the filter
            _Grid.ClearItemFilter();

            if (cboSelectAssumption.SelectedIndex > 0)
            {
                ICVAssumption oAssumption = null;
                    // The lookup uses the displayed text, so combo entries must match names in the
                    // collection; a name that yields null leaves this filter off.
                    oAssumption = Analysis.Assumptions[cboSelectAssumption.Text];
                if (null != oAssumption)
                {
                    _Grid.FilterLinked(oAssumption, ecv_LinkType.All);
                }
            }
            if (cboSelectIndicator.SelectedIndex > 0)
            {
                ICVIndicator oIndicator = null;
                    oIndicator = Analysis.Indicators[cboSelectIndicator.Text];
                if (null != oIndicator)
                {
                    _Grid.FilterLinked(oIndicator, ecv_LinkType.All);
                }
            }
        }
        /// <summary>
        /// Used by both the OK button and a double-click. Uses the chart object's name when the
        /// selected element is an ICVChart, otherwise the row's text. DialogResult is set before
        /// Close so a caller of ShowDialog sees OK.
        /// </summary>
        private void OnOK()
        {
            ICVChart oChart = null;
            oChart = _Grid.SelectedElement as ICVChart;
            if (null != oChart)
            {
                _sChart = oChart.Name;
            }
            else
            {
                // must be an error chart
                _sChart = _Grid.SelectedItem.Text;
            }
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
        /// <summary>
        /// Leaves _sChart untouched, so ChartName keeps whatever it held before.
        /// </summary>
        private void OnCancel()
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }
        /// <summary>
        /// No result is taken from this call; a chart added to the analysis reaches the list
        /// through _Analysis_ComponentAdded.
        /// </summary>
        private void NewChart()
        {
            ChartsGrid.NewChart(_FormsMgr);
        }
        private void OnHelp(int iTopic)
        {
            CVHtmlHelper.DisplayTopic(iTopic);
        }

        private void PopulateIndicators()
        {
            GUIHelper.PopulateFilterCombobox(cboSelectIndicator, Analysis.Indicators, null);
        }
        private void PopulateAssumptions()
        {
            GUIHelper.PopulateFilterCombobox(cboSelectAssumption, Analysis.Assumptions, null);
        }
        #endregion // Internal

        #region Overrides
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            // The combo boxes are filled at load time rather than in the constructor, from the
            // analysis's current assumptions and indicators.
            PopulateAssumptions();
            PopulateIndicators();

            btnNewChart.Visible = _bAllowNew;
        }

        protected override void OnClosed(EventArgs e)
        {
            base.OnClosed(e);
        }
        #endregion

        #region Events
        private void btnFilter_Click(object sender, System.EventArgs e)
        {
            Filter();
        }
        private void btnNewChart_Click(object sender, System.EventArgs e)
        {
            NewChart();
        }

        private void btnOK_Click(object sender, System.EventArgs e)
        {
            OnOK();
        }
        private void btnCancel_Click(object sender, System.EventArgs e)
        {
            OnCancel();
        }
        private void btnHelp_Click(object sender, System.EventArgs e)
        {
            OnHelp(104);
        }

        /// <summary>
        /// The grid reports -1 when nothing is selected; OK stays disabled then, so the button path
        /// into OnOK always has a selection.
        /// </summary>
        private void _Grid_ItemSelect(int item)
        {
            if (-1 == item)
            {
                btnOK.Enabled = false;
            }
            else
            {
                btnOK.Enabled = true;
            }
        }

        /// <summary>
        /// Negative indices are ignored, so a double-click with no item does not close the dialog.
        /// </summary>
        private void _Grid_ItemDoubleClick(int item)
        {
            if (item >= 0)
            {
                OnOK();
            }
        }

        private void cboSelectIndicator_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            Filter();
        }

        private void cboSelectAssumption_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            Filter();
        }

        /// <summary>
        /// Only chart components affect the grid; other component types are ignored by this handler
        /// and the three below.
        /// </summary>
        private void _Analysis_ComponentAdded(object sender, RenmeLix.Analysis.ComponentEventArgs e)
        {
            if (RenmeLix.Analysis.ecv_ComponentType.Chart == e.ComponentType)
            {
                _Grid.AddDataItem(e.Component);
            }
        }
        private void _Analysis_ComponentChanged(object sender, RenmeLix.Analysis.ComponentEventArgs e)
        {
            if (RenmeLix.Analysis.ecv_ComponentType.Chart == e.ComponentType)
            {
                // The changed item is found in the grid by the component's current name.
                _Grid.UpdateDataItem(e.Component.Name, e.Component);
            }
        }
        private void _Analysis_ComponentRemoved(object sender, RenmeLix.Analysis.ComponentEventArgs e)
        {
            if (RenmeLix.Analysis.ecv_ComponentType.Chart == e.ComponentType)
            {
                // Removal is keyed by name alone.
                _Grid.RemoveDataItem(e.Component.Name);
            }
        }
        private void _Analysis_ComponentRenamed(object sender, RenmeLix.Analysis.ComponentRenamedEventArgs e)
        {
            if (RenmeLix.Analysis.ecv_ComponentType.Chart == e.ComponentType)
            {
                // Uses the same update call as a change, keyed by the component's current name
                // after the rename.
                _Grid.UpdateDataItem(e.Component.Name, e.Component);
            }
        }
		#endregion // Events
	}
}
