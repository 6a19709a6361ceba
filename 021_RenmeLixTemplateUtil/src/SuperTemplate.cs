/*
 * Saves an analysis into a template file and merges a template file back into an existing
 * analysis. Saving briefly puts the given name and description on the analysis and writes it to
 * the file together with one map. Loading opens the file and copies its parts into the target in a
 * fixed order: categories, assumptions, layers with their attributes, indicators, alerts and
 * charts; then it rebuilds formula links, regroups, reorders and re-shows map layers, and restores
 * view states, tool settings, 360 indicators and extended properties. During a load the progress
 * form and whether to use it are kept in fields, which every private loader reads to report
 * progress and to stop after a confirmed cancel. Problems in a single dataset are gathered into a
 * message shown to the user, while a failure that ends a whole stage is collected and rethrown
 * once cleanup is done.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Windows.Forms;

using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

using RenmeLix.Analysis;
using RenmeLix.Utility;
using RenmeLix.ProgressMonitor;
using CVMessageBox = RenmeLix.BasicUI.MessageBox;

namespace RenmeLix.TemplateUtil
{
	/// <summary>
	/// Saves analyses as templates and loads templates into analyses.
	/// </summary>
	public class SuperTemplate
	{
		/// <summary>
		/// Number of stages that advance OverallValue during a load: assumptions, layers,
		/// indicators, alerts, charts, formula initialization, grouping, ordering and settings.
		/// Every increment is guarded by a check against MaxOverallValue, so the bar never goes
		/// past nine. The indicator, alert and chart stages only advance when their collections are
		/// non-empty, so a template with no charts ends at eight of nine.
		/// </summary>
		private static int NumberOfLoadSteps = 9; 

		//
		// PUBLIC STATIC FIELDS
		public static string DisplayName = "Super Template";
		public static string Extension = "cvtem";
		/// <summary>
		/// Layer source types that LoadTemplate can create again (DatasetHelper.GetDataset).
		/// </summary>
		public static List<ecv_DatasetType> SupportedDatasetTypes = new List<ecv_DatasetType>
			{ ecv_DatasetType.FeatureClass, ecv_DatasetType.TableClass, ecv_DatasetType.Raster };

		//
		// PRIVATE FIELDS
		//

		private string _fileName;
		/// <summary>
		/// Set by LoadTemplate_DisplayProgress to whether the progress form exists and is visible.
		/// The private loaders test it before every use of _progressForm, so they must only run
		/// after that method has set both fields.
		/// </summary>
		private bool _showProgress;
		private ProgressMonitorForm _progressForm;

		/// <summary>
		/// Folder under analysis.Path and the file geodatabase inside it that LoadDatasets opens as
		/// the reference data workspace, giving a path of the form
		/// analysis.Path\Data\ReferenceData.gdb.
		/// </summary>
		private string _baseDataPath = "Data";
		private string _baseDataGDBName = "ReferenceData.gdb";
		/// <summary>
		/// Title of the Yes/No confirmation that CheckIfCancelled shows whenever the progress form
		/// reports a cancel.
		/// </summary>
		private string _cancelProgressTitle = "Cancel Template Loading?";

		//
		// PUBLIC METHODS
		//

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="fileName"></param>
		public SuperTemplate(string fileName)
		{
			// The same path is the save target for SaveTemplate and the file opened by
			// LoadTemplate_DisplayProgress; nothing else on the instance changes it.
			_fileName = fileName;
		}

		/// <summary>
		/// Saves the specified analysis as a template to the specified file name.
		/// </summary>
		/// <param name="sourceAnalysis"></param>
		/// <param name="name"></param>
		/// <param name="description"></param>
		/// <returns></returns>
		public bool SaveTemplate(ICVAnalysis sourceAnalysis, string name, string description)
		{
			// The caller's name and description are kept here and put back in the finally block
			// even when saving throws, so only the saved file carries the values passed in.
			string oldName;
			string oldDescription;
			bool success = false;

			oldName = sourceAnalysis.Name;
			oldDescription = sourceAnalysis.Description;
			sourceAnalysis.Name = name;
			sourceAnalysis.Description = description;

			try
			{
				// The template file is built with the source analysis's application and gets the
				// analysis plus a single map.
				ICVTemplateFile templateFile = new CVTemplateFile(sourceAnalysis.Application); 

				templateFile.Template = sourceAnalysis;
				// Only one map is saved: the active scenario's map when the active map is a
				// scenario, otherwise the base scenario's map.
				if (sourceAnalysis.ActiveMapIsScenario)
				{
					templateFile.Map = sourceAnalysis.Scenarios[sourceAnalysis.ActiveMapName].Map;
				}
				else
				{
					templateFile.Map = sourceAnalysis.Scenarios.BaseScenario.Map;
				}
				// The result comes straight from the template file's save; when that call throws,
				// Dispose on the next line is skipped and the exception reaches the caller after
				// the name is restored.
				success = templateFile.SaveTemplate(_fileName);
				templateFile.Dispose();
			}
			catch (Exception e)
			{
				throw e;
			}
			finally
			{
				//revert the template description
				sourceAnalysis.Name = oldName;
				sourceAnalysis.Description = oldDescription;
			}

			return success;
		}

		/// <summary>
		/// Loads a super template into the specified analysis, showing the Progress Monitor Form.
		/// </summary>
		/// <param name="analysis"></param>
		/// <returns></returns>
		public bool LoadTemplate(ICVAnalysis analysis, bool showProgress)
		{
			// Stays null when showProgress is false or setting up the form fails, and the load
			// then runs with no progress display.
			ProgressMonitorForm progressForm = null;
			// True when this call opens the form. If the form was already visible it becomes
			// false, so the form is left on screen for whoever opened it instead of being hidden
			// at the end.
			bool shown = true;

			if (showProgress)
			{
				try
				{
					progressForm = ProgressMonitorForm.Instance;
					progressForm.Reset();
					progressForm.Title = "Loading Super Template";
					progressForm.ShowOverallValue = true;
					progressForm.OverallValue = 0;
					progressForm.MaxOverallValue = SuperTemplate.NumberOfLoadSteps;
					progressForm.ShowCancelButton = true;
					progressForm.CancelButtonEnabled = true; 
					// The form is shown with the application window as its owner, then brought to
					// the foreground in either case.
					if (!progressForm.Visible)
						progressForm.Show(analysis.Application.FormsManager.AppWindow);
					else
						shown = false;
					progressForm.SetAsForegroundWindow();
				}
				catch
				{
					// Any failure while preparing the form hides it and drops the reference, so
					// the load still runs, only without progress.
					if (progressForm != null)
					{
						progressForm.Hide();
						progressForm = null;
					}
				}
			}

			bool success;
			try
			{
				// Every exception from the load, including the combined stage-error exception
				// thrown at its end, is caught here. It is shown with the inner exception's
				// message appended as details, and the method returns false.
				success = this.LoadTemplate_DisplayProgress(analysis, progressForm);
			}
			catch (Exception e)
			{
				CVMessageBox.Show(analysis.Application.FormsManager.AppWindow,
					"There was an error loading the template; not all components may have loaded.",
					"Error Loading Template",
					MessageBoxButtons.OK,
					MessageBoxIcon.Error,
					MessageBoxDefaultButton.Button1,
					e.Message + (e.InnerException != null ? Environment.NewLine + e.InnerException.Message : "")
				);
				success = false;
			}
			// The form is hidden only when this call showed it.
			if (shown && progressForm != null)
				progressForm.Hide();
			return success;
		}

		/// <summary>
		/// Loads a super template into the specified analysis, using the specified Progress Monitor Form.
		/// </summary>
		/// <param name="analysis"></param>
		/// <param name="progressMonitorForm"></param>
		/// <returns></returns>
		public bool LoadTemplate_DisplayProgress(ICVAnalysis analysis, ProgressMonitorForm progressMonitorForm)
		{
			// loadTemplateErrors holds failures that ended a whole stage and is thrown at the end.
			// errorMessage holds the per-dataset problems returned by LoadTemplateComponents and
			// is only shown to the user.
			string loadTemplateErrors = "";
			string errorMessage = "";
			_progressForm = progressMonitorForm;
			_progressForm = ProgressMonitorForm.Instance;
			// This flag decides for every private loader whether progress is reported and whether
			// cancellation is checked.
			_showProgress = ((_progressForm != null) && (_progressForm.Visible));
			if (_showProgress)
				_progressForm.Activate();

			bool success = true;
			// The file at _fileName supplies both the template analysis and the map that layer
			// sources, symbology, grouping, order and visibility are read from.
			ICVTemplateFile templateFile = new CVTemplateFile(analysis.Application);
			templateFile.OpenTemplate(_fileName);
			IBasicMap templateMap = templateFile.Map;

			ICVAnalysis templateAnalysis = templateFile.Template;
			// A file that yields no analysis returns false before anything in the target analysis
			// has been changed.
			if (templateAnalysis == null)
				return false;

			// copy the active data frame spatial reference (if it hasn't been set on the analysis yet)
			if (!ArcHelper.IsDataFrameSpatRefSet(analysis.Scenarios.BaseScenario.Map))
			{
				// A spatial reference already set on the base map is never overwritten; only an
				// unset one takes the template map's value.
				analysis.Scenarios.BaseScenario.Map.SpatialReference = templateMap.SpatialReference;
			}

			// suspend document events (eg active document changed)
			// (temporary setting only)
			// so that base scenario doesn't change
			// when a layer is set to a client-side only dataset
			ecv_DocumentEvents currentDocumentEvents = analysis.ActiveDocumentEvents;
			analysis.ActiveDocumentEvents = ecv_DocumentEvents.None;

			//load template components (categories, assumptions, layers, attributes, indicators, alerts, & charts)
			try
			{
				// Because this catch does not rethrow, the document events saved above are always
				// restored on the line after it, whether component loading succeeded or threw.
				errorMessage = LoadTemplateComponents(analysis, templateAnalysis, templateMap);
			}
			catch (Exception e)
			{
				// An exception here stops the remaining component stages, but map layer properties
				// and states are still attempted below.
				loadTemplateErrors = "LOADING COMPONENTS: " + Environment.NewLine + e.Message + "[Stack Trace: " + e.StackTrace + "]" + Environment.NewLine;
			}

			// restore document events
			analysis.ActiveDocumentEvents = currentDocumentEvents;

			// Each call is skipped once the user has confirmed a cancel; a cancel confirmed while
			// ordering layers also skips the states.
			try
			{
				//load template map layer properties (including correct layer ordering)
				if (!_showProgress || !_progressForm.Cancelled)
					LoadTemplateMapLayerProperties(analysis, (IMap)templateMap);
				if (!_showProgress || !_progressForm.Cancelled)
					//load template states (viewstates, decision tool settings, ..)
					LoadTemplateStates(analysis, templateAnalysis);
			}
			catch (Exception e)
			{
				// Appended so failures from both stages end up in the single exception thrown at
				// the end.
				loadTemplateErrors = loadTemplateErrors + Environment.NewLine +
					"LOADING STATES: " + Environment.NewLine 
					+ e.Message + "[Stack Trace: " + e.StackTrace + "]" + Environment.NewLine;
			}

			//set the global arcmap object to null so that arcgis releases it
			//(otherwise, continuing to use the analysis after loading the template
			// causes an exception when the template is subsequently closed b/c
			// the document object doesn't correctly realize its type)
			templateMap = null;

			//destroy the template analysis, releasing all hidden hookups
			templateAnalysis.ActiveDocumentEvents = ecv_DocumentEvents.None;
			// Document events are switched off before the closed event is raised and the template
			// analysis is disposed, so both run with events suppressed.
			templateAnalysis.RaiseAnalysisClosed();
			templateAnalysis.Dispose();
			templateAnalysis = null;

			//close the template file
			templateFile.Dispose();

			//force arcmap to refresh its tables of contents, view, and active view...
			//(otherwise, renaming the ID field of the Sites and BuildingFootprints layers, for example,
			// causes an exception when those layers are added to the document because the
			// document still has references the old ID fields it had earlier)
			try
			{
				// ContentsChanged is only called when the document is an IActiveView. Any failure
				// while refreshing is ignored, since the merge has already finished by this point.
				if (analysis.Document.Document is IActiveView)
					((IActiveView)analysis.Document.Document).ContentsChanged();
				analysis.Document.RefreshTOC(null);
				analysis.Document.RefreshView(null);
			}
			catch (Exception)
			{
				//do nothing
			}

			// Stage failures are thrown only after the template is closed and the views are
			// refreshed. Dataset-level problems do not throw: they produce the dialog below, and
			// the method still returns true.
			if (loadTemplateErrors != "")
				throw new Exception(loadTemplateErrors);
			if (errorMessage != "")
			{
				CVMessageBox.Show(analysis.Application.FormsManager.AppWindow,
					"There was an error loading one or more of the template components: " +
					Environment.NewLine + errorMessage,
					"Error Loading Template",
					MessageBoxButtons.OK,
					MessageBoxIcon.Error,
					MessageBoxDefaultButton.Button1,
					"",
					400,
					true
				);
			}
			return success;
		}

		//
		// PRIVATE METHODS
		//

		/// <summary>
		/// Loads the components (categories, layers, attributes, indicators, etc) of the template into analysis
		/// </summary>
		/// <param name="analysis"></param>
		/// <param name="templateAnalysis"></param>
		/// <param name="templateMap"></param>
		/// <returns></returns>
		private string LoadTemplateComponents(ICVAnalysis analysis, ICVAnalysis templateAnalysis, IBasicMap templateMap)
		{
			// Returns the dataset errors from LoadDatasets, or whatever was gathered so far when
			// the user confirms a cancel. The stages run in this order because alerts look up
			// indicators and attributes created by earlier stages, and the final relinking walks
			// everything the analysis now holds.
			string templateErrors = "";
			// innerFormulaStep counts items processed, and Application.DoEvents runs once every
			// outerFormulaStep items to keep the form responsive. With 5 and twelve indicators,
			// messages are pumped after items 5 and 10.
			int outerFormulaStep = 5;
			int innerFormulaStep = 0;

			#region LOAD CATEGORIES

			//Loop through the template categories and add any that don't appear in analyis
			foreach (ICVCategory category in templateAnalysis.Categories)
			{
				// Categories are matched by name and only added, never removed or changed, and
				// this step does not report progress.
				if (!analysis.Categories.Contains(category.Name))
					analysis.Categories.NewCategory(category.Name);
			}

			#endregion

			#region LOAD ASSUMPTIONS

			if (_showProgress)
			{
				_progressForm.Message = "Loading assumptions...";
				_progressForm.StepValue = 0;
				_progressForm.MaxStepValue = templateAnalysis.Assumptions.Count;
				if (_progressForm.OverallValue < _progressForm.MaxOverallValue)
					_progressForm.OverallValue++;
			}
			ICVAssumption assumption;
			foreach (ICVAssumption templateAssumption in templateAnalysis.Assumptions)
			{
				// Assumptions are matched by name: an existing one is updated in place, and a
				// missing one is created with the template's range type. Every listed property is
				// then overwritten and values are reset to their defaults, so any current value of
				// an existing assumption is replaced.
				assumption = analysis.Assumptions[templateAssumption.Name];

				//if the assumption doesn't already exist, create it (otherwise, update it)
				if (assumption == null)
					assumption = analysis.Assumptions.NewAssumption(templateAssumption.Name, templateAssumption.Range.Type);

				assumption.ID = templateAssumption.ID;
				assumption.Decimals = templateAssumption.Decimals;
				assumption.DefaultLabel = templateAssumption.DefaultLabel;
				assumption.Description = templateAssumption.Description;
				assumption.Category = templateAssumption.Category;
				assumption.IsFixed = templateAssumption.IsFixed;
				assumption.IsTied = templateAssumption.IsTied;
				assumption.AutoLabels = templateAssumption.AutoLabels;
				assumption.MaxLabel = templateAssumption.MaxLabel;
				assumption.MinLabel = templateAssumption.MinLabel;
				assumption.Name = templateAssumption.Name;
				// The range is cloned with the target analysis passed in, so the copy is built for
				// it and not for the template.
				assumption.Range = AnalysisCopier.CloneRange(templateAssumption.Range, analysis);
				assumption.Units = templateAssumption.Units;
				assumption.SetValuesToDefault();

				if (_showProgress)
				{
					_progressForm.StepValue++;
					// A confirmed cancel returns at once, leaving every later stage unloaded; the
					// caller's Cancelled checks then also skip map properties and states.
					if (CheckIfCancelled(_progressForm, _cancelProgressTitle))
						return templateErrors;
				}
			}
			#endregion

			#region LOAD SPATIAL DATA & ATTRIBUTES

			if (_showProgress)
			{
				_progressForm.Message = "Loading layers and attributes...";
				_progressForm.StepValue = 0;
				_progressForm.MaxStepValue = templateAnalysis.Layers.Count;
				if (_progressForm.OverallValue < _progressForm.MaxOverallValue)
					_progressForm.OverallValue++;
			}

			// LoadDatasets advances the step counter itself, once per template layer. Its error
			// string becomes the value this method returns, and later stages never add to it.
			templateErrors = LoadDatasets(analysis, templateAnalysis, templateMap);
			if (_showProgress && _progressForm.Cancelled)
				return templateErrors;

			#endregion

			#region LOAD INDICATORS

			// With no indicators this setup is skipped, so the form keeps the previous stage's
			// message and counts until the next stage resets them.
			if (_showProgress && templateAnalysis.Indicators.Count > 0)
			{
				_progressForm.MaxStepValue = templateAnalysis.Indicators.Count;
				_progressForm.StepValue = 0;
				_progressForm.Message = "Loading indicators...";
				if (_progressForm.OverallValue < _progressForm.MaxOverallValue)
					_progressForm.OverallValue++;
			}
			ICVIndicator indicator;
			foreach (ICVIndicator templateIndicator in templateAnalysis.Indicators)
			{
				// Indicators are matched by name like assumptions. Their formulas are only set as
				// strings here and are linked later in the formula initialization stage.
				indicator = analysis.Indicators[templateIndicator.Name];

				//if the indicator doesn't already exist, create it (otherwise, update it)
				if (indicator == null)
					indicator = analysis.Indicators.NewIndicator(templateIndicator.Name);

				indicator.ID = templateIndicator.ID;
				indicator.Category = templateIndicator.Category;
				indicator.Decimals = templateIndicator.Decimals;
				indicator.Description = templateIndicator.Description;
				indicator.Units = templateIndicator.Units;
				indicator.SetFormulaString(templateIndicator.FormulaString, false);
				indicator.FormulaConditions = templateIndicator.FormulaConditions;

				if (_showProgress)
				{
					_progressForm.StepValue++;
					innerFormulaStep++;
					if (innerFormulaStep >= outerFormulaStep)
					{
						innerFormulaStep = 0;
						Application.DoEvents();
					}
					if (CheckIfCancelled(_progressForm, _cancelProgressTitle))
						return templateErrors;
				}
			}


			#endregion

			#region LOAD ALERTS

			if (_showProgress && templateAnalysis.Alerts.Count > 0)
			{
				_progressForm.MaxStepValue = templateAnalysis.Alerts.Count;
				_progressForm.StepValue = 0;
				_progressForm.Message = "Loading alerts...";
				if (_progressForm.OverallValue < _progressForm.MaxOverallValue)
					_progressForm.OverallValue++;
			}
			innerFormulaStep = 0;
			ICVElement element;
			ICVAttribute attribute;
			ICVLayer layer;
			foreach (ICVAlert templateAlert in templateAnalysis.Alerts)
			{
				// The template's own alert object is moved into the analysis, not cloned. It is
				// switched off while its link, ID and analysis are reassigned, and its earlier on
				// state is restored last. An alert with the same name in the target is removed
				// first, so the template's alert replaces it.
				bool alertWasOn = templateAlert.AlertOn;
				templateAlert.AlertOn = false;
				if (analysis.Alerts.Contains(templateAlert.Name))
					analysis.Alerts.Remove(templateAlert.Name);

				element = null;

				try
				{
					// The link target is looked up by name in the target analysis: an indicator
					// directly, or an attribute through its layer's name. If the lookup fails or
					// throws, element stays null and the alert keeps the link it came with.
					if (templateAlert.LinkType == ecv_ComponentType.Indicator)
						element = analysis.Indicators[templateAlert.LinkElement.Name];
					else if (templateAlert.LinkType == ecv_ComponentType.Attribute)
					{
						attribute = templateAlert.LinkElement as ICVAttribute;
						layer = analysis.Layers[attribute.Layer.Name];
						if (layer != null)
							element = layer.Attributes[attribute.Name];
					}
				}
				catch (Exception)
				{
					//element is null, reset it
					element = null;
				}

				// added this line because previous section using templateAlert.LinkElement 
				// accesses the CVAnalysis to do the link, therefore making the
				// accessed element automatically linked
				if (element != null)
					templateAlert.LinkElement = element;

				analysis.Alerts.Add(templateAlert);
				// Every loaded alert gets a new Guid instead of keeping the template's ID.
				templateAlert.ID = Guid.NewGuid();
				templateAlert.Analysis = analysis; // ensure alert is returning same analysis object as AnalysisDoc (used in processing nested formulas)
				templateAlert.AlertOn = alertWasOn;

				if (_showProgress)
				{
					_progressForm.StepValue++;
					innerFormulaStep++;
					if (innerFormulaStep >= outerFormulaStep)
					{
						innerFormulaStep = 0;
						Application.DoEvents();
					}
					if (CheckIfCancelled(_progressForm, _cancelProgressTitle))
						return templateErrors;
				}
			}

			#endregion

			#region LOAD CHARTS

			if (_showProgress && templateAnalysis.Charts.Count > 0)
			{
				_progressForm.Message = "Loading charts...";
				_progressForm.MaxStepValue = templateAnalysis.Charts.Count;
				_progressForm.StepValue = 0;
				if (_progressForm.OverallValue < _progressForm.MaxOverallValue)
					_progressForm.OverallValue++;
			}
			innerFormulaStep = 0;
			ICVChart chart;
			foreach (ICVChart templateChart in templateAnalysis.Charts)
			{
				// A chart with the same name is removed first. Unlike alerts, charts are cloned
				// against the target analysis before being added.
				if (analysis.Charts.Contains(templateChart.Name))
					analysis.Charts.Remove(templateChart.Name);

				chart = templateChart.Clone(analysis, true);
				analysis.Charts.Add(chart);

				if (_showProgress)
				{
					_progressForm.StepValue++;
					innerFormulaStep++;
					if (innerFormulaStep >= outerFormulaStep)
					{
						innerFormulaStep = 0;
						Application.DoEvents();
					}
					if (CheckIfCancelled(_progressForm, _cancelProgressTitle))
						return templateErrors;
				}
			}

			#endregion

			#region RE-INITIALIZE INDICATOR AND ATTRIBUTE FORMULAS

			if (_showProgress)
			{
				_progressForm.StepValue = 0;
				// The maximum counts layers rather than attributes, because the attribute loop
				// below steps once per layer.
				_progressForm.MaxStepValue = analysis.Layers.Count + analysis.Indicators.Count;
				_progressForm.Message = "Initializing formulas...";
				if (_progressForm.OverallValue < _progressForm.MaxOverallValue)
					_progressForm.OverallValue++;
			}

			// All links are cleared and then rebuilt from every indicator and dynamic attribute in
			// the analysis, including those it had before the template, so the dependencies
			// reflect the merged content.
			analysis.Links.Clear();
			outerFormulaStep = 5;
			innerFormulaStep = 0;
			ICVFormula formulaClone = null;
			// rename Base scenario string to active analysis base scenario name
			// (this is necessary if the user renamed this scenario in the analysis from the default "Base Scenario",
			//    either from the Model Browser or in the Scenario Manager)
			string activeAnalysisBaseScenarioName = analysis.Scenarios.BaseScenario.Name;
			foreach (ICVIndicator i in analysis.Indicators)
			{
				try
				{
					if (i.Formula != null)
					{
						// formulaClone is the element's own formula object, not a copy.
						// RenameScenarioLookup edits it in place and returns true if any lookup
						// changed; the string is then written back, using FormattedString when it
						// is non-empty and otherwise FormulaString.
						formulaClone = i.Formula;
						if (!formulaClone.IsEmpty)
						{
							if (this.RenameScenarioLookup(formulaClone, activeAnalysisBaseScenarioName))
							{
								if (!String.IsNullOrEmpty(formulaClone.FormattedString))
									i.SetFormulaString(formulaClone.FormattedString, false);
								else
									i.SetFormulaString(formulaClone.FormulaString, false);
							}
						}
					}
				}
				catch (Exception)
				{ }
				
				// Linking is still tried when the rename above threw, and each element's failures
				// are ignored so the other elements still get linked.
				try
				{
					LinkFormula(i);
				}
				catch (Exception)
				{
					//do nothing...
				}

				if (_showProgress)
				{
					_progressForm.StepValue++;
					innerFormulaStep++;
					if (innerFormulaStep >= outerFormulaStep)
					{
						innerFormulaStep = 0;
						Application.DoEvents();
					}
					if (CheckIfCancelled(_progressForm, _cancelProgressTitle))
						return templateErrors;
				}
			}

			innerFormulaStep = 0;
			// For layers, messages are pumped every 2 steps instead of 5, because each step covers
			// all of one layer's dynamic attributes.
			outerFormulaStep = 2;
			foreach (ICVLayer layerClone in analysis.Layers)
			{
				// Only dynamic attributes are renamed and relinked; other attributes keep whatever
				// links they had, which were cleared above.
				foreach (ICVAttribute fieldClone in layerClone.GetDynamicAttributes())
				{
					// NOTE: data table layers can have identical field names e.g. 'Shape' & 'OBJECTID' (causes an Exception...)
					try
					{
						if (fieldClone.Formula != null)
						{
							formulaClone = fieldClone.Formula;
							if (!formulaClone.IsEmpty)
							{
								if (this.RenameScenarioLookup(formulaClone, activeAnalysisBaseScenarioName))
								{
									if (!String.IsNullOrEmpty(formulaClone.FormattedString))
										fieldClone.SetFormulaString(formulaClone.FormattedString);
									else
										fieldClone.SetFormulaString(formulaClone.FormulaString);
								}
							}
						}
					}
					catch (Exception)
					{ }
		
					try
					{
						LinkFormula(fieldClone);
					}
					catch (Exception)
					{
						//do nothing...
					}
				}
				if (_showProgress)
				{
					_progressForm.StepValue++;
					innerFormulaStep++;
					if (innerFormulaStep >= outerFormulaStep)
					{
						innerFormulaStep = 0;
						Application.DoEvents();
					}
					if (CheckIfCancelled(_progressForm, _cancelProgressTitle))
						return templateErrors;
				}

			}

			#endregion

			return templateErrors;
		}

		/// <summary>
		/// For each template layer, reuses the analysis layer with the same name or creates a
		/// dataset and layer for it, then copies description, ID, formula conditions, dynamic and
		/// linked status, renderer and attributes. Dynamic layers get a dataset in the analysis's
		/// own workspace; other layers are looked up in the reference data geodatabase.
		/// </summary>
		private string LoadDatasets(ICVAnalysis analysis, ICVAnalysis templateAnalysis, IBasicMap templateMap)
		{
			string loadDatasetErrors = "";

			AnalysisWorkspace sourceWorkspace = new AnalysisWorkspace(analysis);
			// The reference geodatabase is opened once, and the same workspace serves both
			// userDataWorkspace and userFieldChecker.
			IWorkspace referenceDataWorkspace = DatasetHelper.OpenWorkspace(System.IO.Path.Combine(analysis.Path, _baseDataPath), _baseDataGDBName, true);
			AnalysisWorkspace userDataWorkspace = new AnalysisWorkspace(analysis, referenceDataWorkspace);

			// Despite the names, referenceFieldChecker validates against the analysis workspace
			// and userFieldChecker against the reference geodatabase; each matches the workspace
			// the dataset is then requested from.
			IFieldChecker referenceFieldChecker = new FieldCheckerClass();
			referenceFieldChecker.ValidateWorkspace = sourceWorkspace.AOWorkspace;

			IFieldChecker userFieldChecker = new FieldCheckerClass();
			userFieldChecker.ValidateWorkspace = referenceDataWorkspace;

			string validName;

			ICVLayer layer;
			IDataset sourceDataset;
			foreach (ICVLayer templateLayer in templateAnalysis.Layers)
			{
				sourceDataset = null;
				layer = analysis.Layers[templateLayer.Name];

				//if the layer doesn't already exist, create it (otherwise, update it)
				if (layer == null)
				{
					#region CLONE IF NO LAYER WITH SAME NAME ALREADY EXISTS

					ICVDatasetProps props = null;
					try
					{
						// A failed source lookup leaves props null, so the class name falls back
						// to the template layer's name.
						props = ArcHelper.GetLayerSource(templateMap, templateLayer.ArcLayerID, templateLayer.Name);
					}
					catch (Exception)
					{
						props = null;
					}
					string className;
					if (props != null && !String.IsNullOrEmpty(props.ClassName))
						className = props.ClassName;
					else
						className = templateLayer.Name;

					if (templateLayer.IsDynamic)
					{
						// A name the checker rejects is replaced by the valid name it returns
						// before the dataset is requested.
						if (referenceFieldChecker.ValidateTableName(className, out validName) != (int)esriTableNameErrorType.esriTableNameNoError)
							className = validName;
						sourceDataset = DatasetHelper.GetDataset(sourceWorkspace, analysis, templateLayer.SourceType, templateLayer.GeometryType, className, true);
						if (sourceDataset == null)
						{
							// The type is recorded as unsupported and a substitute is requested in
							// its place: geometry Null for table sources, Point otherwise. Both
							// substitute calls pass TableClass as the dataset type.
							loadDatasetErrors = loadDatasetErrors + "Unsupported dataset type: " + templateLayer.Name + " - "
								+ templateLayer.SourceType.ToString() + Environment.NewLine;
							// if user data gdb doesn't contain dataset, default to points?
							if (templateLayer.SourceType == ecv_DatasetType.TableClass)
								sourceDataset = DatasetHelper.GetDataset(sourceWorkspace, analysis, ecv_DatasetType.TableClass, ecv_GeometryType.Null, className, true);
							else
								sourceDataset = DatasetHelper.GetDataset(sourceWorkspace, analysis, ecv_DatasetType.TableClass, ecv_GeometryType.Point, className, true);
						}
					}
					else
					{
						// check that we have a valid table name (e.g. no spaces, etc) in reference data gdb
						if (userFieldChecker.ValidateTableName(className, out validName) != (int)esriTableNameErrorType.esriTableNameNoError)
							className = validName;
						sourceDataset = DatasetHelper.GetDataset(userDataWorkspace, analysis, templateLayer.SourceType, templateLayer.GeometryType, className, false);
						
						if (sourceDataset == null)
						{
							// If a tool class layer is not found in the reference data gdb
							// then clone it (e.g. "Intersections" layer)
							if (templateLayer.SourceType == ecv_DatasetType.FeatureClass && props != null && props.Type == ecv_DatasetType.NetworkAnalysisClass)
							{
								try
								{
									ILayer arcLayer = ArcHelper.GetLayer(templateMap, templateLayer.ArcLayerID);
									if (arcLayer != null)
									{
										ILayer arcLayerClone = ArcHelper.CopyLayer(ref arcLayer, "");
										if (arcLayerClone != null)
											ArcHelper.AddLayer(analysis, arcLayerClone);
									}
								}
								catch (Exception)
								{
									loadDatasetErrors = loadDatasetErrors + "Unsupported dataset type: " + templateLayer.Name + " - "
										+ templateLayer.SourceType.ToString() + Environment.NewLine;
								}
							}
							else
							{
								loadDatasetErrors = loadDatasetErrors + "Unsupported dataset type: " + templateLayer.Name + " - "
									+ templateLayer.SourceType.ToString() + Environment.NewLine;
							}
						}
					}

					if (sourceDataset != null)
					{
						layer = analysis.Layers.AddLayer(templateLayer.Name, sourceDataset);
						// The dataset COM object is released right after AddLayer and the local
						// reference cleared.
						System.Runtime.InteropServices.Marshal.ReleaseComObject(sourceDataset);
						sourceDataset = null;
					}

					#endregion
				}
				// Steps shared by reused and newly created layers; layer is null when no dataset
				// could be made.
				if (layer != null)
				{
					//code for both clone case and update case

					layer.Description = templateLayer.Description;
					layer.ID = templateLayer.ID;

					// copy the layer formula (done *before* the FormulaConditions are copied, so
					//   the FormulaConditions aren't lost when calling layer.DefinedFormula below)
					if (templateLayer.FormulaConditionsDefined)
						layer.DefinedFormulaConditions = templateLayer.DefinedFormulaConditions;

					// This only promotes a layer to dynamic; a dynamic layer is never made static
					// here.
					if (templateLayer.IsDynamic && !layer.IsDynamic)
						analysis.MakeLayerDynamic(layer, true);
					if (templateLayer.IsLinked)
						layer.SetIsLinked(templateLayer.IsLinked, analysis.Scenarios.BaseScenario.Name);

					//update the symbology with the template layer properties
					object arcLayerObj = layer.GetArcLayer();
					if (arcLayerObj != null)
					{
						if (arcLayerObj is IGeoFeatureLayer)
						{
							try
							{
								// templateLayerObj holds the analysis's own layer, which receives
								// the copied renderer and property page ID.
								IGeoFeatureLayer templateLayerObj = (IGeoFeatureLayer)arcLayerObj;
								IGeoFeatureLayer geoFeatureLayerTmp = GetTemplateLayer(templateLayer.Name, (IMap)templateMap) as IGeoFeatureLayer;
								if (geoFeatureLayerTmp != null)
								{
									IObjectCopy objectCopyClass = new ObjectCopyClass();
									templateLayerObj.Renderer = (IFeatureRenderer)objectCopyClass.Copy(geoFeatureLayerTmp.Renderer);
									templateLayerObj.RendererPropertyPageClassID = geoFeatureLayerTmp.RendererPropertyPageClassID;
								}
							}
							catch (Exception)
							{
								//do nothing...
							}
						}
						else if (arcLayerObj is IRasterLayer)
						{
							try
							{
								IRasterLayer templateLayerObj = (IRasterLayer)arcLayerObj;
								// A direct cast is used here, so a template layer of another type
								// throws, and the catch leaves the raster unchanged.
								IRasterLayer templateLayerTmp = (IRasterLayer)GetTemplateLayer(templateLayer.Name, (IMap)templateMap);
								if (templateLayerTmp != null)
								{
									IObjectCopy objectCopyClass = new ObjectCopyClass();
									templateLayerObj.Renderer = (IRasterRenderer)objectCopyClass.Copy(templateLayerTmp.Renderer);
								}
							}
							catch (Exception)
							{
								//do nothing...
							}
						}

					}

					ICVAttribute attribute;
					foreach (ICVAttribute templateAttribute in templateLayer.Attributes)
					{
						// Blob and geometry fields and OBJECTID are skipped. Other attributes are
						// matched by Name, and a missing one is created from the template's
						// FieldName, type and length.
						if (templateAttribute.DataType != ecv_FieldType.Blob
							&& templateAttribute.Name != "OBJECTID"
							&& (templateAttribute.DataType != ecv_FieldType.Geometry)
							)
						{
							//if the attribute doesn't already exist, create it (otherwise, update it)
							if (!layer.Attributes.Contains(templateAttribute.Name))
								attribute = layer.Attributes.NewAttribute(templateAttribute.FieldName, templateAttribute.DataType, null, templateAttribute.FieldProps.Length);
							else
								attribute = layer.Attributes[templateAttribute.Name];

							// A formula and its conditions are copied only when the template's
							// formula is non-blank, so an existing attribute keeps its own formula
							// otherwise.
							if (templateAttribute.FormulaString.Trim() != "")
							{
								attribute.SetFormulaString(templateAttribute.FormulaString);
								attribute.FormulaConditions = templateAttribute.FormulaConditions;
							}

							attribute.Units = templateAttribute.Units;
							attribute.Decimals = templateAttribute.Decimals;

							attribute.Category = templateAttribute.Category;
							attribute.IsBoolean = templateAttribute.IsBoolean;
							attribute.Description = templateAttribute.Description;
							// ComponentChanged is raised before the rename and before the ID is
							// assigned.
							analysis.RaiseComponentChanged(new ComponentEventArgs(attribute));
							// An attribute created from FieldName can carry a different Name than
							// the template's; it is renamed to match, and only then is the ID set.
							if (attribute.Name != templateAttribute.Name)
								layer.Attributes.RenameAttribute(attribute.Name, templateAttribute.Name);
							attribute.ID = templateAttribute.ID;

							// This leaves only the attribute loop. The outer step below then asks
							// for confirmation, and a No clears Cancelled so loading continues
							// with the next layer.
							if (_showProgress && _progressForm.Cancelled)
								break;
						}
					}
				}
				if (_showProgress)
				{
					_progressForm.StepValue++;
					// Messages are pumped after every layer, since one layer can take much longer
					// than one indicator.
					Application.DoEvents();
					if (CheckIfCancelled(_progressForm, _cancelProgressTitle))
						break;
				}
			}
			
			// Both workspaces are released even after a cancel, and failures while releasing the
			// user data workspace are ignored.
			sourceWorkspace.Dispose();
			sourceWorkspace = null;
			try
			{
				if (userDataWorkspace.AOWorkspace != null)
					System.Runtime.InteropServices.Marshal.ReleaseComObject(userDataWorkspace.AOWorkspace);
				userDataWorkspace.Dispose();
			}
			catch (Exception) { }
			userDataWorkspace = null;
			referenceDataWorkspace = null;
			referenceFieldChecker = null;
			userFieldChecker = null;
			return loadDatasetErrors;
		}

		/// <summary>
		/// Searches the map's layers under the given UID filter, with recursion, for the first name
		/// that matches without regard to case. A null map returns null, and a COMException while
		/// listing layers also ends in null; any other failure is wrapped in ArcException.
		/// </summary>
		private ILayer GetTemplateLayer(string sLayerName, IMap sourceMap)
		{
			try
			{
				if (sourceMap == null)
					return null;

				IEnumLayer enumLayer = null;
				try
				{
					UIDClass layerFilter = new UIDClass();
					layerFilter.Value = "{6CA416B1-E160-11D2-9F4E-00C04F6BC78E}";
					enumLayer = sourceMap.get_Layers(layerFilter, true);
				}
					//ignore COMException errors when getting layers list... (occurs if pMap is a Scene)
				catch (System.Runtime.InteropServices.COMException) { }
				ILayer layer = null;
				if (enumLayer != null)
				{
					enumLayer.Reset();
					layer = enumLayer.Next();
					while (layer != null)
					{
						// Both names are lower-cased, so "Sites" matches "sites".
						if (layer.Name.ToLower().Equals(sLayerName.ToLower()))
							break;
						layer = enumLayer.Next();
					}
				}
				return layer;
			}
			catch (Exception e)
			{
				throw new ArcException("Error Getting ILayer", e);
			}
		}

		/// <summary>
		/// Operands are handled first, recursively. Then, if this node is a lookup with a scenario
		/// specified, its first operand is rebuilt with the scenario part replaced. Returns true
		/// when this node or any operand below it changed.
		/// </summary>
		private bool RenameScenarioLookup(ICVFormula formula, string sNewName)
		{
			string sNewFormulaString = null;
			List<string> oldScenarioParams = null;
			bool retVal = false;
			bool optStringChanged = false;

			foreach (ICVFormula op in formula.Operands)
			{
				if (RenameScenarioLookup(op, sNewName))
					retVal = true;
			}

			optStringChanged = false;
			if (formula is CVOpLookup)
			{
				ICVLookup lookup = CVFormulaHelper.GetLookup(formula);
				try
				{
					if (lookup != null && lookup.ScenarioSpecified)
					{
						sNewFormulaString = formula.GetOperand(0).FormulaString;
						oldScenarioParams = CVFormulaHelper.GetLookupStrings(formula.Analysis, sNewFormulaString, "");

						// The scenario is taken as the last part returned by GetLookupStrings. For
						// example, parts A, B, empty and Old with the new name Base become
						// A:B:Base, since empty optional parts are dropped. A list shorter than
						// two throws, and the catch leaves the formula unchanged.
						oldScenarioParams[oldScenarioParams.Count - 1] = sNewName;
						sNewFormulaString = Convert.ToString(oldScenarioParams[0]) + ":" + Convert.ToString(oldScenarioParams[1]);
						string optParamStr = null;

						for (int i = 2; i < oldScenarioParams.Count; i++)
						{
							optParamStr = Convert.ToString(oldScenarioParams[i]);
							if (!String.IsNullOrEmpty(optParamStr))
								sNewFormulaString = sNewFormulaString + ":" + optParamStr;
						}
						// The first operand is replaced with a new variable operand holding the
						// rebuilt string.
						formula.SetOperand(0,
							new CVOpVariable(formula.Analysis, sNewFormulaString));
						optStringChanged = true;
					}
				}
				catch(Exception)
				{
					//do nothing
				}
			}
			return optStringChanged || retVal;
		}

		/// <summary>
		/// Reads the element's formula with IsLinked set to true, then registers links with
		/// IsLinked false, and sets it back to true at the end. Precedents are linked from their
		/// component to this element, and dependents from this element to their component. For
		/// attributes the layer name is passed to the precedent and dependent queries; for
		/// indicators it is null.
		/// </summary>
		private void LinkFormula(ICVElement elem)
		{
			ICVFormula formula = null;
			string elemLayerName = null;
			ICVLinker linker = null;

			linker = elem.Analysis.Links;

			ICVFormulaElement formulaElem = elem as ICVFormulaElement;
			if (formulaElem != null)
			{
				formulaElem.IsLinked = true;
				formula = formulaElem.Formula;
				formulaElem.IsLinked = false;
			}
			if (elem is ICVAttribute)
				elemLayerName = ((ICVAttribute)elem).Layer.Name;

			if (formula != null)
			{
				foreach (CVDependency pred in formula.GetPrecedents(elemLayerName, true))
				{
					// A dependency with no scenarios gives one link with null scenarios. Otherwise
					// there is one link per listed scenario, and IncludeActiveScenario is passed
					// along.
					if (pred.Scenarios.Count == 0)
						linker.Link(pred.Component, null, elem, null);
					else
					{
						foreach (ICVScenario s in pred.Scenarios)
							linker.Link(pred.Component, s, elem, null, pred.IncludeActiveScenario);
					}
				}
				foreach (CVDependency succ in formula.GetDependents(elemLayerName, true))
				{
					if (succ.Scenarios.Count == 0)
						linker.Link(elem, null, succ.Component, null);
					else
					{
						foreach (ICVScenario s in succ.Scenarios)
							linker.Link(elem, null, succ.Component, s, succ.IncludeActiveScenario);
					}
				}
			}
			if (formulaElem != null)
				formulaElem.IsLinked = true;
		}

		/// <summary>
		/// Matches view states by name, creating them or replacing their state text, then remaps
		/// layer and scenario references inside that text. Tool settings are loaded with document
		/// and scenario events stopped; then 360 indicators are added and extended properties
		/// copied.
		/// </summary>
		private bool LoadTemplateStates(ICVAnalysis analysis, ICVAnalysis templateAnalysis)
		{
			if (_showProgress)
			{
				_progressForm.StepValue = 0;
				_progressForm.Message = "Loading settings...";
				// Only view states and tools step the bar; 360 indicators and extended properties
				// do not report progress.
				_progressForm.MaxStepValue = templateAnalysis.ViewStates.Count + templateAnalysis.Tools.Count;
				if (_progressForm.OverallValue < _progressForm.MaxOverallValue)
					_progressForm.OverallValue++;
			}

			ICVViewState viewState;
			ListDictionary viewStateProps;
			ICVLayer extentLayer;
			ICVLayer extentLayerClone;
			foreach (ICVViewState templateViewState in templateAnalysis.ViewStates)
			{
				viewState = analysis.ViewStates[templateViewState.Name];
				if (viewState == null)
					viewState = analysis.ViewStates.NewViewState(templateViewState.Name, templateViewState.Description, templateViewState.StateText);
				else
					viewState.StateText = templateViewState.StateText;

				//Fix the ExtentLayer link...
				viewStateProps = ListDictionarySerializer.UnSerialize(viewState.StateText);
				// ExtentLayer holds a template layer's Guid. It is mapped through that layer's
				// name to the same-named layer's ID in the target, and if either lookup fails the
				// template's Guid stays. A value that is not a Guid string makes new Guid throw,
				// which ends the state stage.
				if (viewStateProps["ExtentLayer"] != null)
				{
					extentLayer = templateAnalysis.Layers[new Guid(viewStateProps["ExtentLayer"].ToString())];
					if (extentLayer != null)
					{
						extentLayerClone = analysis.Layers[extentLayer.Name];
						if (extentLayerClone != null)
							viewStateProps["ExtentLayer"] = extentLayerClone.ID.ToString();
					}
				}

				//Ensure that the chart windows scenarios exist in this analysis..
				IDictionary chartWindowProps = viewStateProps["CVChartWindows"] as IDictionary;
				if (chartWindowProps != null)
				{
					foreach (IDictionary windowProps in chartWindowProps.Values)
					{
						if (windowProps.Contains("Scenario"))
						{
							// A chart window scenario that does not exist in the target is
							// replaced by the base scenario's name.
							if (!analysis.Scenarios.Contains(windowProps["Scenario"]))
								windowProps["Scenario"] = analysis.Scenarios.BaseScenario.Name;
						}
					}
				}

				// The edited dictionary is serialized back, so the remapped values replace the
				// text stored above.
				viewState.StateText = ListDictionarySerializer.Serialize(viewStateProps);


				if (_showProgress)
					_progressForm.StepValue++;
			}

			ecv_DocumentEvents docEvents = analysis.ActiveDocumentEvents;
			//make sure the scenarios are turned off... since we don't want them to change
			//the base scenario as we load the settings... 
			analysis.ActiveDocumentEvents = ecv_DocumentEvents.None;
			// Every scenario is stopped here, and the finally block restarts them all and restores
			// document events even when a tool throws.
			foreach (ICVScenario s in analysis.Scenarios)
				s.StopEvents();

			try
			{
				ICVDecisionTool decisionTool;
				IDictionary settings;
				foreach (ICVDecisionTool templateTool in templateAnalysis.Tools)
				{
					// Tools are matched by CLSID, and only tools already in the analysis are
					// loaded. When LoadFromTemplate returns true, the tool's state is saved into a
					// fresh Hashtable and stored as its settings.
					decisionTool = analysis.Tools[templateTool.CLSID];
					if (decisionTool != null)
					{
						if (decisionTool.LoadFromTemplate(templateAnalysis))
						{
							settings = new Hashtable();
							decisionTool.Save(settings);
							analysis.Tools.SetToolSettings(decisionTool.CLSID, settings);
						}
					}
					if (_showProgress)
						_progressForm.StepValue++;
				}
			}
			catch (Exception e)
			{
				throw e;
			}
			finally
			{
				//turn on the document functionality again...
				analysis.ActiveDocumentEvents = docEvents;
				foreach (ICVScenario s in analysis.Scenarios)
					s.StartEvents();
			}
			

			//add 360 indicators
			foreach (ICVIndicator360 indicator360 in templateAnalysis.Indicators360)
			{
				// The template's own 360 indicator objects are added, not copies, and no check for
				// duplicates is made here.
				analysis.Indicators360.Add(indicator360);
			}


			//load Extended Properties
			ListDictionary extendedProperties = new ListDictionary();
			IDictionary props;
			foreach (string sectionHeading in templateAnalysis.ExtendedPropertyCategories)
			{
				props = templateAnalysis.GetExtendedProperties(sectionHeading);
				if (props != null)
				{
					analysis.SetExtendedProperties(sectionHeading, props);
					// Every non-null section is copied to the analysis. Sections prefixed
					// CurrentState_ are also collected with the prefix removed, so
					// CurrentState_Map is passed on under Map.
					if (sectionHeading.StartsWith("CurrentState_"))
						extendedProperties[sectionHeading.Substring(("CurrentState_").Length)] = props;
				}
			}
			// LoadSavedView is called even when no CurrentState_ section was found, with an empty
			// dictionary.
			analysis.Application.FormsManager.LoadSavedView(extendedProperties);

			return true;
		}

		/// <summary>
		/// Works on the active scenario map, or on the base scenario map when there is none. Group
		/// layers are built first, then top-level layers are moved to their template positions, and
		/// last visibility is copied by name. Document events are off throughout and restored in
		/// the finally block.
		/// </summary>
		private void LoadTemplateMapLayerProperties(ICVAnalysis analysis, IMap templateMap)
		{
			ILayer templateLayer;
			ILayer analysisLayer;
			ICVLayer layerClone;

			// set the active analysis scenario map, if it exists
			// otherwise, default to base scenario
			IMap analysisMap = (IMap)analysis.Document.ActiveScenarioMap;
			if (analysisMap == null)
				analysisMap = (IMap)analysis.Scenarios.BaseScenario.Map;

			// set up access to ArcObjects Map interface
			IMapLayers arcMapLayers = (IMapLayers)analysisMap;

			ecv_DocumentEvents currentDocumentEvents = analysis.ActiveDocumentEvents;
			analysis.ActiveDocumentEvents = ecv_DocumentEvents.None;


			try
			{
				// Grouping runs before ordering, because ordering moves layers by top-level index.
				MoveLayersToGroups(analysis, templateMap);

				if (_showProgress)
				{
					// A cancel confirmed during grouping returns before ordering; the finally
					// block still restores document events.
					if (_progressForm.Cancelled)
						return;
					
					_progressForm.StepValue = 0;
					_progressForm.Message = "Ordering layers...";
					_progressForm.MaxStepValue = templateMap.LayerCount;
					if (_progressForm.OverallValue < _progressForm.MaxOverallValue)
						_progressForm.OverallValue++;
				}
				// Each template layer at index i moves the same-named analysis layer to index i in
				// this map. Template layers with no matching ICVLayer, or with no ArcGIS layer in
				// this map, are skipped.
				for (int i = 0; i < templateMap.LayerCount; i++)
				{
					templateLayer = templateMap.get_Layer(i);
					if (templateLayer != null)
					{
						layerClone = analysis.Layers[templateLayer.Name];
						if (layerClone != null)
						{
							analysisLayer = layerClone.GetArcLayer(analysisMap.Name) as ILayer;
							if (analysisLayer != null)
								arcMapLayers.MoveLayer(analysisLayer, i);
						}
					}
					if (_showProgress)
					{
						_progressForm.StepValue++;
						if (CheckIfCancelled(_progressForm, _cancelProgressTitle))
							break;
					}
				}

				//Make sure that composite layers were not changed...
				//especially the layers in the table of contents...
				Dictionary<string, bool> visibilityDict = new Dictionary<string, bool>();
				// Visibility is copied by name from the template's filtered layers to the analysis
				// map's layers. When names repeat, the last template layer enumerated decides the
				// value.
				IEnumLayer enumLayer;
				enumLayer = ArcHelper.GetLayers((IBasicMap)templateMap, "{6CA416B1-E160-11D2-9F4E-00C04F6BC78E}");
				while ((templateLayer = enumLayer.Next()) != null)
					visibilityDict[templateLayer.Name] = templateLayer.Visible;
				enumLayer = ArcHelper.GetLayers((IBasicMap)analysisMap, "{6CA416B1-E160-11D2-9F4E-00C04F6BC78E}");
				while ((analysisLayer = enumLayer.Next()) != null)
				{
					if (visibilityDict.ContainsKey(analysisLayer.Name))
						analysisLayer.Visible = visibilityDict[analysisLayer.Name];
				}


			}
			catch (Exception e)
			{
				throw e;
			}
			finally
			{
				analysis.ActiveDocumentEvents = currentDocumentEvents;
			}
		}

		/// <summary>
		/// Reads group layer info from the template map and creates any group layers the analysis
		/// map lacks. Nested groups are moved into their parents, top-level groups are moved to
		/// their index, and then analysis layers are moved into their groups. Drawing is delayed
		/// during the moves and turned back on at the end, after a cancel as well.
		/// </summary>
		private void MoveLayersToGroups(ICVAnalysis analysis, IMap templateMap)
		{
			GroupLayerInfoDictionary templateGroupLayerInfo = new GroupLayerInfoDictionary();
			templateGroupLayerInfo.ReadGroupLayerInfo(templateMap);

			// set the active analysis scenario map, if it exists
			// otherwise, default to base scenario
			IMap analysisMap = (IMap)analysis.Document.ActiveScenarioMap;
			if (analysisMap == null)
				analysisMap = (IMap)analysis.Scenarios.BaseScenario.Map;

			IMapLayers arcMapLayers = (IMapLayers)analysisMap;

			//loop through layers in the table of contents...

			IGroupLayer groupLayer = null;

			if (_showProgress)
			{
				_progressForm.StepValue = 0;
				_progressForm.Message = "Grouping layers...";
				// There is one step per group while creating and one per group while filling, so
				// three groups give a maximum of 6.
				_progressForm.MaxStepValue = templateGroupLayerInfo.Values.Count * 2;
				if (_progressForm.OverallValue < _progressForm.MaxOverallValue)
					_progressForm.OverallValue++;
			}

			List<string> groupLayersForSubLayers = new List<string>();
			List<string> groupLayersForCompositeLayers = new List<string>();

			// Existing group layers are keyed by name, so a template group whose name is already
			// present is reused rather than created again.
			Dictionary<string,IGroupLayer> mapGroupLayers = GetGroupLayers((IBasicMap)analysisMap);

			analysisMap.DelayDrawing(true);
			//create all grouped layers
			foreach (GroupLayerInfo info in templateGroupLayerInfo.Values)
			{
				if (!mapGroupLayers.ContainsKey(info.Name))
				{
					groupLayer = new GroupLayerClass();
					groupLayer.Name = info.Name;
					groupLayer.MaximumScale = info.MaximumScale;
					groupLayer.MinimumScale = info.MinimumScale;
					groupLayer.ShowTips = info.ShowTips;
					groupLayer.Visible = info.Visible;
					groupLayer.Expanded = false;
					analysisMap.AddLayer(groupLayer);
					mapGroupLayers[groupLayer.Name] = groupLayer;
				}
				// Groups with no parent name are treated as top-level; all others are nested and
				// are placed first, in the order GetListSortedByIndex returns.
				if (info.ParentGroupName == "")
					groupLayersForCompositeLayers.Add(info.Name);
				else
					groupLayersForSubLayers.Add(info.Name);

				if (_showProgress)
				{
					_progressForm.StepValue++;
					if (CheckIfCancelled(_progressForm, _cancelProgressTitle))
						break;
				}
			}
			// Regrouping runs unless loading was cancelled from the progress form.
			if (!_showProgress || !_progressForm.Cancelled)
			{
				IGroupLayer parentGroup;
				IGroupLayer groupLayerFromInfo;
				ILayer summaryLayer;
				foreach (GroupLayerInfo info in templateGroupLayerInfo.GetListSortedByIndex(groupLayersForSubLayers))
				{
					if (mapGroupLayers.ContainsKey(info.Name))
						groupLayerFromInfo = mapGroupLayers[info.Name];
					else
						groupLayerFromInfo = null;

					if (mapGroupLayers.ContainsKey(info.ParentGroupName))
						parentGroup = mapGroupLayers[info.ParentGroupName];
					else
						parentGroup = null;

					if (groupLayerFromInfo != null && parentGroup != null)
						arcMapLayers.MoveLayerEx(null, parentGroup, groupLayerFromInfo, info.Index);
				}
				foreach (GroupLayerInfo info in templateGroupLayerInfo.GetListSortedByIndex(groupLayersForCompositeLayers))
				{
					if (mapGroupLayers.ContainsKey(info.Name))
						summaryLayer = mapGroupLayers[info.Name];
					else
						summaryLayer = null;

					if (summaryLayer != null)
						arcMapLayers.MoveLayer(summaryLayer, info.Index);

				}

				//move the template composite layer contents into the respective analysis grouped layers
				string mapName = analysisMap.Name;
				RenmeLix.Analysis.ICVLayer analysisLayer;
				string subLayerName;
				foreach (KeyValuePair<string,IGroupLayer> pair in mapGroupLayers)
				{
					groupLayer = pair.Value;
					string key = pair.Key;
					if (groupLayer != null && templateGroupLayerInfo.ContainsKey(key))
					{
						for (int j = 0; j < templateGroupLayerInfo[key].SublayerNames.Count; j++)
						{
							subLayerName = templateGroupLayerInfo[key].SublayerNames[j];
							analysisLayer = analysis.Layers[subLayerName];
							if (analysisLayer != null)
							{
								ILayer arcLayer = analysisLayer.GetArcLayer(mapName) as ILayer;
								if (arcLayer != null)
								{
									try
									{
										// Each layer goes into its group at its position j in the
										// template's sublayer list, and a failed move is ignored
										// so the remaining layers still move.
										arcMapLayers.MoveLayerEx(null, groupLayer, arcLayer, j);
									}
									catch (Exception)
									{ }
								}
							}
						}
						if (_showProgress)
						{
							_progressForm.StepValue++;
							if (CheckIfCancelled(_progressForm, _cancelProgressTitle))
								break;
						}
					}
				}
			}
			analysisMap.DelayDrawing(false);
		}

		/// <summary>
		/// Returns a list of group layers contained in the specified map
		/// </summary>
		/// <param name="map"></param>
		/// <returns></returns>
		private Dictionary<string,IGroupLayer> GetGroupLayers(IBasicMap map)
		{
			// Keys are layer names, so of two groups with the same name only the last one
			// enumerated is kept. The cast requires every layer returned by the filter to be an
			// IGroupLayer.
			Dictionary<string,IGroupLayer> groupLayers = new Dictionary<string,IGroupLayer>();

			IEnumLayer enumLayer = ArcHelper.GetLayers(map, "{EDAD6644-1810-11D1-86AE-0000F8751720}");
			ILayer layer;
			while ((layer = enumLayer.Next()) != null)
				groupLayers[layer.Name] = (IGroupLayer)layer;

			return groupLayers;
		}

		/// <summary>
		/// Returns true only when the form reports a cancel and the user answers Yes. A No writes
		/// false back to Cancelled, so loading goes on and later Cancelled checks pass; a null form
		/// always gives false.
		/// </summary>
		private bool CheckIfCancelled(ProgressMonitorForm progressForm, string title)
		{
			bool retVal = false;
			if (progressForm != null && progressForm.Cancelled)
			{
				// This dialog uses the standard WinForms MessageBox with no owner window, unlike
				// the error dialogs that use CVMessageBox.
				retVal = MessageBox.Show("Are you sure you want to cancel?", title, MessageBoxButtons.YesNo) == DialogResult.Yes;
				progressForm.Cancelled = retVal;
			}
			return retVal;
		}
	}
}
