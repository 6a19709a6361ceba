using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO;
using System.Drawing;
using System.Drawing.Imaging;

using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.esriSystem;

using RenmeLix.Analysis;
using RenmeLix.Utility;
using RenmeLix.BasicUI;
using RenmeLix.AnalysisUI;

using ProgressBar = RenmeLix.BasicUI.ProgressBar;


namespace RenmeLix.WebShots
{
	/// <summary>
	/// List of publicly exposed data/fields from WebShotsProcessor.
	/// </summary>
	internal partial class WebShotsProcessor
	{
        private bool _bProcessLegend;
		/// <summary>
		/// Keyed by scenario name. Each entry holds that scenario's values for every WSAssumption
		/// as they stood when this processor was built, and ProcessAnalysis writes them back after
		/// exporting.
		/// </summary>
		private Hashtable _htStartingValues;
        private WebShotsWizard _Parent;
        private WebShotsData _WebShotsData;
        /// <summary>
        /// Passed with the dpi to ArcHelper.ExportDataframe_dpi. The resulting pixel sizes are
        /// stored as short, so Convert.ToInt16 throws OverflowException above 32767.
        /// </summary>
        private int _maxImageDimension = 5000;

        #region " Ctors "

		/// <summary>
		/// Initializes a WebShotsProcessor object
		/// Performs the parsing of the data structures in the WS Data.
        /// Also performs some initialization for the class fields.
		/// </summary>
		/// <param name="Opener">The current WebShotsWizard instance.</param>
		/// <param name="WSData">The WebShots Data objects.</param>
        public WebShotsProcessor(WebShotsWizard Opener, WebShotsData WSData)
		{
			try
			{
				ICVAssumption anAssumption = null;
				ICVScenario aScenario = null;
				ICVValue aValue = null;
				WebShotAssumptions webShotAssumptions = null;

                _Parent = Opener;
                _WebShotsData = WSData;
				_htStartingValues = new Hashtable();
				// This snapshot has to be taken before ProcessAnalysis runs, because ProcessValue
				// overwrites these same values in the live analysis.
				foreach (string sScenarioName in this.WSData.Scenarios.Names)
				{
					aScenario = this.WSData.Analysis.Scenarios[sScenarioName];
					webShotAssumptions = new WebShotAssumptions();
					foreach (WSAssumption WSAsssumption in this.WSData.WSAssumptions)
					{
						anAssumption = WSAsssumption.Assumption;
						aValue = anAssumption.GetValue(aScenario);
						webShotAssumptions.SetCVValue(anAssumption, aValue);
					}
					_htStartingValues[sScenarioName] = webShotAssumptions;
				}

                _bProcessLegend = true;
			}
			catch (Exception)
			{
			}
		}

        #endregion

        #region " Private Properties "

        private WebShotsWizard Parent
		{
			get { return _Parent; }
		}

        private bool ProcessLegend
		{
			get { return _bProcessLegend; }
			set { _bProcessLegend = value; }
		}

        private WebShotsData WSData
		{
			get{ return _WebShotsData; }
		}

        private Hashtable StartingValues
		{
			get{ return _htStartingValues; }
		}
		#endregion

        #region " Public Functions "

		/// <summary>
		/// This actually parses the WSData structure and obtains images (map, charts and legends)
        /// for the Assumption and value.
		/// </summary>
		/// <returns>A processed WebShots object.</returns>
        public WebShots ProcessAnalysis()
		{
			// Returns null after showing an error if anything throws. On success the analysis is
			// back at its starting values. When nothing was rendered, the values were never
			// changed in the first place.
			try
			{
				#region "Declarations "

				ArrayList alKeys = null;
				ArrayList alValues = null;
				ICVScenario aScenario = null;
				WebShot webShotAssumption = null;
				WebShotItem item = null;
				WebShotOption webShotOption = null;
				bool bSuccess = false;
				int iCount = 0;
				int iValueCount = 0;
				string sName = null;
				string sMapFileName = null;
				string sMapPath = null;
				string sNameValue = null;
                tagRECT mapRect;
                IEnvelope mapEnv;
                WebShots webShots = null;
                WebShotAssumptions assumptions = null;
				WebShotCharts charts = null;
                WebShotIndicators indicators = null;

				#endregion
				ICVFormsManager pFormsM = WSData.Analysis.Application.FormsManager;

                webShots = new WebShots(WSData.Analysis, WSData.Scenarios.Names);

                foreach(ICVScenario anActualScenario in webShots.Scenarios)
				{
					//clear alerts
                    ((ICVAlertsDrawingManager)WSData.Analysis.Application).ClearAllAlerts(anActualScenario.Name);

                    // Next, we need to assume that the current active scenario is going to be the scenario that is processed.
                    if (anActualScenario.Map != WSData.Analysis.Document.ActiveScenarioMap)
                    {
                        //conform the maps

                        WSData.Analysis.Document.ConformMaps(anActualScenario.Map.Name, WSData.Analysis.Document.ActiveScenarioMap.Name);

                    }
				}
				{
					#region " Setup Progress Bar "
					//setup progress bar
					int iMaxValue = 1;
					// The maximum is 1, plus listed values times scenarios for each assumption,
					// plus 2 for the reset and legend steps. Example: 2 assumptions with 3 listed
					// values each and 2 scenarios give 1 + 12 + 2 = 15.
					int iIncrement = 0;
					foreach (WSAssumption aWSValue in WSData.WSAssumptions)
					{
						iMaxValue += aWSValue.UseValuesList.Count * webShots.Scenarios.Count;
					}
					iMaxValue++;
					iMaxValue++;
					ProgressBar.HideProgressBar();
					ProgressBar.ShowProgressBar("Processing WebShots Data", "Processing...", iIncrement, iMaxValue, true);
					WaitCursor.Show();
					#endregion

					#region " Setup Report Directory & Path "
					string sWebShotsFullPath = Path.Combine(WSData.WebShotsFolder, WSData.WebShotsTitle);
					// Any earlier report with this title is removed along with its images. A
					// failed delete is ignored. CreateDirectory then succeeds on the existing
					// folder, and files left in it stay unless a new export replaces them by name.
					try
					{
						if (Directory.Exists(sWebShotsFullPath))
						{
							Directory.Delete(sWebShotsFullPath, true);
						}
					}
					catch (Exception)
					{
					}
					Directory.CreateDirectory(sWebShotsFullPath);
					webShots.ImageFolder = Path.Combine(sWebShotsFullPath, WebShotsReport.ImageFolderName);
					if (!Directory.Exists(webShots.ImageFolder))
					{
						Directory.CreateDirectory(webShots.ImageFolder);
					}
					webShots.MapImageUnits = GetUnitsName();
					#endregion

					#region " Build Web Shots "
                    // Here we will get all values of the assumptions

					foreach (WSAssumption aWSValue in WSData.WSAssumptions)
					{
						iValueCount = 0;

						webShotAssumption = new WebShot(aWSValue.Assumption);
						// The working list starts with the chosen values. It then gains each
						// scenario's default that is not already there, so every scenario's
						// default is always considered. alKeys holds only the defaults, once each.
						alValues = new ArrayList(aWSValue.UseValuesList);
						alKeys = new ArrayList();

						//update the values
						foreach(ICVScenario aScen in webShots.Scenarios)
						{
							//get the value

							sName = aWSValue.GetWebShotDefault(aScen);
							if(!alValues.Contains(sName))
								alValues.Add(sName);

							//get the keys
							if (!alKeys.Contains(sName))
							{
								alKeys.Add(sName);
							}
						}

						foreach (string valueName in alValues)
						{
							iCount = 0;

							webShotOption = new WebShotOption(webShotAssumption.Assumption, valueName);
							foreach(ICVScenario aScen in webShots.Scenarios)
							{
								//conditionally set the assumption value

								sNameValue = aScen.Name + aWSValue.Assumption.Name + valueName;
								// The key is scenario name, assumption name and value joined with
								// no separator. Only items flagged for Explore or SlideShow are
								// rendered.
								item = WSData.WebShotValues.GetItem(sNameValue);
								if (item != null && (item.Explore || item.SlideShow))
								{
									// iCount counts attempts, not successes, so an option whose
									// renders all failed is still added below.
									iCount++;
									iIncrement++;
									ProgressBar.Instance.Increment("...evaluating value '" + valueName + "' for assumption '" + aWSValue.Assumption.Name + "' in scenario '" + aScen.Name + "'");
									WaitCursor.Show();
									bSuccess = false;

									// This changes assumption values in the live analysis, and
									// they stay changed until the reset step after these loops.
									bSuccess = ProcessValue(aWSValue, valueName, aScen);

									// The bar is re-shown and set to iIncrement rather than
									// incremented, so its position matches the work done whatever
									// state the recalculation left it in.
									ProgressBar.ShowProgressBar("Processing WebShots Data", "...evaluating value '" + valueName + "' for assumption '" + aWSValue.Assumption.Name + "' in scenario '" + aScen.Name + "'", 0, iMaxValue, true);
									ProgressBar.Instance.Value = iIncrement;
									if (bSuccess)
									{
                                        //if the value is a default for this assumption in any scenario, mark as default
                                        if (alKeys.Contains(valueName))
										{
											webShotOption.IsDefault = true;
                                        }

										// Report values, charts, indicators and the map are all
										// captured after ProcessValue, so each one reflects the
										// value just set.
										assumptions = GetReportAssumptions(aScen);
										webShotOption.SetAssumptionValues(aScen, assumptions);
										charts = GetReportCharts(aScen, webShots.ImageFolder, aWSValue.Assumption.Name, valueName);
										webShotOption.SetChartImages(aScen, charts);
										indicators = GetReportIndicators(aScen);
										webShotOption.SetIndicatorValues(aScen, indicators);
										sMapFileName = StringMod.ValidateName("Map_" + aScen.Name + "_" + aWSValue.Assumption.Name + "_" + valueName + ".jpg");
										sMapPath = Path.Combine(webShots.ImageFolder, sMapFileName);
                                        ExportMap(WSData.Analysis, aScen.Name, sMapPath, out mapRect, out mapEnv);
                                        webShotOption.SetMapImageName(aScen, WebShotsReport.ImageFolderName + "/" + sMapFileName);
                                        // Each export overwrites these fields, so the report keeps
                                        // the size of the last map exported.
                                        webShots.MapHeight = Convert.ToInt16(mapRect.bottom - mapRect.top);
                                        webShots.MapWidth = Convert.ToInt16(mapRect.right - mapRect.left);
                                        // Map units per pixel: an envelope 12000 units wide
                                        // exported 2400 pixels wide gives 5. The short divisor is
                                        // promoted to double, so a zero width gives infinity
                                        // rather than an exception.
                                        webShots.MapImageScale = mapEnv.Width/webShots.MapWidth;
									}
								}
							}
							// An option is kept only if at least one scenario was flagged for it.
							// The assumption is kept only if at least one of its options was.
							if (iCount > 0)
							{
								webShotAssumption.OptionsArray.Add(webShotOption);
								iValueCount++;
							}
						}
                        if (iValueCount > 0)
						{
							webShots.WebShotsArray.Add(webShotAssumption);
						}
					}
					//reset starting values & values for legends
					iIncrement++;
					ProgressBar.Instance.Increment("...resetting starting analysis values");
					WaitCursor.Show();
					// WebShotsArray is non-empty exactly when ProcessValue ran at least once, so
					// values are restored only when something changed them. Otherwise the live
					// values still equal the starting ones.
					if (webShots.WebShotsArray.Count > 0)
					{
						foreach (string sKey in StartingValues.Keys)
						{
							RestoreStartingValues(sKey);
							ProgressBar.ShowProgressBar("Processing WebShots Data", "...resetting starting analysis values", 0, iMaxValue, true);
							ProgressBar.Instance.Value = iIncrement;
							Application.DoEvents();
						}
					}
					else
					{
						// Nothing was rendered, so the current state is exported as a single
						// option covering every scenario. This WebShot has no assumption. Because
						// it is the only entry in WebShotsArray, sorting never compares it.
						webShotAssumption = new WebShot();
						webShotOption = new WebShotOption();
						//use starting values as All Default
						foreach (ICVScenario anActualScenario in webShots.Scenarios)
						{
							aScenario = anActualScenario;

                            assumptions = GetReportAssumptions(anActualScenario);
							webShotOption.SetAssumptionValues(anActualScenario, assumptions);
                            charts = GetReportCharts(anActualScenario, webShots.ImageFolder);
							webShotOption.SetChartImages(anActualScenario, charts);
                            indicators = GetReportIndicators(anActualScenario);
							webShotOption.SetIndicatorValues(anActualScenario, indicators);
							sMapFileName = StringMod.ValidateName("Map_" + anActualScenario.Name + ".jpg");
							sMapPath = Path.Combine(webShots.ImageFolder, sMapFileName);
                            ExportMap(WSData.Analysis, anActualScenario.Name, sMapPath, out mapRect,out mapEnv);
                            webShotOption.SetMapImageName(anActualScenario, WebShotsReport.ImageFolderName + "/" + sMapFileName);
                            webShots.MapHeight = Convert.ToInt16(mapRect.bottom - mapRect.top);
                            webShots.MapWidth = Convert.ToInt16(mapRect.right - mapRect.left);
                            webShots.MapImageScale = mapEnv.Width/webShots.MapWidth;
							ProgressBar.ShowProgressBar("Processing WebShots Data", "...resetting starting analysis values", 0, iMaxValue, true);
							ProgressBar.Instance.Value = iIncrement;
							Application.DoEvents();
						}

						webShotAssumption.OptionsArray.Add(webShotOption);
						webShots.WebShotsArray.Add(webShotAssumption);
					}
					ProgressBar.Instance.Increment("...exporting legend images");
					WaitCursor.Show();
					// Runs after the reset, so legends follow the restored starting values.
					webShots.LegendImages = ExportLegendImages(webShots.ImageFolder, webShots.Scenarios);

                    //turn back on alerting
                    WSData.Analysis.Alerts.EvaluateAll(false);
					#endregion
				}
				return webShots;
			}
			catch (Exception ex)
			{
				// The bar is hidden only here. On success this method leaves it shown.
				ProgressBar.HideProgressBar();
				foreach (string sKey in StartingValues.Keys)
					RestoreStartingValues(sKey);
                CVError.ShowError(Parent,	
					WSResourceLoader.LoadString("err_Report_ProcessAnalysis"),
					ex);
			}
			return null;
		}

		#endregion

		#region " Private Functions "

        /// <summary>
        /// Creates a surround frame for the frame that holds pMap, names its surround and places it
        /// at pEnv. The element is returned but not added to the layout.
        /// </summary>
        private IElement CreateSurround(UID pID, IEnvelope pEnv, string strName, IMap pMap, IPageLayout pPageLayout)
        {
            IMapFrame pMapFrame = (IMapFrame)((IGraphicsContainer)pPageLayout).FindFrame(pMap);
            IMapSurroundFrame pMapSuFrame = pMapFrame.CreateSurroundFrame(pID, null);
            pMapSuFrame.MapSurround.Name = strName;

            IElement pElement = (IElement)pMapSuFrame;
            pElement.Geometry = pEnv;
            return pElement;
        }

        /// <summary>
        /// Returns the first group layer that holds the layer as a direct child, matched by
        /// reference, or null if there is none.
        /// </summary>
        private ILayer GetParentGroupLayer(IMap map, ILayer layer)
        {
            UID m_GroupLayerUID = new UIDClass();
            m_GroupLayerUID.Value = ArcID.IGroupLayer;
            // The true argument includes nested groups, so a layer deep in the tree is found
            // through its immediate parent.
            IEnumLayer mlayerEnumLayer = map.get_Layers(m_GroupLayerUID, true);
            mlayerEnumLayer.Reset();
            ICompositeLayer mCompLayer = (mlayerEnumLayer.Next() as ICompositeLayer);
            while (mCompLayer != null)
            {
                for (int i=0; i < mCompLayer.Count ; i++)
                {
                    if (mCompLayer.get_Layer(i) == layer)
                    {
                        return (mCompLayer as ILayer);
                    }
                }
                mCompLayer = (mlayerEnumLayer.Next() as ICompositeLayer);
            }
            return null;
        }

        /// <summary>
        /// Returns the union of all element envelopes. A null or empty enumeration gives null.
        /// </summary>
        private IEnvelope GetGraphicsEnvelope(IEnumElement graphicsEnum)
        {
            if (graphicsEnum == null)
            {
                return null;
            }

            IEnvelope graphicsEnv = null;
            graphicsEnum.Reset();
            IElement ele = graphicsEnum.Next();

            while (ele != null)
            {
                if (graphicsEnv == null)
                {
                    graphicsEnv = ele.Geometry.Envelope;
                }
                else
                {
                    graphicsEnv.Union(ele.Geometry.Envelope);
                }
                ele = graphicsEnum.Next();
            }
            return graphicsEnv;
        }

        /// <summary>
        /// Exports the scenario's data frame to a picture image file at the resolution chosen
        /// for the map quality.
        /// </summary>
        /// <param name="sMapPath">The full path to the map image to be exported.</param>
        private void ExportMap(ICVAnalysis anAnalysis, string sScenarioName, string sMapPath, out tagRECT exportRECT, out IEnvelope exportEnv)
        {
            #region "Declarations"
            // Out parameters must be assigned before anything can throw. On failure the caller
            // gets a zero rectangle and a null envelope.
            exportRECT.bottom = 0;
            exportRECT.left = 0;
            exportRECT.right = 0;
            exportRECT.top = 0;
            exportEnv = null;
            #endregion

            try
            {
                #region "Declarations"
                // source view
                IActiveView currActiveView = null; // the current active view
                ArrayList alGeometryGraphics = new ArrayList();
                IGeometry exportClipGeom = null;

                // view used for exporting
                IActiveView exportActiveView = null;

                IEnvelope originalEnvelope = null;
                IEnvelope originalScenarioEnvelope = null;
                IEnvelope clipEnvelope = null;

                #endregion
                currActiveView = (IActiveView)RenmeLix.Analysis.ArcHelper.GetFocusMap(anAnalysis);
                originalEnvelope = currActiveView.Extent;

                //Clip to the footprint
                exportClipGeom = ((IMap)currActiveView).ClipGeometry;
                // The view is zoomed to the clip shape's envelope so the export covers that
                // footprint. Without a clip geometry the current extent is used and clipEnvelope
                // stays null.
                if (exportClipGeom != null)
                {
                    currActiveView.Extent = exportClipGeom.Envelope;
                    clipEnvelope = exportClipGeom.Envelope;
                }

                // The refresh and DoEvents must run before the extent is read, so that exportEnv
                // is the extent the view settled on.
                WSData.Analysis.Document.RefreshView(null);

                //  processes the pending events in the windows event queue (prevents non-responsiveness--from the wizard for example).
                Application.DoEvents();

                exportEnv = currActiveView.Extent;

                // If the export map we're getting is not the focus map, then we need to update it.
                if (anAnalysis.ActiveMapName != sScenarioName)
                {
                    // A non-focus scenario map borrows the focus map's extent for the export and
                    // gets its own extent back afterwards.
                    exportActiveView = anAnalysis.Scenarios[sScenarioName].Map as IActiveView;

                    originalScenarioEnvelope = exportActiveView.Extent;
                    // ensure same extent...
                    exportActiveView.Extent = currActiveView.Extent;
                }

                // Good is 96, Better 200, Best 400. Any other quality keeps 96.
                int dpi = 96;
                switch (WSData.MapQuality)
                {
                    case OutputMapQuality.Good: //96
                        dpi = 96;
                        break;
                    case OutputMapQuality.Better:
                        dpi = 200;
                        break;
                    case OutputMapQuality.Best:
                        dpi = 400;
                        break;
                }

                exportRECT = ArcHelper.ExportDataframe_dpi(anAnalysis, sScenarioName, sMapPath, clipEnvelope, dpi, _maxImageDimension);

                // The focus map is refreshed after its extent is restored. The scenario map's
                // extent is restored without a refresh.
                if (originalEnvelope != null)
                {
                    currActiveView.Extent = originalEnvelope;
                    currActiveView.Refresh();
                }

                if (originalScenarioEnvelope != null)
                {
                    exportActiveView.Extent = originalScenarioEnvelope;
                }

            }
            catch (Exception ex)
            {
                // The error is shown and not rethrown. Callers go on to read the out values.
                CVError.ShowError(Parent,
                    WSResourceLoader.CreateString("err_Report_ExportMap", sMapPath),
                    ex);
                WaitCursor.Show();
            }
        }

		/// <summary>
		/// Converts a string value into an Analysis value for the assumption.
		/// </summary>
		/// <param name="anAssumption">An assumption to evaluate.</param>
		/// <param name="sValue">The value of the assumption.</param>
		/// <returns>The Analysis value of the assumption.</returns>
        private ICVValue GetAssumptionValue(ICVAssumption anAssumption, string sValue)
		{
			// Unparseable input never fails here: a flag becomes false and a number becomes 0.
			// Integer ranges are built from a double, the same as decimals. Range types not listed
			// give null, which ProcessValue treats as a failure.
			try
			{
				ICVValue aValue = null;
				aValue = null;

				switch (anAssumption.Range.Type)
				{
					case ecv_RangeType.ChoiceBoolean:
						bool bFlagValue = false;
						try
						{
							// Accepts True or False in any case, with surrounding whitespace. A
							// null string gives false. Text such as 1 or yes throws and becomes
							// false.
							bFlagValue = Convert.ToBoolean(sValue);
						}
						catch(Exception)
						{
                           	bFlagValue = false;
                    	}
						aValue = new CVValue(bFlagValue);
						break;
					case ecv_RangeType.ChoiceNumber:
					case ecv_RangeType.Continuous:
						double iValue = 0;
						try
						{
							// Parsed with the current culture, so whether a comma or a point is
							// the decimal separator depends on the machine.
							iValue = Convert.ToDouble(sValue);
						}
						catch (Exception)
						{
							iValue = 0;
						}
						aValue = new CVValue(iValue);
						break;
					case ecv_RangeType.ChoiceString:
						aValue = new CVValue(sValue);
						break;
				}
				return aValue;
			}
			catch (Exception ex)
			{
				CVError.ShowError(Parent,
					WSResourceLoader.CreateString("err_Report_GetAssumptionValue", 
					anAssumption.Name), ex);
				WaitCursor.Show();
			}
			return null;
		}

		/// <summary>
		/// This takes an assumption or scenario name and cleans it for use as a filename/directory.
		/// It removes all characters that are invalid in paths, along with slashes, colons,
		/// wildcards, angle brackets and quotes.
		/// </summary>
		/// <param name="Name">The assumption or scenario name to make into a valid filename.</param>
		/// <returns>The cleaned name.</returns>
        private string GetCleanSystemName(string Name)
		{
			// An empty name is returned unchanged.
			if (Name != "")
			{
				ArrayList alChars = new ArrayList(Path.InvalidPathChars);
				ArrayList alScenChars = new ArrayList();
				string sHex = null;
				string sRegExpr = "[";
				alScenChars.Add('/');
				alScenChars.Add('\\');
				alScenChars.Add(':');
				alScenChars.Add('*');
				alScenChars.Add('?');
				alScenChars.Add('<');
				alScenChars.Add('>');
				alScenChars.Add('\"');
				foreach (char aChar in alScenChars)
				{
					if (!alChars.Contains(aChar))
					{
						alChars.Add(aChar);
					}
				}
				foreach (char aChar in alChars)
				{
					// Each character becomes a two-digit hex escape inside one character class;
					// for example, '/' becomes \x2f. Every character collected here is below
					// 0x100, so two digits suffice.
					sHex = Convert.ToInt32(aChar).ToString("x2");
					sRegExpr += "\\x" + sHex ;
				}
				sRegExpr += "]";
				Name = System.Text.RegularExpressions.Regex.Replace(Name, sRegExpr, "");
			}
			return Name;
		}

		/// <summary>
		/// This rounds the value of a CVValue to the the number of decimals.
		/// 
		/// This is particularly useful for making filenames that just include the value
		/// of an assumption.  However, many other functions just use it to display
		/// values as numbers.
		/// </summary>
		/// <param name="cvValue">A CVValue to round.</param>
		/// <param name="numDigits">The number of digits to round.</param>
		/// <returns>The rounded value.</returns>
        internal static double RoundCVValue(ICVValue cvValue, int numDigits)
		{ 
			// Math.Round rounds half to even: 2.5 with 0 digits gives 2, and 3.5 gives 4.
			// numDigits outside 0 to 15 throws ArgumentOutOfRangeException.
			return Math.Round(cvValue.AsNumber(), numDigits);
		}

		/// <summary>
		/// Gets the assumption values against a scenario.
		/// </summary>
		/// <param name="aScenario">A scenario to evaluate.</param>
		/// <returns>A processed WebShotAssumptions object against a scenario.</returns>
        private WebShotAssumptions GetReportAssumptions(ICVScenario aScenario)
		{
			// Components that are not assumptions are skipped. Numbers are rounded to the
			// assumption's Decimals and formatted with the current culture; other values use their
			// string form.
			try
			{
				ICVAssumption anAssumption = null;
				WebShotAssumptions assumptions = new WebShotAssumptions();
				foreach (WSDescriptionComponent DescrComponent in WSData.ReportAssumptions)
				{
					anAssumption = DescrComponent.GetComponent(WSData.Analysis) as ICVAssumption;
					if (anAssumption != null)
					{
						ICVValue cvValue = anAssumption.GetValue(aScenario);
						String value;
						if (cvValue.ValueType == ecv_ValueType.Number)
						{
							value = RoundCVValue(cvValue, anAssumption.Decimals).ToString();
						}
						else
						{
							value = cvValue.AsString();
						}
						assumptions.SetValue(anAssumption, value);
					        
					}
				}
				return assumptions;
			}
			catch (Exception ex)
			{
				CVError.ShowError(Parent,
					WSResourceLoader.CreateString("err_Report_GetReportAssumptions",
					 aScenario.Name), ex);
				WaitCursor.Show();
			}
			return null;

		}

		/// <summary>
		/// Gets the path and name of the chart image.
		/// </summary>
		/// <param name="aScenario">A scenario to evaluate.</param>
		/// <param name="sImageFolder">Full path to the folder where the image is stored.</param>
		/// <returns>A processed WebShotCharts object against a scenario.</returns>
        private WebShotCharts GetReportCharts(ICVScenario aScenario, string sImageFolder)
		{
			// Empty strings leave the assumption and value out of the chart file name.
			return GetReportCharts(aScenario, sImageFolder,"","");
		}
		
		/// <summary>
		/// Gets the path and name of the chart image.
		/// </summary>
		/// <param name="aScenario">A scenario to evaluate.</param>
		/// <param name="sImageFolder">Full path to the folder where the image is stored.</param>
		/// <param name="assumptionName">The name of the assumption that is being worked on.</param>
		/// <param name="assumptionValue">The value of the assumption.</param>
		/// <returns>A processed WebShotCharts object against a scenario.</returns>
        private WebShotCharts GetReportCharts(ICVScenario aScenario, string sImageFolder, string assumptionName, string assumptionValue)
		{
			try
			{
				ICVChart chart = null;
				string sImage = null;
				string sName = null;
				WebShotCharts charts = new WebShotCharts();

				Analysis.ICVFormsManager pFormsM = WSData.Analysis.Application.FormsManager;
				foreach (WSDescriptionComponent DescrComponent in WSData.ReportCharts)
				{
					chart = DescrComponent.GetComponent(WSData.Analysis) as ICVChart;
					if (chart != null)
					{
						AnalysisUI.CVChartControl chartControl = new AnalysisUI.CVChartControl(chart, pFormsM);
						chartControl.Size = new Size(375, 375);
						chartControl.Scenario = aScenario;
						chartControl.ChartMode = ecv_ChartMode.Scenario; // this ensures a non data-frame relative decomposition...

						// Append the assumption name and value to the file name
						sName = chart.Name + "_" + aScenario.Name;
						if (assumptionName != "")
							sName = sName +  "_" + assumptionName;
						if (assumptionValue != "")
							sName = sName +  "_" +assumptionValue;
						sName = StringMod.ValidateName(sName + ".png");

						sImage = chartControl.SaveImage(Path.Combine(sImageFolder, sName), ImageFormat.Png);
						// The stored path uses the name SaveImage returned, with a forward slash,
						// relative to the report folder for the web page.
						charts.SetImagePath(chart, WebShotsReport.ImageFolderName + "/" + sImage);

					}
				}
				return charts;
			}
			catch (Exception ex)
			{
				CVError.ShowError(Parent,
					WSResourceLoader.CreateString("err_Report_GetReportCharts",
					aScenario.Name), ex);
				WaitCursor.Show();
			}
			return null;
		}

		/// <summary>
		/// Gets the indicator values against a scenario.
		/// </summary>
		/// <param name="aScenario">A scenario to evaluate.</param>
		/// <returns>A processed WebShotIndicators object against a scenario.</returns>
        private WebShotIndicators GetReportIndicators(ICVScenario aScenario)
		{
			// Same rules as GetReportAssumptions: non-indicators are skipped and numbers are
			// rounded to the indicator's Decimals.
			try
			{
				ICVIndicator anIndicator = null;
				WebShotIndicators indicators = new WebShotIndicators();
				foreach (WSDescriptionComponent DescrComponent in WSData.ReportIndicators)
				{
					anIndicator = DescrComponent.GetComponent(WSData.Analysis) as ICVIndicator;
					if (anIndicator != null)
					{
						ICVValue cvValue = anIndicator.GetValue(aScenario);
						String value;
						if (cvValue.ValueType == ecv_ValueType.Number)
						{
							value = RoundCVValue(cvValue, anIndicator.Decimals).ToString();
						}
						else
						{
							value = cvValue.AsString();
						}
						indicators.SetValue(anIndicator, value);
					}
				}
				return indicators;
			}
			catch (Exception ex)
			{
				CVError.ShowError(Parent,
					WSResourceLoader.CreateString("err_Report_GetReportIndicators",
					aScenario.Name), ex);
				WaitCursor.Show();
			}
			return null;
		}

		/// <summary>
		/// Gets the units name for the map scale.
		/// </summary>
		/// <returns>Returns the units for the map scale.</returns>
		private string GetUnitsName()
		{
			try
			{
				IMap aMap = null;
				aMap = (IMap)ArcHelper.GetFocusMap(Parent.Analysis);
				CVUnits cvUnits = CVUnits.Instance;
				esriUnits esri_sMapUnits = aMap.MapUnits;
				// esriUnits member names start with esri, so Substring(4) turns esriFeet into
				// Feet, the key looked up in CVUnits.
				return cvUnits[esri_sMapUnits.ToString().Substring(4)].PluralName;
			}
			catch (Exception ex)
			{
				CVError.ShowError(Parent,
					WSResourceLoader.LoadString("err_Report_GetUnitsName"), ex);
				WaitCursor.Show();
			}
			return null;
		}

		/// <summary>
		/// Makes a rectangle from the given edges.
		/// </summary>
		/// <param name="left">left</param>
		/// <param name="top">top</param>
		/// <param name="right">right</param>
		/// <param name="bottom">bottom</param>
		/// <returns>Returns the rectangle.</returns>
        private tagRECT MakeRect(int left, int top, int right, int bottom)
		{
			tagRECT aRect = new tagRECT();
			aRect.left = left;
			aRect.right = right;
			aRect.top = top;
			aRect.bottom = bottom;
			return aRect;
		}

		/// <summary>
		/// Writes one scenario's starting values back, then makes one AssumptionsChanged call for
		/// that scenario. The snapshot holds the values by assumption name (SetCVValue lists no
		/// assumptions), so the wizard's assumptions are the ones put back.
		/// </summary>
		private void RestoreStartingValues(string sKey)
		{
			ICVScenario aScenario = WSData.Analysis.Scenarios[sKey];
			WebShotAssumptions startingAssumptions = (WebShotAssumptions)StartingValues[sKey];
			ArrayList alRestored = new ArrayList();
			foreach (WSAssumption wsAssumption in WSData.WSAssumptions)
			{
				ICVAssumption anAssumption = wsAssumption.Assumption;
				alRestored.Add(anAssumption);
				anAssumption.SetValue(aScenario, startingAssumptions.GetCVValue(anAssumption));
			}
			WSData.Analysis.AssumptionsChanged(alRestored, aScenario);
		}

		/// <summary>
		/// This is the function that renders all the WebShot objects.
		/// </summary>
		/// <param name="aWSAssumption">A WebShot object to process.</param>
		/// <param name="sValue">A WebShot object's value to process.</param>
		/// <param name="aScenario">A scenario to use during processing.</param>
		/// <returns>Returns true or false based on whether the processing was successful.</returns>
        private bool ProcessValue(WSAssumption aWSAssumption, string sValue, ICVScenario aScenario)
		{
			// Returns true only when every dependent pass and the final pass set all their values
			// and called AssumptionsChanged. Values set before a failure stay set, and
			// ProcessAnalysis restores them later.
			try
			{
				ArrayList alItems = new ArrayList();
				ICVValue aValue = null;
				ICVValue aDependentValue = null;
				bool bAllScenariosSolved = true;
				bool bCurrScenarioSolved = false;
				bool bSolved = false;
				string sValueName = null;
                
                // walk through the dependent scenarios
                if (WSData.DependentScenarios.Count > 0)
                { 
					foreach (string sDependentScenarioName in WSData.DependentScenarios)
					{ 
						// skip the scenario that is being processed
						if (sDependentScenarioName != aScenario.Name)
						{
							bCurrScenarioSolved = true;
							bSolved = false;
							alItems.Clear();
							ICVScenario aDependentScenario = WSData.Analysis.Scenarios[sDependentScenarioName];

							//Setup default values in all scenarios
							foreach (WSAssumption aWSValue in WSData.WSAssumptions)
							{
								// Defaults are read from and written into the dependent scenario,
								// which also gets the change notice below.
								sValueName = aWSValue.GetWebShotDefault(aDependentScenario);
								aDependentValue = GetAssumptionValue(aWSValue.Assumption, sValueName);
								if (aDependentValue != null)
								{
									aWSValue.Assumption.SetValue(aDependentScenario, aDependentValue);
									alItems.Add(aWSValue.Assumption);
								}
								else
								{
									bCurrScenarioSolved = false;
									break;
								}                                                                
							}
                        
							//Call AssumptionsChanged in case a dependent
							//  scenario value needs to change as a result of
							//  this assumption change.
							if (bCurrScenarioSolved)
							{
								WSData.Analysis.AssumptionsChanged(alItems, 
                                    WSData.Analysis.Scenarios[sDependentScenarioName]);
								bSolved = true;
							}

							// Overwritten on each pass, but the loop stops at the first failure,
							// so it ends true only if every pass succeeded.
							bAllScenariosSolved = bSolved;

							if (!bSolved)
							{
								break;
							}
						}
					}
                }

				// If no dependent scenario other than aScenario is listed, bAllScenariosSolved is
				// still true here.
				bSolved = false;
				bCurrScenarioSolved = true;
				
				aValue = GetAssumptionValue(aWSAssumption.Assumption, sValue);
				if (bAllScenariosSolved && (aValue != null))
				{
					alItems.Add(aWSAssumption.Assumption);
                
					//Setting actual value passed in
					aWSAssumption.Assumption.SetValue(aScenario, aValue);

					//Setup default values in the current scenario
					foreach (WSAssumption aWSValue in WSData.WSAssumptions)
					{
						// Matched by name so that this default does not overwrite the value just
						// set.
						if (aWSValue.Assumption.Name != aWSAssumption.Assumption.Name)
						{
							sValueName = aWSValue.GetWebShotDefault(aScenario);
							aValue = GetAssumptionValue(aWSValue.Assumption, sValueName);
							if (aValue != null)
							{
								aWSValue.Assumption.SetValue(aScenario, aValue);
								alItems.Add(aWSValue.Assumption);
							}
							else
							{
								bCurrScenarioSolved = false;
								break;
							}                                                                
						}
					}
                    
					//Call AssumptionsChanged for the primary scenario that occurs to have a changed result.
					if (bCurrScenarioSolved)
					{
						WSData.Analysis.AssumptionsChanged(alItems, aScenario);
						bSolved = true;
					}
				}
            
				return (bAllScenariosSolved && bSolved);
			}
			catch (Exception ex)
			{
				CVError.ShowError(Parent,
					WSResourceLoader.LoadString("err_Report_ProcessValue"), ex);
				WaitCursor.Show();
			}
			return false;
		}
		#endregion
	}
}
