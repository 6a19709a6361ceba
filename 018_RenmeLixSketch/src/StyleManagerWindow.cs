/*
 * Keeps one shared window that shows the style manager's styles for the analysis layer matching
 * the editor's current layer. Manage binds it to an analysis: the sketch tool's style manager, the
 * editor extension, and handlers that relist on any style change or template change. ListStyles
 * sets _Listing while it refills the list, so the selection handler does not push the refill's
 * transient selection back into the style manager. The toolbar buttons act on _Layer as set by the
 * last ListStyles. Their enabled states are recomputed there and on every selection change.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using RenmeLix.Analysis;
using MessageBox = RenmeLix.BasicUI.MessageBox;

namespace RenmeLix.Sketch
{
	/// <summary>
	/// A tool window listing the styles of the editor's current layer: new, rename, delete, import and
	/// export. Choosing a style makes its feature template the editor's current one, which the painter
	/// and Apply Style use. The list follows the style manager's changes and the editor's template.
	/// </summary>
	public class StyleManagerWindow : Form
	{
		private static StyleManagerWindow _Instance;

		private ToolStrip tlsStyles;
		private ToolStripButton btnNew;
		private ToolStripButton btnRename;
		private ToolStripButton btnDelete;
		private ToolStripButton btnImport;
		private ToolStripButton btnExport;
		private Label lblLayer;
		private StyleListView lvwStyles;

		private ICVAnalysis _Analysis;
		private StyleManager _StyleMgr;
		private IEditor3 _Editor;
		private ICVLayer _Layer;
		/// <summary>
		/// True only while ListStyles refills the list; selection events raised during that time
		/// are ignored.
		/// </summary>
		private bool _Listing;

		public static StyleManagerWindow Instance
		{
			get { return _Instance; }
		}

		public static bool InstanceVisible
		{
			get { return _Instance != null && !_Instance.IsDisposed && _Instance.Visible; }
		}

		public static void Show(ICVAnalysis analysis)
		{
			if (_Instance == null || _Instance.IsDisposed)
				_Instance = new StyleManagerWindow();
			_Instance.Manage(analysis);
			_Instance.Show(analysis.Application.FormsManager.AppWindow);
		}

		public StyleManagerWindow()
		{
			InitializeComponent();
		}

		private void InitializeComponent()
		{
			this.tlsStyles = new ToolStrip();
			this.btnNew = new ToolStripButton("New", null, btnNew_Click, "btnNew");
			this.btnRename = new ToolStripButton("Rename", null, btnRename_Click, "btnRename");
			this.btnDelete = new ToolStripButton("Delete", null, btnDelete_Click, "btnDelete");
			this.btnImport = new ToolStripButton("Import", null, btnImport_Click, "btnImport");
			this.btnExport = new ToolStripButton("Export", null, btnExport_Click, "btnExport");
			this.lblLayer = new Label();
			this.lvwStyles = new StyleListView();
			this.SuspendLayout();
			this.tlsStyles.Items.AddRange(new ToolStripItem[] { this.btnNew, this.btnRename, this.btnDelete, new ToolStripSeparator(), this.btnImport, this.btnExport });
			this.tlsStyles.Name = "tlsStyles";
			this.lblLayer.Dock = DockStyle.Top;
			this.lblLayer.Name = "lblLayer";
			this.lblLayer.Height = 36;
			this.lblLayer.Padding = new Padding(4);
			this.lvwStyles.Dock = DockStyle.Fill;
			this.lvwStyles.Name = "lvwStyles";
			this.lvwStyles.View = View.Details;
			this.lvwStyles.SelectedIndexChanged += new EventHandler(lvwStyles_SelectedIndexChanged);
			this.ClientSize = new Size(320, 360);
			this.Controls.Add(this.lvwStyles);
			this.Controls.Add(this.lblLayer);
			this.Controls.Add(this.tlsStyles);
			this.FormBorderStyle = FormBorderStyle.SizableToolWindow;
			this.Name = "StyleManagerWindow";
			this.ShowInTaskbar = false;
			this.Text = "Style Manager";
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		private void Manage(ICVAnalysis analysis)
		{
			// The previous style manager's and editor's handlers are removed first, so rebinding
			// never leaves duplicate or stale subscriptions.
			RemoveHandlers();
			_Analysis = analysis;
			_StyleMgr = SketchDecisionTool.GetSketchTool(analysis).StyleManager;
			_Editor = ((IApplication)analysis.Application.Application).FindExtensionByCLSID(ArcID.EditorExtension) as IEditor3;
			_StyleMgr.StylesAdded += StyleMgr_StylesChanged;
			_StyleMgr.StylesRemoved += StyleMgr_StylesChanged;
			_StyleMgr.StylesChanged += StyleMgr_StylesChanged;
			_StyleMgr.StyleChanged += StyleMgr_StyleChanged;
			// The template event is hooked only when the editor exposes it. Otherwise the list
			// follows only the style manager's events.
			if (_Editor is IEditEvents5_Event)
				((IEditEvents5_Event)_Editor).OnCurrentTemplateChanged += Editor_OnCurrentTemplateChanged;
			ListStyles();
		}

		private void RemoveHandlers()
		{
			if (_StyleMgr != null)
			{
				_StyleMgr.StylesAdded -= StyleMgr_StylesChanged;
				_StyleMgr.StylesRemoved -= StyleMgr_StylesChanged;
				_StyleMgr.StylesChanged -= StyleMgr_StylesChanged;
				_StyleMgr.StyleChanged -= StyleMgr_StyleChanged;
			}
			if (_Editor is IEditEvents5_Event)
				((IEditEvents5_Event)_Editor).OnCurrentTemplateChanged -= Editor_OnCurrentTemplateChanged;
		}

		/// <summary>The analysis layer the editor is editing (null when none).</summary>
		private ICVLayer EditLayer()
		{
			// Outside an edit session no layer is returned. The window then shows the no-layer
			// message and disables New, Import and Export.
			if (_Editor == null || ((IEditor)_Editor).EditState != esriEditState.esriStateEditing)
				return null;
			IFeatureLayer layer = ((IEditLayers)_Editor).CurrentLayer;
			// The editor's feature layer is matched to the analysis layer by name.
			return layer == null ? null : _Analysis.Layers[layer.Name];
		}

		/// <summary>Lists the styles of the edit layer, keeping the chosen ones chosen.</summary>
		public void ListStyles()
		{
			// The current styles are read before the refill so the same styles can be chosen again
			// afterwards.
			StyleCollection selected = _StyleMgr.CurrentStyles;
			_Layer = EditLayer();
			_Listing = true;
			try
			{
				if (_Layer == null)
				{
					lblLayer.Text = Resources.GetString("msg_NoEditLayerSelection");
					lvwStyles.Items.Clear();
				}
				else
				{
					lblLayer.Text = "Layer: " + _Layer.Name;
					lvwStyles.ListStyles(_StyleMgr.GetStyles(_Layer), ((IEditLayers)_Editor).CurrentLayer, false);
					lvwStyles.SelectedStyles = selected;
				}
			}
			finally
			{
				// The flag is cleared even if listing throws; a flag left set would make every
				// later selection be ignored.
				_Listing = false;
			}
			bool hasLayer = _Layer != null;
			btnNew.Enabled = hasLayer;
			btnImport.Enabled = hasLayer;
			btnExport.Enabled = hasLayer && lvwStyles.Items.Count > 0;
			// Rename needs exactly one selected row and Delete needs at least one. Export needs a
			// layer with at least one style.
			btnRename.Enabled = lvwStyles.SelectedItems.Count == 1;
			btnDelete.Enabled = lvwStyles.SelectedItems.Count > 0;
		}

		private void StyleMgr_StylesChanged(object sender, StylesEventArgs e)
		{
			ListStyles();
		}

		private void StyleMgr_StyleChanged(object sender, StyleEventArgs e)
		{
			ListStyles();
		}

		private void Editor_OnCurrentTemplateChanged(IEditTemplate template)
		{
			ListStyles();
		}

		/// <summary>The chosen styles become the current ones; one chosen style's template becomes the editor's.</summary>
		private void lvwStyles_SelectedIndexChanged(object sender, EventArgs e)
		{
			// The refill inside ListStyles must not overwrite the style manager's current styles.
			if (_Listing)
				return;
			StyleCollection selected = lvwStyles.SelectedStyles;
			_StyleMgr.CurrentStyles = selected;
			// Only a single selection changes the editor's template, which is found by the style's
			// name on the layer. With no match, the editor's template stays as it was.
			if (selected.Count == 1 && _Layer != null)
			{
				IEditTemplate template = EditTemplateUtilities.GetEditTemplate(_Layer, selected[0].Name);
				if (template != null)
					_Editor.CurrentTemplate = template;
			}
			btnRename.Enabled = selected.Count == 1;
			btnDelete.Enabled = selected.Count > 0;
		}

		/// <summary>
		/// A new style takes the values of the first selected feature of the edit layer, if any.
		/// </summary>
		private void btnNew_Click(object sender, EventArgs e)
		{
			StyleCollection styles = _StyleMgr.GetStyles(_Layer);
			IFeature feature = null;
			ICursor cursor;
			// Only the first row of a non-empty selection on the editor's current layer is used,
			// read through a cursor over the whole selection.
			ISelectionSet selection = ((IFeatureSelection)((IEditLayers)_Editor).CurrentLayer).SelectionSet;
			if (selection != null && selection.Count > 0)
			{
				selection.Search(null, false, out cursor);
				feature = (IFeature)cursor.NextRow();
			}
			string title = Resources.GetString(feature == null ? "title_NewStyle" : "title_NewStyleFromFeature");
			string name = StandardDialogs.ChooseStyleName(this, styles, title, _Layer.Name, "New Style", feature);
			if (string.IsNullOrEmpty(name))
				return;
			// Without a feature, the style takes the current layer's shape type.
			Style style = feature == null
				? new Style(name, ((IEditLayers)_Editor).CurrentLayer.FeatureClass.ShapeType)
				: new Style(name, feature);
			_StyleMgr.AddStyleToLayer(_Layer, style, true);
			lvwStyles.SelectedStyle = style;
		}

		private void btnRename_Click(object sender, EventArgs e)
		{
			Style style = lvwStyles.SelectedStyle;
			if (style == null)
				return;
			StyleCollection styles = _StyleMgr.GetStyles(_Layer);
			string title = Resources.GetString("title_RenameStyle");
			// No suggestions are offered. A cancel returns "", which ends the rename silently, as
			// an unchanged name does.
			string name = StyleNameDialog.Show(this, Resources.GetString("msg_RenameStyle"), title, style.Name, new string[0]);
			if (name == "" || name == style.Name)
				return;
			// The name's validity is checked before duplicates. A name already used by the layer's
			// styles is refused.
			if (!Style.IsValidName(name))
				MessageBox.Show(this, Resources.FormatString("msg_InvalidSetName", name), title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
			else if (styles.Contains(name))
				MessageBox.Show(this, Resources.FormatString("msg_DuplicateStyle", name), title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
			else
			{
				_StyleMgr.RenameStyle(_Layer, style, name);
				ListStyles();
			}
		}

		private void btnDelete_Click(object sender, EventArgs e)
		{
			StyleCollection selected = lvwStyles.SelectedStyles;
			if (selected.Count == 0)
				return;
			string prompt = selected.Count == 1
				? Resources.FormatString("msg_ConfirmDeletStyle", selected[0].Name)
				: Resources.GetString("msg_ConfirmDeleteStyles");
			if (MessageBox.Show(this, prompt, Resources.GetString("title_ConfirmDelete"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
				return;
			// The current styles are emptied before removal so the manager no longer holds the
			// deleted styles as current.
			_StyleMgr.CurrentStyles = new StyleCollection();
			_StyleMgr.RemoveStylesFromLayer(_Layer, selected);
		}

		/// <summary>Imported styles are added to the layer, with the new fields the import asked for.</summary>
		private void btnImport_Click(object sender, EventArgs e)
		{
			StyleCollection styles = StyleImportDialog.Show(this, _Layer);
			// A null or empty result from the import adds nothing.
			if (styles != null && styles.Count > 0)
				_StyleMgr.AddStylesToLayer(_Layer, styles, true, true);
		}

		/// <summary>Exports the chosen styles, or all of the layer's when none is chosen.</summary>
		private void btnExport_Click(object sender, EventArgs e)
		{
			StyleCollection styles = lvwStyles.SelectedStyles;
			// With nothing selected, every style of the layer is exported.
			if (styles.Count == 0)
				styles = _StyleMgr.GetStyles(_Layer);
			StandardDialogs.ExportStyles(this, styles);
		}

		protected override void OnFormClosed(FormClosedEventArgs e)
		{
			// Unhooking stops the style manager and the editor from calling into the closed
			// window.
			RemoveHandlers();
			base.OnFormClosed(e);
		}
	}
}
