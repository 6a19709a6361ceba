using System;
using System.IO;
using System.Windows.Forms;
using System.Collections;
using System.Text.RegularExpressions;
using System.Security.Cryptography;
using System.Drawing;
using System.Drawing.Printing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.esriSystem;

using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using RenmeLix.BasicUI;
using RenmeLix.Utility;

namespace RenmeLix.WebShots
{
	internal partial class WebShotsProcessor
	{
		private bool _bProcessLegend;
		private Hashtable _htStartingValues;
		private WebShotsWizard _Parent;
		private WebShotsData _WebShotsData;
		private Int32 _maxImageDimension = 5000;

		public WebShotsProcessor (WebShotsWizard Opener, WebShotsData WSData)
		{
			try
			{
				ICVAssumption anAssumption = null;
				ICVScenario aScenario = null;
				ICVValue cvValue = null;
				WebShotAssumptions aWebShotAssumptions = null;

				this._Parent = Opener;
				this._WebShotsData = WSData;

				this._htStartingValues = new Hashtable();
				// The current value of every webshot assumption is captured for each selected
				// scenario, so that ProcessAnalysis can restore them afterwards. If this fails,
				// the exception is swallowed, and the table may be partly filled.
				foreach (string wsScenarioName in this.WSData.Scenarios.Names)
				{
					aScenario = this.WSData.Analysis.Scenarios[wsScenarioName];
					aWebShotAssumptions = new WebShotAssumptions();
					foreach (WSAssumption aWSAssumption in this.WSData.WSAssumptions)
					{
						anAssumption = aWSAssumption.Assumption;
						cvValue = anAssumption.GetValue(aScenario);
						aWebShotAssumptions.SetCVValue(anAssumption, cvValue);
					}
					this._htStartingValues[wsScenarioName] = aWebShotAssumptions;
				}
				this._bProcessLegend = true;
			}
			catch (System.Exception )
			{
			}
		}

		private WebShotsWizard Parent
		{
			get
			{
				return this._Parent;
			}
		}

		private bool ProcessLegend
		{
			get
			{
				return this._bProcessLegend;
			}
			set
			{
				this._bProcessLegend = value;
			}
		}

		private WebShotsData WSData
		{
			get
			{
				return this._WebShotsData;
			}
		}

		private Hashtable StartingValues
		{
			get
			{
				return this._htStartingValues;
			}
		}

		#region Processing Methods

		public WebShots ProcessAnalysis()
		{
			try
			{	// Declare unassigned variables
				ArrayList assumptionsArray = null;
				ArrayList valuesArray = null;
				ICVScenario aScenario = null;
				WebShot aWebShot = null;
				WebShotItem aWebShotItem = null;
				WebShotOption aWebShotOption = null;
				bool bAdded = false;
				int iOptionCount = 0;
				int iWebShotCount = 0;
				string wsValueName = null;
				string wsImageFullName = null;
				string wsImageName = null;
				string wsItemKey = null;
				string wsValue = null;
				WebShots aWebShots = null;
				WebShotAssumptions wsAssumptions = null;
				WebShotAssumptions wsDefaultAssumptions = null;
				WebShotCharts wsCharts = null;
				WebShotIndicators wsIndicators = null;
				IEnvelope exportEnv;
				tagRECT exportRect;

				ICVFormsManager formsManager = WSData.Analysis.Application.FormsManager;

				aWebShots = new WebShots(WSData.Analysis, WSData.Scenarios.Names);
				#region "Prep analysis for WebShots"
				// build a collection of WebShots for the selected scenarios and prepare their maps

				foreach (ICVScenario aWSScenario in aWebShots.Scenarios)
				{
					((ICVAlertsDrawingManager)WSData.Analysis.Application).ClearAllAlerts(aWSScenario.Name);

					// Every other scenario map is made to match the active map, so all exports
					// share its layout and extent.
					if (aWSScenario.Map != WSData.Analysis.Document.ActiveScenarioMap)
					{
						WSData.Analysis.Document.ConformMaps(aWSScenario.Map.Name, WSData.Analysis.Document.ActiveScenarioMap.Name);
					}
				}
				#endregion

				// count how many things we need to do to compute progress bar updates
				// for every assumption, for every value, for every scenario, we need one page in the webshots
				// so there will be assumptions x values x scenarios pages, but there could be 0 assumptions x values x scenarios available
				// there will be one final page for the non-webshots version of the page
				// there will also be one more page for updating the progress bar once we start writing out the images
				int iTotalIterations = 1;   // for map after for loop
				int iLoopIterations = 0;

				// for each item to be processed, we iterate through the values to use, going through each scenario
				foreach (WSAssumption wsTotalAssume in this.WSData.WSAssumptions)
				{
					// One progress step is counted for every chosen value in every scenario.
					// Default values added later and unchecked items are not counted here, so the
					// bar can stop short of its end or run past it.
					iTotalIterations += (wsTotalAssume.UseValuesList.Count * aWebShots.Scenarios.Count);
				}

				iTotalIterations += 1;  // for the legend

				iTotalIterations += 1;  // for resetting the starting analysis values

				RenmeLix.BasicUI.ProgressBar.HideProgressBar();
				// ProcessValue can replace the progress bar, so the bar is shown again after each
				// value and its position is set back to iLoopIterations.
				RenmeLix.BasicUI.ProgressBar.ShowProgressBar("Processing WebShots Data", "Processing...", iLoopIterations, iTotalIterations, true);
				WaitCursor.Show();

				// create and prep for the directory where these files will all go - kill it if it already exists
				wsItemKey = Path.Combine(this.WSData.WebShotsFolder, this.WSData.WebShotsTitle);

				try
				{
					// Any earlier output with this title is removed first, so no stale images
					// remain. If the delete fails, the error is ignored and the files are
					// overwritten where possible.
					if (Directory.Exists(wsItemKey))
						Directory.Delete(wsItemKey, true);
				}
				catch (System.Exception )
				{
				}

				Directory.CreateDirectory(wsItemKey);

				aWebShots.ImageFolder = Path.Combine(wsItemKey, WebShotsReport.ImageFolderName);

				if (!Directory.Exists(aWebShots.ImageFolder))
					Directory.CreateDirectory(aWebShots.ImageFolder);

				aWebShots.MapImageUnits = this.GetUnitsName();

				//for each WebShot
				foreach (WSAssumption wsAssume in this.WSData.WSAssumptions)
				{
					// reset count of when options are added
					iWebShotCount = 0;

					// create the new webshot AssumptionName + value=default to hold all the options
					aWebShot = new WebShot(wsAssume.Assumption);

					// make a list of all the values so we know which ones we can skip
					valuesArray = new ArrayList(wsAssume.UseValuesList);
					assumptionsArray = new ArrayList();

					// add in the defaults for each scenario to the valuesArray -- if they're not already there... and make a 
					// list of all the default names so we can add them later
					foreach (ICVScenario aWSScenario in aWebShots.Scenarios)
					{
						// Each scenario's webshot default is always exported, even when it was not
						// selected. assumptionsArray keeps track of which values are defaults so
						// that their options can be marked IsDefault.
						wsValue = wsAssume.GetWebShotDefault(aWSScenario);
						if (!valuesArray.Contains(wsValue))
							valuesArray.Add(wsValue);

						if (!assumptionsArray.Contains(wsValue))
							assumptionsArray.Add(wsValue);
					}

					// for every value in the valuesArray
					foreach (string wsWSValue in valuesArray)
					{
						// reset count of how many scenarios we made options for
						iOptionCount = 0;
						// create a new WebShotOption for this value - name is value
						aWebShotOption = new WebShotOption(aWebShot.Assumption, wsWSValue);

						// for every scenario to show values for
						foreach(ICVScenario aWSScenario in aWebShots.Scenarios)
						{
							// WSValue is a WebsShotItem that hold old explore value and slide show value
							wsValueName = aWSScenario.Name + wsAssume.Assumption.Name +  wsWSValue;
							// Item keys are the scenario name, the assumption name and the value
							// joined together with no separator, and they must match the keys used
							// to build WebShotValues.
							aWebShotItem = this.WSData.WebShotValues.GetItem(wsValueName);

							// Only values checked for Explore or SlideShow are applied and
							// exported.
							if (aWebShotItem != null && (aWebShotItem.Explore || aWebShotItem.SlideShow))
							{
								// if either checkbox is checked, process the data
								iOptionCount = iOptionCount + 1;
								iLoopIterations = iLoopIterations + 1;
								RenmeLix.BasicUI.ProgressBar.Instance.Increment("...evaluating value '" + wsWSValue + "' for assumption '" + wsAssume.Assumption.Name +"' in scenario '" + aWSScenario.Name + "'");
								RenmeLix.BasicUI.WaitCursor.Show();
								// use the value of the assumption from the CVWSD file and set it on the scenario
								// CV doesn't like setting a value that something else doesn't want to see - and those other
								// can lead to range warnings, so make sure that we don't have any of thse things to complain about
								bAdded = false;
								bAdded = this.ProcessValue(wsAssume, wsWSValue, aWSScenario);

								RenmeLix.BasicUI.ProgressBar.ShowProgressBar("Processing WebShots Data", "...evaluating value '" + wsWSValue + "' for assumption '" + wsAssume.Assumption.Name +"' in scenario '" + aWSScenario.Name + "'", 0, iTotalIterations, true);
								RenmeLix.BasicUI.ProgressBar.Instance.Value = iLoopIterations;

								if (bAdded)
								{
									// this is a default value of a scenario
									if (assumptionsArray.Contains(wsWSValue))
										aWebShotOption.IsDefault = true;

									// get the values for the report for this scenario
									wsAssumptions = this.GetReportAssumptions(aWSScenario);
									aWebShotOption.SetAssumptionValues(aWSScenario, wsAssumptions);

									// get the name/relative image path for the charts for this scenario
									wsCharts = this.GetReportCharts(aWSScenario, aWebShots.ImageFolder, wsAssume.Assumption.Name, wsWSValue);
									aWebShotOption.SetChartImages(aWSScenario, wsCharts);

									// get the values for the report for this scenario
									wsIndicators = this.GetReportIndicators(aWSScenario);
									aWebShotOption.SetIndicatorValues(aWSScenario, wsIndicators);

									// create the map file name with the path and export it as a JPG
									wsImageName = "Map_" + aWSScenario.Name + "_" + wsAssume.Assumption.Name + "_" + wsWSValue + ".jpg";
									// The names of the scenario, the assumption and the value go
									// into the file name, so they are passed through ValidateName
									// to make a usable path.
									wsImageName = StringMod.ValidateName(wsImageName);
									wsImageFullName = Path.Combine(aWebShots.ImageFolder, wsImageName);

									this.ExportMap(WSData.Analysis, aWSScenario.Name, wsImageFullName, out exportRect, out exportEnv);

									// save the map image name in the WebShotOption so we don't have to go looking for it later
									aWebShotOption.SetMapImageName(aWSScenario, WebShotsReport.ImageFolderName + "/" + wsImageName);

									// keep the size and scale of the exported map
									aWebShots.MapHeight = Convert.ToInt16(exportRect.bottom - exportRect.top);
									aWebShots.MapWidth = Convert.ToInt16(exportRect.right - exportRect.left);
									// Map units per exported pixel, taken from the last exported
									// map. For example, an extent 10000 units wide exported 2000
									// pixels wide gives a scale of 5. Integer division is not
									// possible here because the envelope width is a double.
									aWebShots.MapImageScale = exportEnv.Width / aWebShots.MapWidth;
								}
							}
						}

						// if there were any scenario, we need to store the option and then keep track of all the options
						if (iOptionCount > 0)
						{
							aWebShot.OptionsArray.Add(aWebShotOption);
							iWebShotCount++;
						}
					}

					// if we added any, we need to store the webshot
					if (iWebShotCount > 0)
						aWebShots.WebShotsArray.Add(aWebShot);
				}

				// when done, restore the original scenario values

				iLoopIterations++;

				RenmeLix.BasicUI.ProgressBar.Instance.Increment("...resetting starting analysis values");
				RenmeLix.BasicUI.WaitCursor.Show();

				// Values were changed only if at least one webshot was produced, so the starting
				// values are restored only in that case. Otherwise, a single page of the current
				// state is built.
				if (aWebShots.WebShotsArray.Count > 0)
				{
					foreach (string wsScenarioKey in StartingValues.Keys)
					{
						// get the scenario we need
						aScenario = WSData.Analysis.Scenarios[wsScenarioKey];
						wsDefaultAssumptions = (WebShotAssumptions)StartingValues[wsScenarioKey];

						// apply the starting values
						foreach (ICVAssumption CVAssumption in wsDefaultAssumptions.Assumptions)
						{
							// These are the values captured in the constructor. Setting them back
							// and then calling AssumptionsChanged brings derived values up to date
							// before the legends are exported.
							CVAssumption.SetValue(aScenario, wsDefaultAssumptions.GetCVValue(CVAssumption));
						}

						// tell the system to update any assumptions which are evaluated/derived
						this.WSData.Analysis.AssumptionsChanged(wsDefaultAssumptions.Assumptions, aScenario);

						RenmeLix.BasicUI.ProgressBar.ShowProgressBar("Processing WebShots Data", "...resetting starting analysis values", 0, iTotalIterations, true);
						RenmeLix.BasicUI.ProgressBar.Instance.Value = iLoopIterations;
						// DoEvents lets the progress bar and the map repaint while this long loop
						// runs on the UI thread.
						System.Windows.Forms.Application.DoEvents();
					}
				}
				else
				{
					// create the new webshot and option
					aWebShot = new WebShot();
					aWebShotOption = new WebShotOption();

					// do our best to show the original image and values - this won't do the order right, but it'll be close
					// enough for government work
					foreach(ICVScenario aWSScenario in aWebShots.Scenarios)
					{
						aScenario = aWSScenario as ICVScenario;

						// get the values for the report for this scenario
						wsAssumptions = this.GetReportAssumptions(aWSScenario);
						aWebShotOption.SetAssumptionValues(aWSScenario, wsAssumptions);

						// get the name/relative image path for the charts for this scenario
						wsCharts = this.GetReportCharts(aWSScenario, aWebShots.ImageFolder);
						aWebShotOption.SetChartImages(aWSScenario, wsCharts);

						// get the values for the report for this scenario
						wsIndicators = this.GetReportIndicators(aWSScenario);
						aWebShotOption.SetIndicatorValues(aWSScenario, wsIndicators);

						// create the map file name with the path and export it as a JPG
						wsImageName = StringMod.ValidateName("Map_" + aWSScenario.Name + ".jpg");
						wsImageFullName = Path.Combine(aWebShots.ImageFolder, wsImageName);

						this.ExportMap(WSData.Analysis, aWSScenario.Name, wsImageFullName, out exportRect, out exportEnv);

						// save the map image name in the WebShotOption so we don't have to go looking for it later
						aWebShotOption.SetMapImageName(aWSScenario, WebShotsReport.ImageFolderName + "/" + wsImageName);

						// keep the size and scale of the exported map
						aWebShots.MapHeight = Convert.ToInt16(exportRect.bottom - exportRect.top);
						aWebShots.MapWidth = Convert.ToInt16(exportRect.right - exportRect.left);
						aWebShots.MapImageScale = exportEnv.Width / aWebShots.MapWidth;

						RenmeLix.BasicUI.ProgressBar.ShowProgressBar("Processing WebShots Data", "...resetting starting analysis values", 0, iTotalIterations, true);
						RenmeLix.BasicUI.ProgressBar.Instance.Value = iLoopIterations;
						System.Windows.Forms.Application.DoEvents();
					}

					// add the option to the web shot
					aWebShot.OptionsArray.Add(aWebShotOption);

					// add the web shot to the WebShot
					aWebShots.WebShotsArray.Add(aWebShot);
				}

				// hook back into the progress bar for the legend
				RenmeLix.BasicUI.ProgressBar.Instance.Increment("...exporting legend images");
				RenmeLix.BasicUI.WaitCursor.Show();

				// Legends are exported after the starting values are restored, so they match the
				// analysis as it was left.
				aWebShots.LegendImages = this.ExportLegendImages(aWebShots.ImageFolder, aWebShots.Scenarios);

				// call alerts...
				WSData.Analysis.Alerts.EvaluateAll(false);

				// return the WebShots
				return aWebShots;
			}
			catch (System.Exception e)
			{
				RenmeLix.BasicUI.ProgressBar.HideProgressBar();
				RenmeLix.BasicUI.CVError.ShowError(this.Parent, WSResourceLoader.LoadString("err_Report_ProcessAnalysis"), e);
			}

			// if we got through to here, there was a problem
			return null;
		}

		#endregion

		#region Map Export Methods

		private IElement CreateSurround(UID pID, IEnvelope pEnv, string strName, IMap pMap, IPageLayout pPageLayout)
		{
			IGraphicsContainer pGrphsContainer = null;
			IMapSurroundFrame pMapSurroundFrame = null;
			IMapFrame pMapFrame = null;
			IElement pElement = null;

			pGrphsContainer = (IGraphicsContainer)pPageLayout;
			// The page layout must contain a frame for pMap. Otherwise, FindFrame gives nothing
			// usable and the cast fails.
			pMapFrame = (IMapFrame)pGrphsContainer.FindFrame(pMap);

			pMapSurroundFrame = pMapFrame.CreateSurroundFrame(pID, null);

			// give the new frame a name
			pMapSurroundFrame.MapSurround.Name = strName;
			pElement = pMapSurroundFrame as IElement;

			// place the element on the map
			pElement.Geometry = pEnv as ESRI.ArcGIS.Geometry.IGeometry;

			return pElement;
		}

		/// <summary>
		/// Searches only the direct children of each group layer. Returns null when the layer is
		/// not in any group.
		/// </summary>
		private ILayer GetParentGroupLayer(IMap map, ILayer layer)
		{
			UID grouplayerid = new UIDClass();
			grouplayerid.Value = "{EDAD6644-1810-11D1-86AE-0000F8751720}";
			IEnumLayer layers = map.get_Layers(grouplayerid, true);
			layers.Reset();
			ICompositeLayer group;
			// As-casts turn a non-composite result into null, which also ends the loop.
			for (group = layers.Next() as ICompositeLayer; group != null; group = layers.Next() as ICompositeLayer)
			{
				for (int i = (int)0; i < group.Count; i++)
				{
					if (group.get_Layer(i) == layer)
						return group as ILayer;
				}
				//not in this one, try next.
			}
			return null;
		}

		/// <summary>
		/// Returns the union of all element envelopes, or null for a null or empty enumeration. The
		/// first envelope is reused as the accumulator, so the union grows it in place.
		/// </summary>
		private IEnvelope GetGraphicsEnvelope(IEnumElement graphicsEnum)
		{
			if (graphicsEnum == null)
				return null;

			IEnvelope graphicsEnvelope = null;
			graphicsEnum.Reset();
			IElement anElement = graphicsEnum.Next(); 
			while ( anElement != null)
			{
				if (graphicsEnvelope == null)
				{
					graphicsEnvelope = anElement.Geometry.Envelope; 
				}
				else 
				{
					graphicsEnvelope.Union(anElement.Geometry.Envelope);
				}

				anElement = graphicsEnum.Next();
			}

			return graphicsEnvelope;
		}

		private void ExportMap(ICVAnalysis anAnalysis, string sScenarioName, string sMapPath, out ESRI.ArcGIS.esriSystem.tagRECT exportRECT, out ESRI.ArcGIS.Geometry.IEnvelope exportEnv)
		{
			exportRECT.bottom = 0;
			exportRECT.left = 0;
			exportRECT.right = 0;
			exportRECT.top = 0;

			exportEnv = null;

			try
			{
				IActiveView aActiveView = null;
				ArrayList savedScalebarSymbols = new ArrayList();
				IGeometry aClipGeometry = null;
				IActiveView aScenarioActiveView = null;
				IEnvelope savedActiveViewEnvelope = null;
				IEnvelope savedScenarioActiveViewEnvelope = null;
				IEnvelope clipEnvelope = null;

				aActiveView = ArcHelper.GetFocusMap(anAnalysis) as IActiveView;

				// save off the current extent
				savedActiveViewEnvelope = aActiveView.Extent;

				// if we have a clip geometry, zoom to it - otherwise, use what we have
				aClipGeometry = (aActiveView as IMap).ClipGeometry;
				// When the map has a clip geometry, the export uses its envelope. Without one, the
				// current extent is kept and clipEnvelope stays null.
				if (aClipGeometry != null)
				{
					aActiveView.Extent = aClipGeometry.Envelope;
					clipEnvelope = aClipGeometry.Envelope;
				}

				// we could have a partial update happening, redraw the focus map (active view)
				WSData.Analysis.Document.RefreshView(null);

				// DoEvents gives the refresh a chance to draw before the extent is read and the
				// map exported.
				System.Windows.Forms.Application.DoEvents(); //wait

				// this is the current envelope to export
				exportEnv = aActiveView.Extent;

				// When the scenario being exported is not the active map, its own view takes the
				// active extent, so all scenarios export the same area. Its own extent is restored
				// afterwards.
				if (anAnalysis.ActiveMapName != sScenarioName)
				{
					// save off the current extent
					aScenarioActiveView = anAnalysis.Scenarios[sScenarioName].Map as IActiveView;
					savedScenarioActiveViewEnvelope = aScenarioActiveView.Extent;
					aScenarioActiveView.Extent = aActiveView.Extent;
				}

				//work out dps
				int dpsIndex = 96;
				// Map quality sets the export resolution in dots per inch. Any value not listed
				// here keeps 96.
				switch (this.WSData.MapQuality)
				{
					case OutputMapQuality.Good:
						dpsIndex = 96;
						break;
					case OutputMapQuality.Better:
						dpsIndex = 200;
						break;
					case OutputMapQuality.Best:
						dpsIndex = 400;
						break;
				}

				exportRECT = ArcHelper.ExportDataframe_dpi(anAnalysis, sScenarioName, sMapPath, clipEnvelope, dpsIndex, _maxImageDimension);
				// The saved extent is restored after the export, so the user's view does not
				// change.
				if (savedActiveViewEnvelope != null)
				{
					// restore the view
					aActiveView.Extent = savedActiveViewEnvelope;
					aActiveView.Refresh();
				}

				if (savedScenarioActiveViewEnvelope != null)
				{
					// restore the scenario view
					aScenarioActiveView.Extent = savedScenarioActiveViewEnvelope;
				}
			}
			catch (System.Exception e)
			{
				RenmeLix.BasicUI.CVError.ShowError(this.Parent, WSResourceLoader.CreateString("err_Report_ExportMap", sMapPath), e);
				RenmeLix.BasicUI.WaitCursor.Show();
			}
		}
		#endregion

		#region Report Helper Methods

		private ICVValue GetAssumptionValue(ICVAssumption anAssumption, string sValue)
		{
			try
			{
				ICVValue aValue = null;

				aValue = null;
				// A range type not covered here leaves aValue null. Callers treat a null result as
				// a failure and stop setting values.
				switch (anAssumption.Range.Type)
				{
					case ecv_RangeType.ecv_RangeTypeBoolean:
						bool bValue = false;
						try
						{
							// Text that cannot be parsed falls back to false or 0 instead of
							// failing, so a bad stored value still produces a page, using that
							// fallback.
							bValue = Convert.ToBoolean(sValue);
						}
						catch (System.Exception)
						{
							bValue = false;
						}
						aValue = new CVValue(bValue);
						break;
					case ecv_RangeType.ecv_RangeTypeContinuous:
					case ecv_RangeType.ecv_RangeTypeNumeric:
						double iValue = 0;
						try
						{
							iValue = Convert.ToDouble(sValue);
						}
						catch (System.Exception)
						{
							iValue = 0;
						}
						aValue = new CVValue(iValue);
						break;
					case ecv_RangeType.ecv_RangeTypeNonNumeric:
						aValue = new CVValue(sValue);
						break;
				}
				return aValue;
			}
			catch (System.Exception e)
			{
				RenmeLix.BasicUI.CVError.ShowError(this.Parent, WSResourceLoader.CreateString("err_Report_GetAssumptionValue", anAssumption.Name), e);
				RenmeLix.BasicUI.WaitCursor.Show();
			}

			return null;

		}

		private string GetCleanSystemName(string Name)
		{
			string returnString;
			returnString = Name;	//  Fail safe.
			// An empty name is returned unchanged, which skips building the regex.
			if (Name != "")
			{
				System.Collections.ArrayList aralAllInvalidChars;
				System.Collections.ArrayList aralMustHave;
				string sHex;
				string sInvalidChars;

				// Path.InvalidPathChars lacks some characters that are invalid in file names, so
				// those are added here. Each character is written as a \xNN escape inside a regex
				// character class, so characters with a special meaning in regex, such as '\\' or
				// ']', cannot break the pattern.
				aralAllInvalidChars = new System.Collections.ArrayList(Path.InvalidPathChars);
				aralMustHave = new ArrayList();
				sHex = null;
				sInvalidChars = "[";
				aralMustHave.Add('/');
				aralMustHave.Add(@"\"[0]);
				aralMustHave.Add(':');
				aralMustHave.Add('*');
				aralMustHave.Add('?');
				aralMustHave.Add('<');
				aralMustHave.Add('>');
				aralMustHave.Add('"');

				foreach (char Char in aralMustHave)
				{
					if (!aralAllInvalidChars.Contains(Char))
						aralAllInvalidChars.Add(Char);
				}

				foreach (char Char in aralAllInvalidChars)
				{
					// "x2" gives at least two hex digits; for example, ':' (58) becomes \x3a.
					// Every character in these lists is below 256, so two digits are always enough
					// for the \x escape.
					sHex = Convert.ToInt32(Char).ToString("x2");
					sInvalidChars = sInvalidChars + @"\x" + sHex;
				}

				sInvalidChars = sInvalidChars + "]";
				returnString = Regex.Replace(Name, sInvalidChars, "");
			}

			return returnString;
		}

		internal static double RoundCVValue(ICVValue cvValue, int numDigits)
		{
			// AsNumber is used for the rounding, so callers pass only values whose ValueType is
			// Number.
			return (System.Math.Round(cvValue.AsNumber(), numDigits));
		}

		private WebShotAssumptions GetReportAssumptions(ICVScenario aScenario)
		{
			try
			{
				ICVAssumption aAssume = null;
				WebShotAssumptions wsReport = new WebShotAssumptions();
				ICVValue aValue = null;
				string sValue = null;

				foreach (WSDescriptionComponent aAssumptConstruct in this.WSData.ReportAssumptions)
				{
					aAssume = aAssumptConstruct.GetComponent(this.WSData.Analysis) as ICVAssumption;

					if (aAssume != null)
					{
						aValue = aAssume.GetValue(aScenario);
						// Numbers are rounded to the assumption's own number of decimals before
						// being turned into text. Other value types are reported as their string
						// form.
						if (aValue.ValueType == ecv_ValueType.ecv_ValueTypeNumber)
							sValue = RoundCVValue(aValue, aAssume.Decimals).ToString();
						else
							sValue = aValue.AsString();

						wsReport.SetValue(aAssume, sValue);
					}
				}
				return wsReport;
			}
			catch (System.Exception e)
			{
				RenmeLix.BasicUI.CVError.ShowError(this.Parent, WSResourceLoader.CreateString("err_Report_GetReportAssumptions", aScenario.Name), e);
				RenmeLix.BasicUI.WaitCursor.Show();
			}

			return null;
		}

		private WebShotCharts GetReportCharts(ICVScenario aScenario, string sImageFolder)
		{
			return this.GetReportCharts(aScenario, sImageFolder, "", "");
		}

		private WebShotCharts GetReportCharts(ICVScenario aScenario, string sImageFolder, string assumptionName, string sValue)
		{
			try
			{
				ICVChart aChart = null;
				CVChartControl aChartControl = null;
				string sBaseName = null;
				string sImageName = null;
				WebShotCharts wsCharts = new WebShotCharts();
				ICVFormsManager formsManager = null;

				formsManager = this.WSData.Analysis.Application.FormsManager;
				foreach (WSDescriptionComponent aChartConstruct in this.WSData.ReportCharts)
				{
					aChart = aChartConstruct.GetComponent(this.WSData.Analysis) as ICVChart;

					if (aChart != null)
					{
						aChartControl = new CVChartControl(aChart, formsManager);
						// Charts are rendered at a fixed 375x375 size in printer mode. The file
						// name is made from the chart, the scenario, and optionally the assumption
						// and value, so that each page's images do not collide.
						aChartControl.Size = new System.Drawing.Size(375, 375);
						aChartControl.Scenario = aScenario;
						aChartControl.ChartMode = ecv_ChartMode.ecv_ChartModePrinter;
						sBaseName = aChart.Name + "_" + aScenario.Name;
						if (assumptionName != "")
							sBaseName = sBaseName + "_" + assumptionName;

						if (sValue != "")
							sBaseName = sBaseName + "_" + sValue;

						sBaseName = StringMod.ValidateName(sBaseName + ".png");
						// SaveImage returns the name it actually saved under, which is the name
						// recorded for the report.
						sImageName = aChartControl.SaveImage(Path.Combine(sImageFolder, sBaseName), System.Drawing.Imaging.ImageFormat.Png);
						wsCharts.SetImagePath(aChart, WebShotsReport.ImageFolderName + "/" + sImageName);
					}
				}
				return wsCharts;
			}
			catch (System.Exception e)
			{
				RenmeLix.BasicUI.CVError.ShowError(this.Parent, WSResourceLoader.CreateString("err_Report_GetReportCharts", aScenario.Name), e);
				RenmeLix.BasicUI.WaitCursor.Show();
			}

			return null;
		}

		private WebShotIndicators GetReportIndicators(ICVScenario aScenario)
		{
			try
			{
				ICVIndicator aIndicator = null;
				WebShotIndicators wsReport = new WebShotIndicators();
				ICVValue aValue = null;
				string sValue = null;

				foreach (WSDescriptionComponent aIndicatorConstruct in this.WSData.ReportIndicators)
				{
					aIndicator = aIndicatorConstruct.GetComponent(this.WSData.Analysis) as ICVIndicator;

					if (aIndicator != null)
					{
						aValue = aIndicator.GetValue(aScenario);
						if (aValue.ValueType == ecv_ValueType.ecv_ValueTypeNumber)
							sValue = RoundCVValue(aValue, aIndicator.Decimals).ToString();
						else
							sValue = aValue.AsString();

						wsReport.SetValue(aIndicator, sValue);
					}
				}

				return wsReport;
			}
			catch (System.Exception e)
			{
				RenmeLix.BasicUI.CVError.ShowError(this.Parent, WSResourceLoader.CreateString("err_Report_GetReportIndicators", aScenario.Name), e);
				RenmeLix.BasicUI.WaitCursor.Show();
			}

			return null;
		}

		private string GetUnitsName()
		{
			try
			{
				IBasicMap testMap = ArcHelper.GetFocusMap(this.Parent.Analysis);
				IMap pMap = testMap as IMap;

				// MapUnits is an esriUnits enum value whose name starts with "esri", so dropping
				// the first four characters leaves the unit name used as the CVUnits key; for
				// example, "esriMeters" becomes "Meters". A unit with no entry there makes the
				// lookup fail, and this method then returns null.
				ICVUnit aUnit = CVUnits.Instance[pMap.MapUnits.ToString().Substring(4)];

				return aUnit.PluralName;
			}
			catch (System.Exception e)
			{
				RenmeLix.BasicUI.CVError.ShowError(this.Parent, WSResourceLoader.LoadString("err_Report_GetUnitsName"), e);
				RenmeLix.BasicUI.WaitCursor.Show();
			}

			return null;
		}

		#endregion

		#region RECT Methods

		private tagRECT MakeRect(int left, int top, int right, int bottom)
		{
			return new tagRECT() { left = left, right = right, top = top, bottom = bottom };
		}

		#endregion

		#region Value Processing Methods
		/// <summary>
		/// Applies one assumption value to a scenario, with every other webshot assumption at its
		/// default. Dependent scenarios are refreshed first. Returns false when any value cannot be
		/// built or any step throws.
		/// </summary>
		private bool ProcessValue(WSAssumption aWSAssumption, string sValue, ICVScenario aScenario)
		{
			try
			{
				ArrayList cvAssumpList = new ArrayList();
				ICVValue aValue = null;
				bool bGoodInterdependentAssumptions = true;
				bool bGoodAssumptions = false;
				bool bMatch = false;
				string sDependValue = null;

				// verify/set interdependent assumptions
				if (this.WSData.DependentScenarios.Count > 0)
				{
					// for every scenario we need to evaluate as well
					foreach (string scenario in this.WSData.DependentScenarios)
					{
						// the main scenario will be done after this for loop
						if (scenario != aScenario.Name)
						{
							bMatch = true;
							bGoodAssumptions = false;
							cvAssumpList.Clear();
							// for every assumption
							foreach (WSAssumption wsAssumpAssoc in this.WSData.WSAssumptions)
							{
								sDependValue = wsAssumpAssoc.GetWebShotDefault(this.WSData.Analysis.Scenarios[scenario]);

								// reset the value for the dependent scenario to the webshot default
								aValue = GetAssumptionValue(wsAssumpAssoc.Assumption, sDependValue);
								if (aValue != null)
								{
									wsAssumpAssoc.Assumption.SetValue(this.WSData.Analysis.Scenarios[scenario], aValue);
									cvAssumpList.Add(wsAssumpAssoc.Assumption);
								}
								else
								{
									bMatch = false;
									break;
								}
							}

							// refresh the assumptions if the list is good
							if (bMatch)
							{
								this.WSData.Analysis.AssumptionsChanged(cvAssumpList, this.WSData.Analysis.Scenarios[scenario]);
								bGoodAssumptions = true;
							}

							// Only the result for the last dependent scenario checked is kept. A
							// failure breaks out of the loop at once, so it cannot be overwritten
							// by a later success.
							bGoodInterdependentAssumptions = bGoodAssumptions;

							// if we don't have all the assumptions to re-evaluate, the webshot won't work - bail out and say it
							// didn't work
							if (!bGoodAssumptions)
								break;
						}
					}
				}

				// process main scenario
				bGoodAssumptions = false;
				bMatch = true;
				aValue = GetAssumptionValue(aWSAssumption.Assumption, sValue);

				// The main scenario is processed only when every dependent scenario was refreshed.
				// The chosen value goes into the change list first, and then every other
				// assumption is reset to its default, so only this one assumption varies from the
				// defaults.
				if (bGoodInterdependentAssumptions && aValue != null)
				{
					cvAssumpList.Add(aWSAssumption.Assumption);
					aWSAssumption.Assumption.SetValue(aScenario, aValue);

					foreach (WSAssumption WSAssumpRel in this.WSData.WSAssumptions)
					{
						// every other assumption gets its webshot default
						if (WSAssumpRel.Assumption.Name != aWSAssumption.Assumption.Name)
						{
							sDependValue = WSAssumpRel.GetWebShotDefault(aScenario);

							aValue = GetAssumptionValue(WSAssumpRel.Assumption, sDependValue);
							if (aValue != null)
							{
								WSAssumpRel.Assumption.SetValue(aScenario, aValue);
								cvAssumpList.Add(WSAssumpRel.Assumption);
							}
							else
							{
								bMatch = false;
								break;
							}
						}
					}

					// refresh the assumptions if the list is good
					if (bMatch)
					{
						this.WSData.Analysis.AssumptionsChanged(cvAssumpList, aScenario);
						bGoodAssumptions = true;
					}
				}

				// True only when both the dependent scenarios and the main scenario were set and
				// refreshed. The caller records an option only on true.
				return (bGoodInterdependentAssumptions) && bGoodAssumptions;
			}
			catch (System.Exception e)
			{
				RenmeLix.BasicUI.CVError.ShowError(this.Parent, WSResourceLoader.LoadString("err_Report_ProcessValue"), e);
				RenmeLix.BasicUI.WaitCursor.Show();
			}

			return false;
		}

		#endregion

	}
}
