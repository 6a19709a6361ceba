/*
 * Shows the scenarios of one analysis in a CVDataGridView and lets the user create, edit, delete
 * and reorder them. The constructor hooks grid events, the analysis's component and closing
 * events, the extension's AnalysisLoaded and the forms manager's AnalysisClosed; then
 * InitializeComponent builds the controls and Initialize binds the grid to Analysis.Scenarios.
 * Button handlers change the model through the public static methods, and the analysis component
 * handlers add, update or remove the matching grid rows. Selection and item-count changes decide
 * which buttons are enabled. Dispose and _FormsMgr_AnalysisClosed unhook the handlers and drop the
 * references.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.Utility;
using System.ComponentModel;
using System.Resources;


namespace RenmeLix.AnalysisUI
{
	public class ScenariosGrid : System.Windows.Forms.Form
	{
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Created in the constructor and placed inside pnlGrid by Initialize, docked to fill it.
		/// </summary>
		private CVDataGridView _Grid = null;

		/// <summary>
		/// Set from the forms manager; replaced by _AppMgr_AnalysisLoaded and cleared on dispose or
		/// when the analysis closes.
		/// </summary>
		private ICVAnalysis _Analysis = null;
		private ICVApplication _Extension = null;
		private ICVFormsManager _FormsMgr = null;
		#region Public Properties

		/// <summary>
		/// With no access modifier this property is private; it reads _Analysis, so it follows
		/// whichever analysis was loaded last and is null after the form is torn down.
		/// </summary>
		ICVAnalysis Analysis
		{
			get
			{
				return this._Analysis;
			}
		}	

		#endregion


		#region Windows Form Designer generated code

		internal System.Windows.Forms.Button btnHelp;    
		internal System.Windows.Forms.Label lblScreenTitle;
		internal System.Windows.Forms.Button btnDelete;
		internal System.Windows.Forms.Button btnNew;
		internal System.Windows.Forms.Button btnRename;
		internal System.Windows.Forms.ToolTip ToolTip1;
		internal System.Windows.Forms.PictureBox pctLogo;
		internal System.Windows.Forms.PictureBox pctGridType;
		internal System.Windows.Forms.Panel pnlGrid;
		internal System.Windows.Forms.StatusBar Status;
		internal System.Windows.Forms.StatusBarPanel pnlItemCount;
		internal System.Windows.Forms.Button btnMoveUp;
		internal System.Windows.Forms.Button btnMoveDown;

		private System.Drawing.Size _GridMargin = new System.Drawing.Size(10,10);
	
		#endregion

		#region Constructor

		/// <summary>
		/// The fields must be set before Initialize runs, because Initialize reads
		/// _FormsMgr.AppWindowHandle and Analysis.Scenarios and uses _Grid; a null formsmgr throws
		/// on the first line.
		/// </summary>
		public ScenariosGrid(ICVFormsManager formsmgr) : base()
		{
			this._Analysis = formsmgr.Analysis;
			this._Extension = formsmgr.Extension;
			this._FormsMgr = formsmgr;

			this._Grid = new CVDataGridView();
			this._Grid.SelectionChanged += new EventHandler(_Grid_SelectionChanged);
			this._Grid.ItemDoubleClick += new CVDataGridView.ItemDoubleClickEventHandler(_Grid_ItemDoubleClick);
			this._Grid.ItemCountChanged += new CVDataGridView.ItemCountChangedEventHandler(_Grid_ItemCountChanged);
			this._Analysis.ComponentAdded += new ComponentAddedEventHandler(_Analysis_ComponentAdded);
			this._Analysis.ComponentChanged += new ComponentChangedEventHandler(_Analysis_ComponentChanged);
			this._Analysis.ComponentRemoved += new ComponentRemovedEventHandler(_Analysis_ComponentRemoved);
			this._Analysis.ComponentRenamed += new ComponentRenamedEventHandler(_Analysis_ComponentRenamed);
			this._Extension.AnalysisLoaded += new AnalysisLoadedEventHandler(this._AppMgr_AnalysisLoaded);
			this._Analysis.AnalysisClosing += new AnalysisClosingEventHandler(this._AppMan_AnalysisClosing);
			this._FormsMgr.AnalysisClosed += new AnalysisClosedEventHandler(this._FormsMgr_AnalysisClosed);
	
			
			InitializeComponent();
			Initialize();
		}

		#endregion
		

		#region Dispose

		/// <summary>
		/// Each source is unhooked only while its reference is still set; _FormsMgr_AnalysisClosed
		/// clears _Analysis, _Extension and _FormsMgr, and after that this method skips those
		/// three. Removing with new delegate instances works because delegates compare by target
		/// and method.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (this._Grid != null)
			{
				this._Grid.SelectionChanged -= new EventHandler(_Grid_SelectionChanged);
				this._Grid.ItemDoubleClick -= new CVDataGridView.ItemDoubleClickEventHandler(_Grid_ItemDoubleClick);
				this._Grid.ItemCountChanged -= new CVDataGridView.ItemCountChangedEventHandler(_Grid_ItemCountChanged);
				this._Grid.Dispose();
				this._Grid = null;
			}
				
			if (this._Analysis != null)
			{
				_Analysis.ComponentAdded -= new ComponentAddedEventHandler(_Analysis_ComponentAdded);
				_Analysis.ComponentChanged -= new ComponentChangedEventHandler(_Analysis_ComponentChanged);
				_Analysis.ComponentRemoved -= new ComponentRemovedEventHandler(_Analysis_ComponentRemoved);
				_Analysis.ComponentRenamed -= new ComponentRenamedEventHandler(_Analysis_ComponentRenamed);
				this._Analysis.AnalysisClosing -= new AnalysisClosingEventHandler(this._AppMan_AnalysisClosing);
				this._Analysis = null;
			}
			if (this._Extension != null)
			{
				this._Extension.AnalysisLoaded -= new AnalysisLoadedEventHandler(this._AppMgr_AnalysisLoaded);

				this._Extension = null;
			}
			if (this._FormsMgr != null)
			{	
				this._FormsMgr.AnalysisClosed -= new AnalysisClosedEventHandler(this._FormsMgr_AnalysisClosed);

				this._FormsMgr = null;
			}
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#endregion

		#region Windows Form Designer generated code
		/// <summary>
		/// The rename, delete and move buttons start disabled and are enabled later by the
		/// selection handlers; the resource images set here are replaced with loaded bitmaps in
		/// Initialize.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ScenariosGrid));
			this.btnHelp = new System.Windows.Forms.Button();
			this.lblScreenTitle = new System.Windows.Forms.Label();
			this.btnRename = new System.Windows.Forms.Button();
			this.btnDelete = new System.Windows.Forms.Button();
			this.btnNew = new System.Windows.Forms.Button();
			this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.pctLogo = new System.Windows.Forms.PictureBox();
			this.pctGridType = new System.Windows.Forms.PictureBox();
			this.pnlGrid = new System.Windows.Forms.Panel();
			this.Status = new System.Windows.Forms.StatusBar();
			this.pnlItemCount = new System.Windows.Forms.StatusBarPanel();
			this.btnMoveUp = new System.Windows.Forms.Button();
			this.btnMoveDown = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.pnlItemCount)).BeginInit();
			this.SuspendLayout();
			// 
			// btnHelp
			// 
			this.btnHelp.BackColor = System.Drawing.SystemColors.Control;
			this.btnHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
			this.btnHelp.Location = new System.Drawing.Point(198, 32);
			this.btnHelp.Name = "btnHelp";
			this.btnHelp.Size = new System.Drawing.Size(28, 28);
			this.btnHelp.TabIndex = 0x5;
			// 
			// lblScreenTitle
			// 
			this.lblScreenTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblScreenTitle.ForeColor = System.Drawing.Color.Gray;
			this.lblScreenTitle.Location = new System.Drawing.Point(38, 6);
			this.lblScreenTitle.Name = "lblScreenTitle";
			this.lblScreenTitle.Size = new System.Drawing.Size(482, 22);
			this.lblScreenTitle.TabIndex = 0x0;
			this.lblScreenTitle.Text = "Scenarios in [Analysis Name]";
			// 
			// btnRename
			// 
			this.btnRename.BackColor = System.Drawing.SystemColors.Control;
			this.btnRename.Enabled = false;
			this.btnRename.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnRename.Image = ((System.Drawing.Image)(resources.GetObject("btnRename.Image")));
			this.btnRename.Location = new System.Drawing.Point(70, 32);
			this.btnRename.Name = "btnRename";
			this.btnRename.Size = new System.Drawing.Size(28, 28);
			this.btnRename.TabIndex = 0x2;
			// 
			// btnDelete
			// 
			this.btnDelete.BackColor = System.Drawing.SystemColors.Control;
			this.btnDelete.Enabled = false;
			this.btnDelete.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnDelete.Image = ((System.Drawing.Image)(resources.GetObject("btnDelete.Image")));
			this.btnDelete.Location = new System.Drawing.Point(166, 32);
			this.btnDelete.Name = "btnDelete";
			this.btnDelete.Size = new System.Drawing.Size(28, 28);
			this.btnDelete.TabIndex = 0x3;
			// 
			// btnNew
			// 
			this.btnNew.BackColor = System.Drawing.SystemColors.Control;
			this.btnNew.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnNew.Image = ((System.Drawing.Image)(resources.GetObject("btnNew.Image")));
			this.btnNew.Location = new System.Drawing.Point(38, 32);
			this.btnNew.Name = "btnNew";
			this.btnNew.Size = new System.Drawing.Size(28, 28);
			this.btnNew.TabIndex = 0x1;
			// 
			// pctLogo
			// 
			this.pctLogo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.pctLogo.Image = ((System.Drawing.Image)(resources.GetObject("pctLogo.Image")));
			this.pctLogo.Location = new System.Drawing.Point(484, 0);
			this.pctLogo.Name = "pctLogo";
			this.pctLogo.Size = new System.Drawing.Size(45, 45);
			this.pctLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pctLogo.TabIndex = 12;
			this.pctLogo.TabStop = false;
			// 
			// pctGridType
			// 
			this.pctGridType.Image = ((System.Drawing.Image)(resources.GetObject("pctGridType.Image")));
			this.pctGridType.Location = new System.Drawing.Point(2, 2);
			this.pctGridType.Name = "pctGridType";
			this.pctGridType.Size = new System.Drawing.Size(32, 32);
			this.pctGridType.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pctGridType.TabIndex = 13;
			this.pctGridType.TabStop = false;
			// 
			// pnlGrid
			// 
			this.pnlGrid.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.pnlGrid.Location = new System.Drawing.Point(10, 64);
			this.pnlGrid.Name = "pnlGrid";
			this.pnlGrid.Size = new System.Drawing.Size(508, 284);
			this.pnlGrid.TabIndex = 14;
			// 
			// Status
			// 
			this.Status.Location = new System.Drawing.Point(0, 356);
			this.Status.Name = "Status";
			this.Status.Panels.AddRange(new System.Windows.Forms.StatusBarPanel[] {
            this.pnlItemCount});
			this.Status.ShowPanels = true;
			this.Status.Size = new System.Drawing.Size(528, 22);
			this.Status.TabIndex = 15;
			// 
			// pnlItemCount
			// 
			this.pnlItemCount.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring;
			this.pnlItemCount.Text = "0 Items";
			this.pnlItemCount.Width = 512;
			// 
			// btnMoveUp
			// 
			this.btnMoveUp.BackColor = System.Drawing.SystemColors.Control;
			this.btnMoveUp.Enabled = false;
			this.btnMoveUp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnMoveUp.Image = ((System.Drawing.Image)(resources.GetObject("btnMoveUp.Image")));
			this.btnMoveUp.Location = new System.Drawing.Point(102, 32);
			this.btnMoveUp.Name = "btnMoveUp";
			this.btnMoveUp.Size = new System.Drawing.Size(28, 28);
			this.btnMoveUp.TabIndex = 0x10;
			// 
			// btnMoveDown
			// 
			this.btnMoveDown.BackColor = System.Drawing.SystemColors.Control;
			this.btnMoveDown.Enabled = false;
			this.btnMoveDown.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnMoveDown.Image = ((System.Drawing.Image)(resources.GetObject("btnMoveDown.Image")));
			this.btnMoveDown.Location = new System.Drawing.Point(134, 32);
			this.btnMoveDown.Name = "btnMoveDown";
			this.btnMoveDown.Size = new System.Drawing.Size(28, 28);
			this.btnMoveDown.TabIndex = 0x11;
			// 
			// ScenariosGrid
			// 
			this.AcceptButton = this.btnNew;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.BackColor = System.Drawing.SystemColors.ControlLightLight;
			this.ClientSize = new System.Drawing.Size(528, 378);
			this.Controls.Add(this.btnMoveUp);
			this.Controls.Add(this.btnMoveDown);
			this.Controls.Add(this.Status);
			this.Controls.Add(this.pnlGrid);
			this.Controls.Add(this.pctGridType);
			this.Controls.Add(this.pctLogo);
			this.Controls.Add(this.btnRename);
			this.Controls.Add(this.btnDelete);
			this.Controls.Add(this.btnNew);
			this.Controls.Add(this.lblScreenTitle);
			this.Controls.Add(this.btnHelp);
			this.MaximizeBox = false;
			this.MinimumSize = new System.Drawing.Size(432, 250);
			this.Name = "ScenariosGrid";
			this.Text = "Scenarios in [Analysis Name]";
			((System.ComponentModel.ISupportInitialize)(this.pnlItemCount)).EndInit();
			this.ResumeLayout(false);
			this.btnNew.Click += new EventHandler(this.btnNew_Click);
			this.btnRename.Click += new EventHandler(this.btnRename_Click);
			this.btnMoveUp.Click += new EventHandler(this.btnMoveUp_Click);
			this.btnMoveDown.Click += new EventHandler(this.btnMoveDown_Click);
			this.btnDelete.Click += new EventHandler(this.btnDelete_Click);
			this.btnHelp.Click += new EventHandler(this.btnHelp_Click);
			this.Resize += new EventHandler(this.Base_Resize);
		}
		#endregion

		#region Private Methods

		/***************************************************************/
		/// <summary>
		/// Initialize our visual members now that this specific instance is fully created, but not shown..
		/// </summary>
		private void Initialize( )
		{
			// Layout stays suspended while the owner, icon, colours, grid, images, titles and
			// tooltips are applied, and resumes once at the end.
			this.SuspendLayout();
			GUIHelper.SetOwnerWindow(this, this._FormsMgr.AppWindowHandle);
			this.Icon = CVResourceLoader.LoadIcon("CV.ico");
			this.BackColor = CVResourceLoader.GetColor("formbg");
			
			//Grid..
			this._Grid.DataType=ecv_ComponentType.Scenario;
			// With single selection, SelectedItemIndex names the one row the move buttons act on.
			this._Grid.MultiSelect=false;
			this._Grid.TabStop=true;
			this._Grid.TabIndex=0;
			// This first binding happens before the form loads; OnLoad binds again through
			// ShowScenarios.
			this._Grid.Data=this.Analysis.Scenarios;

			this._Grid.Dock=System.Windows.Forms.DockStyle.Fill;
			this.pnlGrid.Controls.Add(this._Grid);	

			//Icons..
			this.pctLogo.Image=(Image)CVResourceLoader.LoadBitmap("45x45.gif");
			this.pctGridType.Image=(Image)CVResourceLoader.LoadBitmap("Scenarios-32.gif");
			this.btnNew.Image=(Image)CVResourceLoader.LoadBitmap("New-16.gif");
			this.btnRename.Image=(Image)CVResourceLoader.LoadBitmap("Properties-16.gif");
			this.btnMoveUp.Image=(Image)CVResourceLoader.LoadBitmap("ArrowUp-16.gif");
			this.btnMoveDown.Image=(Image)CVResourceLoader.LoadBitmap("ArrowDown-16.gif");
			this.btnDelete.Image=(Image)CVResourceLoader.LoadBitmap("Delete-16.gif");
			this.btnHelp.Image=(Image)CVResourceLoader.LoadBitmap("Help-16.gif");
			
			//Labels..
			this.Text=CVResourceLoader.CreateString("title_scenariosdash", this.Analysis.Name);
			// The window caption and the heading label are built from different resource keys,
			// both filled with the analysis name.
			this.lblScreenTitle.Text=CVResourceLoader.CreateString("title_scenariosin", this.Analysis.Name);

			// APPLY the tooltips..
			this.ToolTip1.SetToolTip(this.btnHelp,CVResourceLoader.LoadString("tip_help"));
			this.ToolTip1.SetToolTip(this.btnNew,CVResourceLoader.LoadString("tip_newscenario") );
			this.ToolTip1.SetToolTip(this.btnRename,CVResourceLoader.LoadString("tip_properties"));
			this.ToolTip1.SetToolTip(this.btnDelete,CVResourceLoader.LoadString("tip_delete"));
			this.ToolTip1.SetToolTip(this.btnMoveUp,CVResourceLoader.LoadString("tip_movescenarioup"));
			this.ToolTip1.SetToolTip(this.btnMoveDown,CVResourceLoader.LoadString("tip_movescenariodown"));

			this.ResumeLayout();
		}

		/// <summary>
		/// Runs on every resize and does nothing; pnlGrid's four-sided anchor already stretches the
		/// grid with the form.
		/// </summary>
		private void LayoutControls()
		{
			//do not do any anchoring
		}
		#endregion

		#region Public Static Methods

		/***************************************************************/
		/// <summary>
		/// Centralized create scenario. Provides the default creation behaviors in
		/// CV to be used whenever creating a scenario. If you do not pass in a name,
		/// a unique default scenario name is used.
		/// </summary>
		public static void NewScenario(ICVAnalysis analysis)
		{
			// The empty name selects the default-naming path in the overload below.
			NewScenario(analysis,"");
		}

		/// <summary>
		/// New Scenario with name..
		/// </summary>
		/// <param name="sName"></param>
		public static void NewScenario(ICVAnalysis analysis, string sName)
		{
			// Names of the map's data frames, used to keep a default scenario name distinct from
			// them.
			System.Collections.ArrayList frames = ArcHelper.GetDataFrames(analysis);

			// Only the empty string selects a default name; any other name is passed on as given,
			// without the data-frame check.
			if (sName == "")
			{
				sName = CVResourceLoader.LoadString("str_newscenario");
				sName = analysis.Scenarios.GetValidName(sName);

				//skip names already used by a data frame
				while (frames.Contains(sName))
				{
					// Appending a number and re-validating against existing scenarios repeats
					// until the result matches no data frame name, so the final name clears both
					// sets of names.
					sName = StringMod.AppendNumber(sName);
					sName = analysis.Scenarios.GetValidName(sName);
				}
			}
			analysis.Scenarios.NewScenario(sName, true);
		}


		/// <summary>
		/// Opens a modal dialog owned by the application window and returns only when it closes.
		/// </summary>
		public static void EditScenario(ICVScenario scenario, ICVFormsManager formsmgr)
		{
			EditScenario newscenario = new EditScenario(scenario.Analysis);
			newscenario.ScenarioName = scenario.Name;
			newscenario.ShowDialog(formsmgr.AppWindow);
		}

		public static void EditScenario(ICVFormsManager formsmgr, string sName)
		{
			EditScenario(formsmgr.Analysis.Scenarios[sName], formsmgr);
		}

		public static void DeleteScenario(ICVScenario scenario)
		{
			// The grid row is not removed here; _Analysis_ComponentRemoved does that for a
			// scenario component.
			scenario.Analysis.Scenarios.DeleteScenario(scenario.Name, true);
			GUIHelper.SetArcMapForeground();
		}

		public static void DeleteScenario(ICVAnalysis analysis, string sName)
		{
			DeleteScenario(analysis.Scenarios[sName]);
		}

		public static void MoveScenarioUp(ICVAnalysis analysis, string sName)
		{
			int index = analysis.Scenarios.IndexOf(sName);
			// Index 0 (already first) and -1 (name not found) leave the order alone; for example
			// index 2 becomes 1.
			if (index > 0)
			{
				analysis.Scenarios.SetIndex(sName, index-1);
				// The change event lets subscribers such as _Analysis_ComponentChanged refresh the
				// moved scenario.
				analysis.RaiseComponentChanged(new ComponentEventArgs(analysis.Scenarios[sName]));
			}
		}

		public static void MoveScenarioDown(ICVAnalysis analysis, string sName)
		{
			int index = analysis.Scenarios.IndexOf(sName);
			// With 4 scenarios, index 3 is last and nothing moves, while index 1 moves to 2; -1
			// (not found) is also ignored.
			if (index > -1 && index < analysis.Scenarios.Count - 1)
			{
				analysis.Scenarios.SetIndex(sName, index+1);
				analysis.RaiseComponentChanged(new ComponentEventArgs(analysis.Scenarios[sName]));
			}
		}

		#endregion

		#region Event Handling

		private void OnHelp(int iTopic)
		{
			CVHtmlHelper.DisplayTopic(iTopic);
		}

		private void OnClose()
		{
			this.Close();
		}

		private void ShowScenarios()
		{
			this._Grid.Data = this.Analysis.Scenarios;
			if (this._Grid.ItemCount > 0)
			{
				// Row 0 is selected only when the grid has rows, so an empty analysis leaves
				// nothing selected.
				this._Grid.SelectedItemIndex = 0;
			}		    
		}

		private void EnableButtons()
		{
			int nIndex = this._Grid.SelectedItemIndex;
			// With 3 rows: index 0 enables down only, index 2 enables up only, index 1 enables
			// both, and -1 (no selection) disables both.
			if (nIndex >= 0 && nIndex < this._Grid.ItemCount - 1)
			{
				this.btnMoveDown.Enabled = true;
			}
			else
			{
				this.btnMoveDown.Enabled = false;
			}
			if (nIndex > 0)
			{
				this.btnMoveUp.Enabled = true;
			}
			else
			{
				this.btnMoveUp.Enabled = false;
			}
		}

		protected override void OnClosed(EventArgs e)
		{
			base.OnClosed(e);
		}

		protected override void OnClosing(System.ComponentModel.CancelEventArgs e)
		{
			// The owner link set in Initialize is cleared before the base closing logic runs.
			GUIHelper.ClearOwner(this);
			base.OnClosing(e);
		}
		
		private void btnNew_Click(object sender, System.EventArgs e)
		{
			//make the new scenario name unique before creating it
			RenmeLix.AnalysisUI.ScenariosGrid.NewScenario(this.Analysis);
		}

		private void btnRename_Click(object sender, System.EventArgs e)
		{
			// MaintainSelection stays true across the whole modal edit and is reset after the
			// dialog returns, so grid updates raised while it is open happen with it set.
			this._Grid.MaintainSelection = true;
			if (this._Grid.SelectedItem is ICVScenario)
			{
				RenmeLix.AnalysisUI.ScenariosGrid.EditScenario((ICVScenario)this._Grid.SelectedItem, this._FormsMgr);
			}
			this._Grid.MaintainSelection = false;  
		}

		private void btnMoveUp_Click(object sender, System.EventArgs e)
		{
			// The button is enabled only when SelectedItemIndex > 0, so a selected item is
			// expected here. The model moves first; its ComponentChanged updates the row, and
			// MoveItem below then moves the row itself.
			RenmeLix.AnalysisUI.ScenariosGrid.MoveScenarioUp(this.Analysis, this._Grid.SelectedItem.Name);
			//Can't use this.Analysis.Scenarios.SetIndex as that does not fire the OnComponentChanged event
			this._Grid.MaintainSelection = true;
			this._Grid.MoveItem(this._Grid.SelectedItemIndex, this._Grid.SelectedItemIndex - 1);
			this._Grid.MaintainSelection = false;
		}

		private void btnMoveDown_Click(object sender, System.EventArgs e)
		{
			RenmeLix.AnalysisUI.ScenariosGrid.MoveScenarioDown(this.Analysis, this._Grid.SelectedItem.Name);
			//Can't use this.Analysis.Scenarios.SetIndex as that does not fire the OnComponentChanged event
			this._Grid.MaintainSelection = true;
			// The grid row moves one place down to match the order just set in the model.
			this._Grid.MoveItem(this._Grid.SelectedItemIndex, this._Grid.SelectedItemIndex + 1);
			this._Grid.MaintainSelection = false;
		}

		private void btnDelete_Click(object sender, EventArgs e)
		{
			// The type check skips the call when nothing or a non-scenario item is selected.
			if (this._Grid.SelectedItem is ICVScenario)
			{
				RenmeLix.AnalysisUI.ScenariosGrid.DeleteScenario((ICVScenario)this._Grid.SelectedItem);
			}
		}

		private void btnClose_Click(object sender, System.EventArgs e)
		{
			OnClose();
		}

		private void btnHelp_Click(object sender, System.EventArgs e)
		{
			OnHelp(136);
		}

		private void _Grid_ItemDoubleClick(object sender, CVDataGridView.ItemEventArgs e)
		{
			if (e.Item is ICVScenario)
			{
				this._Grid.MaintainSelection = true;
				RenmeLix.AnalysisUI.ScenariosGrid.EditScenario((ICVScenario)e.Item, this._FormsMgr);
				this._Grid.MaintainSelection = false;
			}
		}

		private void _Grid_SelectionChanged(object sender, EventArgs e)
		{
			// Delete is allowed for any selection, rename only for exactly one item.
			this.btnDelete.Enabled = this._Grid.SelectedItems.Count > 0;
			this.btnRename.Enabled = this._Grid.SelectedItems.Count == 1;
			this.EnableButtons();
		}

		// Window event handlers
		//********
		#region Window

		protected void Base_Resize(object sender, System.EventArgs e)
		{
			this.LayoutControls();
		}


		protected override void OnLoad(EventArgs e)
		{
			// Binding happens before base.OnLoad, so the grid holds the scenarios by the time Load
			// subscribers run.
			this.ShowScenarios();
			base.OnLoad(e);
		}
		#endregion
	
		// Grid Event Handlers
		//********	
		#region Grid
		private void _Grid_ItemCountChanged(object sender, EventArgs e)
		{
			// The status text is rebuilt from the grid's count, and the move buttons are
			// re-evaluated because the last valid index depends on it.
			this.pnlItemCount.Text=CVResourceLoader.CreateString("str_itemcount",Convert.ToString(this._Grid.ItemCount));		
			this.EnableButtons();
		}
		#endregion

		//********
		#region Analysis events

		private void _Analysis_ComponentAdded(object sender, ComponentEventArgs e)
		{
			// Each analysis handler ignores components other than scenarios.
			if (e.ComponentType == ecv_ComponentType.Scenario)
			{
				this._Grid.AddDataItem(e.Component);
			}
		}
		private void _Analysis_ComponentChanged(object sender, ComponentEventArgs e)
		{
			if (e.ComponentType == ecv_ComponentType.Scenario)
			{
				this._Grid.UpdateComponent(e.Component);
			}
		}	
		private void _Analysis_ComponentRemoved(object sender, ComponentEventArgs e)
		{
			if (e.ComponentType == ecv_ComponentType.Scenario)
			{
				this._Grid.RemoveDataItem(e.Component);
			}
		}
		private void _Analysis_ComponentRenamed(object sender, ComponentRenamedEventArgs e)
		{
			if (e.ComponentType == ecv_ComponentType.Scenario)
			{
				// A rename refreshes the existing row the same way a change does.
				this._Grid.UpdateComponent(e.Component);
			}
		}
		#endregion

		//*******				
		#region AppMan

		private void _AppMgr_AnalysisLoaded(object sender, AnalysisEventArgs e)
		{
			// A newly loaded analysis replaces the reference, and the component handlers move
			// from the old one to the new one.
			if (this._Analysis != null)
			{
				this._Analysis.ComponentAdded -= new ComponentAddedEventHandler(_Analysis_ComponentAdded);
				this._Analysis.ComponentChanged -= new ComponentChangedEventHandler(_Analysis_ComponentChanged);
				this._Analysis.ComponentRemoved -= new ComponentRemovedEventHandler(_Analysis_ComponentRemoved);
				this._Analysis.ComponentRenamed -= new ComponentRenamedEventHandler(_Analysis_ComponentRenamed);
				this._Analysis.AnalysisClosing -= new AnalysisClosingEventHandler(this._AppMan_AnalysisClosing);
			}
			this._Analysis = e.Analysis;
			this._Analysis.ComponentAdded += new ComponentAddedEventHandler(_Analysis_ComponentAdded);
			this._Analysis.ComponentChanged += new ComponentChangedEventHandler(_Analysis_ComponentChanged);
			this._Analysis.ComponentRemoved += new ComponentRemovedEventHandler(_Analysis_ComponentRemoved);
			this._Analysis.ComponentRenamed += new ComponentRenamedEventHandler(_Analysis_ComponentRenamed);
			this._Analysis.AnalysisClosing += new AnalysisClosingEventHandler(this._AppMan_AnalysisClosing);
			// After a reload both the caption and the heading use "title_scenariosin", unlike
			// Initialize, which uses "title_scenariosdash" for the caption.
			this.Text=CVResourceLoader.CreateString("title_scenariosin", this.Analysis.Name);
			this.lblScreenTitle.Text = this.Text;
			// Rebinds the grid to the new analysis's scenarios and selects the first row if there
			// is one.
			this.ShowScenarios();
		}
		private void _AppMan_AnalysisClosing(object sender)
		{
			// Closing the analysis closes this form.
			this.OnClose();
		}

		#endregion	

		//*******
		private void _FormsMgr_AnalysisClosed(object sender)
		{
			// The form closes first; the grid is disposed but _Grid stays set, while the three
			// references are cleared, so a later Dispose still handles the grid but skips
			// unhooking the other sources.
			this.Close();
			if (this._Grid != null)
			{
				this._Grid.Dispose();
			}
			this._Analysis = null;
			this._Extension = null;
			this._FormsMgr = null;
		}	
		#endregion	
	}
}
