/*
 * Collects a name and a set of layers for a new symbol shot in a modal dialog. The caller fills
 * Layers, and may set ExistingNames and ShotName, before showing it. OnLoad puts ShotName in the
 * name box and lists every layer checked. OK checks the trimmed name against being empty and
 * against existing names, ignoring case, and requires at least one checked layer. It then stores
 * the name and the checked layers and closes with DialogResult.OK; Cancel closes and leaves
 * SelectedLayers unchanged.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;

using RenmeLix.Analysis;
using RenmeLix.Utility;

namespace RenmeLix.SymbolSaver
{
    /// <summary>
    /// Asks for the name of a new symbol shot and the layers whose current renderers it takes.
    /// The caller fills Layers (every layer is offered checked) and ExistingNames before showing it.
    /// </summary>
    public class NewSymbolShotDialog : Form
    {
        #region Member Variables
        /// <summary>
        /// Filled by the caller through Layers and read only in OnLoad, so layers added after
        /// loading are not listed.
        /// </summary>
        private ArrayList _Layers = new ArrayList();
        private ICollection<string> _ExistingNames = new List<string>();
        private string _ShotName = "";
        /// <summary>
        /// Stays empty if the dialog is cancelled before OK has ever succeeded.
        /// </summary>
        private ArrayList _SelectedLayers = new ArrayList();
        private System.Windows.Forms.Label lblName;
        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.Label lblLayers;
        private System.Windows.Forms.CheckedListBox lstLayers;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
        private System.ComponentModel.Container components = null;
        #endregion

        #region Constructors
        public NewSymbolShotDialog()
        {
            InitializeComponent();
            Icon = CVResourceLoader.LoadIcon("CV.ico");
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
        private void InitializeComponent()
        {
            this.lblName = new System.Windows.Forms.Label();
            this.txtName = new System.Windows.Forms.TextBox();
            this.lblLayers = new System.Windows.Forms.Label();
            this.lstLayers = new System.Windows.Forms.CheckedListBox();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lblName
            // 
            this.lblName.Location = new System.Drawing.Point(8, 8);
            this.lblName.Name = "lblName";
            this.lblName.Size = new System.Drawing.Size(60, 20);
            this.lblName.TabIndex = 0;
            this.lblName.Text = "Name";
            this.lblName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtName
            // 
            this.txtName.Location = new System.Drawing.Point(72, 8);
            this.txtName.Name = "txtName";
            this.txtName.Size = new System.Drawing.Size(216, 20);
            this.txtName.TabIndex = 1;
            // 
            // lblLayers
            // 
            this.lblLayers.Location = new System.Drawing.Point(8, 36);
            this.lblLayers.Name = "lblLayers";
            this.lblLayers.Size = new System.Drawing.Size(280, 20);
            this.lblLayers.TabIndex = 2;
            this.lblLayers.Text = "Save the symbols of these layers:";
            this.lblLayers.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lstLayers
            // 
            this.lstLayers.CheckOnClick = true;
            this.lstLayers.Location = new System.Drawing.Point(8, 58);
            this.lstLayers.Name = "lstLayers";
            this.lstLayers.Size = new System.Drawing.Size(280, 154);
            this.lstLayers.TabIndex = 3;
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(132, 222);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 4;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(213, 222);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 5;
            this.btnCancel.Text = "Cancel";
            // 
            // NewSymbolShotDialog
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(296, 253);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.lstLayers);
            this.Controls.Add(this.lblLayers);
            this.Controls.Add(this.txtName);
            this.Controls.Add(this.lblName);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "NewSymbolShotDialog";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "New Symbol Shot";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion

        /// <summary>
        /// The layers offered; each is listed by name and checked.
        /// </summary>
        public IList Layers
        {
            get { return _Layers; }
        }

        /// <summary>
        /// Names already taken by the analysis's shots; the new name must differ from each (case
        /// is ignored).
        /// </summary>
        public ICollection<string> ExistingNames
        {
            get { return _ExistingNames; }
            set { _ExistingNames = value; }
        }

        /// <summary>
        /// Before showing, it sets the starting text of the name box. After OK, it holds the
        /// trimmed name that passed the checks, so "  Roads " becomes "Roads".
        /// </summary>
        public string ShotName
        {
            get { return _ShotName; }
            set { _ShotName = value; }
        }

        /// <summary>
        /// The checked layers, once OK was clicked.
        /// </summary>
        public ICollection SelectedLayers
        {
            get { return _SelectedLayers; }
        }

        protected override void OnLoad(EventArgs e)
        {
            txtName.Text = _ShotName;
            // Cleared first so the list holds exactly the Layers contents, each added with its
            // check set to true.
            lstLayers.Items.Clear();
            foreach (ICVLayer layer in _Layers)
            {
                lstLayers.Items.Add(new LayerItem(layer), true);
            }
            base.OnLoad(e);
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Trimmed before both checks, so a name of only spaces counts as empty and " Roads"
            // matches an existing "roads".
            string name = txtName.Text.Trim();
            if (name.Length == 0)
            {
                RenmeLix.BasicUI.MessageBox.Show(this, "Please enter a name for the symbol shot.", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            foreach (string existing in _ExistingNames)
            {
                if (string.Equals(existing, name, StringComparison.OrdinalIgnoreCase))
                {
                    RenmeLix.BasicUI.MessageBox.Show(this, "A symbol shot named '" + name + "' already exists.  Please choose a different name.", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    return;
                }
            }
            // Each failed check returns without closing, so the user's name and check marks stay
            // in place to correct.
            if (lstLayers.CheckedItems.Count == 0)
            {
                RenmeLix.BasicUI.MessageBox.Show(this, "Please check at least one layer.", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }

            _ShotName = name;
            // Cleared so only the layers checked at this click remain.
            _SelectedLayers.Clear();
            foreach (LayerItem item in lstLayers.CheckedItems)
            {
                _SelectedLayers.Add(item.Layer);
            }
            // The OK button has no DialogResult of its own, unlike Cancel, so it is set here for
            // ShowDialog to report OK.
            DialogResult = DialogResult.OK;
            Close();
        }

        /// <summary>
        /// A layer listed by its name.
        /// </summary>
        private class LayerItem
        {
            public ICVLayer Layer;

            public LayerItem(ICVLayer layer)
            {
                Layer = layer;
            }

            /// <summary>
            /// The CheckedListBox shows each item through ToString, so each row shows its layer's
            /// Name.
            /// </summary>
            public override string ToString()
            {
                return Layer.Name;
            }
        }
    }
}
