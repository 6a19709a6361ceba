using System.Collections.Generic;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.Framework;
using RenmeLix.Analysis;

namespace RenmeLix.Sketch
{
	/// <summary>
	/// Base of the sketch commands that write features of the editor's current layer with a style:
	/// the application, its document and editor, the style manager of the active analysis, the
	/// current edit layer, template and style. Enabled while an analysis is open and a layer is
	/// being edited.
	/// </summary>
	public abstract class CVEditSketchCommand : BaseCommand
	{
		public const string ToolCategory = "Scenario360 Sketch";

		protected IApplication _app;
		protected IMxDocument _mxDoc;
		protected IEditor _editor;
		protected StyleManager _styleMgr;
		private ICVAnalysis _styleAnalysis;
		private Dictionary<ICVAttribute, ecv_FormulaExecutionCondition> _disabledFormulas = new Dictionary<ICVAttribute, ecv_FormulaExecutionCondition>();

		public override void OnCreate(object hook)
		{
			base.OnCreate(hook);
			_app = hook as IApplication;
			if (_app == null)
				return;
			_mxDoc = _app.Document as IMxDocument;
			_editor = _app.FindExtensionByCLSID(ArcID.EditorExtension) as IEditor;
		}

		/// <summary>The active analysis, or null.</summary>
		public ICVAnalysis Analysis
		{
			get
			{
				ICVApplication cvApp = _Application == null ? null : FindMxExtension("RenmeLix.MxExtension.MxExtension") as ICVApplication;
				return cvApp == null ? null : cvApp.ActiveAnalysis;
			}
		}

		/// <summary>The style manager of the active analysis' sketch tool (null without one).</summary>
		protected StyleManager GetStyleManager()
		{
			ICVAnalysis analysis = Analysis;
			if (analysis != _styleAnalysis || _styleMgr == null)
			{
				SketchDecisionTool tool = analysis == null ? null : analysis.Tools[new System.Guid(SketchDecisionTool.ClassId)] as SketchDecisionTool;
				_styleMgr = tool == null ? null : tool.StyleManager;
				_styleAnalysis = analysis;
			}
			return _styleMgr;
		}

		public IFeatureLayer CurrentEditLayer
		{
			get
			{
				if (_editor == null || _editor.EditState != esriEditState.esriStateEditing)
					return null;
				return ((IEditLayers)_editor).CurrentLayer;
			}
		}

		public IEditTemplate CurrentEditTemplate
		{
			get { return _editor == null ? null : ((IEditor3)_editor).CurrentTemplate; }
		}

		/// <summary>
		/// The style of the current feature template; without one, the one style chosen in the
		/// style manager.
		/// </summary>
		public Style CurrentStyle
		{
			get
			{
				StyleManager mgr = GetStyleManager();
				if (mgr == null)
					return null;
				Style style = mgr.GetStyle(CurrentEditTemplate);
				if (style == null && mgr.CurrentStyles.Count == 1)
					style = mgr.CurrentStyles[0];
				return style;
			}
		}

		/// <summary>
		/// Keeps the user-input formulas of the template layer's attributes from running (and asking)
		/// while features are written; RestoreUserFormulas gives them their conditions back.
		/// </summary>
		protected void DisableUserFormulas(IEditTemplate template)
		{
			ICVAnalysis analysis = Analysis;
			ILayer layer = template != null && template.Layer != null ? template.Layer : CurrentEditLayer;
			if (analysis == null || layer == null)
				return;
			ICVLayer cvLayer = analysis.Layers[layer.Name];
			if (cvLayer == null)
				return;
			foreach (ICVAttribute attribute in cvLayer.Attributes)
			{
				if (attribute.HasUserFormula && !_disabledFormulas.ContainsKey(attribute))
				{
					_disabledFormulas[attribute] = attribute.FormulaConditions;
					attribute.FormulaConditions = ecv_FormulaExecutionCondition.None;
				}
			}
		}

		protected void RestoreUserFormulas()
		{
			foreach (KeyValuePair<ICVAttribute, ecv_FormulaExecutionCondition> entry in _disabledFormulas)
				entry.Key.FormulaConditions = entry.Value;
			_disabledFormulas.Clear();
		}

		public override void OnClick()
		{
		}

		public override bool Enabled
		{
			get
			{
				if (Analysis == null)
				{
					_sMessage = _sCaption + " Disabled: Current document is NOT an analysis.";
					return false;
				}
				if (CurrentEditLayer == null)
				{
					_sMessage = _sCaption + " Disabled: No layer is being edited.";
					return false;
				}
				_sMessage = _sDefaultMessage;
				return GetStyleManager() != null;
			}
		}
	}
}
