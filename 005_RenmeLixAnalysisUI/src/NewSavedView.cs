/*
 * A modal dialog names a new or edited saved view of an analysis and collects the settings to
 * store with it. The caller sets View and IsDiagramView before showing it, because OnLoad reads
 * them. OnLoad fills the layer list and the zoom-layer combo from the analysis layers, and
 * restores the choices found in the edited view's serialized state. OK trims and validates the
 * name and gathers the checked layers. After DialogResult.OK the caller reads ViewName,
 * SaveSymbology, SymbolLayers, ZoomToMapExtent, ExtentLayerId and EditSettings.
 */
using System;
using System.Windows.Forms;

using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.esriSystem;

using RenmeLix.Analysis;
using RenmeLix.Utility;
using RenmeLix.BasicUI;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI
{
	public class NewSavedView : System.Windows.Forms.Form
	{
		#region Private Variables
		private bool _bSymbology = false;
		/// <summary>
		/// When true, OnLoad hides the symbology and extent sections, shrinks the form and skips
		/// filling the layer lists.
		/// </summary>
		private bool _bDiagram = false;
		/// <summary>
		/// Guards lstLayers_ItemChecked so the item changes it makes itself do not propagate again.
		/// </summary>
		private bool _IgnoreItemCheck = false;

		internal System.Windows.Forms.CheckBox chkSymbology;
		internal System.Windows.Forms.Panel pnlSymbology;
		internal System.Windows.Forms.ListView lstLayers;
		internal System.Windows.Forms.ColumnHeader colLayer;
        internal System.Windows.Forms.ImageList ListImages;
		private RenmeLix.Analysis.ICVAnalysis _Analysis = null;
		private System.ComponentModel.IContainer components;
		internal System.Windows.Forms.Label lblMsg;
		internal System.Windows.Forms.TextBox txtName;
		internal System.Windows.Forms.Button btnOK;
		internal System.Windows.Forms.Button btnCancel;
		#endregion
		#region Properties
		private ICVAnalysis Analysis
		{
			get 
			{
				return _Analysis;
			}
		}
		#endregion
		/// <summary>
		/// Shown in txtName on load and replaced by the trimmed text when OK succeeds.
		/// </summary>
		private string _sName = "New Saved View";
		private System.Windows.Forms.CheckBox chkChgNameOnly;
	    private System.Windows.Forms.GroupBox grpExtent;
	    private System.Windows.Forms.ComboBox cmbZoomLayer;
	    private System.Windows.Forms.RadioButton optLayerExtent;
	    private System.Windows.Forms.RadioButton optMapExtent;
	    /// <summary>
	    /// Null means a new view is being created; non-null means an existing view is being edited.
	    /// </summary>
	    private ICVViewState _editView = null;

	    private System.Collections.Generic.List<ICVLayer> _SymbolLayers = new System.Collections.Generic.List<ICVLayer>();

		#region Constructor
		// This form is used for new and edit saved views

		public NewSavedView(RenmeLix.Analysis.ICVAnalysis analysis)
		{
			_Analysis = analysis;

			InitializeComponent();

			Initialize();
		}
		#endregion

		#region Dispose
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
				
			}
			base.Dispose( disposing );
		}
		#endregion

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(NewSavedView));
			this.lblMsg = new System.Windows.Forms.Label();
			this.txtName = new System.Windows.Forms.TextBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.chkSymbology = new System.Windows.Forms.CheckBox();
			this.pnlSymbology = new System.Windows.Forms.Panel();
			this.lstLayers = new System.Windows.Forms.ListView();
			this.colLayer = new System.Windows.Forms.ColumnHeader();
			this.ListImages = new System.Windows.Forms.ImageList(this.components);
			this.chkChgNameOnly = new System.Windows.Forms.CheckBox();
			this.grpExtent = new System.Windows.Forms.GroupBox();
			this.cmbZoomLayer = new System.Windows.Forms.ComboBox();
			this.optLayerExtent = new System.Windows.Forms.RadioButton();
			this.optMapExtent = new System.Windows.Forms.RadioButton();
			this.pnlSymbology.SuspendLayout();
			this.grpExtent.SuspendLayout();
			this.SuspendLayout();
			// 
			// lblMsg
			// 
			this.lblMsg.Location = new System.Drawing.Point(5, 8);
			this.lblMsg.Name = "lblMsg";
			this.lblMsg.Size = new System.Drawing.Size(48, 20);
			this.lblMsg.TabIndex = 0;
			this.lblMsg.Text = "Name";
			// 
			// txtName
			// 
			this.txtName.Location = new System.Drawing.Point(48, 8);
			this.txtName.MaxLength = 50;
			this.txtName.Name = "txtName";
			this.txtName.Size = new System.Drawing.Size(192, 20);
			this.txtName.TabIndex = 1;
			this.txtName.TextChanged += new System.EventHandler(this.txtName_TextChanged);
			// 
			// btnOK
			// 
			this.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
			this.btnOK.Location = new System.Drawing.Point(68, 296);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(75, 23);
			this.btnOK.TabIndex = 2;
			this.btnOK.Text = "OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(148, 296);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 3;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// chkSymbology
			// 
			this.chkSymbology.AutoSize = true;
			this.chkSymbology.Location = new System.Drawing.Point(4, 4);
			this.chkSymbology.Name = "chkSymbology";
			this.chkSymbology.Size = new System.Drawing.Size(237, 17);
			this.chkSymbology.TabIndex = 4;
			this.chkSymbology.Text = "Save layer symbology for the selected layers:";
			this.chkSymbology.UseVisualStyleBackColor = true;
			this.chkSymbology.CheckedChanged += new System.EventHandler(this.chkSymbology_CheckedChanged);
			// 
			// pnlSymbology
			// 
			this.pnlSymbology.Controls.Add(this.chkSymbology);
			this.pnlSymbology.Controls.Add(this.lstLayers);
			this.pnlSymbology.Location = new System.Drawing.Point(4, 58);
			this.pnlSymbology.Name = "pnlSymbology";
			this.pnlSymbology.Size = new System.Drawing.Size(284, 148);
			this.pnlSymbology.TabIndex = 1;
			// 
			// lstLayers
			// 
			this.lstLayers.CheckBoxes = true;
			this.lstLayers.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colLayer});
			this.lstLayers.Enabled = false;
			this.lstLayers.FullRowSelect = true;
			this.lstLayers.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
			this.lstLayers.Location = new System.Drawing.Point(4, 24);
			this.lstLayers.MultiSelect = false;
			this.lstLayers.Name = "lstLayers";
			this.lstLayers.Size = new System.Drawing.Size(276, 120);
			this.lstLayers.SmallImageList = this.ListImages;
			this.lstLayers.Sorting = System.Windows.Forms.SortOrder.Ascending;
			this.lstLayers.TabIndex = 0;
			this.lstLayers.UseCompatibleStateImageBehavior = false;
			this.lstLayers.View = System.Windows.Forms.View.Details;
			this.lstLayers.ItemChecked += new System.Windows.Forms.ItemCheckedEventHandler(this.lstLayers_ItemChecked);
			// 
			// colLayer
			// 
			this.colLayer.Text = "Layer";
			this.colLayer.Width = 234;
			// 
			// ListImages
			// 
			this.ListImages.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ListImages.ImageStream")));
			this.ListImages.TransparentColor = System.Drawing.Color.Transparent;
			this.ListImages.Images.SetKeyName(0, "Data-16.gif");
			this.ListImages.Images.SetKeyName(1, "DynamicLayer-16.gif");
			// 
			// chkChgNameOnly
			// 
			this.chkChgNameOnly.AutoSize = true;
			this.chkChgNameOnly.Location = new System.Drawing.Point(48, 31);
			this.chkChgNameOnly.Name = "chkChgNameOnly";
			this.chkChgNameOnly.Size = new System.Drawing.Size(118, 17);
			this.chkChgNameOnly.TabIndex = 4;
			this.chkChgNameOnly.Text = "Change Name Only";
			this.chkChgNameOnly.UseVisualStyleBackColor = true;
			this.chkChgNameOnly.CheckedChanged += new System.EventHandler(this.chkChgNameOnly_CheckedChanged);
			// 
			// grpExtent
			// 
			this.grpExtent.Controls.Add(this.cmbZoomLayer);
			this.grpExtent.Controls.Add(this.optLayerExtent);
			this.grpExtent.Controls.Add(this.optMapExtent);
			this.grpExtent.Location = new System.Drawing.Point(4, 213);
			this.grpExtent.Name = "grpExtent";
			this.grpExtent.Size = new System.Drawing.Size(284, 69);
			this.grpExtent.TabIndex = 5;
			this.grpExtent.TabStop = false;
			this.grpExtent.Text = "Zoom Extent";
			// 
			// cmbZoomLayer
			// 
			this.cmbZoomLayer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbZoomLayer.FormattingEnabled = true;
			this.cmbZoomLayer.Location = new System.Drawing.Point(103, 39);
			this.cmbZoomLayer.Name = "cmbZoomLayer";
			this.cmbZoomLayer.Size = new System.Drawing.Size(175, 21);
			this.cmbZoomLayer.Sorted = true;
			this.cmbZoomLayer.TabIndex = 2;
			// 
			// optLayerExtent
			// 
			this.optLayerExtent.AutoSize = true;
			this.optLayerExtent.Location = new System.Drawing.Point(7, 41);
			this.optLayerExtent.Name = "optLayerExtent";
			this.optLayerExtent.Size = new System.Drawing.Size(99, 17);
			this.optLayerExtent.TabIndex = 1;
			this.optLayerExtent.Text = "Zoom to Layer: ";
			this.optLayerExtent.UseVisualStyleBackColor = true;
			this.optLayerExtent.CheckedChanged += new System.EventHandler(this.optLayerExtent_CheckedChanged);
			// 
			// optMapExtent
			// 
			this.optMapExtent.AutoSize = true;
			this.optMapExtent.Checked = true;
			this.optMapExtent.Location = new System.Drawing.Point(7, 20);
			this.optMapExtent.Name = "optMapExtent";
			this.optMapExtent.Size = new System.Drawing.Size(138, 17);
			this.optMapExtent.TabIndex = 0;
			this.optMapExtent.TabStop = true;
			this.optMapExtent.Text = "Use Current Map Extent";
			this.optMapExtent.UseVisualStyleBackColor = true;
			// 
			// NewSavedView
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(292, 324);
			this.Controls.Add(this.grpExtent);
			this.Controls.Add(this.chkChgNameOnly);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.txtName);
			this.Controls.Add(this.lblMsg);
			this.Controls.Add(this.pnlSymbology);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "NewSavedView";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "New Saved View";
			this.pnlSymbology.ResumeLayout(false);
			this.pnlSymbology.PerformLayout();
			this.grpExtent.ResumeLayout(false);
			this.grpExtent.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		#region Interface 
		public ICVViewState View
		{
			get 
			{
				return _editView;
			}
			set
			{
				// Setting View overwrites any name set earlier through ViewName, so set View first
				// when both are used.
				_editView = value;
				if (_editView != null)
				{
					_sName = _editView.Name;
				}
			}
		}

		public bool EditSettings
		{
			get
			{
				// For a new view the checkbox is hidden and unchecked by OnLoad, so this is true.
				return !chkChgNameOnly.Checked;
			}
		}

		public string ViewName
		{
			get	
			{	
				return _sName;
			}
			set
			{
				_sName = value;
			}
		}

		public bool SaveSymbology
		{
			get
			{
				return _bSymbology;
			}
			set
			{
				_bSymbology = value;
			}
		}

		public System.Collections.ICollection SymbolLayers
		{
			get 
			{
				return _SymbolLayers;
			}
			set
			{
				// The value must be a List<ICVLayer>; any other collection makes the cast throw.
				_SymbolLayers = (System.Collections.Generic.List<ICVLayer>) value;
			}
		}

        public bool ZoomToMapExtent
	    {
	        get { return optMapExtent.Checked; }
	    }

	    public Guid ExtentLayerId
	    {
	        get
	        {
                // The combo items hold each feature layer's ID as their Value, built in OnLoad;
                // Guid.Empty means no layer extent is chosen.
                return optLayerExtent.Checked 
                    ? (Guid)((ComboItem)cmbZoomLayer.SelectedItem).Value 
                    : Guid.Empty;
	        }
	    }

	    public bool IsDiagramView
		{
			get
			{
				return _bDiagram;
			}
			set
			{
				_bDiagram = value;
			}
		}
		#endregion 
		#region Private Methods
		private void Initialize()
		{
			Icon = CVResourceLoader.LoadIcon("CV.ico");
		}

		#region  Form Events
		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad (e);

			txtName.Text = _sName;
			txtName.Select();
			txtName.SelectAll();

			pnlSymbology.Visible = !_bDiagram;
            grpExtent.Visible = !_bDiagram;
			// The handler is called directly because Checked is already false, so setting it
			// raises no CheckedChanged and the panels would otherwise keep their old enablement.
			chkChgNameOnly.Visible = (_editView != null);
			chkChgNameOnly.Checked = false;
			chkSymbology.Checked = true;
			Guid extentLayerId = Guid.Empty;
			if (_editView != null)
			{
				chkChgNameOnly_CheckedChanged(null, null);
			}

			// Diagram views keep only the name row, so the layer setup below is skipped.
			if (_bDiagram)
			{
				this.Size = new System.Drawing.Size(298, 135);
				return;
			}

			ComboItem item;
			object arcLayer = null;
			ListViewItem lvi = null;
			System.Collections.IDictionary pdState = null;
			System.Collections.Generic.List<string> saveLayers = new System.Collections.Generic.List<string>();
			if (_editView != null)
			{
				// The state holds the keys read below, "ExtentLayer" and one "Layer_<lowercase
				// name>_Symbology" per layer whose symbology was saved.
				pdState = ListDictionarySerializer.UnSerialize(_editView.StateText);
				this.Text = "Edit Saved View";
                if (pdState.Contains("ExtentLayer"))
                {
                    // The stored ID text is parsed back into a Guid, and checking the layer option
                    // records that the view zooms to a layer.
                    extentLayerId = new Guid(pdState["ExtentLayer"].ToString());
                    optLayerExtent.Checked = true;
                }
                else
                {
                    optMapExtent.Checked = true;
                }
            }
			foreach(ICVLayer layer in _Analysis.Layers)
			{
				arcLayer = layer.GetArcLayer();
				// Only feature and raster layers can have symbology saved; only feature layers
				// (below) can serve as a zoom extent.
				if ((arcLayer is IGeoFeatureLayer) || (arcLayer is IRasterLayer))
				{
					lvi = lstLayers.Items.Add(layer.Name);
					lvi.Tag = layer;
					// Dynamic layers start checked and use image 1 of ListImages; other layers use
					// image 0.
					if (layer.IsDynamic)
					{
						lvi.Checked = true;
						lvi.ImageIndex = 1;
					}
					else
					{
						lvi.ImageIndex = 0;
					}
					// For example, a layer named "Parcels" matches the key
					// "Layer_parcels_Symbology".
					if ((pdState != null) && (pdState.Contains("Layer_" + layer.Name.ToLower() + "_Symbology")))
					{
						saveLayers.Add(layer.Name);
                    }
                }
                if (arcLayer is IGeoFeatureLayer)
                {
                    item = new ComboItem(layer.ID, layer.Name);
                    cmbZoomLayer.Items.Add(item);
                }
            }
			// If the state names any layers, exactly those are checked, replacing the
			// dynamic-layer defaults. An edited view with none saved gets the symbology box
			// unchecked. A new view keeps the defaults.
			if (saveLayers.Count > 0)
			{
				foreach(ListViewItem l in lstLayers.Items)
				{
					l.Checked = saveLayers.Contains(l.Text);
				}
				chkSymbology.Checked = true;
			}
			else
				if (_editView != null)
				{
					chkSymbology.Checked = false;
				}
            if (cmbZoomLayer.Items.Count > 0)
            {
                // When the lookup gives null, which is expected for Guid.Empty on a new view, the
                // first entry in the sorted combo is selected.
                var zoomLayer = _Analysis.Layers[extentLayerId];
                cmbZoomLayer.SelectedIndex =
                    zoomLayer == null
                        ? 0
                        : cmbZoomLayer.FindStringExact(zoomLayer.Name);
            }
            else
            {
                // With no feature layers, the map extent is the only possible choice.
                optMapExtent.Checked = true;
                optLayerExtent.Enabled = false;
            }

            // Called directly so the combo's enablement matches the radio even when no Checked
            // change fired above.
            optLayerExtent_CheckedChanged(null, null);
        }
		#endregion
		
		#region Button & Checkbox Events
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// Caption for the message boxes. Diagram mode overrides the edit caption.
			string CLR = "New Saved View";
			if (_editView != null)
			{
				CLR = "Edit Saved View";
			}
			string oldName = null;

			if (_bDiagram)
			{
				CLR = "Save Diagram View";
			}
			_bSymbology = chkSymbology.Checked;
			// These are rebuilt on every click, so repeated OK presses after a failed validation
			// never duplicate layers.
			_SymbolLayers.Clear();
			if (chkSymbology.Checked)
			{
				foreach(ListViewItem item in lstLayers.Items)
				{
					if(item.Checked)
					{
						_SymbolLayers.Add((RenmeLix.Analysis.ICVLayer)item.Tag);
					}
				}
			}
			txtName.Text = txtName.Text.Trim();
			if (!GUIHelper.ValidateName(txtName.Text, this.Text))
			{
				txtName.Select();
				txtName.SelectAll();
				return;
			}
			// Duplicate names are rejected only for new views. The box is filled with a unique
			// suggestion, and the user must press OK again.
			if (Analysis.ViewStates.Contains(txtName.Text) && (_editView == null))
			{
				RenmeLix.BasicUI.MessageBox.Show(this,"A view with name '"+txtName.Text+"' already exists.  Please choose a different name.", CLR, MessageBoxButtons.OK, MessageBoxIcon.Information);
				txtName.Text = Analysis.ViewStates.GetValidName(txtName.Text);
				return;
			}

			// If StringMod.ValidateName alters the name, the altered and uniquified name replaces
			// it, the user is told, and the dialog stays open for confirmation.
			if (StringMod.ValidateName(txtName.Text) != txtName.Text)
			{
				oldName = txtName.Text;
				txtName.Text = Analysis.ViewStates.GetValidName(StringMod.ValidateName(txtName.Text));
				RenmeLix.BasicUI.MessageBox.Show(this, CVResourceLoader.CreateString("str_invalidname", new string[] {oldName}), CLR, MessageBoxButtons.OK, MessageBoxIcon.Information);
				txtName.Select();
				txtName.SelectAll();
				return ;
			}
			_sName = txtName.Text;

			DialogResult = DialogResult.OK;
			Close();
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			DialogResult = DialogResult.Cancel;
			Close();
		}

		private void txtName_TextChanged(object sender, System.EventArgs e)
		{
			// Whitespace-only text still enables OK; it is trimmed and validated on click.
			if (txtName.Text.Length == 0)
			{
				btnOK.Enabled = false;
				return;
			}
			btnOK.Enabled = true;
		}

		private void chkSymbology_CheckedChanged(object sender, System.EventArgs e)
		{
			lstLayers.Enabled = chkSymbology.Checked;
		}

        private void lstLayers_ItemChecked(object sender, ItemCheckedEventArgs e)
        {
            // Ctrl+check sets every other item to the clicked item's state. The flag stops each of
            // those changes from re-entering this loop, and finally clears it even if an exception
            // occurs.
            if (!_IgnoreItemCheck && (ModifierKeys == Keys.Control))
            {
                try
                {
                    _IgnoreItemCheck = true;
                    foreach (ListViewItem item in lstLayers.Items)
                    {
                        if (item != e.Item)
                        {
                            item.Checked = e.Item.Checked;
                        }
                    }
                }
                catch (Exception)
                {
                }	// ignore any exceptions
                finally
                {
                    _IgnoreItemCheck = false;
                }
            }
        }
		#endregion

		private void chkChgNameOnly_CheckedChanged(object sender, System.EventArgs e)
		{
			// Change-name-only locks the symbology and extent choices.
			pnlSymbology.Enabled = !chkChgNameOnly.Checked;
			grpExtent.Enabled = !chkChgNameOnly.Checked;
		}

        private void optLayerExtent_CheckedChanged(object sender, EventArgs e)
        {
            cmbZoomLayer.Enabled = optLayerExtent.Checked;
        }
        #endregion
	}
}
