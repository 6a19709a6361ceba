/*
 * Attaches and detaches one fixed set of handlers: four on the analysis and its application, and
 * three on the editor's template events. RemoveEventHandlers mirrors AddEventHandlers handler for
 * handler, so any handler added to one must also be added to the other.
 */
namespace RenmeLix.Sketch
{
	public partial class StyleManager
	{
		/// <summary>
		/// Follows the analysis (loaded, layers and attributes removed or renamed, map contents) and the
		/// editor's feature templates.
		/// </summary>
		private void AddEventHandlers()
		{
			this._analysis.Application.AnalysisLoaded += this.Application_AnalysisLoaded;
			this._analysis.ComponentRemoved += this._analysis_ComponentRemoved;
			this._analysis.ComponentRenamed += this._analysis_ComponentRenamed;
			this._analysis.MapContentsChanged += this._analysis_MapContentsChanged;
			this._editEvents5.OnTemplatesAdded += this._editEvents5_OnTemplatesAdded;
			this._editEvents5.OnTemplatesRemoved += this._editEvents5_OnTemplatesRemoved;
			this._editEvents5.OnTemplateModified += this._editEvents5_OnTemplateModified;
		}

		private void RemoveEventHandlers()
		{
			// With no analysis, every removal is skipped, the editor's template handlers included.
			if (this._analysis == null)
				return;
			this._analysis.Application.AnalysisLoaded -= this.Application_AnalysisLoaded;
			this._analysis.ComponentRemoved -= this._analysis_ComponentRemoved;
			this._analysis.ComponentRenamed -= this._analysis_ComponentRenamed;
			this._analysis.MapContentsChanged -= this._analysis_MapContentsChanged;
			this._editEvents5.OnTemplatesAdded -= this._editEvents5_OnTemplatesAdded;
			this._editEvents5.OnTemplatesRemoved -= this._editEvents5_OnTemplatesRemoved;
			this._editEvents5.OnTemplateModified -= this._editEvents5_OnTemplateModified;
		}
	}
}
