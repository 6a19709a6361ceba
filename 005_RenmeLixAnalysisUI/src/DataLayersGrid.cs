/*
 * Shows the current analysis's layers in a grid and lets the user add layers, remove them, open
 * their properties and get help. The constructor subscribes to events on the analysis, extension,
 * forms manager, grid and state objects, then builds the controls. OnLoad binds the grid to the
 * analysis's layers, sorts it and sets the button states. After that, analysis component events
 * update single rows, wrapped in MaintainSelection so the user's selection is kept. When another
 * analysis loads, the handlers move to it and OnLoad runs again; when the analysis closes, the
 * form closes. Static helpers decide whether each layer action is allowed and run it, so other
 * callers can use them without an instance of this form.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Resources;

using ESRI.ArcGIS.Geodatabase;

using RenmeLix.Analysis;
using RenmeLix.Utility;
using RenmeLix.BasicUI;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI
{
	/// <summary>
	/// Hosts one CVDataGridView inside pnlGrid and subscribes to several outside objects; Dispose
	/// removes each of those subscriptions, so any new subscription needs a matching removal there.
	/// </summary>
	public class DataLayersGrid : Form
	{
		//
		//	Interface objects and variables
		//
		private Size _GridMargin = new Size(10, 10);
		internal System.Windows.Forms.Button btnAdd;
		internal System.Windows.Forms.Button btnRemove;
		internal System.Windows.Forms.Button btnProperties;
		internal System.Windows.Forms.Label lblScreenTitle;
		internal System.Windows.Forms.Button btnHelp;
		internal System.Windows.Forms.ToolTip ToolTip1;
		internal System.Windows.Forms.PictureBox pctLogo;
		internal System.Windows.Forms.PictureBox pctGridType;
		internal System.Windows.Forms.Panel pnlGrid;
		internal System.Windows.Forms.StatusBar Status;
		internal System.Windows.Forms.StatusBarPanel pnlItemCount;

		/// <summary>
		/// Created in the constructor rather than by the designer; Initialize docks it into
		/// pnlGrid.
		/// </summary>
		private CVDataGridView _Grid;

		/// <summary>
		/// Replaced by _AppMan_AnalysisLoaded, so handlers must be unhooked from the old value
		/// before it is reassigned.
		/// </summary>
		private ICVAnalysis _Analysis;
		private ICVApplication _Extension;
		/// <summary>
		/// Comes from CVState.Instance() and may be null; if it is, editing-state changes never
		/// refresh the buttons.
		/// </summary>
		private CVState _State;
		private ICVFormsManager _FormsMgr;

		private bool _bLoaded;


		#region Construction and Destruction
		/// <summary>
		/// Order matters here. HookAnalysis dereferences _Analysis without a null check, so
		/// formsmgr.Analysis must be set. The grid must exist before Initialize adds it to pnlGrid.
		/// InitializeComponent must run before Initialize, because Initialize sets images and
		/// tooltips on the controls the designer creates.
		/// </summary>
		public DataLayersGrid(ICVFormsManager formsmgr)
	    {
		    _Analysis = formsmgr.Analysis;
		    HookAnalysis();
			_Extension = formsmgr.Extension;
				_Extension.AnalysisLoaded += _AppMan_AnalysisLoaded;
			_FormsMgr = formsmgr;
				_FormsMgr.AnalysisClosed += _FormsMgr_AnalysisClosed;

			_Grid = new CVDataGridView();
			_Grid.SelectionChanged += _Grid_SelectionChanged;
			_Grid.ItemDoubleClick += _Grid_ItemDoubleClick;
			_Grid.ItemCountChanged += _Grid_ItemCountChanged;
			_Grid.KeyDown += _Grid_KeyDown;

		    _State = CVState.Instance();
		    if (_State != null)
		    {
			    _State.ArcEditingEnabledChanged += _State_ArcEditingEnabledChanged;
		    }

			InitializeComponent();
			Initialize();
		}

		/// <summary>
		/// Only redraws the existing rows; the data is not rebound, and both map names are ignored.
		/// </summary>
		private void _Analysis_ActiveMapChanged(string CurrentMapName, string OldMapName)
		{
		    _Grid.Refresh();
		}

		/// <summary>
		/// Every subscription is removed whatever the value of disposing, so the outside objects
		/// stop referring to this form. Each field is then set to null, so a second call skips
		/// these blocks, and UnhookAnalysis checks for null itself.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
            UnhookAnalysis();
            _Analysis = null;

            if (_Extension != null)
            {
                _Extension.AnalysisLoaded -= _AppMan_AnalysisLoaded;
                _Extension = null;
            }
            if (_FormsMgr != null)
            {
                _FormsMgr.AnalysisClosed -= _FormsMgr_AnalysisClosed;
                _FormsMgr = null;
            }
            if (_Grid != null)
            {
                _Grid.SelectionChanged -= _Grid_SelectionChanged;
                _Grid.ItemDoubleClick -= _Grid_ItemDoubleClick;
                _Grid.ItemCountChanged -= _Grid_ItemCountChanged;
                _Grid.KeyDown -= _Grid_KeyDown;
                _Grid.Dispose();
                _Grid = null;
            }
            if (_State != null)
            {
                _State.ArcEditingEnabledChanged -= _State_ArcEditingEnabledChanged;
                _State = null;
            }

		    if( disposing )
			{
				// The container owns ToolTip1, which InitializeComponent creates with
				// this.components.
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		private System.ComponentModel.Container components = null;

		#endregion

		#region Windows Form Designer generated code
		//
		//	Required method for Designer support - do not modify
		//	the contents of this method with the code editor.
		//
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent() 
		{
			components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(DataLayersGrid));
			this.btnAdd = new System.Windows.Forms.Button();
			this.btnRemove = new System.Windows.Forms.Button();
			this.btnProperties = new System.Windows.Forms.Button();
			this.lblScreenTitle = new System.Windows.Forms.Label();
			this.btnHelp = new System.Windows.Forms.Button();
			this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.pctLogo = new System.Windows.Forms.PictureBox();
			this.pctGridType = new System.Windows.Forms.PictureBox();
			this.pnlGrid = new System.Windows.Forms.Panel();
			this.Status = new System.Windows.Forms.StatusBar();
			this.pnlItemCount = new System.Windows.Forms.StatusBarPanel();
			((System.ComponentModel.ISupportInitialize)(this.pnlItemCount)).BeginInit();
			this.SuspendLayout();
			// 
			// btnAdd
			// 
			this.btnAdd.BackColor = System.Drawing.SystemColors.Control;
			this.btnAdd.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnAdd.Image = ((System.Drawing.Image)(resources.GetObject("btnAdd.Image")));
			this.btnAdd.Location = new System.Drawing.Point(38, 32);
			this.btnAdd.Name = "btnAdd";
			this.btnAdd.Size = new System.Drawing.Size(28, 28);
			this.btnAdd.TabIndex = 1;
			this.ToolTip1.SetToolTip(this.btnAdd, "Add Data");
			this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
			// 
			// btnRemove
			// 
			this.btnRemove.BackColor = System.Drawing.SystemColors.Control;
			this.btnRemove.Enabled = false;
			this.btnRemove.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnRemove.Image = ((System.Drawing.Image)(resources.GetObject("btnRemove.Image")));
			this.btnRemove.Location = new System.Drawing.Point(102, 32);
			this.btnRemove.Name = "btnRemove";
			this.btnRemove.Size = new System.Drawing.Size(28, 28);
			this.btnRemove.TabIndex = 3;
			this.ToolTip1.SetToolTip(this.btnRemove, "Remove");
			this.btnRemove.Click += new System.EventHandler(this.btnRemove_Click);
			// 
			// btnProperties
			// 
			this.btnProperties.BackColor = System.Drawing.SystemColors.Control;
			this.btnProperties.Enabled = false;
			this.btnProperties.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnProperties.Image = ((System.Drawing.Image)(resources.GetObject("btnProperties.Image")));
			this.btnProperties.Location = new System.Drawing.Point(70, 32);
			this.btnProperties.Name = "btnProperties";
			this.btnProperties.Size = new System.Drawing.Size(28, 28);
			this.btnProperties.TabIndex = 2;
			this.ToolTip1.SetToolTip(this.btnProperties, "Properties");
			this.btnProperties.Click += new System.EventHandler(this.btnProperties_Click);
			// 
			// lblScreenTitle
			// 
			this.lblScreenTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblScreenTitle.ForeColor = System.Drawing.Color.Gray;
			this.lblScreenTitle.Location = new System.Drawing.Point(38, 6);
			this.lblScreenTitle.Name = "lblScreenTitle";
			this.lblScreenTitle.Size = new System.Drawing.Size(500, 22);
			this.lblScreenTitle.TabIndex = 0;
			this.lblScreenTitle.Text = "Data in [Analysis Name]";
			this.lblScreenTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// btnHelp
			// 
			this.btnHelp.BackColor = System.Drawing.SystemColors.Control;
			this.btnHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
			this.btnHelp.Location = new System.Drawing.Point(134, 32);
			this.btnHelp.Name = "btnHelp";
			this.btnHelp.Size = new System.Drawing.Size(28, 28);
			this.btnHelp.TabIndex = 5;
			this.ToolTip1.SetToolTip(this.btnHelp, "Help");
			this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
			// 
			// pctLogo
			// 
			this.pctLogo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.pctLogo.BackColor = System.Drawing.SystemColors.ControlLightLight;
			this.pctLogo.Image = ((System.Drawing.Image)(resources.GetObject("pctLogo.Image")));
			this.pctLogo.Location = new System.Drawing.Point(508, 0);
			this.pctLogo.Name = "pctLogo";
			this.pctLogo.Size = new System.Drawing.Size(45, 45);
			this.pctLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pctLogo.TabIndex = 43;
			this.pctLogo.TabStop = false;
			// 
			// pctGridType
			// 
			this.pctGridType.Image = ((System.Drawing.Image)(resources.GetObject("pctGridType.Image")));
			this.pctGridType.Location = new System.Drawing.Point(2, 2);
			this.pctGridType.Name = "pctGridType";
			this.pctGridType.Size = new System.Drawing.Size(32, 32);
			this.pctGridType.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pctGridType.TabIndex = 44;
			this.pctGridType.TabStop = false;
			// 
			// pnlGrid
			// 
			this.pnlGrid.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.pnlGrid.Location = new System.Drawing.Point(10, 64);
			this.pnlGrid.Name = "pnlGrid";
			this.pnlGrid.Size = new System.Drawing.Size(532, 286);
			this.pnlGrid.TabIndex = 45;
			// 
			// Status
			// 
			this.Status.Location = new System.Drawing.Point(0, 354);
			this.Status.Name = "Status";
			this.Status.Panels.AddRange(new System.Windows.Forms.StatusBarPanel[] {
																					  this.pnlItemCount});
			this.Status.ShowPanels = true;
			this.Status.Size = new System.Drawing.Size(552, 22);
			this.Status.TabIndex = 46;
			// 
			// pnlItemCount
			// 
			this.pnlItemCount.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring;
			this.pnlItemCount.Text = "0 Items";
			this.pnlItemCount.Width = 536;
			// 
			// DataLayersGrid
			// 
			this.AcceptButton = this.btnAdd;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.BackColor = System.Drawing.Color.WhiteSmoke;
			this.ClientSize = new System.Drawing.Size(552, 376);
			this.Controls.Add(this.Status);
			this.Controls.Add(this.pnlGrid);
			this.Controls.Add(this.pctGridType);
			this.Controls.Add(this.pctLogo);
			this.Controls.Add(this.btnHelp);
			this.Controls.Add(this.lblScreenTitle);
			this.Controls.Add(this.btnProperties);
			this.Controls.Add(this.btnRemove);
			this.Controls.Add(this.btnAdd);
			this.MaximizeBox = false;
			this.MinimumSize = new System.Drawing.Size(560, 250);
			this.Name = "DataLayersGrid";
			this.Text = "Data in [Analysis Name]";
			((System.ComponentModel.ISupportInitialize)(this.pnlItemCount)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		#region Internal Methods
		/// <summary>
		/// Applies runtime resources over the designer defaults inside one
		/// SuspendLayout/ResumeLayout pair, so the form lays out only once. It reads
		/// _FormsMgr.AppWindowHandle and Analysis.Name, so both must already be set.
		/// </summary>
		private void Initialize()
		{
		    this.SuspendLayout();

			// OnClosing clears this owner again through GUIHelper.ClearOwner.
			GUIHelper.SetOwnerWindow(this, _FormsMgr.AppWindowHandle);
		    this.Icon = CVResourceLoader.LoadIcon("CV.ico");
		    this.BackColor = CVResourceLoader.GetColor("formbg");

		    //Grid prep
		    _Grid.DataType = ecv_ComponentType.Layer;
		    // Multi-select works together with the buttons: btnRemove_Click walks every selected
		    // row, while EnableButtons enables Properties only for exactly one selected row.
		    _Grid.MultiSelect = true;
		    _Grid.AllowDrop = false;
		    _Grid.TabStop = true;
		    _Grid.TabIndex = 0;
		    // pnlGrid is anchored on all four sides, so filling it makes the grid resize with the
		    // form.
		    _Grid.Dock = DockStyle.Fill;
		    pnlGrid.Controls.Add(_Grid);

		    //Images
		    pctLogo.Image = CVResourceLoader.LoadBitmap("45x45.gif");
		    pctGridType.Image = CVResourceLoader.LoadBitmap("Data-32.gif");

		    //Window title and title bar
		    this.Text = CVResourceLoader.CreateString("title_datadash", Analysis.Name);
		    // The window title uses "title_datadash" here, but after an analysis change
		    // _AppMan_AnalysisLoaded sets both titles from "title_datain".
		    lblScreenTitle.Text = CVResourceLoader.CreateString("title_datain", Analysis.Name);

		    //Button Images
		    btnAdd.Image = CVResourceLoader.LoadBitmap("AddData-16.gif");
		    btnProperties.Image = CVResourceLoader.LoadBitmap("Properties-16.gif");
		    btnRemove.Image = CVResourceLoader.LoadBitmap("Delete-16.gif");
		    btnHelp.Image = CVResourceLoader.LoadBitmap("Help-16.gif");

		    //Tool tips
		    ToolTip1.SetToolTip(btnHelp, CVResourceLoader.LoadString("tip_help"));
		    ToolTip1.SetToolTip(btnAdd, CVResourceLoader.LoadString("tip_adddata"));
		    ToolTip1.SetToolTip(btnProperties, CVResourceLoader.LoadString("tip_properties"));
		    ToolTip1.SetToolTip(btnRemove, CVResourceLoader.LoadString("tip_remove"));

		    this.ResumeLayout();
		}

		private ICVAnalysis Analysis
		{
			get {return _Analysis;}
		}

		public bool Loaded
		{
			set {_bLoaded = value;}
		}

		/// <summary>
		/// Recomputes the button states from the analysis editing flag and the grid selection. For
		/// example, while editing, Add and Remove are off. With two rows selected and no editing,
		/// Remove is on and Properties is off. It runs on selection change, on editing-state change
		/// and at the end of OnLoad.
		/// </summary>
		private void EnableButtons()
		{
			btnAdd.Enabled = AllowAddLayer(this.Analysis);
			btnRemove.Enabled = AllowRemoveLayer(this.Analysis) && !(_Grid.SelectedItems.Count <= 0);
			btnProperties.Enabled = (_Grid.SelectedItems.Count == 1);
		}
		#endregion
		//
		//  Methods for actions on analysis layers
		//
		#region AddData Methods
		public static void AddData(ICVFormsManager formsmgr)
		{
			// Shows the dialog modally on the application window and blocks until it is closed.
			AddData AddDataDlg = new AddData(formsmgr);
			AddDataDlg.ShowDialog(formsmgr.AppWindow);
		} 

		/// <summary>
		/// Passes the analysis's document and a fixed command ID to ArcHelper.ExecuteCommandItem;
		/// no form from this file is shown.
		/// </summary>
		public static void AddLayer(ICVAnalysis analysis)
		{
			//http://help.arcgis.com/en/sdk/10.0/arcobjects_net/conceptualhelp/index.html#//003000000005000000
			//http://help.arcgis.com/en/sdk/10.0/arcobjects_net/componenthelp/index.html#//00720000001z000000
			ArcHelper.ExecuteCommandItem(analysis.Document.Document, "{E1F29C6B-4E6B-11D2-AE2C-080009EC732A}");
		}

		public static void NewLayer(ICVFormsManager formsmgr)
		{
			// Shows the dialog modally for the forms manager's current analysis.
			new NewLayer(formsmgr.Analysis).ShowDialog(formsmgr.AppWindow);
		} 
		#endregion

		#region EditLayer Methods
		/// <summary>
		/// Any exception from assigning the layer or showing the dialog is caught. It appears in a
		/// message box, with the stack trace as details, instead of reaching the caller.
		/// </summary>
		public static void EditLayer(ICVLayer Layer, ICVFormsManager FormsMgr)
		{
			LayerProperties LayerPropsDlg = new LayerProperties(FormsMgr);
			try 
			{
				LayerPropsDlg.Layer = Layer;
				LayerPropsDlg.ShowDialog(FormsMgr.AppWindow);
			}
			catch(System.Exception exc)
			{
				RenmeLix.BasicUI.MessageBox.Show(FormsMgr.AppWindow,
				                                     exc.Message,
				                                     "Edit Layer",
				                                     MessageBoxButtons.OK, 
				                                     MessageBoxIcon.Exclamation, 
				                                     MessageBoxDefaultButton.Button1, 
				                                     exc.StackTrace,
				                                     400,
				                                     true);
			}
		}

		public static void EditLayer(ICVFormsManager formsmgr, String sName)
		{
			try
			{
				// A null lookup result quietly does nothing. Exceptions from the lookup are
				// reported the same way as in the other overload.
				ICVLayer Layer = formsmgr.Analysis.Layers[sName];
				if(Layer != null)
					DataLayersGrid.EditLayer(Layer, formsmgr);
			}
			catch(System.Exception exc)
			{
				RenmeLix.BasicUI.MessageBox.Show(formsmgr.AppWindow,
				                                     exc.Message,
				                                     "Edit Layer",
				                                     MessageBoxButtons.OK, 
				                                     MessageBoxIcon.Exclamation, 
				                                     MessageBoxDefaultButton.Button1, 
				                                     exc.StackTrace,
				                                     400,
				                                     true);
			}
		}
		#endregion

		#region AddField Methods
		/// <summary>
		/// The checks run in order: the analysis must accept new attributes, the layer must be
		/// valid, it must not be a service layer, and its source type must be TableClass. The first
		/// check that fails returns false. A null layer throws at layer.Analysis.
		/// </summary>
		public static bool AllowAddField(ICVLayer layer)
		{
			if(!AttributesGrid.AllowNewAttribute(layer.Analysis))
				return false;

			if(!layer.IsValid) 
				return false;

			if(ArcHelper.IsServiceLayer(layer))
				return false;

			if (layer.SourceType == ecv_DatasetType.TableClass || 
				layer.SourceType == ecv_DatasetType.TableClass)
			{
				return true;
			}
			return false;
		}

		public static bool AllowAddField(ICVAnalysis analysis, String sLayer)
		{
			// If the name does not resolve to a layer, the exception from the lookup or from the
			// inner check is swallowed, and the method returns false.
			try
			{
				if (AllowAddField(analysis.Layers[sLayer]))
					return true;
			}
			catch { }
			return false;
		}
		#endregion

		#region MakeDynamic Methods
		/// <summary>
		/// Rejects, in this order: layers that are already dynamic, invalid layers, an analysis
		/// that is editing, SDE workspaces and service layers. Only a TableClass source type passes
		/// after that.
		/// </summary>
		public static bool AllowMakeDynamic(ICVLayer layer)
		{
			if (layer.IsDynamic)
				return false;

			if (!layer.IsValid) 
				return false;

			if (layer.Analysis.IsEditing)
				return false;

			if (layer.SourceProps.WorkspaceProperties.Type == ecv_WorkspaceType.SDE || 
				ArcHelper.IsServiceLayer(layer))
			{
				return false;
			}

			if (layer.SourceType == ecv_DatasetType.TableClass || 
				layer.SourceType == ecv_DatasetType.TableClass || 
				layer.SourceType == ecv_DatasetType.TableClass)
			{
				return true;
			}
			return false;
		}

		public static bool AllowMakeDynamic(ICVAnalysis analysis, String sLayer)
		{
			// Uses the same pattern as the name-based AllowAddField: any exception gives false.
			try 
			{	if (AllowMakeDynamic(analysis.Layers[sLayer]))
					return true;
			}
			catch { }
			return false;
		}
		#endregion

		#region AttributeTable Methods
		public static bool AllowAttributeTable(ICVAnalysis analysis, String sLayer)
		{
			// Any exception, including one from a name that does not resolve, gives false.
			try 
			{
				return AllowAttributeTable(analysis.Layers[sLayer]);
			}
			catch (System.Exception)
			{
			}
			return false;
		}

		public static bool AllowAttributeTable(ICVLayer layer)
		{
			// An invalid layer is refused before the source type is checked.
			if(!layer.IsValid) 
				return false;

			//only allow Attribute Table on PropTables, polygon/line/pt & Transition Matrix
			if(layer.SourceType == ecv_DatasetType.TableClass || 
				layer.SourceType == ecv_DatasetType.TableClass || 
				layer.SourceType == ecv_DatasetType.TableClass)
			{
				return true;
			}
			return false;
		}
		#endregion

		#region AddLayer Methods
		/// <summary>
		/// False only while the analysis is editing; EnableButtons uses it to set btnAdd.
		/// </summary>
		public static bool AllowAddLayer(ICVAnalysis analysis)
		{
			if (analysis.IsEditing)
				return false;
			return true;
		}
		#endregion

		#region RemoveData Methods
		/// <summary>
		/// Uses the same rule as AllowAddLayer. It gates both btnRemove in EnableButtons and the
		/// Delete/Backspace keys in _Grid_KeyDown.
		/// </summary>
		public static bool AllowRemoveLayer(ICVAnalysis analysis)
		{
			if (analysis.IsEditing)
				return false;
			return true;
		}

        /// <summary>
        /// Collects the components that depend on any of the layer's attributes into a details
        /// text, without duplicates. If any exist, the user sees a custom box with Remove and
        /// Do-not-remove buttons and the list; otherwise a Yes/No question that defaults to No.
        /// Only a confirmation removes the layer. GUIHelper.SetArcMapForeground is called
        /// afterwards whether or not the layer was removed.
        /// </summary>
        public static void RemoveData(RenmeLix.Analysis.ICVLayer layer)
        {
			bool bDependant = false;
			String sDependantComps = "";

			ArrayList dependentcomponents = null;
			ArrayList AllDependantComps = new ArrayList();

				// The name is read once and used for both the messages and RemoveLayer.
				String LayerName = layer.Name;

				foreach (ICVAttribute attr in layer.Attributes)
				{ 
					dependentcomponents = attr.GetLinked(ecv_LinkType.Dependents, null).GetComponentList();
					if (dependentcomponents.Count > 0)
					{
						bDependant = true;
						// The header is added only when the first dependent is found. If two
						// attributes are used by the same indicator, the header appears once, and
						// AllDependantComps lists that indicator once.
						if (sDependantComps == "")
							sDependantComps = "The following analysis components depend on this layer:" + Environment.NewLine;

						foreach (ICVAnalysisComponent comp in dependentcomponents)
						{
							// ArrayList.Contains compares with Equals, so removing duplicates
							// depends on how components define equality.
							if (!AllDependantComps.Contains(comp))
							{
								AllDependantComps.Add(comp);
								sDependantComps += GUIHelper.GetComponentTypeString(comp) + " '" + GUIHelper.GetFQElementName(comp) + String.Format("'{0}", Environment.NewLine);
							}
						}
					}
				}
    			
				if (bDependant)
				{
					RenmeLix.BasicUI.MessageBox MsgBox = new RenmeLix.BasicUI.MessageBox();
					MsgBox.Text = CVResourceLoader.LoadString("title_confirmremove");
					// Choosing Remove returns OK, and choosing Do-not-remove returns Cancel; only
					// OK leads to removal below.
					MsgBox.AddButton(CVResourceLoader.LoadString("btn_remove"),RenmeLix.BasicUI.MessageBoxResult.OK, false, true);
					MsgBox.AddButton(CVResourceLoader.LoadString("btn_donotremove"), RenmeLix.BasicUI.MessageBoxResult.Cancel, true);
					MsgBox.DetailsCaption = CVResourceLoader.LoadString("str_viewdependencies");
					MsgBox.Message = CVResourceLoader.CreateString("msg_layerdependencies",LayerName);                    
					MsgBox.Details =  sDependantComps;
					MsgBox.LeftAlign = true;
					MsgBox.ForceWidth = 400;
					// The box opens on the application window reached through the layer's
					// analysis.
					RenmeLix.BasicUI.MessageBoxResult eRV = (RenmeLix.BasicUI.MessageBoxResult)MsgBox.Display(layer.Analysis.Application.FormsManager.AppWindow);
					if(eRV == RenmeLix.BasicUI.MessageBoxResult.OK)
						layer.Analysis.Layers.RemoveLayer(LayerName, false);
				}
				else
				{	//No Dependencies - just delete
					String Msg = CVResourceLoader.CreateString("msg_confirmlayerdelete", LayerName);
					// Button2 is the default, so pressing Enter answers No and keeps the layer.
					if (RenmeLix.BasicUI.MessageBox.Show(layer.Analysis.Application.FormsManager.AppWindow,
					                                         Msg,
					                                         CVResourceLoader.LoadString("title_confirmremove"),
					                                         MessageBoxButtons.YesNo, 
					                                         MessageBoxIcon.Question, 
					                                         MessageBoxDefaultButton.Button2) == DialogResult.Yes)
					{
						layer.Analysis.Layers.RemoveLayer(LayerName, false);
					}
				}
				GUIHelper.SetArcMapForeground();
			}

		/// <summary>
		/// Resolves the name and delegates to the single-layer overload. Unlike the Allow helpers,
		/// nothing here catches exceptions, so lookup failures reach the caller.
		/// </summary>
		public static void RemoveData(ICVAnalysis analysis, string sName)
		{
			ICVLayer layer = analysis.Layers[sName];
			RemoveData(analysis.Layers[sName]);
		}
		#endregion

		#region CountLayers
		/// <summary>
		/// Counts the layers whose SourceType appears in layerTypes. For example, with three layers
		/// of which two are TableClass, CountLayers(a, TableClass) returns 2. An empty list returns
		/// 0. Each layer is counted at most once, even if a type is repeated in the list.
		/// </summary>
		public static int CountLayers(ICVAnalysis analysis, params ecv_DatasetType[] layerTypes)
		{
			ArrayList layerTypeList = new ArrayList(layerTypes);
			int nCount = 0;

			foreach (ICVLayer Layer in analysis.Layers)
			{
				if (layerTypeList.Contains(Layer.SourceType))
					nCount++;
			}
			return nCount;
		}
		#endregion

		#region Event handlers
		private void btnAdd_Click(object sender, System.EventArgs e)
		{
			// The grid is not refreshed here; new layers reach it through
			// _Analysis_ComponentAdded.
			AddData(_FormsMgr);
		}

		private void btnProperties_Click(object sender, System.EventArgs e)
		{
            // SelectedItem must be an ICVLayer; anything else leaves without opening a dialog.
            ICVLayer layer = _Grid.SelectedItem as ICVLayer;
			if (layer == null)
				return;
			// MaintainSelection stays true for the whole modal dialog, so component events raised
			// while editing keep the current selection.
			_Grid.MaintainSelection = true;
			EditLayer(layer, _FormsMgr);
			_Grid.MaintainSelection = false;
		}

		private void btnRemove_Click(object sender, System.EventArgs e)
		{
			// Each selected layer is handled on its own and asks for its own confirmation.
			foreach (object item in _Grid.SelectedItems)
				RemoveData((ICVLayer)item);
		}

		private void btnClose_Click(object sender, System.EventArgs e)
		{
			OnClose();
		}
		private void btnHelp_Click(object sender, System.EventArgs e)
		{
			OnHelp();
		}

		/// <summary>
		/// Any selection change re-evaluates which buttons are enabled.
		/// </summary>
		private void _Grid_SelectionChanged(object sender, EventArgs e)
		{
			EnableButtons();
		}

		private void _Grid_ItemDoubleClick(object sender, CVDataGridView.ItemEventArgs e)
		{
			// Uses the same MaintainSelection wrapping as btnProperties_Click around the modal
			// properties dialog.
			_Grid.MaintainSelection = true;
			EditLayer(e.Item as ICVLayer, _FormsMgr);
			_Grid.MaintainSelection = false;
		}

		private void _Grid_ItemCountChanged(object sender, EventArgs e)
		{
			// The count is put into the "str_itemcount" resource format, so the status text always
			// follows the grid.
			pnlItemCount.Text = CVResourceLoader.CreateString("str_itemcount", Convert.ToString(_Grid.ItemCount));
		}

		private void _Grid_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			// Delete or Backspace goes through btnRemove_Click, so every selected layer still asks
			// for confirmation; with nothing selected, nothing happens.
			if((e.KeyCode == Keys.Delete || e.KeyCode == Keys.Back) && AllowRemoveLayer(this.Analysis))
			{
				btnRemove_Click(btnRemove, System.EventArgs.Empty);
			}
		}

		/// <summary>
		/// The new flag value is ignored; the buttons are simply recomputed.
		/// </summary>
		private void _State_ArcEditingEnabledChanged(bool bEnabled)
		{
			EnableButtons();
		}

		/// <summary>
		/// A new layer gets its own row. Added attributes or indicators only invalidate the
		/// IsReferenced field, and other component types are ignored.
		/// </summary>
		private void _Analysis_ComponentAdded(object sender, ComponentEventArgs e)
		{
			switch (e.ComponentType)
			{
				case ecv_ComponentType.Layer:
					_Grid.MaintainSelection = true;
					_Grid.AddDataItem(e.Component);
					_Grid.MaintainSelection = false;
					break;
				case ecv_ComponentType.Attribute:
				case ecv_ComponentType.Indicator:
					_Grid.InvalidateProperty(CVGridControlField.IsReferenced);
					break;
			}
		}

		private void _Analysis_ComponentChanged(object sender, ComponentEventArgs e)
		{
			switch (e.ComponentType)
			{
				case ecv_ComponentType.Layer:
					_Grid.MaintainSelection = true;
					_Grid.UpdateComponent(e.Component);
					_Grid.MaintainSelection = false;
					break;
				case ecv_ComponentType.Attribute:
					_Grid.MaintainSelection = true;
					// A changed attribute refreshes the row of the layer that owns it, and then
					// the IsReferenced field.
					_Grid.UpdateComponent(((ICVAttribute)e.Component).Layer);
					_Grid.MaintainSelection = false;
					_Grid.InvalidateProperty(CVGridControlField.IsReferenced);
					break;
				case ecv_ComponentType.Indicator:
					_Grid.InvalidateProperty(CVGridControlField.IsReferenced);
					break;
			}

		}

		private void _Analysis_ComponentRemoved(object sender, ComponentEventArgs e)
		{
			switch (e.ComponentType)
			{
				case ecv_ComponentType.Layer:
					// Removing a row does not set MaintainSelection, unlike the add and update
					// paths.
					_Grid.RemoveDataItem(e.Component);
					break;
				case ecv_ComponentType.Attribute:
				case ecv_ComponentType.Indicator:
					_Grid.InvalidateProperty(CVGridControlField.IsReferenced);
					break;
			}
		}

		private void _Analysis_ComponentRenamed(object sender, ComponentRenamedEventArgs e)
		{
			// Only layer renames touch the grid; renames of other components are ignored.
			if (e.ComponentType == ecv_ComponentType.Layer)
			{
				_Grid.MaintainSelection = true;
				_Grid.UpdateComponent(e.Component);
				_Grid.MaintainSelection = false;
			}
		}

		/// <summary>
		/// Adds this form's handlers to the analysis's events.
		/// </summary>
		private void HookAnalysis()
		{
			// There is no null check here, and calling this twice without UnhookAnalysis would
			// subscribe every handler twice.
			_Analysis.ComponentAdded += _Analysis_ComponentAdded;
			_Analysis.ComponentChanged += _Analysis_ComponentChanged;
			_Analysis.ComponentRemoved += _Analysis_ComponentRemoved;
			_Analysis.ComponentRenamed += _Analysis_ComponentRenamed;
			_Analysis.AnalysisClosing += _AppMan_AnalysisClosing;
			_Analysis.ActiveMapChanged += _Analysis_ActiveMapChanged;
		}

		/// <summary>
		/// Removes this form's handlers from the analysis's events.
		/// </summary>
		private void UnhookAnalysis()
		{
			// The null check lets Dispose and _AppMan_AnalysisLoaded call this after the analysis
			// reference has been cleared.
			if (_Analysis != null)
			{
				_Analysis.ComponentAdded -= _Analysis_ComponentAdded;
				_Analysis.ComponentChanged -= _Analysis_ComponentChanged;
				_Analysis.ComponentRemoved -= _Analysis_ComponentRemoved;
				_Analysis.ComponentRenamed -= _Analysis_ComponentRenamed;
				_Analysis.AnalysisClosing -= _AppMan_AnalysisClosing;
				_Analysis.ActiveMapChanged -= _Analysis_ActiveMapChanged;
			}
		}

		private void _AppMan_AnalysisLoaded(object sender, AnalysisEventArgs e)
		{
			// Handlers move from the old analysis to the new one in this order. The titles are
			// then updated, and OnLoad is called directly to rebind, sort and reset the buttons.
			UnhookAnalysis();
			_Analysis = e.Analysis;
			HookAnalysis();
			this.Text = CVResourceLoader.CreateString("title_datain", Analysis.Name);
			lblScreenTitle.Text = this.Text;
			OnLoad(EventArgs.Empty);
		}

		private void _AppMan_AnalysisClosing(object sender)
		{
			// Closing the analysis closes this form.
			this.Close();
		}

		private void _FormsMgr_AnalysisClosed(object sender)
		{
			// Closes the form and drops the analysis, extension and state references. _FormsMgr is
			// kept, so Dispose can still unsubscribe from it.
			this.Close();
            if (_Grid != null)
			    _Grid.Dispose();
			_Analysis = null;
			_Extension = null;
		    _State = null;
		}
		#endregion

		#region Form Event Handlers
		private void OnClose()
		{
			this.Close();
		}

		private void OnHelp()
		{
			// Opens the layer manager help topic.
			CVHtmlHelper.DisplayTopic(CVHelpTopic.LAYER_MANAGER);
		}

		/// <summary>
		/// Binds the grid under a wait cursor, which is reset on both the success and failure
		/// paths; a binding failure is shown with details. The first row is then selected, the grid
		/// is sorted by Name and then by SourceType, and the buttons are set last, so they reflect
		/// that selection. This also runs again for each newly loaded analysis.
		/// </summary>
		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad (e);

			try
			{
				Cursor.Current = Cursors.WaitCursor;
			    _Grid.Data = Analysis.Layers;
				Cursor.Current = Cursors.Default;
			} 
			catch (Exception exc)
			{
				Cursor.Current = Cursors.Default;
				RenmeLix.BasicUI.MessageBox.Show(
														this,
														CVResourceLoader.LoadErrorString("err_getdata"),
														CVResourceLoader.LoadErrorString("title_getdata"),
														MessageBoxButtons.OK, 
														MessageBoxIcon.Error, 
														MessageBoxDefaultButton.Button1, 
														exc.Message + Environment.NewLine + exc.StackTrace);
			}

   			// Runs even if binding failed.
   			_Grid.SelectedItemIndex = 0;
		    _Grid.SortItems(CVGridControlField.Name, true);
		    _Grid.SortItems(CVGridControlField.SourceType, true);
		    EnableButtons();
		}

		protected override void OnClosed(EventArgs e)
		{
			base.OnClosed (e);
		}

		protected override void OnClosing(CancelEventArgs e)
		{
			// Removes the owner set in Initialize before the base closing logic runs.
			GUIHelper.ClearOwner(this);
			base.OnClosing (e);
		}

	    #endregion Form Event Handlers
	}
}
