namespace RenmeLix.Indicators360
{
	/// <summary>
	/// Contains the methods to calculate the list of 360 Indicators
	/// </summary>
	public partial class Indicators360Manager
	{
		#region fields
		/// <summary>
		/// The current instance of Analysis
		/// </summary>
		private RenmeLix.Analysis.ICVAnalysis _analysis;

		/// <summary>
		/// The current map being manipulated
		/// </summary>
		private ESRI.ArcGIS.Carto.IMap _map;

		/// <summary>
		/// The list of the user's selected 360 indicators
		/// </summary>
		private System.Collections.Generic.List<string> _selectedIndicators;

		/// <summary>
		/// A list of all the objects that make up the 360 Indicators
		/// </summary>
		private System.Collections.Generic.List<Indicators360Data> _allIndicators;

		/// <summary>
		/// A list of attributes to be created
		/// </summary>
		private System.Collections.Generic.List<string> _attributesToCreate = new System.Collections.Generic.List<string>();

		/// <summary>
		/// A dictionary of the required attributes set by the user
		/// </summary>
		private System.Collections.Generic.Dictionary<string, string> _requiredAttributes;

		/// <summary>
		/// A dictionary of the indicators names and the appropriate formula
		/// </summary>
		private System.Collections.Generic.Dictionary<string, string> _indicatorFormulas;

		/// <summary>
		/// A dictionary of the required layers set by the user
		/// </summary>
		private System.Collections.Generic.Dictionary<string, string> _requiredLayers;

		/// <summary>
		/// The land use map set by the user
		/// </summary>
		private System.Collections.Generic.Dictionary<string, string> _landUseMap;

		/// <summary>
		/// Bool to determine if the user wants charts to be displayed
		/// on the indicator calculation
		/// </summary>
		private bool _displayCharts;

		/// <summary>
		/// Bool to determine if the user wants to reset all assumptions to default
		/// </summary>
		private bool _resetAssumptions;

		/// <summary>
		/// Bool to determine whether or not to use network distance in the formulas
		/// </summary>
		private bool _useNetworkDistance;

		/// <summary>
		/// Int to hold the search distance value for the network distance calcs
		/// </summary>
		private int _networkSearchDistance;

		/// <summary>
		/// Int to hold the search tolerance value for the network distance calcs
		/// </summary>
		private int _networkSearchTolerance;

		/// <summary>
		/// The current 360 indicator name
		/// </summary>
		private string _currentIndicator360Name;

        /// <summary>
        /// The assumptions to use
        /// </summary>
        private System.Collections.Generic.Dictionary<string, Assumption> _assumptions;

		/// <summary>
		/// A reference to the progress monitor window
		/// </summary>
		private RenmeLix.ProgressMonitor.ProgressMonitorForm _progressMonitorForm;

		/// <summary>
		/// The amount to increment in the progress bar
		/// </summary>
		private int _barMax;

		#region variables for units
		private string _parcelUnits;
		private string _streetsUnits;
		private string _amenitiesUnits;
		private string _sidewalkUnits;
		private string _transitStopUnits;
		private string _outputUnits;
		private string _bicycleRoutesUnits;
		private string _schoolLinearUnits;
		private string _schoolAreaUnits;
		private string _parksUnits;
		private string _floodplainUnits;
		private string _poiUnits;
		private string _cityCenterUnits;
		private string _hazardsRisksUnits;
		private string _openSpaceUnits;
		private string _parcelBoundingAreaUnits;
		private string _floodplainFieldType;
		private string _slopesFieldType;
		#endregion

		#region variables for layer names
		private string _parcelLayerName;
		private string _streetsLayerName;
		private string _sidewalkLayerName;
		private string _transitStopsLayerName;
		private string _amenitiesLayerName;
		private string _schoolsLayerName;
		private string _bicycleRoutesLayerName;
		private string _intersectionsLayerName;
		private string _parkingLotsLayerName;
		private string _parksLayerName;
		private string _openSpaceLayerName;
		private string _floodplainLayerName;
		private string _slopesLayerName;
		private string _cityCenterLayerName;
		private string _hazardsRisksLayerName;
		private string _pointsOfInterestLayerName;
		private string _constraintsLayerName;
		private string _parcelsBoundingAreaLayerName;
		private string _networkDatasetName;
		#endregion
		#region variables for field names
		private string _populationFieldName;
		private string _duFieldName;
		private string _duTypeFieldName;
		private string _baseDuFieldName;
		private string _employeesFieldName;
		private string _baseEmployeesFieldName;
		private string _floorAreaFieldName;
		private string _excludedStreetsFieldName;
		private string _floodplainTypeFieldName;
		private string _slopeTypeFieldName;
		private string _streetsShapeLengthFieldName;
		private string _sidewalksShapeLengthFieldName;
		private string _bicycleRoutesShapeLengthFieldName;
		private string _culdesacFieldName;
		private string _userLuFieldName;
		private string _constraintsFieldName;
		private string _networkAttributeFieldName;
		#endregion
		#region variables for running modified formulas
		//------------------------------------------------------
		//			modified formulas
		//
		// these are all of the formulas that need to be modified
		// prior to being passed into the aggregate analytic formula
		//------------------------------------------------------
		private string _area360iModifiedFormula;
		private string _schoolAreaModifiedFormula;
		private string _parcelsAreaTotalModifiedFormula;
		private string _populationModifiedFormula;
		private string _duModifiedFormula;
		private string _streetLengthTotalModifiedFormula;
		private string _jobsModifiedFormula;
		private string _singleFamilyDusModifiedFormula;
		private string _multifamilyDusModifiedFormula;
		private string _bicycleRoutesLengthModifiedFormula;
		private string _distanceBikeRoutesModifiedFormula;
		private string _distanceSidewalksModifiedFormula;
		private string _distanceTransitStopsModifiedFormula;
		private string _distanceStreetsModifiedFormula;
		private string _distanceAmenitiesModifiedFormula;
		private string _distanceParksModifiedFormula;
		private string _distanceSchoolsModifiedFormula;
		private string _distancePointsOfInterestModifiedFormula;
		private string _distanceCityCenterModifiedFormula;
		private string _distanceHazardsRisksModifiedFormula;
		private string _totalTrueIntersectionsModifiedFormula;
		private string _landUsesModifiedFormula;
		private string _floodplainAreaModifiedFormula;
		private string _developedLandAreaModifiedFormula;
		private string _vehicleTripsPerDayModifieldFormula;
		private string _developedLandUseModifiedFormula;
		private string _intersectsPbaModifiedFormula;
		private string _nearBikeRoutesFormula;
		private string _nearStreetsFormula;
		private string _nearSidewalksFormula;
		private string _nearTransitFormula;
		private string _nearAmenitiesFormula;
		private string _nearParksFormula;
		private string _nearSchoolsFormula;
		private string _nearPointsOfInterestFormula;
		private string _nearCityCenterFormula;
		private string _nearHazardsRisksFormula;
		private string _sumTransportaionModesFormula;
		private string _streetsShapeLengthFormula;
		private string _bicycleRoutesShapeLengthFormula;
        #endregion

        private ESRI.ArcGIS.Geodatabase.esriNetworkAttributeUnits _networkAttributeUnits;
		#endregion

		#region constructor

		public Indicators360Manager(RenmeLix.Analysis.ICVAnalysis analysis,
			string current360IndicatorName, 
			System.Collections.Generic.List<string> indicatorNames,
			System.Collections.Generic.Dictionary<string, string> layerValues,
			System.Collections.Generic.Dictionary<string, string> attributeValues, 
			System.Collections.Generic.List<Indicators360Data> allIndicators,
			System.Collections.Generic.Dictionary<string, string> landUseMap,
			string outputUnits,
			bool displayCharts,
			bool resetAssumptions,
			bool useNetworkDistance,
			string searchDistance,
			string searchTolerance,
            System.Collections.Generic.Dictionary<string, Assumption> allAssumptions)
		{
			_analysis = analysis;
			_selectedIndicators = indicatorNames;
			_requiredLayers = layerValues;
			_requiredAttributes = attributeValues;
			_allIndicators = allIndicators;
			_landUseMap = landUseMap;
			_outputUnits = outputUnits;
			_displayCharts = displayCharts;
			_resetAssumptions = resetAssumptions;
			_useNetworkDistance = useNetworkDistance;
			// Int32.Parse throws on an empty or non-numeric string, so both network values must be
			// whole numbers even when straight-line distance is chosen. Save writes them back as
			// strings.
			_networkSearchDistance = System.Int32.Parse(searchDistance);
			_networkSearchTolerance = System.Int32.Parse(searchTolerance);
            _currentIndicator360Name = current360IndicatorName;
            _assumptions = allAssumptions;

			// The map is taken from the scenario that is active when the manager is built. A later
			// change of the active scenario does not affect this instance.
			_map = (ESRI.ArcGIS.Carto.IMap)(_analysis.Scenarios[_analysis.ActiveMapName].Map);
		}
		#endregion

		#region methods

		/// <summary>
		/// Main method that houses all the processes to run the 360 Indicators calculations
		/// </summary>
		public void RunIndicators360()
		{
			bool suspended = false;
			try
			{
				// Each assumption, attribute and indicator adds 5 to the overall bar, so 2500
				// allows about 500 created or checked elements before the bar is full.
				_barMax = 2500;
				_progressMonitorForm = RenmeLix.ProgressMonitor.ProgressMonitorForm.Instance;
				_progressMonitorForm.Reset();
				_progressMonitorForm.Title = "Running 360 Indicators";
				_progressMonitorForm.ShowOverallValue = true;
				_progressMonitorForm.MaxOverallValue = _barMax;
				_progressMonitorForm.MaxStepValue = 200;
				_progressMonitorForm.Show(_analysis.Application.FormsManager.AppWindow);
				System.Windows.Forms.Application.DoEvents();
				_progressMonitorForm.BringToFront();

				SetRequiredData();
				ModifyFormulas();

				// Computations stay suspended while elements are created, so formulas are not
				// re-evaluated after every new assumption, attribute or indicator. ResumeAnalysis
				// turns them back on once at the end.
				SuspendAnalysis();
				suspended = true;
				foreach (string ind in _selectedIndicators)
				{
					// Cancellation is checked only between indicators, so the one being created
					// always finishes. Clearing the form reference stops the later blocks from
					// hiding it a second time.
					if (_progressMonitorForm.Cancelled)
					{
						_progressMonitorForm.Hide();
						_progressMonitorForm = null;
						break;
					}
					CreateElements(ind);
				}
				// Summary charts are still built after a cancel, for whatever indicators exist at
				// that point.
				CreateSummaryCharts();
				if (_progressMonitorForm != null)
				{
					_progressMonitorForm.Hide();
					_progressMonitorForm = null;
				}
				suspended = false;
				ResumeAnalysis();
			}
			catch (Indicators360Exception e360)
			{
				throw e360;
			}
			finally
			{
				// This runs on every exit path, including exceptions from the steps above, so the
				// progress window never stays open after a failure.
				if (_progressMonitorForm != null)
				{
					_progressMonitorForm.Hide();
					_progressMonitorForm = null;
				}
				if (suspended)
				{
					ResumeAnalysis();
				}
			}
		}

		/// <summary>
		/// Resumes the calcs after the 360 Indicators are created 
		/// </summary>
		private void ResumeAnalysis()
		{
			// Suspension must be lifted before UpdateAnalysis, or the forced update would not
			// recompute anything.
			_analysis.ComputationsSuspended = false;
			// this next line is necessary to 'refresh' the expressions
			_analysis.CurrentExecutionConditions = RenmeLix.Analysis.ecv_FormulaExecutionCondition.Forced;
			// The ForceUpdate condition must be set before this call and reset to Normal after it.
			// Leaving ForceUpdate in place would make every later update recompute everything.
			_analysis.UpdateAnalysis(false);
			// this next line removes the 'forceupdate' condition
			_analysis.CurrentExecutionConditions = RenmeLix.Analysis.ecv_FormulaExecutionCondition.Automatic;
		}

		/// <summary>
		/// Suspends all analysis calcs prior to running the 360 Indicators
		/// </summary>
		private void SuspendAnalysis()
		{
			_analysis.ComputationsSuspended = true;
		}

        /// <summary>
        /// Saves the inputs required by the Indicators 360 module
        /// </summary>
        /// <param name="ind360">The 360 Indicator to save the properties to</param>
		public void Save(RenmeLix.Analysis.ICVIndicator360 ind360)
		{
			try
			{
				// The collections are assigned as they are, so the saved indicator holds the same
				// lists and dictionaries that this manager uses.
				ind360.SelectedIndicators = _selectedIndicators;
				ind360.RequiredLayers = _requiredLayers;
				ind360.RequiredAttributes = _requiredAttributes;
				ind360.OutputUnits = _outputUnits;
				// Only the two strings "Network" and "StraightLine" are written for the distance
				// method.
				if (_useNetworkDistance)
				{
					ind360.DistanceMeasurementType = "Network";
				}
				else
				{
					ind360.DistanceMeasurementType = "StraightLine";
				}
				// Cutoff and tolerance are saved even when straight-line distance is used, so they
				// are restored if the user switches back to network distance.
				ind360.NetworkCutoffDistance = _networkSearchDistance.ToString();
				ind360.NetworkSearchTolerance = _networkSearchTolerance.ToString();
			}
			catch (System.Exception e)
			{
				string message = "Error saving 360 Indicators: " + ind360.Name;
				Indicators360Exception ex = new Indicators360Exception(message, e, RenmeLix.Utility.ecv_ErrorLevel.Critical);
				ex.DisplayMessage = message;
				throw ex;
			}
		}

		/// <summary>
		/// Creates all the objects for a 360 Indicator
		/// </summary>
		private RenmeLix.Analysis.ICVIndicator CreateIndicator(Indicators360Data indData, string units)
		{
			RenmeLix.Analysis.ICVIndicator ind = null;
			
			try
			{
				_progressMonitorForm.StepValue = 0;
				// Overall progress always advances by 5 for each indicator, whether or not
				// anything is created.
				_progressMonitorForm.OverallValue += 5;

				// set initial progress bar value, only increments if we are
				// creating things like assumptions, layers, or attributes...
				// if they already exist, the increments will be skipped
				_progressMonitorForm.StepValue += 5;

				string category = string.Empty;

				// Mix factors, counts and the listed land-use area indicators are shared by every
				// 360 indicator set, so they go in a common category. All other indicators go
				// under the current set's name. The "Mix Factor" and "Count" checks are
				// case-sensitive substring matches.
				if (indData.Name.IndexOf("Mix Factor") > -1 ||
					indData.Name.IndexOf("Count") > -1 ||
					indData.Name == "Commercial Area" ||
					indData.Name == "Industrial Area" ||
					indData.Name == "Parks and Recreation Area" ||
					indData.Name == "Residential Area" || 
					indData.Name == "Government Area" || 
					indData.Name == "Mixed Use Area" || 
					indData.Name == "Office Area" || 
					indData.Name == "School Area")
				{
					category = "360 Indicators Base";
				}
				else
				{
					category = _currentIndicator360Name;
				}
				
				// check for existence of indicator
				if (!_analysis.Indicators.Contains(_analysis.Indicators[indData.Name]))
				{
					_progressMonitorForm.Message = "Creating Indicator: " + indData.Name;
					// see if we need to modify the indicator's indicator formula
					if (indData.ModifiedFormula != null)
					{
                            ind = _analysis.Indicators.NewIndicator(indData.Name,
                                category,
                                indData.Description,
                                units,
                                indData.ModifiedFormula);
					}
					else
					{
                            ind = _analysis.Indicators.NewIndicator(indData.Name,
                                category,
                                indData.Description,
                                units,
                                indData.Formula);
					}
				}
				else // need to check to see if the units are still correct
				{
					// check for the units
					RenmeLix.Analysis.ICVIndicator oldInd = _analysis.Indicators[indData.Name];
                    string newFormula = string.Empty;
                    if (indData.ModifiedFormula != null)
                    {
                        newFormula = indData.ModifiedFormula;
                    }
                    else
                    {
                        newFormula = indData.Formula;
                    }
                    // An existing indicator is replaced only when its units or formula differ from
                    // what is wanted. Switching output units therefore rebuilds indicators that
                    // depend on units.
                    if ((oldInd.Units != units) || (oldInd.FormulaString != newFormula))
					{
						_progressMonitorForm.Message = "Creating Indicator: " + indData.Name;
						
						// remove old one
						_analysis.Indicators.Remove(oldInd);
						RenmeLix.Analysis.ICVIndicator newInd = null;

						// see if we need to modify the indicator's indicator formula
						if (indData.ModifiedFormula != null)
						{
							newInd = _analysis.Indicators.NewIndicator(indData.Name,
                                category,
								indData.Description,
								units,
								indData.ModifiedFormula);
						}
						else
						{
							newInd = _analysis.Indicators.NewIndicator(indData.Name,
                                category,
								indData.Description,
								units,
								indData.Formula);
						}


						// Category is set again on the replacement, in addition to the value
						// passed to NewIndicator.
						if (newInd != null)
							newInd.Category = category;
						
						// A chart is rebuilt only when one existed for the old indicator and
						// charts are turned on. Otherwise the old chart is removed and not
						// replaced.
						if (_analysis.Charts.Contains(_analysis.Charts.GetChartByTitle(oldInd.Name)))
						{
							// remove old one
							RenmeLix.Analysis.ICVChart oldChart = _analysis.Charts[_analysis.Charts.GetChartByTitle(oldInd.Name)];
							_analysis.Charts.Remove(oldChart);
							
							// create new chart with indNew
							if (newInd != null)
							{
								if (_displayCharts)
								{
									CreateChart(newInd);
								}
							}
						}
						ind = newInd;
					}
				}
			}
			catch (System.Exception e)
			{
				// Any failure, including one from the progress form, is rethrown as
				// CreateIndicatorException with a message built from the indicator data.
				string exMessage = CreateIndicatorException.CreateIndicatorMessage(indData);
				CreateIndicatorException exIndicator = new CreateIndicatorException(exMessage, e, RenmeLix.Utility.ecv_ErrorLevel.Critical);
				exIndicator.DisplayMessage = exMessage;
				throw exIndicator;
			}

			return ind;
		}

		/// <summary>
		/// Creates an assumption
		/// </summary>
		/// <param name="assumptionName">The name of the assumption</param>
		private void CreateAssumption(string assumptionName)
		{
			// create the assumption
			RenmeLix.Analysis.ICVAssumption assumption = null;
			try
			{
				// check for existence of assumption
				if (_resetAssumptions)
				{
				    if (_analysis.Assumptions.Contains(_analysis.Assumptions[assumptionName]))
                    {
                        _analysis.Assumptions.Remove(_analysis.Assumptions[assumptionName]);
                    }
				}

				// This check comes after the reset step, so a removed assumption is always
				// recreated here.
				if (!_analysis.Assumptions.Contains(_analysis.Assumptions[assumptionName]))
				{
					_progressMonitorForm.Message = "Creating Assumption: " + assumptionName;
					
					// get the matching assumption from the _assumptions dictionary
						Assumption ass = _assumptions[assumptionName];

					// create the assumption using analysis
					assumption = _analysis.Assumptions.NewAssumption(assumptionName, ass.Range);

					// assign the range
					if (assumption.Range.Type == RenmeLix.Analysis.ecv_RangeType.Continuous)
					{
						RenmeLix.Analysis.ICVContinuousRange range = null;
						range = (RenmeLix.Analysis.ICVContinuousRange)assumption.Range;
						range.Increment = ass.Increment;
						// A non-null DefaultValue marks a unit-independent assumption and takes
						// precedence over the English and metric values.
						if (ass.DefaultValue != null)
						{
							// these assumptions don't have English and Metric default values
							// assign the max and min bounds prior to setting the default value
							// this fixes the problem where the default value is out of bounds with
							// the current min/max
							range.Minimum = System.Double.Parse(ass.MinLabel);
							range.Maximum = System.Double.Parse(ass.MaxLabel);
							range.Default = System.Double.Parse(ass.DefaultValue); ;
							assumption.MinLabel = ass.MinLabel;
							assumption.MaxLabel = ass.MaxLabel;
							assumption.DefaultLabel = ass.DefaultValue;
							assumption.Units = ass.Units;
						}
						else if (_outputUnits == "english")
						{
							// assign the max and min bounds prior to setting the default value
							// this fixes the problem where the default value is out of bounds with
							// the current min/max
							range.Minimum = System.Double.Parse(ass.EnglishMinLabel);
							range.Maximum = System.Double.Parse(ass.EnglishMaxLabel);
							range.Default = System.Double.Parse(ass.EnglishDefaultValue);
							assumption.MinLabel = ass.EnglishMinLabel;
							assumption.MaxLabel = ass.EnglishMaxLabel;
							assumption.DefaultLabel = ass.EnglishDefaultValue.ToString();
							assumption.Units = ass.EnglishUnits;
						}
						else if (_outputUnits == "metric")
						{
							// assign the max and min bounds prior to setting the default value
							// this fixes the problem where the default value is out of bounds with
							// the current min/max
							range.Minimum = System.Double.Parse(ass.MetricMinLabel);
							range.Maximum = System.Double.Parse(ass.MetricMaxLabel);
							range.Default = System.Double.Parse(ass.MetricDefaultValue);
							assumption.MinLabel = ass.MetricMinLabel;
							assumption.MaxLabel = ass.MetricMaxLabel;
							assumption.DefaultLabel = ass.MetricDefaultValue;
							assumption.Units = ass.MetricUnits;
						}
						// The modified range is assigned back so the assumption picks up the new
						// bounds and default.
						assumption.Range = range;
					}

					// set the rest of the properties
					assumption.Category = ass.Category;
					assumption.Decimals = ass.Decimals;
					assumption.Description = ass.Description;
					assumption.IsFixed = ass.IsFixed;
					assumption.IsTied = ass.IsTied;
						
					// raise component changed event so that the tree registers
					// this is necessary with this release of v5.2.333 because the
					// events are no longer getting raised in the ICVAssumptions.NewAssumption
					// method
					_analysis.RaiseComponentChanged(new RenmeLix.Analysis.ComponentEventArgs(assumption));
					
					// set value to default now
					assumption.SetValuesToDefault();
				}

				// set progress bar value
				_progressMonitorForm.StepValue += 5;
				_progressMonitorForm.OverallValue += 5;
			}
			catch (System.Exception e)
			{
				// If the failure happened before NewAssumption returned, assumption is still null
				// when the message is built.
				string exMessage = CreateAssumptionException.CreateAssumptionMessage(assumption);
				CreateAssumptionException exAssumption = new CreateAssumptionException(exMessage, e,RenmeLix.Utility.ecv_ErrorLevel.Critical);
				exAssumption.DisplayMessage = exMessage;
				throw exAssumption;
			}
		}

		/// <summary>
		/// Create the dynamic attribute
		/// </summary>
		/// <param name="fieldName">The name of the attribute</param>
		/// <param name="layerName">The name of the layer that th attribute should be created on</param>
		/// <param name="fieldType">The types of fields to be created - string, integer, double</param>
		/// <param name="formulaString">The formula for the new attribute</param>
		private void CreateAttributeField(string fieldName, string layerName, RenmeLix.Analysis.ecv_FieldType fieldType, string formulaString)
		{
			RenmeLix.Analysis.ICVAttribute att = null;

			try
			{
                int decimals = 2;
                                
                // Flags, mode counts and proximity fields hold whole numbers, so they are shown
                // with 0 decimals; everything else uses 2. The "Near" test is a case-sensitive
                // substring match on the field name.
                if (fieldName == "Dev_Land_Use" || fieldName == "Has_Steep_Slope" || 
                    fieldName == "Intersects_Floodplain" || fieldName == "Is_Constrained" || 
                    fieldName == "Sum_Accessible_Transportation_Modes" || fieldName.IndexOf("Near") > -1)
                {
                    decimals = 0;
                }

				// The land use attribute is handled separately below and never has its decimals
				// set.
				if (fieldName != "Land_Use_360_Indicators")
				{
                    // check if the attribute already exists
                    if (!_analysis.Layers[layerName].Attributes.Contains(_analysis.Layers[layerName].Attributes[fieldName]))
					{
						_progressMonitorForm.Message = "Creating Dynamic Attribute: " + fieldName;

						att = _analysis.Layers[layerName].Attributes.NewAttribute(fieldName,
							fieldType);
						// When NewAttribute returns null, the attribute is read back by name, so
						// that a formula and category can still be assigned.
						if (att == null)
						{
							att = _analysis.Layers[layerName].Attributes[fieldName];
						}
						att.FormulaString = formulaString;
						att.Category = "360 Indicators Base";
                        att.Decimals = decimals;
					}
					else
					{
						// An existing attribute is read with GetByFieldName, while the existence
						// check above uses the name indexer.
						att = _analysis.Layers[layerName].Attributes.GetByFieldName(fieldName);
						// need to look at the FormulaString and check to see if it needs to be changed
						if (att.FormulaString != formulaString)
						{
							_progressMonitorForm.Message = "Modifying Dynamic Attribute: " + fieldName;
							att.FormulaString = formulaString;
						}
					}
				}
				else //this is the land use attribute, which needs some special formatting
				{
					// check if the attribute already exists
					if (_analysis.Layers[layerName].Attributes.Contains(_analysis.Layers[layerName].Attributes[fieldName]))
					{
						att = _analysis.Layers[layerName].Attributes.GetByFieldName(fieldName);
						if (att.FormulaString != formulaString)
						{
							_progressMonitorForm.Message = "Modifying Dynamic Attribute: " + fieldName;
							att.FormulaString = formulaString;
						}
					}
					else
					{
						_progressMonitorForm.Message = "Creating Dynamic Attribute: " + fieldName;

						att = _analysis.Layers[layerName].Attributes.NewAttribute(fieldName,
							fieldType);
						if (att == null)
						{
							att = _analysis.Layers[layerName].Attributes[fieldName];
						}
						att.FormulaString = formulaString;
						att.Category = "360 Indicators Base";
					}
				}


				// set progress bar to multiple of 5 for each attribute
				_progressMonitorForm.StepValue += 5;
				_progressMonitorForm.OverallValue += 5;
			}
			catch (System.Exception e)
			{
				// att is null here if the failure happened before it was assigned.
				string exMessage = CreateAttributeException.CreateAttributeMessage(att);
				CreateAttributeException exAttribute = new CreateAttributeException(exMessage, e, RenmeLix.Utility.ecv_ErrorLevel.Critical);
				exAttribute.DisplayMessage = exMessage;
				throw exAttribute;
			}
		}

		/// <summary>
		/// Creates a chart for an indicator
		/// </summary>
		/// <param name="ind">The indicator to create</param>
		private void CreateChart(RenmeLix.Analysis.ICVIndicator ind)
		{
			RenmeLix.Analysis.ICVChart chart = null;

			try
			{
				System.Drawing.Color c;
				
				// This fixed ARGB value is the bar colour used for every 360 indicator chart.
				c = System.Drawing.Color.FromArgb(-16744448);
				int decimals = 2;
				// Count-like indicators are shown with 0 decimals unless the name contains
				// "Percent". The "near" match is lowercase here, while attributes use "Near", so
				// the two tests can match different names.
				if (ind.Name.IndexOf("Infill") > -1 ||
                    ind.Name == "Total True Intersections" ||
                    ind.Name.IndexOf("near") > -1 ||
					ind.Name == "Multifamily Dwelling Units" ||
					ind.Name == "Single Family Dwelling Units" ||
					ind.Name == "School Children" ||
                    ind.Name == "Population" || 
                    ind.Name == "Dwelling Units")
				{
					if (ind.Name.IndexOf("Percent") == -1)
					{
						decimals = 0;
					}
				}

				// check for existence of chart
				if (!_analysis.Charts.Contains(_analysis.Charts.GetChartByTitle(ind.Name)))
				{
					chart = _analysis.Charts.NewChart(ind.Name, 
						RenmeLix.Analysis.ecv_ChartType.Bar);
				}
				else // need to re-create the chart
				{
					// Rebuilding the chart, instead of updating it, keeps it in step with the
					// indicator's current units.
					_analysis.Charts.Remove(_analysis.Charts.GetChartByTitle(ind.Name));
					chart = _analysis.Charts.NewChart(ind.Name,
						RenmeLix.Analysis.ecv_ChartType.Bar);
				}

				chart.Name = ind.Name;
				chart.YLabel = ind.Units;
				chart.Subtitle = "360 Indicator";
				chart.ShowValues = true;
				chart.AutoYSize = true;
				chart.VerticalLabels = false;
				chart.Type = RenmeLix.Analysis.ecv_ChartType.Bar;
				chart.ShowLegend = false;
				chart.Decimals = decimals;
				// NaN limits together with AutoYSize let the chart scale its Y axis to the data.
				chart.YMin = System.Double.NaN;
				chart.YMax = System.Double.NaN;
				chart.YStep = System.Double.NaN;
				
				// The chart item refers to the indicator object itself, so this must be the
				// indicator currently in the analysis, not one that was removed.
				chart.NewItem(ind, c, ind.Name);
				((RenmeLix.Analysis.ICVAnalysisComponent)chart).Analysis.RaiseComponentChanged(new RenmeLix.Analysis.ComponentEventArgs(ind));

				// raise component changed when done
				_analysis.RaiseComponentChanged(new RenmeLix.Analysis.ComponentEventArgs(chart));
			}
			catch (System.Exception e)
			{
				string exMessage = CreateChartException.CreateChartMessage(chart);
				CreateChartException exChart = new CreateChartException(exMessage, e, RenmeLix.Utility.ecv_ErrorLevel.Critical);
				exChart.DisplayMessage = exMessage;
				throw exChart;
			}
		}
		#endregion
	}
}
