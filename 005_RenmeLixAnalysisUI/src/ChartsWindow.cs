/*
 * Shows an analysis's charts as a stack of CVChartRow controls inside a scrolling panel, with a
 * toolbar holding an organize button, a chart-options menu, a scenario/mode combo box, help and a
 * logo. Rows live in the synchronized _Rows list in display order: AddChart creates them,
 * LayoutRows positions them and splits the overflow into scroll pages, and the two scroll-bar
 * handlers move pnlCharts to show a page. Orientation follows the window's aspect: when it is
 * wider than tall, rows sit side by side with a horizontal scroll bar; otherwise they stack
 * vertically. The shown charts, their expanded flags, the scenario text and the organize
 * selections are saved into a dictionary keyed by the window Name and restored by LoadState.
 * Analysis, extension and forms-manager events keep the rows and the combo list in step with the
 * model, and OnLoad or AnalysisLoaded starts the load.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Text;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

using ESRI.ArcGIS.Framework;

using RenmeLix.Analysis;
using RenmeLix.Utility;
using RenmeLix.BasicUI;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI
{
	public class ChartsWindow : System.Windows.Forms.Form, ICVWindow, ICVDockableWindowContent
	{
		// Fields ---------------------------------------------------------
		private Size							_Margin = new Size(0, 36);
		private Size							_twoRowMargin = new Size(0, 72);
		private bool							_twoRowHeader = false;
		/// <summary>
		/// Pixel gap between toolbar controls, used by LayoutControls both when summing the fixed
		/// widths and when placing controls.
		/// </summary>
		private int								_cntrlSpace = 5;
		private ICVScenario						_Scenario;
		/// <summary>
		/// Replaced from the Value of the selected ComboItem in cboScenario_SelectedIndexChanged,
		/// and copied into each new row and each open chart window.
		/// </summary>
		private ecv_ChartMode					_ChartMode = ecv_ChartMode.ActiveScenario;
		private ICVAnalysis						_Analysis;
		private ICVApplication					_Extension;
		private ICVFormsManager					_FormsMgr;
		/// <summary>
		/// True stacks rows top to bottom with the vertical scroll bar; false lays them left to
		/// right with the horizontal one. It is set true when height is at least width.
		/// </summary>
		private bool							_bHorizontal = true;
		/// <summary>
		/// Rows in display order; this order drives layout, scroll paging and the saved
		/// Chart0..ChartN keys. Most loops take SyncRoot while walking it.
		/// </summary>
		private ArrayList						_Rows = ArrayList.Synchronized(new ArrayList());
		/// <summary>
		/// Maps each chart to its last expanded flag. It outlives ClearCharts, so rows rebuilt by
		/// SetModes or LoadState come back expanded or collapsed as before; a chart with no entry
		/// is shown expanded.
		/// </summary>
		private Hashtable						_Expanded = Hashtable.Synchronized(new Hashtable());
		/// <summary>
		/// Set on first activation, which fixes the initial orientation; until then OnSizeChanged
		/// relays out but does not switch orientation.
		/// </summary>
		private bool							_bActivated;
		/// <summary>
		/// Assumption, categories, indicator and attribute are the selections handed to and read
		/// back from OrganizeCharts, and are persisted by SaveState.
		/// </summary>
		private ICVAssumption					_Assumption;
		private System.Collections.ArrayList	_categories;
		/// <summary>
		/// LayoutControls clamps the combo width to the range 165..230 pixels, even when the window
		/// is narrower than that.
		/// </summary>
		private int								_cboScenarioMin = 165;
		private int								_cboScenarioMax = 230;
		private ICVIndicator					_Indicator;
		private ICVAttribute					_attribute;
		/// <summary>
		/// While true, LayoutRows returns at once, so a bulk change of row expansion lays the panel
		/// out only once.
		/// </summary>
		private bool							_bIgnoreLayout;
		/// <summary>
		/// While true, SaveState does nothing, so restoring state does not write it back
		/// half-built.
		/// </summary>
		private bool							_bLoading;
		/// <summary>
		/// Number of scroll pages computed by LayoutRows; a scroll value equal to it makes the
		/// scroll handlers align the end of the rows.
		/// </summary>
		private int								_ScrollMax;
		/// <summary>
		/// Fraction of the visible extent that counts as one scroll page; 0.85 makes consecutive
		/// pages overlap.
		/// </summary>
		private float							_scrollMultiplier = 0.85f;
		private CVChartOptionsButton btnChartOptions;
		/// <summary>
		/// Set by _Analysis_ComponentChanged so that repopulating the combo does not run the
		/// selection handler and rebuild the rows.
		/// </summary>
		private bool _ignoreScenario;


		// UI Fields ------------------------------------------------------
		private System.ComponentModel.IContainer components = null;

		internal System.Windows.Forms.VScrollBar	ChartVScroll;
		internal System.Windows.Forms.Panel			pnlCharts;
		internal System.Windows.Forms.Panel			pnlScroll;
		internal System.Windows.Forms.ComboBox		cboScenario;
		internal System.Windows.Forms.Button		btnOrganize;
		internal System.Windows.Forms.ToolTip		ToolTips;
		internal System.Windows.Forms.HScrollBar	ChartHScroll;
		internal System.Windows.Forms.PictureBox	pctLogo;
		internal System.Windows.Forms.Button		btnHelp;


		// Construction / Destruction -------------------------------------
		public ChartsWindow(ICVFormsManager formsmgr)
			: this()
		{
			// The parameterless constructor has already built the controls, so
			// btnChartOptions.ChartOptionsMenu exists when AddChartMenuHandlers runs; the analysis
			// may still be null, in which case AddAnalysisHandlers subscribes nothing.
			_Analysis = formsmgr.Analysis;
			AddAnalysisHandlers();

			_Extension = formsmgr.Extension;
			AddExtensionHandlers();

			_FormsMgr = formsmgr;
			AddFormsMgrHandlers();
			AddChartMenuHandlers();
			// Organize needs an analysis to build its dialog, so the button stays disabled until
			// one exists.
			btnOrganize.Enabled = (_Analysis != null);
		}

		/// <summary>
		/// Used without a forms manager; _FormsMgr and _Extension stay null until ExtensionLoaded
		/// assigns them.
		/// </summary>
		public ChartsWindow()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			// Replaces the designer's plain-text combo items with ComboItem values that carry a
			// chart mode.
			Initialize();
		}

		protected override void Dispose( bool disposing )
		{
			// release analysis
			_Analysis = null;

			// Release extension
			_Extension = null;

			// Detaches from the options menu before the base class disposes the controls;
			// RemoveChartMenuHandlers tolerates the button or menu already being gone.
			RemoveChartMenuHandlers();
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
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ChartsWindow));
            this.ChartVScroll = new System.Windows.Forms.VScrollBar();
            this.pnlScroll = new System.Windows.Forms.Panel();
            this.pnlCharts = new System.Windows.Forms.Panel();
            this.btnOrganize = new System.Windows.Forms.Button();
            this.cboScenario = new System.Windows.Forms.ComboBox();
            this.ToolTips = new System.Windows.Forms.ToolTip(this.components);
            this.btnHelp = new System.Windows.Forms.Button();
            this.ChartHScroll = new System.Windows.Forms.HScrollBar();
            this.pctLogo = new System.Windows.Forms.PictureBox();
            this.btnChartOptions = new CVChartOptionsButton();
            this.pnlScroll.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pctLogo)).BeginInit();
            this.SuspendLayout();
            // 
            // ChartVScroll
            // 
            this.ChartVScroll.LargeChange = 1;
            this.ChartVScroll.Location = new System.Drawing.Point(276, 0);
            this.ChartVScroll.Name = "ChartVScroll";
            this.ChartVScroll.Size = new System.Drawing.Size(16, 458);
            this.ChartVScroll.TabIndex = 1;
            this.ChartVScroll.ValueChanged += new System.EventHandler(this.ChartVScroll_ValueChanged);
            // 
            // pnlScroll
            // 
            this.pnlScroll.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pnlScroll.Controls.Add(this.pnlCharts);
            this.pnlScroll.Location = new System.Drawing.Point(0, 36);
            this.pnlScroll.Name = "pnlScroll";
            this.pnlScroll.Size = new System.Drawing.Size(294, 460);
            this.pnlScroll.TabIndex = 2;
            // 
            // pnlCharts
            // 
            this.pnlCharts.Location = new System.Drawing.Point(0, 0);
            this.pnlCharts.Name = "pnlCharts";
            this.pnlCharts.Size = new System.Drawing.Size(232, 328);
            this.pnlCharts.TabIndex = 1;
            // 
            // btnOrganize
            // 
            this.btnOrganize.BackColor = System.Drawing.SystemColors.Control;
            this.btnOrganize.Image = ((System.Drawing.Image)(resources.GetObject("btnOrganize.Image")));
            this.btnOrganize.Location = new System.Drawing.Point(4, 4);
            this.btnOrganize.Name = "btnOrganize";
            this.btnOrganize.Size = new System.Drawing.Size(28, 28);
            this.btnOrganize.TabIndex = 3;
            this.btnOrganize.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            this.ToolTips.SetToolTip(this.btnOrganize, "Organize Charts Window");
            this.btnOrganize.UseVisualStyleBackColor = false;
            this.btnOrganize.Click += new System.EventHandler(this.btnOrganize_Click);
            // 
            // cboScenario
            // 
            this.cboScenario.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboScenario.DropDownWidth = 190;
            this.cboScenario.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cboScenario.Items.AddRange(new object[] {
            "Active Scenario",
            "All Scenarios (by Scenario)",
            "All Scenarios (by Item)"});
            this.cboScenario.Location = new System.Drawing.Point(37, 6);
            this.cboScenario.Name = "cboScenario";
            this.cboScenario.Size = new System.Drawing.Size(130, 24);
            this.cboScenario.TabIndex = 4;
            this.cboScenario.SelectedIndexChanged += new System.EventHandler(this.cboScenario_SelectedIndexChanged);
            // 
            // btnHelp
            // 
            this.btnHelp.BackColor = System.Drawing.SystemColors.Control;
            this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
            this.btnHelp.Location = new System.Drawing.Point(172, 4);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(28, 28);
            this.btnHelp.TabIndex = 11;
            this.ToolTips.SetToolTip(this.btnHelp, "Help");
            this.btnHelp.UseVisualStyleBackColor = false;
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
            // 
            // ChartHScroll
            // 
            this.ChartHScroll.LargeChange = 1;
            this.ChartHScroll.Location = new System.Drawing.Point(0, 478);
            this.ChartHScroll.Name = "ChartHScroll";
            this.ChartHScroll.Size = new System.Drawing.Size(296, 16);
            this.ChartHScroll.TabIndex = 5;
            this.ChartHScroll.ValueChanged += new System.EventHandler(this.ChartHScroll_ValueChanged);
            // 
            // pctLogo
            // 
            this.pctLogo.Image = ((System.Drawing.Image)(resources.GetObject("pctLogo.Image")));
            this.pctLogo.Location = new System.Drawing.Point(262, 0);
            this.pctLogo.Name = "pctLogo";
            this.pctLogo.Size = new System.Drawing.Size(32, 32);
            this.pctLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pctLogo.TabIndex = 6;
            this.pctLogo.TabStop = false;
            // 
            // btnChartOptions
            // 
            this.btnChartOptions.FlatAppearance.BorderSize = 0;
            this.btnChartOptions.Font = new System.Drawing.Font("Microsoft Sans Serif", 6.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnChartOptions.Image = ((System.Drawing.Image)(resources.GetObject("btnChartOptions.Image")));
            this.btnChartOptions.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btnChartOptions.Location = new System.Drawing.Point(205, 4);
            this.btnChartOptions.Name = "btnChartOptions";
            this.btnChartOptions.Size = new System.Drawing.Size(16, 28);
            this.btnChartOptions.TabIndex = 12;
            this.btnChartOptions.Text = "Options";
            this.btnChartOptions.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnChartOptions.UseVisualStyleBackColor = true;
            this.btnChartOptions.Click += new System.EventHandler(this.btnChartOptions_Click);
            // 
            // ChartsWindow
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.BackColor = System.Drawing.SystemColors.Control;
            this.ClientSize = new System.Drawing.Size(296, 494);
            this.Controls.Add(this.ChartHScroll);
            this.Controls.Add(this.ChartVScroll);
            this.Controls.Add(this.btnChartOptions);
            this.Controls.Add(this.btnHelp);
            this.Controls.Add(this.pctLogo);
            this.Controls.Add(this.cboScenario);
            this.Controls.Add(this.btnOrganize);
            this.Controls.Add(this.pnlScroll);
            this.Name = "ChartsWindow";
            this.Text = "Charts";
            this.Activated += new System.EventHandler(this.ChartsWindow_Activated);
            this.pnlScroll.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pctLogo)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Shared by every instance: above this many rows, ShowRowsInNewWindows asks before opening
		/// windows. Environment configuration can overwrite it at subscription time and on later
		/// edits.
		/// </summary>
		private static int _numChartsWarning = EnvironmentConfigSettings.DefaultMaxNumChartsInNewWindows;

		// Event registration ---------------------------------------------
		private void AddAnalysisHandlers()
		{
			// With no analysis yet, _AppMan_AnalysisLoaded subscribes these once one is loaded.
			if (_Analysis == null) return;
			_Analysis.AnalysisClosed += new AnalysisClosedEventHandler(_AppMan_AnalysisClosed);
			_Analysis.ComponentRenamed += new ComponentRenamedEventHandler(_AnalysisEvents_ComponentRenamed);
			_Analysis.ActiveMapChanged += new ActiveMapChangedEventHandler(_AnalysisEvents_ActiveMapChanged);
			_Analysis.ComponentAdded += new ComponentAddedEventHandler(_AnalysisEvents_ComponentAdded);
			_Analysis.ComponentRemoved += new ComponentRemovedEventHandler(_AnalysisEvents_ComponentRemoved);
			_Analysis.ComponentChanged += new ComponentChangedEventHandler(_Analysis_ComponentChanged);
		}

		private void AddExtensionHandlers()
		{
			if (_Extension == null) return;
			_Extension.AnalysisLoaded += new AnalysisLoadedEventHandler(_AppMan_AnalysisLoaded);
		}

		private void AddFormsMgrHandlers()
		{
			if (_FormsMgr == null) return;

			// Passing true creates the settings item if it is absent, so there is always an object
			// to subscribe to when configuration is available.
			EnvironmentConfigSettings envConfig = GetEnvironmentConfiguration(true);
			if (envConfig != null)
			{
				envConfig.ConfigurationModified += new ConfigurationModifiedEventHandler(envConfig_ConfigurationModified);

				string maxCharts = envConfig.MaxNumChartsNewWin;
				int val;
				// Empty or non-numeric text keeps the current threshold; for example "abc" leaves
				// the default in place.
				if (!string.IsNullOrEmpty(maxCharts) && int.TryParse(maxCharts, out val))
				{
					_numChartsWarning = val;
				}
			}

			_FormsMgr.LoadState += new LoadStateEventHandler(_FormsMgr_LoadState);
			_FormsMgr.SaveState += new SaveStateEventHandler(_FormsMgr_SaveState);
			_FormsMgr.ExtensionClosing += new ExtensionClosingEventHandler(_FormsMgr_ExtensionClosing);
		}

		private void AddChartMenuHandlers()
		{
			btnChartOptions.ChartOptionsMenu.Opening += new System.ComponentModel.CancelEventHandler(ChartOptionsMenu_Opening);
			btnChartOptions.ChartOptionsMenu.OptionItemClicked += new CVChartOptionClickedEventHandler(ChartOptionsMenu_OptionItemClicked);
			btnChartOptions.ChartOptionsMenu.Closed += new ToolStripDropDownClosedEventHandler(ChartOptionsMenu_Closed);
		}

		/// <summary>
		/// Hides the menu and repaints the window area matching the menu's display rectangle.
		/// </summary>
		void ChartOptionsMenu_Closed(object sender, ToolStripDropDownClosedEventArgs e)
		{
			btnChartOptions.ChartOptionsMenu.Hide();

			this.Invalidate(btnChartOptions.ChartOptionsMenu.DisplayRectangle);
		}

		private void RemoveAnalysisHandlers()
		{
			if (_Analysis == null) return;
			_Analysis.AnalysisClosed -= new AnalysisClosedEventHandler(_AppMan_AnalysisClosed);
			_Analysis.ComponentRenamed -= new ComponentRenamedEventHandler(_AnalysisEvents_ComponentRenamed);
			_Analysis.ActiveMapChanged -= new ActiveMapChangedEventHandler(_AnalysisEvents_ActiveMapChanged);
			_Analysis.ComponentAdded -= new ComponentAddedEventHandler(_AnalysisEvents_ComponentAdded);
			_Analysis.ComponentRemoved -= new ComponentRemovedEventHandler(_AnalysisEvents_ComponentRemoved);
		}

		private void RemoveExtensionHandlers()
		{
			if (_Extension == null) return;
			_Extension.AnalysisLoaded -= new AnalysisLoadedEventHandler(_AppMan_AnalysisLoaded);
		}

		private void RemoveFormsMgrHandlers()
		{
			if (_FormsMgr == null) return;

			try
			{
				// Passes false so that unsubscribing never creates a settings item; failures are
				// swallowed because the analysis may already be gone.
				EnvironmentConfigSettings configSettings = GetEnvironmentConfiguration(false);
				if (configSettings != null)
					configSettings.ConfigurationModified -= new ConfigurationModifiedEventHandler(envConfig_ConfigurationModified);
			}
			catch (Exception)
			{
				// The analysis may already be closed at this point
			}

			_FormsMgr.LoadState -= new LoadStateEventHandler(_FormsMgr_LoadState);
			_FormsMgr.SaveState -= new SaveStateEventHandler(_FormsMgr_SaveState);
			_FormsMgr.ExtensionClosing -= new ExtensionClosingEventHandler(_FormsMgr_ExtensionClosing);
		}

		private void RemoveChartMenuHandlers()
		{
			// Returns quietly when the button or its menu no longer exists, as can happen during
			// disposal.
			if (btnChartOptions == null || btnChartOptions.ChartOptionsMenu == null)
				return;

			btnChartOptions.ChartOptionsMenu.Opening -= new System.ComponentModel.CancelEventHandler(ChartOptionsMenu_Opening);
			btnChartOptions.ChartOptionsMenu.OptionItemClicked -= new CVChartOptionClickedEventHandler(ChartOptionsMenu_OptionItemClicked);
		}

		// Private Methods ------------------------------------------------
		private void Initialize()
		{
			this.Icon = CVResourceLoader.LoadIcon("CV.ico");
			this.BackColor = CVResourceLoader.GetColor("formbg");
			
			//
			// Populate combo box with list of scenarios.
			//
			this.cboScenario.Items.Clear();
			// Items 0..3 are the four fixed modes and scenario items follow them;
			// PopulateScenarios rebuilds the list in the same order, and the selection handler
			// reads each item's Value as the chart mode.
			this.cboScenario.Items.Add(new ComboItem(ecv_ChartMode.ActiveScenario, CVResourceLoader.LoadString("str_activescenario")));
			this.cboScenario.Items.Add(new ComboItem(ecv_ChartMode.AllByScenario, CVResourceLoader.LoadString("str_allbyscenario")));
			this.cboScenario.Items.Add(new ComboItem(ecv_ChartMode.AllBySelectedScenario, CVResourceLoader.LoadString("str_allbyselectedscenario")));
			this.cboScenario.Items.Add(new ComboItem(ecv_ChartMode.AllByItem, CVResourceLoader.LoadString("str_allbyitem")));
			
			// Assign localized images.
			//
			this.btnOrganize.Image = CVResourceLoader.LoadBitmap("Organize-16.gif");
			this.pctLogo.Image = CVResourceLoader.LoadBitmap("CV-Logo-2-Tone-32.gif");
			this.ToolTips.SetToolTip(this.btnHelp, CVResourceLoader.LoadString("tip_help"));
			ToolTips.SetToolTip(btnChartOptions, CVResourceLoader.LoadString("tip_chartoptions"));
						
			btnChartOptions.ChartOptionsMenu.CheckPropertiesOnClick(false);
			btnChartOptions.BackColor = btnOrganize.BackColor;

			// Per-chart property entries are hidden; this window offers Expand All, Collapse All,
			// Close Full Screen and the collection-level Properties instead.
			btnChartOptions.ChartOptionsMenu.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.IndicatorProperties, false);
			btnChartOptions.ChartOptionsMenu.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.AttributeProperties, false);
			btnChartOptions.ChartOptionsMenu.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.AssumptionProperties, false);
			btnChartOptions.ChartOptionsMenu.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.ExpandAll, true);
			btnChartOptions.ChartOptionsMenu.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.CollapseAll, true);
			btnChartOptions.ChartOptionsMenu.MultipleCharts = true;
			btnChartOptions.ChartOptionsMenu.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.CloseFullScreen, true);

			btnChartOptions.Text = "";
			btnChartOptions.ImageAlign = ContentAlignment.MiddleCenter;
			// Stays disabled until ShowCharts or AddChart leaves at least one row.
			btnChartOptions.Enabled = false;

			btnOrganize.Enabled = (_Analysis != null);
		}

		/// <summary>
		/// Returns null when there is no forms manager, no configuration collection, the item is
		/// not an EnvironmentConfigSettings, or any step throws, so callers only need a null check.
		/// </summary>
		private EnvironmentConfigSettings GetEnvironmentConfiguration(bool createIfMissing)
		{
			try
			{
				EnvironmentConfigSettings configSettings = null;
				if (_FormsMgr != null)
				{
					ICVConfigCollection configCollection = _FormsMgr.Extension.ConfigurationSettingsCollection;
					if (configCollection != null)
					{
						configSettings = configCollection.GetItem(typeof(EnvironmentConfigSettings), createIfMissing) as EnvironmentConfigSettings;
					}
				}
				return configSettings;
			}
			catch (Exception)
			{
				return null;
			}
		}

		/// <summary>
		/// Keeps the shared threshold current when configuration is edited; text that does not
		/// parse leaves it unchanged.
		/// </summary>
		private void envConfig_ConfigurationModified(object sender, CVConfigurationSettings configurationSettings)
		{
			EnvironmentConfigSettings envConfig = configurationSettings as EnvironmentConfigSettings;
			if (envConfig != null)
			{
				int val;
				if (int.TryParse(envConfig.MaxNumChartsNewWin, out val))
					_numChartsWarning = val;
			}
		}

		private void ShowRowsInNewWindows()
		{
			DialogResult result = DialogResult.Yes;
			// Confirmation is only requested when the row count exceeds the threshold; otherwise
			// the windows open at once.
			if (_Rows.Count > _numChartsWarning)
			{
				result = RenmeLix.BasicUI.MessageBox.Show(this,
						"There are " + _Rows.Count + " charts.  Are you sure you want to open each chart in a new window?",
						"Open all charts?",
						 MessageBoxButtons.YesNo,
						 MessageBoxIcon.Question);
			}

			if (result == DialogResult.Yes)
			{
				// Positions relative to the docked frame when the forms manager exposes one, else
				// relative to this form.
				IWindowPosition IWinPos = _FormsMgr.GetDockableForm(ecv_Form.Charts) as IWindowPosition;
				int left;
				int width;
				int top;
				if (IWinPos == null)
				{
					left = Left;
					width = Width;
					top = Top;
				}
				else
				{
					left = IWinPos.Left;
					width = IWinPos.Width;
					top = IWinPos.Top;
				}

				// The start point is where the last row's window goes, with each earlier row 50
				// pixels up and left. Example: left 100, width 300, top 20, three rows gives x =
				// 100+300+50+2*50 = 550 and y = 20+50+2*50 = 170.
				int delta = 50;
				int x = left + width + delta;
				x += (_Rows.Count - 1) * delta;

				int y = top + delta;
				y += (_Rows.Count - 1) * delta;

				int screenWidth = Screen.PrimaryScreen.Bounds.Width;
				int screenHeight = Screen.PrimaryScreen.Bounds.Height;
				// Pulls the start back so the last window fits on the primary screen with a
				// 50-pixel margin; the earlier windows then cascade up-left from there.
				if (x + CVChartWindow.DefaultSize.Width + delta > screenWidth)
					x = screenWidth - CVChartWindow.DefaultSize.Width - delta;
				if (y + CVChartWindow.DefaultSize.Height + delta > screenHeight)
					y = screenHeight - CVChartWindow.DefaultSize.Height - delta;

				// Walks backwards so coordinates only decrease; Math.Max pins any that would go
				// negative at 0, so in a tight fit several windows can share the screen edge.
				for (int i = _Rows.Count - 1; i >= 0; i--)
				{
					CVChartWindow window = (_Rows[i] as CVChartRow).OpenChartInNewWindow(FormWindowState.Normal);
					x = Math.Max(x, 0);
					y = Math.Max(y, 0);
					window.Location = new Point(x, y);

					x -= delta;
					y -= delta;
				}
			}
		}

		private void CloseAllNewWindows()
		{
			Form form;
			// Works on the forms manager's handle list; handles that map to no managed Form are
			// skipped, and a form that fails to close does not stop the rest.
			IntPtr[] handles = _FormsMgr.OpenedFormWindowsHandles;
			for (int i = 0; i < handles.Length; i++)
			{
				IntPtr handle = handles[i];
				try
				{
					form = Control.FromHandle(handle) as Form;
					if (form != null)
						form.Close();
				}
				catch (Exception)
				{
					// Form may have been closed during iteration
				}
			}
		}

		private void ShowAssumptions()
		{
			try
			{
				// A scenario is passed only in the single-scenario modes; the all-scenario modes
				// pass null. Any failure is wrapped as a fatal GuiException and shown.
				CVChartCollectionMembers members = new CVChartCollectionMembers(GetDisplayedCharts());
				ICVScenario scenario = null;
				if (_ChartMode == ecv_ChartMode.ActiveScenario || _ChartMode == ecv_ChartMode.Scenario)
					scenario = _Scenario;
				ArrayList assumptions = CVChartUIHelper.GetChartAssumptions(members.ChartItems, members.ChartLines, members.ChartStrips);
				CVChartUIHelper.ShowAssumptions(_FormsMgr, assumptions, scenario);
			}
			catch (Exception ex)
			{
				GuiException wrappedEx = new GuiException("Error showing assumptions", ex, ecv_ErrorLevel.Fatal);
				RenmeLix.BasicUI.CVError.ShowError(this, wrappedEx);
			}
		}

		private void ShowThreeD(bool visible)
		{
			lock (_Rows.SyncRoot)
			{
				foreach (CVChartRow row in _Rows)
				{
					row.ShowChart3D(visible);
				}
			}
		}

		private void ShowVerticalLabels(bool visible)
		{
			lock (_Rows.SyncRoot)
			{
				foreach (CVChartRow row in _Rows)
				{
					// Only rows whose chart allows vertical labels are changed; others keep their
					// setting.
					if (row.Chart.AllowShowVerticalLabels)
						row.ShowChartVerticalLabels(visible);
				}
			}
		}

		private void ShowOutsideLabels(bool visible)
		{
			lock (_Rows.SyncRoot)
			{
				foreach (CVChartRow row in _Rows)
				{
					// Only rows whose chart allows outside labels are changed.
					if (row.Chart.AllowShowOutsideLabels)
						row.ShowChartOutsideLabels(visible);
				}
			}
		}

		private void ShowRangeMarkers(bool visible)
		{
			lock (_Rows.SyncRoot)
			{
				foreach (CVChartRow row in _Rows)
				{
					// Range markers apply only to range-type charts.
					if (row.Chart.Type == ecv_ChartType.Range)
						row.ShowChartRangeMarkers(visible);
				}
			}
		}

		private void ClearPreviousValues()
		{
			foreach (CVChartRow row in _Rows)
			{
				row.ClearValuesOnChart();
			}
		}

		/// <summary>
		/// Expands or collapses every row; LayoutRows runs only if at least one row actually
		/// changed state.
		/// </summary>
		private void ToggleRowsExpansion(bool expand)
		{
			try
			{
				bool expanded = false;
				// Keeps LayoutRows from running on each row's ExpandedChanged; the panel is laid
				// out once after the loop.
				_bIgnoreLayout = true;
				lock (_Rows.SyncRoot)
				{
					foreach (CVChartRow row in _Rows)
					{
						if (row.Expanded != expand)
						{
							row.Expanded = expand;
							expanded = true;
						}
					}
				}
				_bIgnoreLayout = false;
				if (expanded)
					LayoutRows();
			}
			catch (Exception)
			{
				// Iteration could fail
			}
		}

		private void ShowProperties()
		{
			CVChartCollectionInfoController controller = new CVChartCollectionInfoController(_FormsMgr);
			ICollection charts = GetDisplayedCharts();
			controller.ShowChartsInfo(charts);
		}

		/// <summary>
		/// Asks for a folder and naming scheme, warns about files that would be overwritten, then
		/// writes one image per row. Each file name is prefix + trimmed chart name, plus "_" +
		/// trimmed subtitle if any, plus suffix + "." + lower-cased format name, passed through
		/// StringMod.ValidateName. Example: prefix "A_", chart "Jobs ", subtitle "East", suffix
		/// "_v", PNG gives "A_Jobs_East_v.png".
		/// </summary>
		private void SaveChartsImages()
		{
			bool doAgain = true;
			bool showDialog = false;
			string targetPath = "";
			string prefix = "";
			string suffix = "";
			ImageFormat imageType = null;
			string ext = "";

			// The dialog starts in a "Compare Images" folder beside the analysis.
			string path = _Analysis.Path;
			if (!path.EndsWith(@"\"))
				path += @"\";
			path += @"Compare Images";

			SaveChartsDialog dlg = new SaveChartsDialog(path);
			// Loops while the user declines to overwrite: No reopens the dialog, Yes proceeds, and
			// Cancel ends with nothing written.
			while (doAgain)
			{
				doAgain = false;
				if (dlg.ShowDialog(_FormsMgr.AppWindow) == DialogResult.OK)
				{
					showDialog = true;
					targetPath = dlg.TargetPath;
					if (!targetPath.EndsWith(@"\"))
						targetPath += @"\";

					string fileName = "";
					ArrayList existingFiles = new ArrayList();
					prefix = dlg.FileNamePrefix;
					suffix = dlg.FileNameSuffix;
					imageType = dlg.SelectedImageType;
					ext = imageType.ToString().ToLower();
					foreach (CVChartRow row in _Rows)
					{
						fileName = prefix + row.Chart.Name.Trim();
						if (!string.IsNullOrEmpty(row.Chart.Subtitle))
							fileName += "_" + row.Chart.Subtitle.Trim();
						fileName += suffix + "." + ext;
						fileName = StringMod.ValidateName(fileName);
						if (File.Exists(targetPath + fileName))
						{
							existingFiles.Add(fileName);
						}
					}
					if (existingFiles.Count > 0)
					{
						StringBuilder strBldr = new StringBuilder(CVResourceLoader.LoadString("msg_queryoverwritefiles"));
						strBldr.Append(Environment.NewLine);
						strBldr.Append(Environment.NewLine);
						foreach (string file in existingFiles)
						{
							strBldr.AppendLine("- " + file);
						}
						if (RenmeLix.BasicUI.MessageBox.Show(this, strBldr.ToString(), CVResourceLoader.LoadString("title_queryoverwritefiles"),
							System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question)
							== DialogResult.No)
						{
							doAgain = true;
							showDialog = false;
						}
					}
				}
				else
				{
					showDialog = false;
				}
			}

			if (showDialog)
			{
				// The chosen folder is created if needed before any image is written.
				if (!Directory.Exists(targetPath))
					Directory.CreateDirectory(targetPath);

				string fileName = "";
				lock (_Rows.SyncRoot)
				{
					foreach (CVChartRow row in _Rows)
					{
						fileName = prefix + row.Chart.Name.Trim();
						if (!string.IsNullOrEmpty(row.Chart.Subtitle))
							fileName += "_" + row.Chart.Subtitle.Trim();
						fileName += suffix + "." + ext;
						fileName = StringMod.ValidateName(fileName);
						fileName = targetPath + fileName;
						// A failure on one chart is reported and the remaining charts are still
						// saved.
						try
						{
							row.SaveChartImage(fileName, imageType);
						}
						catch (Exception ex)
						{
							RenmeLix.BasicUI.CVError.ShowError(this, "Error saving chart image: " + ex.Message, ex.StackTrace);
						}
					}
				}
			}
		}

		/// <summary>
		/// Displays the chart legend when the menu item is checked
		/// by setting the chart's property.
		/// </summary>
		/// <param name="visible"></param>
		private void ShowLegend(bool visible)
		{
			lock (_Rows.SyncRoot)
			{
				foreach (CVChartRow row in _Rows)
				{
					row.ShowLegendOnChart(visible);
				}
			}
		}

		private void ShowPreviousValues()
		{
			lock (_Rows.SyncRoot)
			{
				foreach (CVChartRow row in _Rows)
				{
					row.ShowPreviousValuesOnChart();
				}
			}
		}

		/// <summary>
		/// Displays values on a chart when the menu item is checked
		/// by setting the property of the chart object.
		/// </summary>
		/// <param name="visible"></param>
		private void ShowValues(bool visible)
		{
			lock (_Rows.SyncRoot)
			{
				foreach (CVChartRow row in _Rows)
				{
					row.ShowValuesOnChart(visible);
				}
			}
		}

		/// <summary>
		/// Falls back to the forms manager's analysis while the field is null, so after an analysis
		/// closes the next read picks up whatever the forms manager holds.
		/// </summary>
		private ICVAnalysis Analysis
		{
			get
			{
				if (_Analysis == null)
					_Analysis = _FormsMgr.Analysis;
				return _Analysis;
			}
		}
		public string ScenarioName { get { return (cboScenario.Text); } set { cboScenario.Text = value; } }

		/// <summary>
		/// Builds a new list of the rows' charts on each call, in display order.
		/// </summary>
		internal ICollection DisplayedCharts { get { return (GetDisplayedCharts()); } }

		private ICollection GetDisplayedCharts()
		{
			ArrayList returnList = new ArrayList();
			foreach (CVChartRow row in _Rows)
			{
				returnList.Add(row.Chart);
			}
			return (returnList);
		}

		private bool SomeChartsHaveAssumptions()
		{
			foreach (CVChartRow row in _Rows)
			{
				if (row.ChartHasAssumptions)
					return true;
			}
			return false;
		}

		/// <summary>
		/// Lays out the toolbar and the chart area, then the rows. btnWidth sums the fixed controls
		/// plus the left inset and three gaps: 28+16+28+32+4+15 = 123 with the designer sizes. If
		/// the client width is at least 123+165 = 288, everything fits on one row; otherwise the
		/// combo moves to a second row.
		/// </summary>
		private void LayoutControls()
		{
			SuspendLayout();
			Size margin;
			int cboWidth;
			int btnTop;
			int btnWidth = btnOrganize.Width + btnChartOptions.Width + btnHelp.Width + pctLogo.Width +  btnOrganize.Left + (3 * _cntrlSpace);

			if (ClientSize.Width >= (btnWidth + _cboScenarioMin))
			{
				margin = _Margin;
				// One-row case. Example: client width 296 gives cboWidth 173, options button at
				// 33, combo at 54 and help at 54+173+5 = 232.
				cboWidth = ClientSize.Width - btnWidth;
				if (cboWidth > _cboScenarioMax)
					cboWidth = _cboScenarioMax;
				else if (cboWidth < _cboScenarioMin)
					cboWidth = _cboScenarioMin;
				btnChartOptions.Left = btnOrganize.Right + 1;
				cboScenario.Location = new Point(btnChartOptions.Right + _cntrlSpace, btnChartOptions.Top + 2);
				btnHelp.Left = cboScenario.Left + cboWidth + _cntrlSpace;
			}
			else
			{
				// Two-row case: the combo spans the width minus both insets, still clamped, and
				// sits one gap below the buttons. Example: width 200 gives cboWidth 192, combo top
				// 32+4 = 36, so the chart area starts at 36+24+4 = 64.
				cboWidth = ClientSize.Width - (2 * btnOrganize.Left);
				if (cboWidth > _cboScenarioMax)
					cboWidth = _cboScenarioMax;
				else if (cboWidth < _cboScenarioMin)
					cboWidth = _cboScenarioMin;

				btnTop = btnOrganize.Top;
				if (btnTop < 4)
					btnTop = 4;

				btnChartOptions.Left = btnOrganize.Right + 1;
				cboScenario.Location = new Point(btnOrganize.Left, (btnOrganize.Bottom + btnTop));
				btnHelp.Left = btnChartOptions.Right + _cntrlSpace;
				margin = new Size(_Margin.Width, cboScenario.Bottom + btnTop);
			}

			cboScenario.Width = cboWidth;
			// Vertical stacking reserves the right edge for the vertical scroll bar and keeps
			// pnlCharts as wide as the view; side-by-side layout puts the horizontal bar under the
			// view and keeps pnlCharts as tall as it.
			if (_bHorizontal)
			{
				ChartVScroll.Left = ClientSize.Width - ChartVScroll.Width - this.Padding.Right - ChartVScroll.Margin.Right;
				pnlScroll.Width = ChartVScroll.Left;
				pnlScroll.Height = ClientSize.Height - margin.Height;
				pnlScroll.Location = new Point(0, margin.Height);
				ChartHScroll.Visible = false;
				ChartVScroll.Visible = true;
				ChartVScroll.Height = pnlScroll.Height;
				ChartVScroll.Top = pnlScroll.Top;
				pnlCharts.Width = pnlScroll.Width;
			}
			else
			{
				pnlScroll.Height = ClientSize.Height - margin.Height - ChartHScroll.Height;
				pnlScroll.Location = new Point(0, margin.Height);
				pnlCharts.Height = pnlScroll.Height;
				pnlScroll.Width = ClientSize.Width;
				ChartVScroll.Visible = false;
				ChartHScroll.Visible = true;
				ChartHScroll.Width = ClientSize.Width;
				ChartHScroll.Top = pnlScroll.Bottom;
				ChartHScroll.Left = 0;
			}

			pctLogo.Left = ClientSize.Width - pctLogo.Width;
			ResumeLayout();
			LayoutRows();
		}
		/// <summary>
		/// Assigns active scenario to graph rows.
		/// </summary>
		private void SetScenarios()
		{
			lock (_Rows.SyncRoot)
			{
				foreach (CVChartRow row in _Rows)
				{
					row.Scenario = _Scenario;
				}
			}
		}

		/// <summary>
		/// Rebuilds every row so each is recreated with the current _Scenario and _ChartMode, which
		/// AddChart copies in. It first records each row's expanded flag so the rebuilt rows keep
		/// it, then pushes the same scenario and mode to any open chart windows, ignoring failures.
		/// </summary>
		private void SetModes()
		{
			ArrayList charts = new ArrayList();
			lock (_Rows.SyncRoot)
			{
				foreach (CVChartRow row in _Rows)
				{
					charts.Add(row.Chart);
					_Expanded[row.Chart] = row.Expanded;
				}
			}
			ShowCharts(charts);

			IntPtr[] handles = _FormsMgr.OpenedFormWindowsHandles;
			try
			{
				if (handles != null)
				{
					CVChartWindow win;
					foreach (IntPtr handle in handles)
					{
						win = Control.FromHandle(handle) as CVChartWindow;
						if (win != null)
						{
							win.ChartControl.Scenario = _Scenario;
							win.ChartControl.ChartMode = _ChartMode;
						}
					}
				}
			}
			catch
			{
			}

		}

		/// <summary>
		/// Opens OrganizeCharts with a copy of the shown charts and the current selections; only OK
		/// applies the returned charts and selections, rebuilds the rows and saves state. The
		/// dialog is disposed either way.
		/// </summary>
		private void Organize()
		{
			OrganizeCharts	form = new OrganizeCharts(this.Analysis);
			ArrayList		charts = null;
			ArrayList copy = new ArrayList();
			lock (_Rows.SyncRoot)
			{
				foreach (CVChartRow row in _Rows)
				{
					copy.Add(row.Chart);
				}
			}
			form.Charts = copy;
			form.Indicator = _Indicator;
			form.Assumption = _Assumption;
			form.Attribute = _attribute;
			form.Categories = _categories;

			if (form.ShowDialog(_FormsMgr.AppWindow) == DialogResult.OK)
			{
				charts = form.Charts;

				_Indicator = form.Indicator;
				_Assumption = form.Assumption;
				_attribute = form.Attribute;
				_categories = form.Categories;

				ShowCharts(charts);

				// Save locally. 
				SaveState();
			}
			form.Dispose();
		}

		/// <summary>
		/// Charts already shown (same reference) are ignored. A new row takes the current scenario,
		/// mode and orientation and is appended to both _Rows and pnlCharts; the caller runs
		/// LayoutRows afterwards.
		/// </summary>
		private void AddChart(ICVChart chart)
		{
			if (!ContainsChart(chart))
			{
				CVChartRow row = new CVChartRow(_FormsMgr);
				row.Chart = chart;
				row.Scenario = _Scenario;
				row.ChartMode = _ChartMode;
				row.Horizontal = _bHorizontal;
				row.ExpandedChanged += new CVChartRow.ExpandedChangedEventHandler(ChartRow_ExpandedChanged);
				_Rows.Add(row);
				pnlCharts.Controls.Add(row);
				_bIgnoreLayout = true;
				// No saved entry means expanded; a saved value, including one restored from state,
				// is converted with Convert.ToBoolean.
				if (_Expanded[chart] == null || Convert.ToBoolean(_Expanded[chart]))
					row.Expanded = true;
				else
					row.Expanded = false;
				_bIgnoreLayout = false;
			}
		}

		/// <summary>
		/// Replaces all rows with the given charts, lays them out once, and enables the options
		/// button only when at least one row exists.
		/// </summary>
		private void ShowCharts(ICollection charts)
		{
			ClearCharts();

			foreach (ICVChart chart in charts)
			{
				AddChart(chart);
			}

			LayoutRows();
			btnChartOptions.Enabled = (_Rows.Count > 0);
		}

		private void ClearCharts()
		{
			// Iterates a copy because RemoveRow removes from _Rows during the loop.
			ArrayList rows = new ArrayList(_Rows);
			lock (_Rows.SyncRoot)
			{
				foreach (CVChartRow row in rows)
				{
					RemoveRow(row);
				}
			}
		}

		/// <summary>
		/// A null row is ignored, which lets RemoveChart pass through a chart it did not find.
		/// </summary>
		private void RemoveRow(CVChartRow row)
		{
			if (row != null)
			{
				row.Dispose();
				pnlCharts.Controls.Remove(row);
				_Rows.Remove(row);
			}
		}

		/// <summary>
		/// Records the new flag so rebuilds keep it, then relays out and persists.
		/// </summary>
		private void ChartRow_ExpandedChanged(object sender, EventArgs e)
		{
			CVChartRow row = (CVChartRow)sender;
			_Expanded[row.Chart] = row.Expanded;
			LayoutRows();
			SaveState();
		}

		/// <summary>
		/// Places rows edge to edge with a 4-pixel gap and sizes pnlCharts to the total extent,
		/// then counts scroll pages. Only rows whose far edge lies beyond the view are counted;
		/// their extents accumulate until they pass 85% of the view, which starts a new page.
		/// Example: view height 400 gives a page of 340; five rows 150 high have bottoms 150, 304,
		/// 458, 612 and 766. The last three overflow: 154, 308, then 462 &gt; 340, so there is one
		/// break and the count resets to 154. _ScrollMax becomes 2.
		/// </summary>
		private void LayoutRows()
		{
			int pixelsCount = 0;
			int top = 0;
			int scrollMaxCount = 0;
			float height;

			if (_bIgnoreLayout)
				return;

			if (_bHorizontal)
				height = pnlScroll.ClientSize.Height * _scrollMultiplier;
			else
				height = (pnlScroll.ClientSize.Width * _scrollMultiplier) - 1;

			pnlCharts.SuspendLayout();
			lock (_Rows.SyncRoot)
			{
				foreach (CVChartRow row in _Rows)
				{
					if (_bHorizontal)
					{
						row.Width = pnlCharts.Width;
						row.Top = top;
						row.Left = 0;
						top += row.Height + 4;
						if (row.Bottom > pnlScroll.ClientSize.Height)
						{
							pixelsCount = pixelsCount + row.Height + 4;
							if (pixelsCount > height)
							{
								scrollMaxCount++;
								pixelsCount = row.Height + 4;
							}
						}
					}
					else
					{
						row.Height = pnlCharts.Height;
						row.Left = top;
						row.Top = 0;
						top += row.Width + 4;
						if (row.Right > pnlScroll.ClientSize.Width)
						{
							pixelsCount = pixelsCount + row.Width + 4;
							if (pixelsCount > height)
							{
								scrollMaxCount++;
								pixelsCount = row.Width + 4;
							}
						}
					}
				}
			}

			if (_bHorizontal)
				pnlCharts.Height = top;
			else
				pnlCharts.Width = top;

			pnlCharts.ResumeLayout(true);

			// Any overflow enables the matching scroll bar and re-applies its current value; with
			// no overflow the panel is returned to its origin and the bar disabled.
			if (pixelsCount > 0)
			{
				if (_bHorizontal)
				{
					ChartVScroll.Enabled = true;
					_ScrollMax = scrollMaxCount + 1;
					ChartVScroll.Maximum = _ScrollMax;
					ChartVScroll_ValueChanged(null, null);
				}
				else
				{
					ChartHScroll.Enabled = true;
					_ScrollMax = scrollMaxCount + 1;
					ChartHScroll.Maximum = _ScrollMax;
					ChartHScroll_ValueChanged(null, null);
				}
			}
			else
			{
				if (_bHorizontal)
				{
					pnlCharts.Top = 0;
					ChartVScroll.Enabled = false;
				}
				else
				{
					ChartHScroll.Enabled = false;
					pnlCharts.Left = 0;
				}
			}
		}

		/// <summary>
		/// Sets window flag based on width versus height
		/// and repositions controls accordingly.
		/// </summary>
		/// <param name="bHorz">True if width is greater than height.</param>
		private void SetHorizontal(bool bHorz)
		{
			if (bHorz == _bHorizontal)
				return;

			pnlCharts.Left = 0;
			pnlCharts.Top = 0;

			_bHorizontal = bHorz;
			lock (_Rows.SyncRoot)
			{
				foreach (CVChartRow row in _Rows)
				{
					row.Horizontal = _bHorizontal;
				}
			}
		}

		/// <summary>
		/// Rebuilds the combo as the four fixed modes followed by every scenario with DisplayData
		/// set, keeping the previous selection. A fixed-mode index below 4 is kept as is; otherwise
		/// the scenario whose name matches the old text, ignoring case, is reselected. Clearing and
		/// reselecting fire SelectedIndexChanged unless _ignoreScenario is set. With no analysis
		/// the combo is left empty.
		/// </summary>
		private void PopulateScenarios()
		{
			string scenName = null;
			int index = 0;
			if (cboScenario.SelectedIndex < 4)
				index = cboScenario.SelectedIndex;
			scenName = cboScenario.Text;
			cboScenario.Items.Clear();

			if (this.Analysis != null)
			{
				cboScenario.Items.Add(new ComboItem(ecv_ChartMode.ActiveScenario, CVResourceLoader.CreateString("str_activecomboitem", this.Analysis.ActiveMapName)));
				cboScenario.Items.Add(new ComboItem(ecv_ChartMode.AllByScenario, CVResourceLoader.LoadString("str_allbyscenario")));
				cboScenario.Items.Add(new ComboItem(ecv_ChartMode.AllBySelectedScenario, CVResourceLoader.LoadString("str_allbyselectedscenario")));
				cboScenario.Items.Add(new ComboItem(ecv_ChartMode.AllByItem, CVResourceLoader.LoadString("str_allbyitem")));
				lock (this.Analysis.Scenarios)
				{
					foreach (ICVScenario scenario in this.Analysis.Scenarios)
					{
						if (scenario.DisplayData)
						{
							if (scenario.Name.ToLower() == scenName.ToLower())
								index = cboScenario.Items.Count;
							cboScenario.Items.Add(new ComboItem(ecv_ChartMode.Scenario, scenario.Name));
						}
					}
				}
				cboScenario.SelectedIndex = index;
			}
		}

		/// <summary>
		/// Finds the row by chart reference; if none matches, RemoveRow gets null and nothing is
		/// removed, but the layout and button state are still refreshed.
		/// </summary>
		private void RemoveChart(ICVChart chart)
		{
			CVChartRow row = null;
			lock (_Rows.SyncRoot)
			{
				foreach (CVChartRow r in _Rows)
				{
					if (r.Chart == chart)
						row = r;
				}

				RemoveRow(row);
				LayoutRows();
				btnChartOptions.Enabled = (_Rows.Count > 0);
			}
		}

		private bool ContainsChart(ICVChart chart)
		{
			foreach (CVChartRow row in _Rows)
			{
				if (row.Chart == chart)
					return true;
			}
			return false;
		}

		private void OnHelp(int iTopic)
		{
			RenmeLix.Utility.CVHtmlHelper.DisplayTopic(iTopic);
		}

		// Public properties and methods ----------------------------------
		public void ShowCharts()
		{
			_bLoading = true;
			PopulateScenarios();
			LoadState();
			_bLoading = false;
		}

		// Private properties and methods ---------------------------------
		private void _FormsMgr_LoadState(System.Collections.IDictionary state)
		{
			if (state[Name] != null)
			{
				LoadState((IDictionary) state[Name]);
			}
		}
		/// <summary>
		/// Creates this window's sub-dictionary on first save, then fills it.
		/// </summary>
		private void _FormsMgr_SaveState(System.Collections.IDictionary state)
		{
			if (state[Name] == null)
			{
				state[Name] = new System.Collections.Specialized.ListDictionary();
			}
			SaveState((IDictionary) state[Name]);
		}

		private void LoadState()
		{
			LoadState(null);
		}
		/// <summary>
		/// With no dictionary given, state is read from the analysis's saved window state. Missing
		/// keys mean different things: a missing Indicator clears it, a missing AssumptionName or
		/// attribute keeps the current one, and Category may be an ArrayList or a single value
		/// wrapped into one. Lookup failures are swallowed so one bad entry does not stop the rest.
		/// </summary>
		private void LoadState(IDictionary state)
		{
			int				ichcnt = 0, ichcntnew = 0;
			ICVChart		chrt = null;
			string			strVal = null;

			if (state == null && this.Analysis != null)
			{
				state = GUIHelper.LoadWindowState(this.Name, this.Analysis);
			}
			if (state != null)
			{
				_categories = null;

				try
				{
					if (state["Indicator"] == null)
						_Indicator = null;
					else
						_Indicator = Analysis.Indicators[Convert.ToString(state["Indicator"])];
				}
				catch (Exception) { }

				if (state["AssumptionName"] != null)
				{
					try
					{
						_Assumption = Analysis.Assumptions[Convert.ToString(state["AssumptionName"])];
					}
					catch
					{}
				}

				object cat = state["Category"];
				if (cat != null)
				{
					if (cat.GetType().Equals(typeof(ArrayList)))
					{
						_categories = (ArrayList)cat;
					}
					else
					{
						_categories = new ArrayList();
						_categories.Add(Convert.ToString(cat));
					}
				}

				if (state["AttributeLayer"] != null && state["AttributeName"] != null)
				{
					try
					{
						_attribute = Analysis.Layers[Convert.ToString(state["AttributeLayer"])].Attributes[Convert.ToString(state["AttributeName"])];
					}
					catch
					{
						_attribute = null;
					}
				}

				lock (_Rows.SyncRoot)
				{
					// Clears the rows first. Without ChartCount every analysis chart is shown;
					// otherwise each ChartN is resolved by name, then by title, and its ExpandedN
					// is recorded before AddChart so the row opens in that state. Names that
					// resolve to nothing are skipped.
					ShowCharts(new ArrayList());
					if (state["ChartCount"] == null)
					{
						ShowCharts(Analysis.Charts);
					}
					else
					{
						ichcntnew = Convert.ToInt32(state["ChartCount"]);
						bool loading = _bLoading;
						_bLoading = true;
						for (ichcnt = 0; ichcnt < ichcntnew; ichcnt++)
						{
							try
							{
								strVal = Convert.ToString(state["Chart" + ichcnt.ToString()]);
								
								chrt = Analysis.Charts[strVal];

								if (chrt == null)
									chrt = Analysis.Charts.GetChartByTitle(strVal);
								if (chrt != null)
								{
									_Expanded[chrt] = state["Expanded" + ichcnt.ToString()];
									AddChart(chrt);
								}
							}
							catch (Exception) 
							{ }
						}
						_bLoading = loading;
						btnChartOptions.Enabled = _Rows.Count > 0;
					}

					if (state["Scenario"] != null)
					{
						try
						{
							strVal = Convert.ToString(state["Scenario"]);
							// The first item's label is built from the current active map name, so
							// a saved active-mode text is matched by prefix and selects index 0
							// rather than being looked up by full text.
							if (strVal.StartsWith("Active ("))
								cboScenario.SelectedIndex = 0;
							else
								cboScenario.Text = strVal;
						}
						catch
						{ }
					}
				}
				// Falls back to the first item if nothing is selected, then runs the selection
				// handler directly, since setting Text may leave the index unchanged and raise no
				// event.
				if (_Scenario == null && cboScenario.SelectedIndex == -1)
					cboScenario.SelectedIndex = 0;
				cboScenario_SelectedIndexChanged(cboScenario, System.EventArgs.Empty);
				if (_Scenario == null)
				{
					_Scenario = _Analysis.Scenarios.BaseScenario;
					SetScenarios();
				}
				// Recomputes orientation and toolbar layout for the current size before the final
				// row layout.
				OnSizeChanged(null);
				LayoutRows();
			}
		}

		private void SaveState()
		{
			SaveState(null);
		}
		/// <summary>
		/// Skipped while loading. With no dictionary given, the analysis's window state is updated
		/// and written back; with no analysis the values go into a throwaway ListDictionary.
		/// Optional keys are removed when their selection is null so a later load does not restore
		/// stale values.
		/// </summary>
		private void SaveState(IDictionary state)
		{
			bool saveToAnalysis = false;
			int ichcnt = 0;

			if (_bLoading) return;

			if (state == null)
			{
				if (this.Analysis != null)
				{
					state = GUIHelper.LoadWindowState(this.Name, this.Analysis);
					saveToAnalysis = true;
				}
				else
				{
					state = new System.Collections.Specialized.ListDictionary();
				}

			}

			GUIHelper.SaveWindowPos(this, state);

			state["Visible"] = _FormsMgr.IsFormVisible(ecv_Form.Charts);

			state["Scenario"] = this.cboScenario.Text;

			if (_Indicator == null)
				state.Remove("Indicator");
			else
				state["Indicator"] = _Indicator.Name;

			if (_Assumption == null)
				state.Remove("AssumptionName");
			else
				state["AssumptionName"] = _Assumption.Name;

			if (_attribute != null)
			{
				state["AttributeLayer"] = _attribute.Layer.Name;
				state["AttributeName"] = _attribute.Name;
			}
			else
			{
				state.Remove("AttributeLayer");
				state.Remove("AttributeName");
			}

			if (_categories != null && _categories.Count > 0)
			{
				state["Category"] = _categories;
			}
			else
			{
				state.Remove("Category");
			}

			ichcnt = 0;
			bool bRemove = true;
			string strKey = "";
			// Removes the previous ChartN/ExpandedN pairs, stopping at the first index where
			// either key is missing. Example: five pairs saved before and three rows now, so keys
			// 0..4 are removed and the loop stops at 5 before the three new pairs are written.
			while (bRemove)
			{
				try
				{
					strKey = "Chart" + ichcnt.ToString();
					if (state.Contains(strKey))
						state.Remove(strKey);
					else
						bRemove = false;
					strKey = "Expanded" + ichcnt.ToString();
					if (state.Contains(strKey))
						state.Remove(strKey);
					else
						bRemove = false;
					ichcnt++;
				}
				catch (Exception)
				{
					break;
				}
			}
			state["ChartCount"] = _Rows.Count;
			ichcnt = 0;
			lock (_Rows.SyncRoot)
			{
				foreach (CVChartRow row in _Rows)
				{
					state["Chart" + ichcnt.ToString()] = row.Chart.Name;
					state["Expanded" + ichcnt.ToString()] = row.Expanded;
					ichcnt++;
				}
			}
			if (this.Analysis != null)
			{
				// The analysis is marked dirty even when the caller supplied the dictionary.
				Analysis.Dirty = true;
				if (saveToAnalysis)
					GUIHelper.SaveWindowState(this.Name, this.Analysis, state);
			}
		}

		/// <summary>
		/// Before the menu shows, each check mark reflects the aggregate state of the displayed
		/// charts, and items are enabled or shown only when at least one chart supports them. Close
		/// Full Screen appears only while the forms manager lists open form windows.
		/// </summary>
		void ChartOptionsMenu_Opening(object sender, EventArgs e)
		{
			CVChartCollectionMembers members = new CVChartCollectionMembers(GetDisplayedCharts());

			btnChartOptions.ChartOptionsMenu.SetItemCheckedState(ecv_ChartOptionsMenuItems.ThreeD, members.ThreeD);
			btnChartOptions.ChartOptionsMenu.SetItemCheckedState(ecv_ChartOptionsMenuItems.ShowValues, members.ShowValues);
			btnChartOptions.ChartOptionsMenu.SetItemCheckedState(ecv_ChartOptionsMenuItems.ShowLegend, members.ShowLegend);
			btnChartOptions.ChartOptionsMenu.SetItemCheckedState(ecv_ChartOptionsMenuItems.VerticalLabels, members.VerticalLabels);
			btnChartOptions.ChartOptionsMenu.SetItemCheckedState(ecv_ChartOptionsMenuItems.OutsideLabels, members.OutsideLabels);
			btnChartOptions.ChartOptionsMenu.SetItemCheckedState(ecv_ChartOptionsMenuItems.RangeMarkers, members.RangeMarkers);

			btnChartOptions.ChartOptionsMenu.EnableMenuItem(ecv_ChartOptionsMenuItems.ShowPrevious, members.SomeAllowShowPrevious);
			btnChartOptions.ChartOptionsMenu.EnableMenuItem(ecv_ChartOptionsMenuItems.ClearPrevious, members.SomeAllowShowPrevious);
			btnChartOptions.ChartOptionsMenu.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.VerticalLabels, members.SomeAllowShowVerticalLabels);
			btnChartOptions.ChartOptionsMenu.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.OutsideLabels, members.SomeAllowShowOutsideLabels);
			btnChartOptions.ChartOptionsMenu.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.ShowValues, members.SomeAllowShowValues);
			btnChartOptions.ChartOptionsMenu.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.RangeMarkers, members.SomeAllowShowRangeMarkers);

			btnChartOptions.ChartOptionsMenu.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.ExpandAll, true);

			btnChartOptions.ChartOptionsMenu.EnableMenuItem(ecv_ChartOptionsMenuItems.ShowAssumptions, SomeChartsHaveAssumptions());

			btnChartOptions.ChartOptionsMenu.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.CloseFullScreen, _FormsMgr.OpenedFormWindowsHandles.Length != 0);
		}

		void ChartOptionsMenu_OptionItemClicked(object sender, CVChartOptionsEventArgs e)
		{
			// The value passed to each Show method is the inverse of the reported check state: an
			// item reported Unchecked turns its option on.
			bool itemChecked = e.ItemCheckState == CheckState.Unchecked;
			switch (e.OptionItem)
			{
				case ecv_ChartOptionsMenuItems.FullScreen:
					ShowRowsInNewWindows();
					break;
				case ecv_ChartOptionsMenuItems.ShowPrevious:
					ShowPreviousValues();
					break;
				case ecv_ChartOptionsMenuItems.ClearPrevious:
					ClearPreviousValues();
					break;
				case ecv_ChartOptionsMenuItems.ShowValues:
					ShowValues(itemChecked);
					break;
				case ecv_ChartOptionsMenuItems.ShowLegend:
					ShowLegend(itemChecked);
					break;
				case ecv_ChartOptionsMenuItems.ThreeD:
					ShowThreeD(itemChecked);
					break;
				case ecv_ChartOptionsMenuItems.VerticalLabels:
					ShowVerticalLabels(itemChecked);
					break;
				case ecv_ChartOptionsMenuItems.OutsideLabels:
					ShowOutsideLabels(itemChecked);
					break;
				case ecv_ChartOptionsMenuItems.RangeMarkers:
					ShowRangeMarkers(itemChecked);
					break;
				case ecv_ChartOptionsMenuItems.SaveImage:
					SaveChartsImages();
					break;
				case ecv_ChartOptionsMenuItems.Properties:
					ShowProperties();
					break;
				case ecv_ChartOptionsMenuItems.ShowAssumptions:
					ShowAssumptions();
					break;
				case ecv_ChartOptionsMenuItems.ExpandAll:
					// After expanding, the whole window is repainted and the active map window is
					// refreshed; a failure in that refresh is ignored.
					ToggleRowsExpansion(true);
					this.Invalidate(true);
					try
					{
						GUIHelper.UpdateActiveMapWindow(_Analysis);
					}
					catch
					{ }
					break;
				case ecv_ChartOptionsMenuItems.CollapseAll:
					ToggleRowsExpansion(false);
					this.Invalidate(true);
					try
					{
						GUIHelper.UpdateActiveMapWindow(_Analysis);
					}
					catch
					{ }
					break;
				case ecv_ChartOptionsMenuItems.CloseFullScreen:
					CloseAllNewWindows();
					break;
				default:
					break;
			}
		}

		/// <summary>
		/// Loads charts only when an analysis is already present; otherwise _AppMan_AnalysisLoaded
		/// does it later.
		/// </summary>
		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);

			if (_Analysis != null)
				ShowCharts();
		}

		/// <summary>
		/// Each wheel event moves one page whatever the delta size: wheel up lowers the value
		/// toward the start, wheel down raises it, clamped to 0..Maximum. Example: at value 0,
		/// wheel up leaves it at 0.
		/// </summary>
		protected override void OnMouseWheel(MouseEventArgs e)
		{
			int cnt = 0;
			ScrollBar bar = null;

			if (e.Delta > 0)
			{
				cnt = 1;
			}
			else if (e.Delta < 0)
			{
				cnt = -1;
			}
			else
			{
				return;
			}

			if (_bHorizontal)
				bar = ChartVScroll;
			else
				bar = ChartHScroll;

			if (bar.Enabled)
			{
				if (bar.Value - cnt < 0)
				{
					if (bar.Value.CompareTo(0) > 0)
						bar.Value = 0;
				}
				else if (bar.Value - cnt > bar.Maximum)
				{
					if (bar.Value.CompareTo(bar.Maximum) < 0)
						bar.Value = bar.Maximum;
				}
				else
				{
					bar.Value -= cnt;
				}
			}
			base.OnMouseWheel(e);
		}

		/// <summary>
		/// If the Activated event has not run yet, the handler is called directly so the first-time
		/// orientation and layout still happen.
		/// </summary>
		public void ActivateWindow()
		{
			Activate();
			if (!_bActivated)
			{
				ChartsWindow_Activated(null, null);
			}
		}

		/// <summary>
		/// First activation only: a window wider than tall lays rows side by side (_bHorizontal
		/// false), otherwise stacked. The field is set directly and LayoutControls follows.
		/// </summary>
		private void ChartsWindow_Activated(object sender, System.EventArgs e)
		{
			if (!_bActivated)
			{
				_bActivated = true;
				if (this.Width > this.Height)
					_bHorizontal = false;
				else
					_bHorizontal = true;
				LayoutControls();
			}
		}
		
		/// <summary>
		/// After first activation, orientation follows the aspect on every resize; before it, only
		/// the layout is redone.
		/// </summary>
		protected override void OnSizeChanged(System.EventArgs e)
		{			
			if (_bActivated)
			{
				if (this.Width > this.Height)
				{
					SetHorizontal(false);
				}
				else
				{
					SetHorizontal(true);
				}
			}			
			LayoutControls();
			this.Invalidate();
			base.OnSizeChanged(e);
		}

		private void btnOrganize_Click(object sender, System.EventArgs e)
		{
			Organize();
		}

		private void btnHelp_Click(object sender, System.EventArgs e)
		{
			this.OnHelp(92);
		}
		
		/// <summary>
		/// Does nothing while _ignoreScenario is set, and needs a selected item and at least one
		/// scenario. ActiveScenario looks up the scenario named by the active map, falling back to
		/// the base scenario if that throws; Scenario looks it up by the combo text; the
		/// all-scenario modes keep the previous _Scenario. SetModes then rebuilds the rows.
		/// </summary>
		private void cboScenario_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (_ignoreScenario)
			{
				// process after scenario change finishes
				return;
			}

			if (cboScenario.SelectedIndex >= 0  && Analysis.Scenarios.Count > 0)
            {
				_ChartMode = (ecv_ChartMode)((ComboItem)cboScenario.SelectedItem).Value;
                if (_ChartMode == ecv_ChartMode.ActiveScenario)
                {
					try
					{
						_Scenario = Analysis.Scenarios[Analysis.ActiveMapName];
					}
					catch
					{
						_Scenario = Analysis.Scenarios.BaseScenario;
					}
                }
                else if (_ChartMode == ecv_ChartMode.Scenario)
                {
					_Scenario = Analysis.Scenarios[cboScenario.Text];
                }

				SetModes();
            }
			// The tooltip repeats the full text, which a clamped combo may cut off.
			ToolTips.SetToolTip(cboScenario, cboScenario.Text);
		}

		/// <summary>
		/// Value 0 shows the start. Otherwise it walks the rows with the same 85% rule as
		/// LayoutRows until it has counted Value page breaks; the row where the last break fell
		/// goes to the top. Example from LayoutRows: value 1 stops at the third row, so the panel
		/// moves to -308. At value 2 (= _ScrollMax) it stops at the fifth row (top 616); 766-616
		/// fits in the 400-pixel view, so the panel moves to -616. With no rows, the panel is
		/// shifted to show its end.
		/// </summary>
		private void ChartVScroll_ValueChanged(object sender, System.EventArgs e)
		{
			try
			{
				if (ChartVScroll.Value == 0)
				{
					// Show top and done.
					pnlCharts.Top = 0;
				}
				else
				{
					CVChartRow row = null;
					float maxHeight;
					int pixels;
					int pixCount;
					int cnt;

					maxHeight = pnlScroll.ClientSize.Height * _scrollMultiplier;
					pixCount = 0;
					pixels = 0;
					cnt = 0;

					// Determine the row we need to show at the top.
					for (cnt = 0; (pixCount < ChartVScroll.Value && cnt < _Rows.Count); cnt++)
					{
						row = (CVChartRow)_Rows[cnt];
						if (row.Bottom - pixels > maxHeight)
						{
							pixels = row.Top;
							pixCount++;
						}
					}
					// Show the row at the top.
					if (row == null)
					{
						pnlCharts.Top = -(pnlCharts.Height - pnlScroll.Height);
					}
					else
					{
						// If this is the last scroll value, then make sure all
						// of the rows are visible, if possible.
						if (ChartVScroll.Value == _ScrollMax)
						{
							CVChartRow last = (CVChartRow)_Rows[_Rows.Count - 1];
							// At the last page, moves forward one row at a time while the
							// remaining rows are taller than the view.
							while ((last.Bottom - row.Top) > pnlScroll.ClientSize.Height && cnt < _Rows.Count)
							{
								row = (CVChartRow)_Rows[cnt];
								cnt++;
							}

						}
						pnlCharts.Top = -row.Top;
					}
				}
			}
			catch (Exception ex)
			{
				RenmeLix.BasicUI.CVError.ShowError(this, ex.Message, ex.StackTrace);
			}
		}

		/// <summary>
		/// Horizontal twin of ChartVScroll_ValueChanged: it counts page breaks on right edges
		/// against 85% of the view width and shifts pnlCharts left instead of up.
		/// </summary>
		private void ChartHScroll_ValueChanged(object sender, System.EventArgs e)
		{
			try
			{
				if (ChartHScroll.Value == 0)
				{
					// Show top and done.
					pnlCharts.Left = 0;
				}
				else
				{
					CVChartRow row = null;
					float maxWidth;
					int pixels;
					int pixCount;
					int cnt;

					maxWidth = pnlScroll.ClientSize.Width * _scrollMultiplier;
					pixCount = 0;
					pixels = 0;
					cnt = 0;

					// Determine the row we need to show at the left.
					for (cnt = 0; (pixCount < ChartHScroll.Value && cnt < _Rows.Count); cnt++)
					{
						row = (CVChartRow)_Rows[cnt];
						if (row.Right - pixels > maxWidth)
						{
							pixels = row.Left;
							pixCount++;
						}
					}
					// Show the row at the left.
					if (row == null)
					{
						pnlCharts.Left = -(pnlCharts.Width - pnlScroll.Width);
					}
					else
					{
						// If this is the last scroll value, then make sure all
						// of the rows are visible, if possible.
						if (ChartHScroll.Value == _ScrollMax)
						{
							CVChartRow last = (CVChartRow)_Rows[_Rows.Count - 1];
							while ((last.Right - row.Left) > pnlScroll.ClientSize.Width && cnt < _Rows.Count)
							{
								row = (CVChartRow)_Rows[cnt];
								cnt++;
							}

						}
						pnlCharts.Left = -row.Left;
					}
				}
			}
			catch (Exception ex)
			{
				RenmeLix.BasicUI.CVError.ShowError(this, ex.Message, ex.StackTrace);
			}
		}

		/// <summary>
		/// Moves event subscriptions from the old analysis to the new one, enables the toolbar, and
		/// reloads charts and state.
		/// </summary>
		private void _AppMan_AnalysisLoaded(object sender, AnalysisEventArgs e)
		{
			RemoveAnalysisHandlers();
			this._Analysis = e.Analysis;
			AddAnalysisHandlers();
			this.btnChartOptions.Enabled = true;
			this.btnOrganize.Enabled = true;
			ShowCharts();
		}

		/// <summary>
		/// Disposes all rows and replaces pnlCharts with a fresh empty panel inside pnlScroll. It
		/// then empties the combo and drops every reference tied to the closed analysis; the next
		/// layout resizes the new panel.
		/// </summary>
		private void _AppMan_AnalysisClosed(object sender)
		{
			ClearCharts();
			pnlCharts.Controls.Clear();
			pnlScroll.Controls.Clear();
			pnlCharts.Dispose();
			pnlCharts = new System.Windows.Forms.Panel();
			pnlCharts.Location = new System.Drawing.Point(0, 0);
			pnlCharts.Size = new System.Drawing.Size(pnlScroll.Width, pnlScroll.Height);
			pnlCharts.Name = "pnlCharts";
			pnlCharts.Size = new System.Drawing.Size(232, 328);
			pnlCharts.TabIndex = 1;
			pnlScroll.Controls.Add(this.pnlCharts);
			cboScenario.Items.Clear();

			_Analysis = null;
			_Scenario = null;
			_Assumption = null;
			_Indicator = null;
			_attribute = null;
		}

		/// <summary>
		/// For scenario renames, each combo item from index 3 onward whose text equals the old name
		/// is replaced by an item with the new name.
		/// </summary>
		private void _AnalysisEvents_ComponentRenamed(System.Object sender, ComponentRenamedEventArgs e)
		{
			int cnt = 0;
			if (e.ComponentType == ecv_ComponentType.Scenario)
			{
				cnt = 3;
				for (; cnt < cboScenario.Items.Count; cnt++)
				{
					if (Convert.ToString(cboScenario.Items[cnt]) == e.OldName)
					{
						cboScenario.Items[cnt] = new ComboItem(ecv_ChartMode.Scenario, e.Scenario.Name);
					}
				}
			}
		}

		/// <summary>
		/// Form-manager handlers are removed while _FormsMgr is still set, because unsubscribing
		/// from configuration reads it.
		/// </summary>
		private void _FormsMgr_ExtensionClosing()
		{
			RemoveFormsMgrHandlers();
			this._FormsMgr = null;

			RemoveExtensionHandlers();
			this._Extension = null;
		}

		/// <summary>
		/// Relabels the first item with the new map name. When active mode is selected and the
		/// items contain that name, the rows switch to that scenario; a failed lookup is ignored.
		/// </summary>
		private void _AnalysisEvents_ActiveMapChanged(string sCurrentMapName, string sLastMapName)
		{
			cboScenario.Items[0] = new ComboItem(ecv_ChartMode.ActiveScenario, CVResourceLoader.CreateString("str_activecomboitem", sCurrentMapName));
			if (cboScenario.SelectedIndex == 0 && cboScenario.Items.Contains(sCurrentMapName))
			{
				try
				{
					_Scenario = Analysis.Scenarios[sCurrentMapName];
					SetScenarios();
				}
				catch
				{ }
			}
		}

		/// <summary>
		/// New charts are appended as rows and laid out; a new scenario reassigns the current
		/// scenario to rows and rebuilds the combo list.
		/// </summary>
		private void _AnalysisEvents_ComponentAdded(System.Object sender, ComponentEventArgs e)
		{
			if (e.Component.ComponentType == ecv_ComponentType.Chart)
			{
				AddChart((ICVChart)e.Component);
				LayoutRows();
				btnChartOptions.Enabled = _Rows.Count > 0;
			}
			else if (e.Component.ComponentType == ecv_ComponentType.Scenario)
			{
				SetScenarios();
				PopulateScenarios();
			}
		}

		/// <summary>
		/// For a removed scenario that affects what is shown (either all-scenario view, or the
		/// single scenario currently displayed), the current scenario is reselected through the
		/// first combo item. If that item is already selected, the handler is called directly
		/// because setting the same index raises no event; otherwise only the rows' scenario is
		/// refreshed. The combo list is rebuilt in every scenario case.
		/// </summary>
		private void _AnalysisEvents_ComponentRemoved(System.Object sender, ComponentEventArgs e)
		{
			if (e.Component.ComponentType == ecv_ComponentType.Chart)
			{
				RemoveChart((ICVChart)e.Component);
			}
			else if (e.Component.ComponentType == ecv_ComponentType.Scenario)
			{
				if ((_ChartMode == ecv_ChartMode.AllByItem) ||
					(_ChartMode == ecv_ChartMode.AllByScenario) ||
					((_ChartMode == ecv_ChartMode.ActiveScenario || _ChartMode == ecv_ChartMode.Scenario) && _Scenario == e.Scenario))
				{
					if (_Scenario == e.Scenario)
					{
						if (cboScenario.SelectedIndex == 0)
						{
							cboScenario_SelectedIndexChanged(cboScenario, System.EventArgs.Empty);
						}
						else
						{
							cboScenario.SelectedIndex = 0;
						}
					}
					else
					{
						SetScenarios();
					}
				}
				PopulateScenarios();
			}
		}

		/// <summary>
		/// A changed scenario refreshes the combo list; the selection handler is suppressed unless
		/// the change hits the scenario shown in single-scenario mode, in which case the rows are
		/// rebuilt too.
		/// </summary>
		private void _Analysis_ComponentChanged(System.Object sender, ComponentEventArgs e)
		{
			if (e.ComponentType == ecv_ComponentType.Scenario)
			{
				ICVScenario affectedScenario = e.Scenario;
				if ((_Scenario != affectedScenario) || _ChartMode != ecv_ChartMode.Scenario)
				{
					_ignoreScenario = true;
				}

				PopulateScenarios();

				_ignoreScenario = false;
			}
		}


		#region ICVWindow interface

		/// <summary>
		/// Stores the forms manager and extension without subscribing to their events.
		/// </summary>
		public void ExtensionLoaded(ICVApplication ext)
		{
			_FormsMgr = ext.FormsManager;
			_Extension = ext;
		}

		public void ExtensionUnloaded(ICVApplication ext)
		{
		}

        private void btnChartOptions_Click(object sender, EventArgs e)
        {
			this.Focus();
        }
		#endregion


		#region ICVDockableWindowContent interface
		/// <summary>
		/// Identifies this content as the Charts form; ShowRowsInNewWindows and SaveState query the
		/// forms manager with the same value.
		/// </summary>
		public ecv_Form CVFormType
		{
			get { return ecv_Form.Charts; }
		}

		/// <summary>
		/// Frameworks parent window visibility has changed
		/// </summary>
		/// <param name="visible">Parent frameworks visibility</param>
		public void ParentVisibilityChanged(bool visible)
		{
		}
		#endregion
	}
}
