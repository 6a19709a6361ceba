/*
 * Runs a dialog that sets a TIN as the base heights of the current scene and, optionally,
 * symbolizes a buildings layer from its model files. The constructor stores the analysis and the
 * setup flag, builds the controls and then runs Initialize. Initialize shows the symbology group
 * only when the buildings layer named in the tool settings has at least one non-empty DDD_MODEL
 * value. OnLoad fills the combo with the analysis's TIN layers and any TIN saved under "3DScene",
 * and the browse button can append more. OK runs Apply, which sets the base layer, may create
 * symbology, and writes the choice back to "3DScene" before a partial save.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.ArcScene;
using ESRI.ArcGIS.Analyst3D;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.CatalogUI;
using ESRI.ArcGIS.Catalog;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.ArcMapUI;
using ProgressBar = RenmeLix.BasicUI.ProgressBar;

namespace RenmeLix.Scene
{
	/// <summary>
	/// Form for setting up the 3D Scene.
	/// </summary>
	public class SceneSetup : System.Windows.Forms.Form
	{
		#region member variables

		/// <summary>
		/// Analysis context behind the Analysis property; it supplies the layers, tool settings,
		/// scene document and extended properties used throughout.
		/// </summary>
		private RenmeLix.Analysis.ICVAnalysis _Analysis = null;
		/// <summary>
		/// When false, Initialize skips the buildings scan, so the symbology group stays hidden.
		/// </summary>
		private bool _bInitialSetup = true;

		/// <summary>
		/// Set only by Initialize; Apply reads it only when the symbology group is visible, and
		/// that happens only after it has been assigned.
		/// </summary>
		private RenmeLix.Analysis.ICVLayer _BuildingsLayer = null;

		private System.ComponentModel.IContainer components = null;
		internal System.Windows.Forms.ComboBox cboBaseHeightLayer;
		internal System.Windows.Forms.Button btnBrowseBaseHeight;
		internal System.Windows.Forms.Button btnOK;
		internal System.Windows.Forms.Button btnClose;
		internal System.Windows.Forms.Label Label2;
		internal System.Windows.Forms.GroupBox grpBaseHeights;
		internal System.Windows.Forms.GroupBox grpSymbology;
		internal System.Windows.Forms.Label Label1;
		internal System.Windows.Forms.CheckBox chk3DSymbology;
		internal System.Windows.Forms.PictureBox pctLogo;

		#endregion // member variables

		#region properties

		private ICVAnalysis Analysis
		{
			get
			{
				return _Analysis;
			}
		}

		#endregion

		#region Constructors

		/// <summary>
		/// Constructor for "Scene Setup" dialog.
		/// </summary>
		/// <param name="analysis">
		/// Current analysis context.
		/// </param>
		/// <param name="bInitialSetup">
		/// If true, assume first run of setup for analysis.
		/// </param>
		public SceneSetup(ICVAnalysis analysis, bool bInitialSetup)
		{
			_Analysis = analysis;
			_bInitialSetup = bInitialSetup;

			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// Must follow InitializeComponent because it changes grpSymbology and the form height.
			Initialize();			
		}
		#endregion

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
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
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SceneSetup));
			this.cboBaseHeightLayer = new System.Windows.Forms.ComboBox();
			this.btnBrowseBaseHeight = new System.Windows.Forms.Button();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnClose = new System.Windows.Forms.Button();
			this.Label2 = new System.Windows.Forms.Label();
			this.grpBaseHeights = new System.Windows.Forms.GroupBox();
			this.grpSymbology = new System.Windows.Forms.GroupBox();
			this.chk3DSymbology = new System.Windows.Forms.CheckBox();
			this.Label1 = new System.Windows.Forms.Label();
			this.pctLogo = new System.Windows.Forms.PictureBox();
			this.grpBaseHeights.SuspendLayout();
			this.grpSymbology.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.pctLogo)).BeginInit();
			this.SuspendLayout();
			// 
			// cboBaseHeightLayer
			// 
			this.cboBaseHeightLayer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboBaseHeightLayer.Location = new System.Drawing.Point(8, 64);
			this.cboBaseHeightLayer.Name = "cboBaseHeightLayer";
			this.cboBaseHeightLayer.Size = new System.Drawing.Size(364, 21);
			this.cboBaseHeightLayer.TabIndex = 1;
			// 
			// btnBrowseBaseHeight
			// 
			this.btnBrowseBaseHeight.Image = ((System.Drawing.Image)(resources.GetObject("btnBrowseBaseHeight.Image")));
			this.btnBrowseBaseHeight.Location = new System.Drawing.Point(376, 60);
			this.btnBrowseBaseHeight.Name = "btnBrowseBaseHeight";
			this.btnBrowseBaseHeight.Size = new System.Drawing.Size(28, 28);
			this.btnBrowseBaseHeight.TabIndex = 2;
			this.btnBrowseBaseHeight.Click += new System.EventHandler(this.btnBrowseBaseHeight_Click);
			// 
			// btnOK
			// 
			this.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
			this.btnOK.Location = new System.Drawing.Point(136, 216);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(75, 23);
			this.btnOK.TabIndex = 3;
			this.btnOK.Text = "OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnClose
			// 
			this.btnClose.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnClose.Location = new System.Drawing.Point(216, 216);
			this.btnClose.Name = "btnClose";
			this.btnClose.Size = new System.Drawing.Size(75, 23);
			this.btnClose.TabIndex = 4;
			this.btnClose.Text = "Close";
			this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
			// 
			// Label2
			// 
			this.Label2.Location = new System.Drawing.Point(8, 20);
			this.Label2.Name = "Label2";
			this.Label2.Size = new System.Drawing.Size(336, 36);
			this.Label2.TabIndex = 5;
			this.Label2.Text = "Choose the TIN layer to use as a base heights layer for the scene.  If your analy" +
				"sis does not contain a TIN, you may browse to one on your computer.";
			// 
			// grpBaseHeights
			// 
			this.grpBaseHeights.Controls.Add(this.cboBaseHeightLayer);
			this.grpBaseHeights.Controls.Add(this.Label2);
			this.grpBaseHeights.Controls.Add(this.btnBrowseBaseHeight);
			this.grpBaseHeights.Location = new System.Drawing.Point(8, 8);
			this.grpBaseHeights.Name = "grpBaseHeights";
			this.grpBaseHeights.Size = new System.Drawing.Size(412, 100);
			this.grpBaseHeights.TabIndex = 6;
			this.grpBaseHeights.TabStop = false;
			this.grpBaseHeights.Text = "Base Heights Layer";
			// 
			// grpSymbology
			// 
			this.grpSymbology.Controls.Add(this.chk3DSymbology);
			this.grpSymbology.Controls.Add(this.Label1);
			this.grpSymbology.Location = new System.Drawing.Point(8, 112);
			this.grpSymbology.Name = "grpSymbology";
			this.grpSymbology.Size = new System.Drawing.Size(412, 100);
			this.grpSymbology.TabIndex = 7;
			this.grpSymbology.TabStop = false;
			this.grpSymbology.Text = "3D Symbology";
			// 
			// chk3DSymbology
			// 
			this.chk3DSymbology.Checked = true;
			this.chk3DSymbology.CheckState = System.Windows.Forms.CheckState.Checked;
			this.chk3DSymbology.Location = new System.Drawing.Point(8, 68);
			this.chk3DSymbology.Name = "chk3DSymbology";
			this.chk3DSymbology.Size = new System.Drawing.Size(400, 24);
			this.chk3DSymbology.TabIndex = 1;
			this.chk3DSymbology.Text = "Yes, use the visual Build-Out results for feature symbology.";
			// 
			// Label1
			// 
			this.Label1.Location = new System.Drawing.Point(8, 20);
			this.Label1.Name = "Label1";
			this.Label1.Size = new System.Drawing.Size(400, 44);
			this.Label1.TabIndex = 0;
			this.Label1.Text = "The Build-Out Buildings layer contains visual Build-Out information, including mo" +
				"del file locations.  Do you want to use these model files for the layer\'s symbol" +
				"ology?";
			// 
			// pctLogo
			// 
			this.pctLogo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.pctLogo.Image = ((System.Drawing.Image)(resources.GetObject("pctLogo.Image")));
			this.pctLogo.Location = new System.Drawing.Point(384, -1);
			this.pctLogo.Name = "pctLogo";
			this.pctLogo.Size = new System.Drawing.Size(45, 45);
			this.pctLogo.TabIndex = 8;
			this.pctLogo.TabStop = false;
			// 
			// SceneSetup
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnClose;
			this.ClientSize = new System.Drawing.Size(426, 244);
			this.Controls.Add(this.pctLogo);
			this.Controls.Add(this.grpBaseHeights);
			this.Controls.Add(this.btnClose);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.grpSymbology);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "SceneSetup";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Scene Setup";
			this.grpBaseHeights.ResumeLayout(false);
			this.grpSymbology.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.pctLogo)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion		

		/// <summary>
		/// Looks up tool settings by a fixed Guid, resolves BUILDINGS_LAYERID to a layer, and scans
		/// its rows for a DDD_MODEL value. Any exception, a missing key or a missing field leaves
		/// bBuild false and hides the symbology group.
		/// </summary>
		private void Initialize()
		{
			bool bBuild = false;

			this.Icon = Resources.LoadIcon("CV.ico");

			if(_bInitialSetup)
			{
				IDictionary aProps = null;
				ESRI.ArcGIS.Geodatabase.ICursor aCursor = null;
				ESRI.ArcGIS.Geodatabase.IRow row = null;

				int ixField = 0;
				object oVal = null;
				try
				{
					aProps = this.Analysis.Tools.GetToolSettings(new Guid("E178B3D2-5988-4EB2-BAFE-500A483D4339"));
					if(aProps != null && aProps.Contains("BUILDINGS_LAYERID"))
					{
						Guid aID = new Guid(Convert.ToString(aProps["BUILDINGS_LAYERID"]));
						RenmeLix.Analysis.ICVLayer aLayer = this.Analysis.Layers[aID];

						_BuildingsLayer = aLayer;

						aCursor = RenmeLix.Analysis.ArcHelper.QueryDataset((aLayer.GetArcLayer() as IFeatureLayer).FeatureClass, true);
						row = aCursor.NextRow();

						ixField = aCursor.FindField("DDD_MODEL");
						if (ixField >= 0)
						{
							// Stops at the first row with a value, so one populated row is enough
							// to show the group.
							while (row != null && !bBuild)
							{
								oVal = row.get_Value(ixField);

								if (!Convert.IsDBNull(oVal) && Convert.ToString(oVal) != "")
								{
									bBuild = true;
								}
								row = aCursor.NextRow();
							}
						}
					}
				}
				catch(Exception)
				{
				}
			}

            if (bBuild)
            {
                grpSymbology.Visible = true;
                // OK and Close are anchored to the bottom, so setting Height moves them; at 172
                // they sit just below the base heights group.
                this.Height = 276;
            }
            else
            {
				this.Height = 172;
				grpSymbology.Visible = false;
			}
		}

		/// <summary>
		/// Applies the selected TIN to the scene, optionally builds symbology, then saves the
		/// selection. It returns true on every path, including when applying fails.
		/// </summary>
		private bool Apply()
		{

			ITin aTIN = null;
			ESRI.ArcGIS.Carto.ILayer aLayer = null;
            IScene aScene = null;
            object oSelectedObject = null;
            // The "(None)" entry carries a null object, so neither branch sets aTIN: the scene is
            // left as it is, and an empty table is saved over the previous choice.
            oSelectedObject = (cboBaseHeightLayer.SelectedItem as ObjectComboItem).Object;
            if (oSelectedObject is RenmeLix.Analysis.ICVLayer)
            {
                aTIN = (((RenmeLix.Analysis.ICVLayer)oSelectedObject).GetArcLayer() as ITinLayer).Dataset;
            }
            else if (oSelectedObject is ITin)
            {
                aTIN = oSelectedObject as ITin;
            }


			if(aTIN != null)
			{
                aScene = (this.Analysis.Document.Document as ISxDocument).Scene;
				// A range of 0 to 1 gives a single step, taken after the base layer is applied.
				ProgressBar.ShowProgressBar("Applying Scene Properties","Setting Base Heights",0,1,true);
				WaitCursor.Show();
				try
				{
					ArcHelper.ApplyBaseLayer(aScene, aTIN);
				
					ProgressBar.Instance.Increment();
					ProgressBar.Instance.Status = "Refreshing View";

                    // Invalidates the active viewer first so that RefreshViewers redraws with the
                    // new base heights.
                    aScene.SceneGraph.Invalidate(aScene.SceneGraph.ActiveViewer, true, false);
                    aScene.SceneGraph.RefreshViewers();
				}
				catch(Exception)
				{
				}
				// Runs even when ApplyBaseLayer throws, because the catch above swallows the
				// exception.
				ProgressBar.HideProgressBar();
				WaitCursor.Clear();
			}

			if(grpSymbology.Visible && chk3DSymbology.Checked)
			{
				aLayer = (ILayer)_BuildingsLayer.GetArcLayer();

                SetupAdvancedSymbol.CreateSymbology(this.Analysis, aLayer as ESRI.ArcGIS.Carto.IFeatureLayer, "DDD_MODEL", 12);
			}

            // Save the info
            Hashtable ht = new Hashtable();
            // An analysis layer is saved by ID. A browsed TIN is saved by its dataset and
            // workspace name parts, which ListBaseHeightLayers passes to OpenTINDataset to reopen
            // it.
            if (aTIN != null)
            {
                if (oSelectedObject is RenmeLix.Analysis.ICVLayer)
                {
                    ht["LayerID"] = (oSelectedObject as RenmeLix.Analysis.ICVLayer).ID.ToString();
                }
                else
                {
                    IDatasetName aDSName = null;
                    aDSName = (aTIN as IDataset).FullName as IDatasetName;
                    ht["Category"] = aDSName.Category;
                    ht["Name"] = aDSName.Name;
                    IWorkspaceName aWSName = null;
                    aWSName = aDSName.WorkspaceName;
                    ht["WSNBrowseName"] = aWSName.BrowseName;
                    ht["WSNPathName"] = aWSName.PathName;
                    ht["WSNFactoryProgID"] = aWSName.WorkspaceFactoryProgID;
                }
            }
            Analysis.SetExtendedProperties("3DScene", ht);
            Analysis.PartialSave(ecv_SaveObject.ExtendedProperties);

            return true;
		}

		/// <summary>
		/// Lists the possible base height layers
		/// </summary>
		void ListBaseHeightLayers()
		{
			
			// nSelect starts at 0, the "(None)" entry, so it is chosen when nothing stored
			// matches.
			IDictionary aStoredDS = null;
			Guid lID = new Guid();

			int nSelect=0;

			cboBaseHeightLayer.Items.Clear();
			cboBaseHeightLayer.Items.Add(new ObjectComboItem("(None)", null));
			
			aStoredDS = Analysis.GetExtendedProperties("3DScene");

			if(aStoredDS == null)
			{
				aStoredDS = new Hashtable();
			}

			if( aStoredDS.Contains("LayerID") )
			{
				lID = new Guid(Convert.ToString(aStoredDS["LayerID"]));
			}
			
            // Add the ICVLayers that are TIN layers
            
			foreach(RenmeLix.Analysis.ICVLayer aLayer in Analysis.Layers) 
			{
				// A TIN layer whose ID equals the stored LayerID becomes the selection; its index
				// is Count - 1 right after the Add.
				if(aLayer.SourceType == ecv_DatasetType.TIN)
				{
					cboBaseHeightLayer.Items.Add(new ObjectComboItem(aLayer.Name, aLayer));
					// check for the saved TIN layer
					if(!lID.Equals(Guid.Empty))
						if(aLayer.ID.Equals(lID))
							nSelect = cboBaseHeightLayer.Items.Count - 1;
				}
			}

			// A stored file TIN is reopened and appended. Add returns its index, which then
			// becomes the selection, but only if the TIN opens.
			if(aStoredDS.Contains("Name"))
			{
				ITin aTin = null;
				
				aTin = ArcHelper.OpenTINDataset(Convert.ToString(aStoredDS["WSNPathName"]), 
					Convert.ToString(aStoredDS["WSNFactoryProgID"]),
					Convert.ToString(aStoredDS["Category"]),
					Convert.ToString(aStoredDS["Name"]));

				if(aTin != null) {  nSelect = cboBaseHeightLayer.Items.Add(new ObjectComboItem((aTin as IDataset).BrowseName, aTin)); }
			}

			// Always true because "(None)" is added first.
			if(cboBaseHeightLayer.Items.Count > 0)
			{
				cboBaseHeightLayer.SelectedIndex = nSelect;
			}
		}

		/// <summary>
		/// Opens a single-select catalog dialog filtered to TIN datasets. The chosen TIN is opened,
		/// appended and selected. Repeated browses append new entries without checking for
		/// duplicates.
		/// </summary>
		private void btnBrowseBaseHeight_Click(object sender, System.EventArgs e)
		{
			IEnumGxObject pEnumGxObject;
			IGxObject pGxObj;
			GxDialog pGxDialog = new GxDialog();
			pGxDialog.AllowMultiSelect = false;
			pGxDialog.ObjectFilter = new GxFilterTINDatasets();
			if (pGxDialog.DoModalOpen(Handle.ToInt32(), out pEnumGxObject))
			{
				pEnumGxObject.Reset();
				
				pGxObj = pEnumGxObject.Next();
				if (pGxObj != null)
				{
					ITin pTin = null;
					pTin = (ITin)pGxObj.InternalObjectName.Open();
					cboBaseHeightLayer.Items.Add(new ObjectComboItem(pGxObj.FullName, pTin));
					cboBaseHeightLayer.SelectedIndex = cboBaseHeightLayer.Items.Count - 1;
				}

			}
		}

		/// <summary>
		/// Fills the list only when an analysis is present; otherwise the combo stays empty.
		/// </summary>
		protected override void OnLoad(System.EventArgs e)
		{
			if(this.Analysis != null)
			{
				ListBaseHeightLayers();
			}
		}

		/// <summary>
		/// The form closes with OK only when Apply reports success.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			if( Apply() )
			{
				this.DialogResult = System.Windows.Forms.DialogResult.OK;
				this.Close();
			}
		}

		/// <summary>
		/// Returns the first extension of the layer that implements I3DProperties, or null if none
		/// does.
		/// </summary>
		private I3DProperties Get3DProps(ILayer aLayer)
		{
			int i = 0;
			ILayerExtensions aExts=null;
			aExts = (ILayerExtensions) aLayer;
			for(i=0;i<aExts.ExtensionCount;i++)
			{
				if(aExts.get_Extension(i) is I3DProperties)
				{
					return (I3DProperties) aExts.get_Extension(i);	
				}
			}

			return null;
		}

		/// <summary>
		/// Closes with Cancel without applying or saving anything.
		/// </summary>
		private void btnClose_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
			this.Close();
		}

	}
}
