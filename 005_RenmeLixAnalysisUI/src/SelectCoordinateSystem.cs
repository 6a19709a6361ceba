/*
 * Lets the user pick a spatial reference from .prj files under the per-user ArcMap coordinate
 * system folder, or from custom systems created in ESRI dialogs or taken from a geodataset. A
 * caller may set CoordinateSystem before showing the form. On load the tree is rebuilt with a
 * "Predefined" branch filled recursively from disk and a "<custom>" branch. The preset is selected
 * if a .prj file shares its name, otherwise it is added as custom. Each node Tag holds a .prj
 * path, an ISpatialReference object or nothing (folders and roots). OK or a double-click turns the
 * selected Tag into _System and closes with DialogResult.OK, so the caller reads CoordinateSystem
 * afterwards.
 */
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI
{
    /// <summary>
    /// Dialog for choosing an ISpatialReference object.
    /// </summary>
    public class SelectCoordinateSystem : System.Windows.Forms.Form
    {
        #region UI Builder Code
        internal System.Windows.Forms.Label Label1;
        internal System.Windows.Forms.Button btnImport;
        internal System.Windows.Forms.Button btnNew;
        internal System.Windows.Forms.Button btnOK;
        internal System.Windows.Forms.Button btnCancel;
        internal System.Windows.Forms.ContextMenu mnuNewCoordinateSystem;
        internal System.Windows.Forms.MenuItem mnuNewGeoCoordSystem;
        internal System.Windows.Forms.MenuItem mnuNewProjCoordSystem;
        internal System.Windows.Forms.TreeView treeSystems;
        private System.ComponentModel.IContainer components = null;
        internal System.Windows.Forms.ImageList TreeImages;
        public SelectCoordinateSystem()
        {
            InitializeComponent();
            // Must follow InitializeComponent, which creates TreeImages. The order of the images
            // fixes index 0 as the folder icon and index 1 as the coordinate system icon used by
            // AddPrjFiles and AddCustom.
            Initialize();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.treeSystems = new System.Windows.Forms.TreeView();
            this.TreeImages = new System.Windows.Forms.ImageList(this.components);
            this.Label1 = new System.Windows.Forms.Label();
            this.btnImport = new System.Windows.Forms.Button();
            this.btnNew = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.mnuNewCoordinateSystem = new System.Windows.Forms.ContextMenu();
            this.mnuNewGeoCoordSystem = new System.Windows.Forms.MenuItem();
            this.mnuNewProjCoordSystem = new System.Windows.Forms.MenuItem();
            this.SuspendLayout();
            // 
            // treeSystems
            // 
            this.treeSystems.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.treeSystems.HideSelection = false;
            this.treeSystems.ImageList = this.TreeImages;
            this.treeSystems.Location = new System.Drawing.Point(4, 24);
            this.treeSystems.Name = "treeSystems";
            this.treeSystems.Size = new System.Drawing.Size(302, 282);
            this.treeSystems.TabIndex = 0;
            // 
            // TreeImages
            // 
            this.TreeImages.ImageSize = new System.Drawing.Size(16, 16);
            this.TreeImages.TransparentColor = System.Drawing.Color.Transparent;
            // 
            // Label1
            // 
            this.Label1.Location = new System.Drawing.Point(8, 4);
            this.Label1.Name = "Label1";
            this.Label1.Size = new System.Drawing.Size(300, 20);
            this.Label1.TabIndex = 1;
            this.Label1.Text = "Select a coordinate system:";
            // 
            // btnImport
            // 
            this.btnImport.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnImport.Location = new System.Drawing.Point(310, 24);
            this.btnImport.Name = "btnImport";
            this.btnImport.Size = new System.Drawing.Size(76, 24);
            this.btnImport.TabIndex = 2;
            this.btnImport.Text = "Import...";
            // 
            // btnNew
            // 
            this.btnNew.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnNew.Location = new System.Drawing.Point(310, 52);
            this.btnNew.Name = "btnNew";
            this.btnNew.Size = new System.Drawing.Size(76, 24);
            this.btnNew.TabIndex = 3;
            this.btnNew.Text = "&New";
            // 
            // btnOK
            // 
            this.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnOK.Location = new System.Drawing.Point(113, 318);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(76, 24);
            this.btnOK.TabIndex = 4;
            this.btnOK.Text = "OK";
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(197, 318);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(76, 24);
            this.btnCancel.TabIndex = 5;
            this.btnCancel.Text = "Cancel";
            // 
            // mnuNewCoordinateSystem
            // 
            this.mnuNewCoordinateSystem.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.mnuNewGeoCoordSystem,
            this.mnuNewProjCoordSystem});
            // 
            // mnuNewGeoCoordSystem
            // 
            this.mnuNewGeoCoordSystem.Index = 0;
            this.mnuNewGeoCoordSystem.Text = "Geographic Coordinate System...";
            // 
            // mnuNewProjCoordSystem
            // 
            this.mnuNewProjCoordSystem.Index = 1;
            this.mnuNewProjCoordSystem.Text = "Projected Coordinate System...";
            // 
            // SelectCoordinateSystem
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(390, 348);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnNew);
            this.Controls.Add(this.btnImport);
            this.Controls.Add(this.Label1);
            this.Controls.Add(this.treeSystems);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "SelectCoordinateSystem";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Select Coordinate System";
            this.ResumeLayout(false);

            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            this.treeSystems.DoubleClick += new System.EventHandler(this.btnOK_Click);
            this.treeSystems.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.treeSystems_AfterSelect);
            this.btnNew.Click += new System.EventHandler(this.btnNew_Click);
            this.mnuNewGeoCoordSystem.Click += new System.EventHandler(this.mnuNewGeoCoordSystem_Click);
            this.mnuNewProjCoordSystem.Click += new System.EventHandler(this.mnuNewProjCoordSystem_Click);
            this.btnImport.Click += new System.EventHandler(this.btnImport_Click);
        }
        #endregion

        #region Event Handlers
        /// <summary>
        /// Root of the branch filled from .prj files on disk.
        /// </summary>
        private TreeNode _PreBaseNode;
        /// <summary>
        /// Root under which AddCustom puts every system created, imported or preset without a
        /// matching file.
        /// </summary>
        private TreeNode _CustomBaseNode;
        /// <summary>
        /// Holds the preset given through CoordinateSystem and, after OK, the chosen system;
        /// AddPrjFiles also compares file names against it.
        /// </summary>
        private ISpatialReference _System;
        private void ListCoordSystems()
        {
            // predefined coordinate systems are in
            // \Documents and Settings\{username}\Application Data\ESRI\Desktop{version}\ArcMap\Coordinate Systems
            // 
            // Examples are 10.0.versionstring  or 9.3 /etc,
            //
            // we look for a folder called "{applicationdata}/ESRI/Desktop{product.version}/ArcMap/Coordinate Systems" and
            // use that if it exists
            string sCSroot = null;
            // The tree is rebuilt from scratch, so the two roots are always its only top-level
            // nodes.
            this.treeSystems.Nodes.Clear();
            _PreBaseNode = this.treeSystems.Nodes.Add("Predefined");
            _CustomBaseNode = this.treeSystems.Nodes.Add("<custom>");
            try
            {
                var rt = ESRI.ArcGIS.RuntimeManager.ActiveRuntime;
                string sVersionString = ESRI.ArcGIS.RuntimeManager.ActiveRuntime.Version;
                // For example, a runtime version of "10.0" gives
                // ApplicationData\ESRI\Desktop10.0\ArcMap\Coordinate Systems.
                sCSroot = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"ESRI\Desktop" + sVersionString + @"\ArcMap\Coordinate Systems");
            }
            catch (Exception)
            {
                // Directory.Exists returns false for an empty path, so a failed runtime lookup
                // just leaves the Predefined branch empty.
                sCSroot = "";
            }

            if (System.IO.Directory.Exists(sCSroot))
            {
                AddPrjFiles(sCSroot, _PreBaseNode);
            }

        }


        // Recursive routine to add folders and PRJ files in a folder
        private void AddPrjFiles(string sFolder, TreeNode parent)
        {
            TreeNode thisNode = null;
            // Subfolders are added before files, so at each level folders come first; recursion
            // follows the directory tree to any depth.
            foreach (string sSubFolder in System.IO.Directory.GetDirectories(sFolder))
            {
                thisNode = parent.Nodes.Add(System.IO.Path.GetFileName(sSubFolder));
                thisNode.ImageIndex = 0;
                thisNode.SelectedImageIndex = 0;
                AddPrjFiles(sSubFolder, thisNode);
            }

            foreach (string sFile in System.IO.Directory.GetFiles(sFolder, "*.prj"))
            {
                thisNode = parent.Nodes.Add(System.IO.Path.GetFileNameWithoutExtension(sFile));
                thisNode.ImageIndex = 1;
                thisNode.SelectedImageIndex = 1;
                // Only the path is kept; the file is parsed when OK is pressed, not while the tree
                // is built.
                thisNode.Tag = sFile;
                // Matching is by name only; if several files share the preset's name, the last one
                // found ends up selected.
                if (_System != null && thisNode.Text == _System.Name)
                {
                    this.treeSystems.SelectedNode = thisNode;
                }
            }
        }
        private void EnableOK()
        {
            TreeNode selNode = null;
            selNode = this.treeSystems.SelectedNode;
            // Folder nodes and both roots carry no Tag, so selecting them disables OK.
            if (selNode == null || selNode.Tag == null)
            {
                this.btnOK.Enabled = false;
                return;
            }
            this.btnOK.Enabled = true;
        }

        private void AddCustom(ISpatialReference System)
        {
            TreeNode thisNode = null;

            // No check for duplicates is made, so adding the same system twice gives two nodes.
            // Selecting the new node raises AfterSelect, which updates OK.
            thisNode = _CustomBaseNode.Nodes.Add(System.Name);
            thisNode.Tag = System;
            thisNode.ImageIndex = 1;
            thisNode.SelectedImageIndex = 1;
            this.treeSystems.SelectedNode = thisNode;
        }
        protected override void OnLoad(EventArgs e)
        {
            ListCoordSystems();
            // A preset whose name matched no .prj file is added under <custom> so it still appears
            // selected; with no preset nothing is selected.
            if (_System != null && this.treeSystems.SelectedNode == null)
            {
                this.AddCustom(_System);
            }

            // The tree is filled before base.OnLoad, so Load event handlers see it complete.
            base.OnLoad(e);
        }

        private void Initialize()
        {
            TreeImages.Images.Add(CVResourceLoader.LoadBitmap("Folder-16.gif"));
            TreeImages.Images.Add(CVResourceLoader.LoadBitmap("CoordinateSystem-16.gif"));
            this.Icon = CVResourceLoader.LoadIcon("CV.ico");
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Get or set the Spatial Reference object used in this dialog.
        /// </summary>
        public ISpatialReference CoordinateSystem
        {
            get
            {
                return _System;
            }
            set
            {
                _System = value;
            }
        }
        #endregion

        #region Events
        private void btnOK_Click(object sender, System.EventArgs e)
        {
            TreeNode selNode = null;
            selNode = this.treeSystems.SelectedNode;
            if ((selNode != null) && (selNode.Tag != null))
            {
                if (selNode.Tag is ISpatialReference)
                {
                    // Custom nodes already hold the object and are used as they are.
                    _System = (ISpatialReference)selNode.Tag;
                }
                else if (selNode.Tag is string)
                {
                    string fn = Convert.ToString(selNode.Tag);

                    ESRI.ArcGIS.Geometry.SpatialReferenceEnvironmentClass sp_env = new ESRI.ArcGIS.Geometry.SpatialReferenceEnvironmentClass();
                    try
                    {
                        // A .prj file that cannot be read shows the error and returns, leaving the
                        // dialog open and _System unchanged.
                        _System = sp_env.CreateESRISpatialReferenceFromPRJFile(fn);
                    }
                    catch (Exception ex)
                    {
                        RenmeLix.BasicUI.MessageBox.Show(this, ex.Message, "Error Reading Spatial Reference", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, ex.StackTrace, 400, true);
                        return;
                    }
                }
            }
            else
            {
                // Without a usable selection nothing happens; this also covers a double-click on a
                // folder, since DoubleClick shares this handler.
                return;
            }

            // Setting DialogResult marks the result for ShowDialog callers; Cancel needs no
            // handler because btnCancel carries DialogResult.Cancel.
            this.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.Close();

        }

        private void treeSystems_AfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e)
        {
            EnableOK();
        }
        #endregion

        private void btnNew_Click(object sender, System.EventArgs e)
        {
            // The point is in form coordinates, placing the menu just below the New button.
            this.mnuNewCoordinateSystem.Show(this, new System.Drawing.Point(btnNew.Left, btnNew.Bottom));
        }

        private void mnuNewGeoCoordSystem_Click(object sender, System.EventArgs e)
        {
            ESRI.ArcGIS.CatalogUI.GeographicCoordinateSystemDialog frm = new ESRI.ArcGIS.CatalogUI.GeographicCoordinateSystemDialog();
            ESRI.ArcGIS.Geometry.IGeographicCoordinateSystem yourGeoCoordSystem = null;
            // The dialog is parented to this form through its window handle; a null result adds
            // nothing.
            yourGeoCoordSystem = frm.DoModalCreate(this.Handle.ToInt32());
            if (yourGeoCoordSystem != null)
            {
                this.AddCustom(yourGeoCoordSystem);
            }
        }

        private void mnuNewProjCoordSystem_Click(object sender, System.EventArgs e)
        {
            ESRI.ArcGIS.CatalogUI.ProjectedCoordinateSystemDialog frm = new ESRI.ArcGIS.CatalogUI.ProjectedCoordinateSystemDialog();
            ESRI.ArcGIS.Geometry.IProjectedCoordinateSystem yourProjectedCoordSystem = null;
            // Same flow as the geographic case, for a projected system.
            yourProjectedCoordSystem = frm.DoModalCreate(this.Handle.ToInt32());
            if (yourProjectedCoordSystem != null)
            {
                this.AddCustom(yourProjectedCoordSystem);

            }
        }

        private void btnImport_Click(object sender, System.EventArgs e)
        {
            ESRI.ArcGIS.CatalogUI.GxDialog frm = new ESRI.ArcGIS.CatalogUI.GxDialogClass();
            ESRI.ArcGIS.Catalog.IEnumGxObject gotSelections = null;
            // Only geodatasets can be picked, and single selection means only the first item is
            // read below.
            frm.ObjectFilter = new ESRI.ArcGIS.Catalog.GxFilterGeoDatasetsClass();
            frm.AllowMultiSelect = false;
            frm.Title = "Select a Data Source";
            if (frm.DoModalOpen(this.Handle.ToInt32(), out gotSelections))
            {
                ESRI.ArcGIS.Geodatabase.IGeoDataset myGeoDS = null;
                try
                {
                    gotSelections.Reset();
                    // After Reset, Next gives the one chosen object; opening its name yields the
                    // dataset whose SpatialReference becomes a custom node. A failed open or cast
                    // lands in the catch and adds no node.
                    myGeoDS = (IGeoDataset)gotSelections.Next().InternalObjectName.Open();
                    this.AddCustom(myGeoDS.SpatialReference);
                }
                catch (Exception ex)
                {
                    RenmeLix.BasicUI.MessageBox.Show(this, ex.Message, "Error Importing Spatial Reference", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, ex.StackTrace, 400, true);
                }
            }
        }
    }
}
