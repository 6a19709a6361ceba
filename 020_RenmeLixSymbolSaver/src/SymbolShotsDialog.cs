/*
 * Shows a single-instance, modeless dialog that lists the symbol shots held by the analysis's
 * symbol saver tool. It lets the user create, delete and apply shots, and shows a cached legend
 * bitmap when exactly one shot is selected. The static Show method builds the form on first use
 * and owns it to the ArcGIS application window; the Closed handler drops the static reference, so
 * the next Show builds a fresh form. Each command changes Tool.Shots, rebuilds the list through
 * ListShots and marks the analysis dirty. The window position is restored in OnLoad and saved on
 * each later move or resize.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using RenmeLix.Utility;

using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Framework;

namespace RenmeLix.SymbolSaver
{
    public class SymbolShotsDialog : Form
    {
        #region Member Variables
        private ICVAnalysis _Analysis;
        private SymbolSaverDecisionTool _Tool;
        /// <summary>
        /// Legend bitmaps keyed by shot, filled by ShowPreview the first time a shot is previewed,
        /// so each shot's legend is built once per dialog instance.
        /// </summary>
        private Dictionary<SymbolShot,Bitmap> _Previews = new Dictionary<SymbolShot,Bitmap>();
        private System.Windows.Forms.ListView lstShots;
        private System.Windows.Forms.ColumnHeader colName;
        private System.Windows.Forms.ToolStrip Toolbar;
        private System.Windows.Forms.ToolStripButton btnNew;
        private System.Windows.Forms.ToolStripButton btnDelete;
        private System.Windows.Forms.ToolStripButton btnApply;
        private System.Windows.Forms.PictureBox pctPreview;
        private System.Windows.Forms.Panel pnlPreview;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ToolStripButton btnHelp;
        /// <summary>
        /// The one open dialog, or null after it closes; Show sets it and _Instance_Closed clears
        /// it.
        /// </summary>
        private static SymbolShotsDialog _Instance;
        private System.ComponentModel.Container components = null;
        #endregion

        public static SymbolShotsDialog Instance
        {
            get { return _Instance; }
        }

        /// <summary>
        /// An existing instance is reused and shown again; the Closing and Closed handlers are
        /// attached only when a new form is created, so they are never attached twice to one form.
        /// </summary>
        public static SymbolShotsDialog Show(ICVAnalysis analysis)
        {
            if (_Instance == null)
            {
                _Instance = new SymbolShotsDialog(analysis);
                // The owner handle comes from the ArcGIS application reached through the
                // document's parent.
                GUIHelper.SetOwnerWindow(_Instance, new IntPtr(((IApplication)analysis.Document.Document.Parent).hWnd));
                _Instance.Closing += new CancelEventHandler(_Instance_Closing);
                _Instance.Closed += new EventHandler(_Instance_Closed);
            }

            _Instance.Show();
            return _Instance;
        }

        public static bool InstanceVisible
        {
            get { return _Instance != null && _Instance.Visible; }
        }

        private static void _Instance_Closing(object sender, CancelEventArgs e)
        {
            // Removes the owner link while the form closes, before Closed drops the static
            // reference.
            GUIHelper.SetOwnerWindow(_Instance, IntPtr.Zero);
        }

        private static void _Instance_Closed(object sender, EventArgs e)
        {
            _Instance = null;
        }
 
        #region Constructors
        public SymbolShotsDialog(ICVAnalysis analysis)
        {
            InitializeComponent();
            _Analysis = analysis;
            Icon = CVResourceLoader.LoadIcon("CV.ico");
            Text = "Symbol Shots in " + analysis.Name;
            // An empty saved state for this form name means no stored position, so the form
            // centers on screen; otherwise Manual lets LoadWindowPos in OnLoad place it.
            if (GUIHelper.LoadWindowState(Name, analysis).Count == 0)
            {
                StartPosition = FormStartPosition.CenterScreen;
            }
            else
            {
                StartPosition = FormStartPosition.Manual;
            }
        }
        #endregion

        #region Dispose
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
        #endregion

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SymbolShotsDialog));
            this.lstShots = new System.Windows.Forms.ListView();
            this.colName = new System.Windows.Forms.ColumnHeader();
            this.Toolbar = new System.Windows.Forms.ToolStrip();
            this.btnNew = new System.Windows.Forms.ToolStripButton();
            this.btnDelete = new System.Windows.Forms.ToolStripButton();
            this.btnApply = new System.Windows.Forms.ToolStripButton();
            this.pctPreview = new System.Windows.Forms.PictureBox();
            this.pnlPreview = new System.Windows.Forms.Panel();
            this.label1 = new System.Windows.Forms.Label();
            this.btnHelp = new System.Windows.Forms.ToolStripButton();
            this.Toolbar.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pctPreview)).BeginInit();
            this.pnlPreview.SuspendLayout();
            this.SuspendLayout();
            // 
            // lstShots
            // 
            this.lstShots.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colName});
            this.lstShots.FullRowSelect = true;
            this.lstShots.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
            this.lstShots.HideSelection = false;
            this.lstShots.Location = new System.Drawing.Point(4, 28);
            this.lstShots.Name = "lstShots";
            this.lstShots.Size = new System.Drawing.Size(232, 288);
            this.lstShots.TabIndex = 3;
            this.lstShots.UseCompatibleStateImageBehavior = false;
            this.lstShots.View = System.Windows.Forms.View.Details;
            this.lstShots.DoubleClick += new System.EventHandler(this.lstShots_DoubleClick);
            this.lstShots.SelectedIndexChanged += new System.EventHandler(this.lstShots_SelectedIndexChanged);
            // 
            // colName
            // 
            this.colName.Text = "Shot";
            this.colName.Width = 149;
            // 
            // Toolbar
            // 
            this.Toolbar.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnNew,
            this.btnDelete,
            this.btnApply,
            this.btnHelp});
            this.Toolbar.Location = new System.Drawing.Point(0, 0);
            this.Toolbar.Name = "Toolbar";
            this.Toolbar.Size = new System.Drawing.Size(477, 25);
            this.Toolbar.TabIndex = 4;
            this.Toolbar.Text = "toolStrip1";
            // 
            // btnNew
            // 
            this.btnNew.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnNew.Image = global::RenmeLix.SymbolSaver.Properties.Resources.New_16;
            this.btnNew.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnNew.Name = "btnNew";
            this.btnNew.Size = new System.Drawing.Size(23, 22);
            this.btnNew.ToolTipText = "New Symbol Show";
            this.btnNew.Click += new System.EventHandler(this.btnNew_Click);
            // 
            // btnDelete
            // 
            this.btnDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnDelete.Image = global::RenmeLix.SymbolSaver.Properties.Resources.Delete_16;
            this.btnDelete.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new System.Drawing.Size(23, 22);
            this.btnDelete.ToolTipText = "Delete Symbol Shot";
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // btnApply
            // 
            this.btnApply.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnApply.Image = global::RenmeLix.SymbolSaver.Properties.Resources.Apply_16;
            this.btnApply.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnApply.Name = "btnApply";
            this.btnApply.Size = new System.Drawing.Size(23, 22);
            this.btnApply.ToolTipText = "Apply Symbol Shot";
            this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
            // 
            // pctPreview
            // 
            this.pctPreview.BackColor = System.Drawing.Color.White;
            this.pctPreview.Location = new System.Drawing.Point(0, 0);
            this.pctPreview.Name = "pctPreview";
            this.pctPreview.Size = new System.Drawing.Size(200, 200);
            this.pctPreview.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.pctPreview.TabIndex = 5;
            this.pctPreview.TabStop = false;
            // 
            // pnlPreview
            // 
            this.pnlPreview.AutoScroll = true;
            this.pnlPreview.BackColor = System.Drawing.Color.White;
            this.pnlPreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pnlPreview.Controls.Add(this.pctPreview);
            this.pnlPreview.Location = new System.Drawing.Point(240, 48);
            this.pnlPreview.Name = "pnlPreview";
            this.pnlPreview.Size = new System.Drawing.Size(232, 268);
            this.pnlPreview.TabIndex = 6;
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(240, 28);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(232, 20);
            this.label1.TabIndex = 7;
            this.label1.Text = "Legend Preview";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnHelp
            // 
            this.btnHelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
            this.btnHelp.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(23, 22);
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
            // 
            // SymbolShotsDialog
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(477, 320);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.pnlPreview);
            this.Controls.Add(this.Toolbar);
            this.Controls.Add(this.lstShots);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimumSize = new System.Drawing.Size(250, 284);
            this.Name = "SymbolShotsDialog";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Symbol Shots in";
            this.Toolbar.ResumeLayout(false);
            this.Toolbar.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pctPreview)).EndInit();
            this.pnlPreview.ResumeLayout(false);
            this.pnlPreview.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        private void ShowPreview(SymbolShot shot)
        {
            // Look for a cached preview.
            Bitmap preview;
            // A cache hit reuses the stored bitmap; a miss builds the legend from the active map
            // and stores it, so reselecting the shot skips GetLegendPreview.
            if (_Previews.ContainsKey(shot))
            {
                preview = _Previews[shot];
            }
            else
            {
                IMap map = (IMap)_Analysis.Document.ActiveMap;
                preview = shot.GetLegendPreview(_Analysis, map);
                _Previews[shot] = preview;
            }
            pctPreview.Image = preview;
        }
        #region Commands
        private void NewShot()
        {
            NewSymbolShotDialog dlg = new NewSymbolShotDialog();
            // Only layers whose ArcGIS layer is an IGeoFeatureLayer or IRasterLayer are offered to
            // the new-shot dialog; other layers are skipped.
            foreach (ICVLayer layer in _Analysis.Layers)
            {
                object arcLayer = layer.GetArcLayer("");
                if (arcLayer is IGeoFeatureLayer || arcLayer is IRasterLayer)
                {
                    dlg.Layers.Add(layer);
                }
            }
            dlg.ExistingNames = Tool.GetShotNames();
            if (dlg.ShowDialog(this) == DialogResult.OK)
            {
                SymbolShot shot = new SymbolShot();
                shot.Name = dlg.ShotName;
                // Renderers are read from the chosen layers as they are at this moment; the shot
                // list then changes, so the list is rebuilt and the analysis flagged dirty.
                shot.SetCurrentRenderers(dlg.SelectedLayers);
                Tool.Shots.Add(shot);
                ListShots();
                _Analysis.Dirty = true;
            }
        }

        private void DeleteSelectedShots()
        {
            // Shots are removed from Tool.Shots only, while the list items stay in place until
            // ListShots clears them, so SelectedItems is not changed during the loop.
            foreach (ListViewItem item in lstShots.SelectedItems)
            {
                SymbolShot shot = (SymbolShot)item.Tag;
                Tool.Shots.Remove(shot);
            }
            ListShots();
            _Analysis.Dirty = true;
        }

        private void ApplySelectedShot()
        {
            // If several items are selected, only the first is applied; the TOC and view are
            // refreshed afterward so the new symbology appears.
            if (lstShots.SelectedItems.Count > 0)
            {
                SymbolShot shot = (SymbolShot)lstShots.SelectedItems[0].Tag;
                shot.Apply(_Analysis);
                _Analysis.Document.RefreshTOC(null);
                _Analysis.Document.RefreshView(null);
            }
        }
        #endregion

        private void EnableButtons()
        {
            // Delete works on any number of selected shots, while Apply needs exactly one; with
            // two selected, Delete is enabled and Apply disabled.
            btnDelete.Enabled = lstShots.SelectedItems.Count > 0;
            btnApply.Enabled = lstShots.SelectedItems.Count == 1;
        }

        protected override void OnLoad(EventArgs e)
        {
            GUIHelper.LoadWindowPos(this, _Analysis);
            ListShots();
            base.OnLoad(e);
        }
        protected override void OnLocationChanged(EventArgs e)
        {
            // Skips saving until the form has been created, since the designer and startup sizing
            // also raise these events.
            if (Created)
            {
                GUIHelper.SaveWindowPos(this, _Analysis);
            }
            base.OnLocationChanged(e);
        }

        protected override void OnSizeChanged(EventArgs e)
        {
            if (Created)
            {
                GUIHelper.SaveWindowPos(this, _Analysis);
            }
            base.OnSizeChanged(e);
        }

        private void ListShots()
        {
            // Rebuilds every item from Tool.Shots; each item's Tag holds its shot, which the
            // commands and the preview read back.
            lstShots.Items.Clear();
            foreach (SymbolShot shot in Tool.Shots)
            {
                ListViewItem item = lstShots.Items.Add(shot.Name);
                item.Tag = shot;
            }
        }

        private SymbolSaverDecisionTool Tool
        {
            get
            {
                // Looked up once by a fixed Guid key in the analysis tools and then cached; the
                // cast throws if that entry is not a SymbolSaverDecisionTool.
                if (_Tool == null)
                {
                    _Tool = (SymbolSaverDecisionTool)_Analysis.Tools[new Guid("6F1E7999-64F3-47FB-AF20-3DFDF6161214")];
                }
                return _Tool;
            }
        }

        private void lstShots_SelectedIndexChanged(object sender, EventArgs e)
        {
            EnableButtons();
            // A preview is shown only for a single selection; zero or several selected shots clear
            // the picture.
            if (lstShots.SelectedItems.Count == 1)
            {
                ShowPreview((SymbolShot)lstShots.SelectedItems[0].Tag);
            }
            else
            {
                pctPreview.Image = null;
            }
        }

        private void btnNew_Click(object sender, EventArgs e)
        {
            NewShot();
        }

        private void btnDelete_Click(object sender, EventArgs e)
        {
            DeleteSelectedShots();
        }

        private void btnApply_Click(object sender, EventArgs e)
        {
            ApplySelectedShot();
        }

        private void lstShots_DoubleClick(object sender, EventArgs e)
        {
            // Applies only with exactly one shot selected, the same rule that enables btnApply.
            if (lstShots.SelectedItems.Count == 1)
            {
                ApplySelectedShot();
            }
        }

        private void btnHelp_Click(object sender, EventArgs e)
        {
            CVHtmlHelper.DisplayTopic("Presentation\\symbology_saver.htm");
        }

    }
}
