/*
 * Builds a Hazus risk assessment inside a target analysis from two embedded templates: a map
 * template, which supplies the spatial reference, the group layer layout and the source map for
 * loading, and a component template, which supplies the layers, assumptions, indicators, alerts
 * and charts. ReadRAComponents filters the template components by the user's hazard types and
 * excluded layer groups and fills the shared lists and scenario names. RunRiskAssessment then
 * reads those lists to load components, create scenarios, import feature and SQL data, set the map
 * extent, symbology and indexes, and optionally recalculate. ReadRAComponents must run before
 * RunRiskAssessment, because the run reads the first scenario name. Step errors are collected in
 * one string and shown once when the run ends.
 */
using System;
using System.IO;
using System.Data;
using System.Windows.Forms;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Diagnostics;

using RenmeLix.BasicUI;
using ESRI.ArcGIS.ADF;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;

using RenmeLix.Analysis;
using RenmeLix.TemplateUtil;
using MessageBox = RenmeLix.BasicUI.MessageBox;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.HazusRiskAssessment
{
    /// <summary>
    /// Holds the template objects and the selected components between the selection and run steps.
    /// Dispose releases the template analysis and the COM map, and the finalizer calls Dispose.
    /// </summary>
    public class RiskAssessmentEngine
    {
        /// <summary>
        /// The extension is ".sctem", so LoadTemplate opens this stream with the XML flag set to
        /// false.
        /// </summary>
        internal const string MAP_TEMPLATE_NAME = "resources.RAMapTemplate.sctem";
        /// <summary>
        /// Ends in ".xml", so LoadTemplate opens it with the XML flag set to true.
        /// </summary>
        internal const string COMPONENT_TEMPLATE_NAME = "resources.RA360ComponentTemplate.xml";
        /// <summary>
        /// Folder prefix of the embedded layer file resources. ApplyStoredLyrFileRenderer builds
        /// keys such as "LayerFiles.&lt;layer name&gt;.lyr".
        /// </summary>
        internal const string LAYER_FILES_FOLDER = "LayerFiles";
        internal const string ASSMPTN_LIKELIHOOD_PATTERN = "Recurrence Likelihood - ";
        /// <summary>
        /// InitializeAssumptionValues appends the upper-cased hazard abbreviation to this prefix to
        /// find the assumption it sets for each scenario.
        /// </summary>
        internal const string ASSMPTN_TIME_PATTERN = "Recurrence Time Horizon - ";

        const string _progressTitle = "Hazus Risk Assessment";
        /// <summary>
        /// Reset at the start of each run and appended to by the loading steps. It is shown as one
        /// error after the main steps finish or are skipped.
        /// </summary>
        string _runErrors = "";

        /// <summary>
        /// Filled by ReadRAComponents with one entry per distinct hazard event scenario name. Entry
        /// 0 is the scenario that receives the feature data first, and the other scenarios are
        /// created from it.
        /// </summary>
        UniqueList<string> _scenarioNames; // scenario names to load
        /// <summary>
        /// Starts as an empty list so Dispose and the properties work before any selection.
        /// ReadRAComponents replaces it with template layers.
        /// </summary>
        UniqueList<ICVLayer> _layers = new UniqueList<ICVLayer>();
        UniqueList<ICVAssumption> _assmptns = new UniqueList<ICVAssumption>();
        UniqueList<ICVIndicator> _indicators = new UniqueList<ICVIndicator>();
        UniqueList<ICVAlert> _alerts = new UniqueList<ICVAlert>();
        /// <summary>
        /// Names of the layers newly created from the template in the current run. Layers that
        /// already existed are not listed, and the list is empty when only data is updated.
        /// SetRenderers, MoveLayersToGroups and SaveView work only on these names.
        /// </summary>
        List<string> _loadedLyrNames;
        /// <summary>
        /// Null until LoadTemplate runs. It is the source of every layer, assumption, indicator,
        /// alert, chart and dataset that gets copied.
        /// </summary>
        ICVAnalysis _templateAnalysis;
        /// <summary>
        /// Kept after LoadTemplate for its spatial reference, its group layer structure and as the
        /// loader's source map. It is released in Dispose.
        /// </summary>
        IMap _templateMap = null;
        ICVAnalysis _analysis = null;
        /// <summary>
        /// Created once per RunRiskAssessment with that run's SQL Server connection, and disposed
        /// in the run's finally block.
        /// </summary>
        HazusDataLoader _dataLoader = null;
        /// <summary>
        /// Built from the map template's group layers. It maps each group name to its sublayer
        /// names, parent group, index and display settings.
        /// </summary>
        GroupLayerInfoDictionary _templateGroupLayerLookup = null;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="analysis"></param>
        public RiskAssessmentEngine(ICVAnalysis analysis)
        {
            _analysis = analysis;
            _templateAnalysis = null;
        }

        #region Loading methods
        /// <summary>
        /// Read the appropriate template and build the set of required inputs and outputs for the appropriate
        /// RA analysis components
        /// </summary>
        public void LoadTemplate()
        {
            // Locking the instance keeps two concurrent calls from opening the templates at once
            // and overwriting each other's template fields.
            lock (this)
            {
                // Each stream opened below is registered with this releaser so both are released
                // in the finally block even if opening a template throws.
                ComReleaser comReleaser = new ComReleaser();
                try
                {
                    System.IO.Stream templateFS = RAResourceLoader.GetStream(MAP_TEMPLATE_NAME);
                    comReleaser.ManageLifetime(templateFS);
                    CVTemplateFile templateFile = new CVTemplateFile(_analysis.Application);
                    // The second argument tells OpenTemplate whether the stream is XML, based only
                    // on the resource name's extension.
                    templateFile.OpenTemplate(templateFS, System.IO.Path.GetExtension(MAP_TEMPLATE_NAME) == ".xml");
                    // Only the map is kept from the map template. Its own component template is
                    // disposed next, and any error from that is ignored.
                    _templateMap = (ESRI.ArcGIS.Carto.IMap)templateFile.Map;
                    if (templateFile.Template != null)
                        try { templateFile.Template.Dispose(); }
                        catch { }
                    templateFile.Dispose();

                    templateFS = RAResourceLoader.GetStream(COMPONENT_TEMPLATE_NAME);
                    comReleaser.ManageLifetime(templateFS);
                    templateFile = new CVTemplateFile(_analysis.Application);
                    templateFile.OpenTemplate(templateFS, System.IO.Path.GetExtension(COMPONENT_TEMPLATE_NAME) == ".xml");
                    // Only the component template's analysis is kept. The template file object is
                    // disposed, but this analysis stays alive until Dispose.
                    _templateAnalysis = templateFile.Template;
                    templateFile.Dispose();
                }
                finally
                {
                    comReleaser.Dispose();
                }

                // read group layer info from the template
                if (_templateMap != null)
                    ReadTemplateGroupLayerInfo();
            }
        }

        /// <summary>
        /// Adds the template assumptions to load, skipping those whose names end in the label (eq, fl, hu)
        /// of a hazard type that is not part of the given hazard types.
        /// </summary>
        /// <param name="hazardTypes"> for example, ecv_RAHazardEventType.Earthquake | ecv_RAHazardEventType.Flood</param>
        void GetAssumptionsToLoad(ecv_RAHazardEventType hazardTypes)
        {
            // Collects the two-letter suffixes of the hazard types that are not selected. For
            // example, a selection of Earthquake | Flood gives ["hu"], so only assumptions whose
            // names end in "hu" are skipped.
            ArrayList removeLabels = new ArrayList();
            // A flag is treated as selected only when its bit is fully present in the mask.
            if ((hazardTypes & ecv_RAHazardEventType.Earthquake) != ecv_RAHazardEventType.Earthquake)
                removeLabels.Add("eq");
            if ((hazardTypes & ecv_RAHazardEventType.Flood) != ecv_RAHazardEventType.Flood)
                removeLabels.Add("fl");
            if ((hazardTypes & ecv_RAHazardEventType.Hurricane) != ecv_RAHazardEventType.Hurricane)
                removeLabels.Add("hu");

            string label;
            foreach (ICVAssumption assmptn in _templateAnalysis.Assumptions)
            {
                // The last two characters, lower-cased, are the hazard label. This assumes every
                // template assumption name has at least two characters. For example, "... - EQ"
                // gives "eq".
                label = assmptn.Name.Substring(assmptn.Name.Length - 2).ToLower();
                // Assumptions without a hazard suffix, such as "... - All", do not match any label
                // and are always added. _assmptns is a UniqueList, so duplicates are not added
                // twice.
                if (!removeLabels.Contains(label))
                    _assmptns.Add(assmptn);
            }
        }

        /// <summary>
        /// Walks outward from the given indicators through the template's link graph. It pulls in
        /// every assumption, indicator and alert they depend on or that depend on them, then
        /// recurses on newly found indicators until no new ones appear. Indicators linked to a
        /// layer, or to an attribute of a layer, that is not in _layers are removed afterwards,
        /// because they could not be computed in the target analysis.
        /// </summary>
        void GetLinkedComponents(System.Collections.Generic.List<ICVIndicator> indList, ArrayList categoriesToSkip)
        {
            CVDependencyList links;
            // Indicators found in this pass that are not yet selected. They are added to
            // _indicators before recursing, so the Contains check stops the recursion from
            // revisiting them.
            UniqueList<ICVIndicator> indsToLoad = new UniqueList<ICVIndicator>();
            // Indicators from indList that reference a layer that is not loaded. They are removed
            // only after recursion, so they still contribute their other links.
            UniqueList<ICVIndicator> outsToRemove = new UniqueList<ICVIndicator>();

            foreach (ICVIndicator ind in indList)
            {
                // Precedents are the components this indicator reads from. Components in a skipped
                // hazard category are ignored here, but not on the dependents pass below.
                links = _templateAnalysis.Links.GetLinkedElements(ind, null, ecv_LinkType.Precedents);
                foreach (CVDependency link in links)
                {
                    if (SkipBasedOnCategory(link.Component, categoriesToSkip))
                        continue;
                    else
                    {
                        switch (link.Component.ComponentType)
                        {
                            case ecv_ComponentType.Assumption:
                                _assmptns.Add((ICVAssumption)link.Component);
                                break;
                            case ecv_ComponentType.Indicator:
                                if (!_indicators.Contains((ICVIndicator)link.Component))
                                    indsToLoad.Add((ICVIndicator)link.Component);
                                break;
                            case ecv_ComponentType.Attribute:
                                // The continue belongs to the enclosing foreach, so an attribute
                                // of a selected layer is simply accepted and the next link is
                                // checked.
                                if (_layers.Contains(((ICVAttribute)link.Component).Layer))
                                    continue;

                                // One missing layer is enough to mark the indicator for removal,
                                // even though its other precedents were already collected.
                                outsToRemove.Add(ind);
                                break;
                            case ecv_ComponentType.Layer:
                                if (_layers.Contains((ICVLayer)link.Component))
                                    continue;

                                outsToRemove.Add(ind);
                                break;
                            case ecv_ComponentType.Alert:
                                _alerts.Add((ICVAlert)link.Component);
                                break;
                            // no default
                        }
                    }
                }
                // get indicators that depend on this one
                links = _templateAnalysis.Links.GetLinkedElements(ind, null, ecv_LinkType.Dependents);
                foreach (CVDependency link in links)
                {
                    switch (link.Component.ComponentType)
                    {
                        case ecv_ComponentType.Assumption:
                            _assmptns.Add((ICVAssumption)link.Component);
                            break;
                        case ecv_ComponentType.Indicator:
                            if (!_indicators.Contains((ICVIndicator)link.Component))
                                indsToLoad.Add((ICVIndicator)link.Component);
                            break;
                        case ecv_ComponentType.Attribute:
                            if (!_layers.Contains(((ICVAttribute)link.Component).Layer))
                                outsToRemove.Add(ind);
                            break;
                        case ecv_ComponentType.Layer:
                            if (!_layers.Contains((ICVLayer)link.Component))
                                outsToRemove.Add(ind);
                            break;
                        case ecv_ComponentType.Alert:
                            _alerts.Add((ICVAlert)link.Component);
                            break;
                    }
                }
            } // foreach indicator in indList
            // New indicators are appended before the recursive call so their own links are
            // resolved against the enlarged selection.
            _indicators.AddRange(indsToLoad);
            if (indsToLoad.Count > 0)
                GetLinkedComponents(indsToLoad, categoriesToSkip);

            // _indicators might have things in it that cause it to be invalid
            foreach (ICVIndicator o in outsToRemove)
            {
                if (_indicators.Contains(o))
                    _indicators.Remove(o);
            }
        }

        /// <summary>
        /// Returns true when the component's category text, lower-cased, contains any of the given
        /// labels. For example, the category "Flood Losses" and the label "flood" give true. Only
        /// assumptions and indicators have a category, so every other component type and any empty
        /// category returns false.
        /// </summary>
        bool SkipBasedOnCategory(ICVAnalysisComponent comp, ArrayList categories)
        {
            bool skip = false;
            string category = "";
            switch (comp.ComponentType)
            {
                case ecv_ComponentType.Assumption:
                    category = ((ICVAssumption)comp).Category;
                    break;
                case ecv_ComponentType.Indicator:
                    category = ((ICVIndicator)comp).Category;
                    break;
            }
            if (category != "")
            {
                foreach (string label in categories)
                {
                    // This is a substring test, not an equality test, so any category naming the
                    // hazard anywhere in its text is matched.
                    if (category.ToLower().Contains(label))
                    {
                        skip = true;
                        break;
                    }
                }
            } // if category not empty

            return skip;
        }

        /// <summary>
        /// Method that accepts information about user input from the Select Inputs page (SelectRAInputsPageHandler)
        /// and builds a set of layers, assumptions, and outputs from the RA template analysis to load into the target 
        /// analysis.
        /// </summary>
        /// <param name="_raSettings"></param>
        public void ReadRAComponents(RiskAssessmentSettings _raSettings)
        {
            // Loads the templates on first use, so callers can skip LoadTemplate.
            if (_templateAnalysis == null)
                LoadTemplate();

            // Starts a fresh selection for layers, assumptions and indicators so a repeat call
            // does not mix in the previous user choices.
            _layers = new UniqueList<ICVLayer>();
            _assmptns = new UniqueList<ICVAssumption>();
            _indicators = new UniqueList<ICVIndicator>();

            // This loader has no SQL server. It is used here only to read each template dataset's
            // hazard event type.
            HazusDataLoader loader = new HazusDataLoader(_analysis, null);
            ecv_RAHazardEventType layerEventType;

            // The groups whose setting is false are the ones the user turned off. All sublayers of
            // those groups are excluded by name below.
            List<string> groupKeys = Utilities.GetKeysByValue(_raSettings.LayerKeys, false);
            List<string> excludedLyrs = GetAllGroupSublayerNames(groupKeys);

            // categories of components for hazard types the user did not select
            ArrayList skipCategories = new ArrayList();
            if ((_raSettings.HazardEventTypes & ecv_RAHazardEventType.Earthquake) != ecv_RAHazardEventType.Earthquake)
                skipCategories.Add("earthquake");
            if ((_raSettings.HazardEventTypes & ecv_RAHazardEventType.Flood) != ecv_RAHazardEventType.Flood)
                skipCategories.Add("flood");
            if ((_raSettings.HazardEventTypes & ecv_RAHazardEventType.Hurricane) != ecv_RAHazardEventType.Hurricane)
                skipCategories.Add("hurricane");

            // find the layers with the correct hazard type(s) that DO NOT appear in the list of sub layers to exclude
            foreach (ICVLayer templateLayer in _templateAnalysis.Layers)
            {
                layerEventType = loader.GetDatasetEventType(templateLayer.Dataset);

                // A layer is kept when its hazard type shares at least one flag with the selected
                // types and it is not in an excluded group. For example, a Flood layer is kept for
                // Earthquake | Flood.
                if ((layerEventType & _raSettings.HazardEventTypes) != 0 && !excludedLyrs.Contains(templateLayer.Name))
                {
                    _layers.Add(templateLayer);

                    // get any directly linked assumptions or indicators for this layer
                    ICollection linkedElements = templateLayer.GetLinked(ecv_LinkType.All);
                    foreach (ICVAnalysisComponent outElement in linkedElements)
                    {
                        switch (outElement.ComponentType)
                        {
                            case ecv_ComponentType.Assumption:
                                if (!SkipBasedOnCategory(outElement, skipCategories))
                                    _assmptns.Add((ICVAssumption)outElement);
                                break;
                            case ecv_ComponentType.Indicator:
                                if (!SkipBasedOnCategory(outElement, skipCategories))
                                    _indicators.Add((ICVIndicator)outElement);
                                break;
                            case ecv_ComponentType.Alert:
                                _alerts.Add((ICVAlert)outElement);
                                break;
                        }
                    }
                    // The layer's own alerts are added too. The false argument is passed through
                    // as shown.
                    _alerts.AddRange(templateLayer.GetAlerts(false));
                } // if there are hazard types to add
            }

            // increment progress
            if (RenmeLix.BasicUI.ProgressBar.IsOpen)
            {
                RenmeLix.BasicUI.ProgressBar.Instance.Increment();
                System.Windows.Forms.Application.DoEvents();
            }

            // skip assumptions that do not pertain to any of the hazard event types defined by the user
            GetAssumptionsToLoad(_raSettings.HazardEventTypes);
            // increment progress
            if (RenmeLix.BasicUI.ProgressBar.IsOpen)
            {
                RenmeLix.BasicUI.ProgressBar.Instance.Increment();
                System.Windows.Forms.Application.DoEvents();
            }

            // get directly or indirectly linked indicators
            GetLinkedComponents(_indicators, skipCategories);
            // increment progress
            if (RenmeLix.BasicUI.ProgressBar.IsOpen)
            {
                RenmeLix.BasicUI.ProgressBar.Instance.Increment();
                System.Windows.Forms.Application.DoEvents();
            }

            // Taken from the hazard events in their given order, so the first event's scenario
            // becomes entry 0 for the run.
            _scenarioNames = new UniqueList<string>();
            foreach (HazardEvent he in _raSettings.HazardEvents)
                _scenarioNames.Add(he.ScenarioName);
        }

        /// <summary>
        /// Method that lets a user see the layers added to the analysis to load once the worker has 
        /// read the template.
        /// </summary>
        public List<ICVLayer> TemplateLayersToLoad
        {
            // Returns the live list object, not a copy. Changes made by a caller affect what
            // RunRiskAssessment loads.
            get { return _layers; }
        }

        /// <summary>
        /// Method that lets a user see the assumptions added to the analysis to load once the worker has 
        /// read the template.
        /// </summary>
        public List<ICVAssumption> TemplateAssumptionsToLoad
        {
            get { return _assmptns; }
        }

        /// <summary>
        /// Method that lets a user see the indicators added to the analysis to load once the worker has 
        /// read the template.
        /// </summary>
        public List<ICVIndicator> TemplateIndicatorsToLoad
        {
            get { return _indicators; }
        }

        /// <summary>
        /// Property that lets a user see the scenario(s) that were added to the analysis once the worker
        /// has completed setup.
        /// </summary>
        public List<string> ScenariosToLoad
        {
            // Null until ReadRAComponents has run.
            get { return _scenarioNames; }
        }

        #endregion

        #region Hazuz risk assessment run method
        /// <summary>
        /// Worker thread method to:
        /// 1) Load, store, and update any 360 analysis components required for the assessment run
        /// 2) Add/update scenarios to the current analysis
        /// 3) Create the dynamic tables and relationship layers for the hazard/study region(s) the user selected.
        /// If updateDataOnly, then steps 1 and 2 are skipped.  3 occurs after getting some run settings like
        /// the map extent to use and some run options like auto-updating the analysis or creating required
        /// attribute indexes. 
        /// </summary>
        /// <param name="raSettings"></param>
        /// <param name="updateDataOnly"></param>
        public void RunRiskAssessment(RiskAssessmentSettings raSettings, bool updateDataOnly)
        {
            // The connection is opened for this run only and is closed and disposed in the finally
            // block.
            HazusSQLServer sqlServer = new HazusSQLServer(raSettings.SQLConnectionInfo);
            _runErrors = "";

            ProgressMonitor.ProgressMonitorForm progress = null;
            try
            {
                // first, figure out if the target analysis has any existing data -- used to determine whether or
                // not to update the view once the data have been loaded (same with x,y coords)
                bool loadView = _analysis.Layers.Count == 0;

                _dataLoader = new HazusDataLoader(_analysis, sqlServer);

                #region Set up progress monitor
                // The three base steps are feature data, SQL data and symbology. For example, a
                // full load with indexes, an empty analysis and RunAnalysisNow gives 3 + 3 + 1 + 1
                // + 1 = 9.
                int prog_max = 3;
                if (!updateDataOnly)
                {
                    prog_max += 3;                          // load analysis comps + create scenarios + set up symbology
                    if (raSettings.CreateAttributeIndexes)  // check for cancel + create SDE indices (optional)
                        prog_max++;
                }
                if (loadView)
                    prog_max++;
                if (raSettings.RunAnalysisNow)
                    prog_max++;

                progress = ProgressMonitor.ProgressMonitorForm.Instance;
                progress.Reset();
                progress.Title = "Running Hazus Risk Assessment";
                progress.ShowOverallValue = true;
                progress.MaxOverallValue = prog_max;
                progress.Show(_analysis.Application.FormsManager.AppWindow);
                System.Windows.Forms.Application.DoEvents();
                #endregion

                // set spatial reference for base map
                if (!ArcHelper.IsDataFrameSpatRefSet(_analysis.Scenarios.BaseScenario.Map))
                    _analysis.Scenarios.BaseScenario.Map.SpatialReference = _templateMap.SpatialReference;

                if (!updateDataOnly)
                {
                    WaitCursor.Show();
                    progress.Message = "Loading 360 analysis components...";
                    // Must run before feature loading, because it creates the target layers and
                    // datasets that the later steps look up by name.
                    LoadAnalysisComponents(raSettings); // sets _loadedLyrNames
                    progress.OverallValue += 1;
                    WaitCursor.Clear();
                }
                else
                    _loadedLyrNames = new List<string>();

                progress.BringToFront();
                progress.Message = "Creating initial scenario...";
                progress.CancelButtonEnabled = false;
                // create any initial scenarios
                string loadedScenario = _scenarioNames[0];
                ICVScenario newScenario;
                // The first scenario is created only when absent, so a data refresh reuses it. The
                // dynamic layer definitions of the new map are then updated to match.
                if (!_analysis.Scenarios.Contains(loadedScenario))
                {
                    newScenario = _analysis.Scenarios.NewScenario(loadedScenario, false, _analysis.Scenarios.BaseScenario);
                    ArcHelper.UpdateDynamicLayerDefinitions(_analysis, newScenario.Map);
                }

                // find the union of contiguous tracts for the first county selected (all tracts in an event
                // geodatabase MUST be for the same study region) -- counties in different states below
                // to different event DBs
                ISpatialFilter spatFilter = GetSelTractSpatialFilter(Path.Combine(raSettings.HazusRegionsPath,
                    raSettings.HazardEvents[0].StudyRegion), raSettings.SelectedTractFips);

                progress.CancelButtonEnabled = true;
                progress.Message = "Loading feature data...";
                // Returns false only when the user cancelled. In that case every later step is
                // skipped and control falls through to the error display.
                if (LoadFeatureData(raSettings, loadedScenario, spatFilter))
                {
                    progress.OverallValue += 1;
                    if (!updateDataOnly)
                    {
                        progress.Message = "Creating scenarios...";
                        progress.CancelButtonEnabled = false;
                        // The other scenarios are created after the first one has its features,
                        // and each is passed the first scenario as its base. A scenario with the
                        // same name is deleted first so it can be recreated.
                        foreach (string name in _scenarioNames)
                        {
                            if (name != loadedScenario)
                            {
                                if (_analysis.Scenarios.Contains(name))//so that we don't get exceptions about names being the same when refreshing
                                    _analysis.Scenarios.DeleteScenario(name, true);
                                newScenario = _analysis.Scenarios.NewScenario(name, false, _analysis.Scenarios[loadedScenario]);
                                if (newScenario != null)
                                    ArcHelper.UpdateDynamicLayerDefinitions(_analysis, newScenario.Map);
                            }
                        }

                        // Needs the scenarios created above, because it sets each scenario's
                        // recurrence assumption by scenario name.
                        InitializeAssumptionValues(raSettings);
                        progress.CancelButtonEnabled = true;
                        
                    }// if not updateDataOnly

                    progress.Message = "Loading Hazus tabular data...";
                    // load the data from DB into our feature records
                    if (LoadSQLData(raSettings, loadedScenario, spatFilter))
                    {
                        progress.OverallValue += 1;
                        if (loadView)
                        {
                            // set map extent to extent of all loaded layer data sources
                            progress.Message = "Calculating map extent...";
                            // Collects the union of the extents of every layer in the analysis
                            // that has at least one feature. UpdateExtent makes the stored extent
                            // match the newly loaded data first.
                            ESRI.ArcGIS.Geometry.IEnvelope fullExtent = new ESRI.ArcGIS.Geometry.EnvelopeClass();
                            foreach (ICVLayer layer in _analysis.Layers)
                            {
                                if (progress.Cancelled)
                                {
                                    if (MessageBox.Show(RAResourceLoader.LoadString("msg_confirmcancel"), "Cancel Process", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                                        goto SkipThis; //Get to the end of DoWork();
                                    // Answering No clears the cancel flag so the loop continues.
                                    progress.Cancelled = false;
                                }
                                ESRI.ArcGIS.Carto.IFeatureLayer f = layer.GetArcLayer() as ESRI.ArcGIS.Carto.IFeatureLayer;
                                if (f != null && f.FeatureClass.FeatureCount(null) > 0)
                                {
                                    ((IFeatureClassManage)f.FeatureClass).UpdateExtent();
                                    fullExtent.Union(f.AreaOfInterest.Envelope);
                                }
                            }
                            if (!fullExtent.IsEmpty)
                            {
                                ESRI.ArcGIS.Carto.IActiveView av = (ESRI.ArcGIS.Carto.IActiveView)ArcHelper.GetFocusMap(_analysis);
                                // With asRatio true, both sides grow by 30% around the center. For
                                // example, a width of 100 becomes 130, which leaves a margin
                                // around the data.
                                fullExtent.Expand(1.3, 1.3, true);
                                av.Extent = fullExtent;
                                av.Refresh();
                            }

                            progress.OverallValue += 1;
                        }//if loadView

                        // successfully loaded RA analysis components, generated data, and now initializing symbology
                        progress.Message = "Initializing symbology...";
                        if (SetRenderers())
                        {
                            // The view is saved only after renderers are applied, so the stored
                            // view state includes the new symbology.
                            SaveView();
                            _analysis.Document.MapContentsChanged(_analysis.ActiveMapName, false);
                            progress.OverallValue += 1;
                            if (!updateDataOnly && raSettings.CreateAttributeIndexes)
                            {
                                progress.Message = "Creating attribute indexes...";
                                // turn off tracking temporarily
                                ecv_DocumentEvents oldFlags = _analysis.ActiveDocumentEvents;
                                // Clears only the ContentsChanged bit, so index creation does not
                                // trigger change handling. The old flags are restored on both the
                                // failure path and the success path.
                                _analysis.ActiveDocumentEvents = oldFlags & ~ecv_DocumentEvents.ContentsChanged;

                                if (!CreateAttributeIndexes())
                                {
                                    _analysis.ActiveDocumentEvents = oldFlags;
                                    goto SkipThis; //Get to the end of DoWork();
                                    // not going to bother to delete attribute indices -- check this when
                                    // determining whether or not to re-load next time.
                                }
                                progress.OverallValue += 1;

                                _analysis.ActiveDocumentEvents = oldFlags;
                            }
                            if (raSettings.RunAnalysisNow)
                            {
                                progress.Message = "Updating analysis...";
                                // Only dynamic attributes of the selected layers and the selected
                                // indicators that exist in the target are recalculated. Every
                                // condition is forced with AlwaysExecute.
                                ArrayList compsToUpdate = GetTargetComponentsToUpdate();
                                ArrayList scenariosToUpdate = new ArrayList();
                                foreach (string name in _scenarioNames)
                                    scenariosToUpdate.Add(_analysis.Scenarios[name]);
                                // With no scenario list, the overload without scenarios is used.
                                // Otherwise every named scenario is updated.
                                if (scenariosToUpdate.Count == 0)
                                    _analysis.UpdateElements(compsToUpdate, ecv_FormulaExecutionCondition.AlwaysExecute, false);
                                else
                                    _analysis.UpdateElements(compsToUpdate, ecv_FormulaExecutionCondition.AlwaysExecute, scenariosToUpdate, false);

                                progress.OverallValue += 1;
                            }

                            _analysis.Application.FormsManager.ShowForm(ecv_Form.AttributesGrid);
                        }
                    }
                } 

                // The run reaches this point after completion, after a feature or SQL cancel
                // returns false, or after a confirmed cancel. The collected errors are shown once
                // here.
                SkipThis:
                System.Threading.Thread.Sleep(200);
                if (_runErrors != "")
                    Utilities.ShowError(new Exception(_runErrors));
            }
            catch (Exception ex)
            {
                Utilities.ShowError(ex);
            }
            finally
            {
                // Resets any Debug indentation left behind by the loading code, so later Debug
                // output starts at level zero.
                while (System.Diagnostics.Debug.IndentLevel > 0)
                    System.Diagnostics.Debug.Unindent();
                if (progress != null) { progress.Hide(); progress = null; }
                _dataLoader.Dispose();
                if (sqlServer != null)
                {
                    sqlServer.CloseConnection();
                    sqlServer.Dispose();
                }
            }
        }

        /// <summary>
        /// Maps the template selection to the target analysis by name. Layers or indicators not
        /// found in the target are skipped.
        /// </summary>
        ArrayList GetTargetComponentsToUpdate()
        {
            ArrayList updateComps = new ArrayList();
            ICVLayer targetLayer;
            foreach (ICVLayer templateLayer in _layers)
            {
                targetLayer = _analysis.Layers[templateLayer.Name];
                if (targetLayer != null)
                    updateComps.AddRange(targetLayer.GetDynamicAttributes());
            }
            ICVIndicator targetIndicator;
            foreach (ICVIndicator templateIndicator in _indicators)
            {
                targetIndicator = _analysis.Indicators[templateIndicator.Name];
                if (targetIndicator != null)
                    updateComps.Add(targetIndicator);
            }
            return updateComps;
        }

        /// <summary>
        /// Queues the selected template categories, datasets, attributes, indicators, assumptions,
        /// alerts and charts on one component loader, then loads them in a single Load call.
        /// Components already in the target are updated in place or replaced. Afterwards it
        /// restores document events, forces invalid indicators to recalc only when forced, and
        /// groups the new layers.
        /// </summary>
        void LoadAnalysisComponents(RiskAssessmentSettings raSettings)
        {
            ICVAnalysisComponentLoader loader = _analysis.Application.CreateAnalysisComponentLoader();
            // The template map is the source for the layer symbology and properties that the
            // loader copies.
            loader.SourceMap = (IBasicMap)_templateMap;

            foreach (ICVCategory category in _templateAnalysis.Categories)
            {
                // Only missing categories are queued, so existing categories in the target are
                // left unchanged.
                if (!_analysis.Categories.Contains(category.Name))
                    loader.AddCategory(category);
            }

            // These field names are mapped to themselves on every layer, whether the layer is new
            // or existing.
            ArrayList attNames = new ArrayList();
            attNames.Add(AnalysisWorkspace.ScenarioFieldName);
            attNames.Add("SHAPE_Area");
            attNames.Add("SHAPE_Length");
            ProgressMonitor.ProgressMonitorForm progressForm = ProgressMonitor.ProgressMonitorForm.Instance;

            progressForm.Message = "Loading analysis datasets...";
            progressForm.StepValue = 0;
            progressForm.MaxStepValue = _layers.Count;
            // Cancel stays off while layers are added and is turned on again at the end of the
            // method.
            progressForm.CancelButtonEnabled = false; //Don't let the user cancel while we're setting up the layers

            // we need to add layers in reverse order so that they get added in order
            // of first loaded to last.  This results in the layers having the given
            // order within a grouplayer, but the grouplayers having the original RA
            // ordering
            List<ICVLayer> layers = new List<ICVLayer>();
            _loadedLyrNames = new List<string>();
            // Inserting at index 0 reverses the list. For example, [A, B, C] becomes [C, B, A].
            foreach (ICVLayer l in _layers)
                layers.Insert(0, l);

            foreach (ICVLayer oLayer in layers)
            {
                IDataset webDBDataset = null;
                ICVLayer existingLayer = _analysis.Layers[oLayer.Name];
                // An existing layer is reused as the target. Its name is not added to
                // _loadedLyrNames, so its renderer and group placement are left alone.
                if (existingLayer != null)
                    loader.AddDataset(oLayer, existingLayer, false);
                else
                {
                    // A new dataset is created for each template layer not yet in the analysis.
                    // Dynamic layers that are not linked are flagged to the data loader through
                    // the third argument.
                    webDBDataset = _dataLoader.GetAnalysisDataset(oLayer.Dataset.ID, oLayer.GeometryType, oLayer.IsDynamic && !oLayer.IsLinked);
                    loader.AddDataset(oLayer, webDBDataset, true);
                    _loadedLyrNames.Add(oLayer.Name);
                }

                // The table is null when an existing layer was reused, because webDBDataset stays
                // null on that path.
                ITable theTable = webDBDataset as ITable;
                foreach (ICVAttribute att in oLayer.Attributes)
                {
                    // Mapping rules: a system field maps to its field name, and an attribute the
                    // existing layer already has maps to its own name. Other non-geometry,
                    // non-blob attributes map to their name when the new table has that field, and
                    // to "" otherwise. Geometry and blob attributes that match neither earlier
                    // rule are not queued.
                    if (attNames.Contains(att.FieldProps.Name))
                        loader.AddAttribute(att, att.FieldProps.Name);
                    else if (existingLayer != null && existingLayer.Attributes.Contains(att.Name))
                        loader.AddAttribute(att, att.Name);
                    else if (att.DataType !=ecv_FieldType.Geometry && att.DataType != ecv_FieldType.Blob)
                    {
                        // test on theTable is a hack to get the related attributes into the analysis
                        if (theTable != null && theTable.FindField(att.FieldProps.Name) != -1)
                            loader.AddAttribute(att, att.Name);
                        else
                            loader.AddAttribute(att, "");
                    }
                }

                progressForm.StepValue += 1;
            } // foreach oLayer in _layers

            // suspend document events so we don't have to re-calc constantly while adding
            ecv_DocumentEvents oldFlags = _analysis.ActiveDocumentEvents;
            // All document events are off while components are queued and loaded. The saved flags
            // are restored after Load.
            _analysis.ActiveDocumentEvents = 0;

            // add indicators -- this will also add indicators for charts that are added
            foreach (ICVIndicator oIndicator in _indicators)
            {
                // An existing indicator keeps its identity but takes the template's units,
                // decimals and formula.
                if (_analysis.Indicators.Contains(oIndicator.Name))
                    UpdateIndicator(_analysis.Indicators[oIndicator.Name], oIndicator);
                else
                    loader.AddIndicator(oIndicator);
            }
            // add assumptions
            foreach (ICVAssumption oAssumption in _assmptns)
            {
                if (_analysis.Assumptions.Contains(oAssumption.Name))
                    UpdateAssumption(_analysis.Assumptions[oAssumption.Name], oAssumption);
                else
                    loader.AddAssumption(oAssumption);
            }
            // add alerts
            foreach (ICVAlert alert in _alerts)
            {
                // The template alert is switched off before it is queued or used to update the
                // target.
                alert.AlertOn = false;
                if (_analysis.Alerts.Contains(alert.Name))
                {
                    // When the existing alert cannot be relinked, it is removed and replaced by
                    // the template alert.
                    if (!UpdateAlert(_analysis.Alerts[alert.Name], alert))
                    {
                        _analysis.Alerts.Remove(alert.Name);
                        loader.AddAlert(alert);
                    }
                }
                else
                    loader.AddAlert(alert);
            }
            // add charts -- this will wipe out the current charts on the current view!  
            CVDependencyList links;
            // A chart is loaded when at least one of its precedent indicators or assumptions is
            // selected. A precedent that is not selected does not end the search.
            foreach (ICVChart oChart in _templateAnalysis.Charts)
            {
                links = oChart.Precedents;
                links.GetComponentList();
                bool componentInChart = false;
                foreach (ICVAnalysisComponent link in links.GetComponentList())
                {
                    if (link.ComponentType == ecv_ComponentType.Indicator)
                    {
                        if (!_indicators.Contains((ICVIndicator)link))
                            continue;
                        else
                        {
                            componentInChart = true;
                            break;
                        }
                    }
                    else if (link.ComponentType == ecv_ComponentType.Assumption)
                    {
                        if (_assmptns.Contains((ICVAssumption)link))
                        {
                            componentInChart = true;
                            break;
                        }
                    }
                }

                if (componentInChart)
                {
                    // remove indicators and assumptions that will not be loaded based on the user's request
                    ArrayList invalidItems = new ArrayList();
                    // Items are collected first and deleted after the loop, so the Items
                    // collection is not changed while it is being enumerated.
                    foreach (ICVChartItem item in oChart.Items)
                    {
                        if (item.Element.ComponentType == ecv_ComponentType.Indicator)
                        {
                            // An item stays when its component is either selected or already
                            // present in the target by name.
                            if (!_indicators.Contains((ICVIndicator)item.Element) &&
                                !_analysis.Indicators.Contains(item.Element.Name))
                            {
                                invalidItems.Add(item);
                            }
                        }
                        else if (item.Element.ComponentType == ecv_ComponentType.Assumption)
                        {
                            if (!_assmptns.Contains((ICVAssumption)item.Element) &&
                                !_analysis.Assumptions.Contains(item.Element.Name))
                            {
                                invalidItems.Add(item);
                            }
                        }
                    }
                    foreach (ICVChartItem item in invalidItems)
                        oChart.DeleteItem(item);
                    // A chart with the same name in the target is removed so the template version
                    // replaces it.
                    if (_analysis.Charts.Contains(oChart.Name))
                        _analysis.Charts.Remove(oChart.Name);
                    loader.AddChart(oChart);
                }
            }

            // this action also creates the indicators and charts that reference them
            loader.ShowProgress = true;
            // One Load call creates all queued components together, and ShowProgress lets the
            // loader show its own progress.
            loader.Load(_analysis);
            loader.Dispose();
            loader = null;

            // Copies the template's saved charts window state so the charts window opens with the
            // template's layout.
            IDictionary exprefixes = _templateAnalysis.GetExtendedProperties("CurrentState_ChartsWindow");
            _analysis.SetExtendedProperties("CurrentState_ChartsWindow", exprefixes);

            IDockableWindow chartsWindow = _analysis.Application.FormsManager.GetDockableForm(ecv_Form.Charts);
            chartsWindow.Show(true);

            progressForm.BringToFront();
            _analysis.ActiveDocumentEvents = oldFlags;
            // Runs after the events are restored, over every indicator in the target, not only the
            // loaded ones.
            DisableInvalidIndicators(_analysis);

            progressForm.OverallValue += 1;

            // after successful update, add loaded layers to proper groups
            if (_loadedLyrNames.Count > 0)
            {
                progressForm.Message = "Grouping layers...";
                MoveLayersToGroups(_loadedLyrNames);
            }

            // Alerts are left suspended after loading, so loading does not fire them.
            _analysis.AlertsSuspended = true;
            progressForm.CancelButtonEnabled = true;
        }

        /// <summary>
        /// Only units, decimals and the formula text are copied. Other indicator settings in the
        /// target are kept.
        /// </summary>
        void UpdateIndicator(ICVIndicator targetIndicator, ICVIndicator templateIndicator)
        {
            targetIndicator.Units = templateIndicator.Units;
            targetIndicator.Decimals = templateIndicator.Decimals;
            targetIndicator.SetFormulaString(templateIndicator.FormulaString, false);
        }
        void UpdateAssumption(ICVAssumption targetAssumption, ICVAssumption templateAssumption)
        {
            targetAssumption.IsFixed = templateAssumption.IsFixed;
            targetAssumption.Units = templateAssumption.Units;
            targetAssumption.Range = templateAssumption.Range;
        }
        /// <summary>
        /// Copies the range settings, then relinks the alert when its linked element's name
        /// differs. The new element is found by name in the target analysis. Returns true when the
        /// link is unchanged or relinked, and false when no target element with that name exists or
        /// any step throws.
        /// </summary>
        bool UpdateAlert(ICVAlert targetAlert, ICVAlert templateAlert)
        {
            bool update = false;
            try
            {
                targetAlert.Range = templateAlert.Range;
                targetAlert.AlertInRange = templateAlert.AlertInRange;

                if (targetAlert.LinkElement.Name != templateAlert.LinkElement.Name)
                {
                    ICVElement linkedElement = null;
                    // Only assumptions, indicators and attributes can be relinked. Any other link
                    // type leaves linkedElement null, so the method returns false.
                    switch (templateAlert.LinkElement.ComponentType)
                    {
                        case ecv_ComponentType.Assumption:
                            linkedElement = _analysis.Assumptions[templateAlert.LinkElement.Name];
                            break;
                        case ecv_ComponentType.Indicator:
                            linkedElement = _analysis.Indicators[templateAlert.LinkElement.Name];
                            break;
                        case ecv_ComponentType.Attribute:
                            linkedElement = (ICVElement)_analysis.Attributes[templateAlert.LinkElement.Name];
                            break;
                    }
                    if (linkedElement != null)
                    {
                        targetAlert.LinkElement = linkedElement;
                        update = true;
                    }
                    else
                        update = false;
                }
                else
                    update = true;
            }
            catch (Exception) { }

            return update;
        }

        /// <summary>
        /// An indicator whose formula fails verification is set to Forced. A new collector is
        /// created for each indicator so errors from one do not count against the next.
        /// </summary>
        void DisableInvalidIndicators(ICVAnalysis analysis)
        {
            // if there are any invalid indicators, turn thier automatic recalc off
            ICVFormulaErrorCollector collector;
            foreach (ICVIndicator ind in analysis.Indicators)
            {
                collector = analysis.FormulaEngine.CreateErrorCollector();
                ind.Formula.Verify(collector);
                if (collector.Errors.Count > 0)
                    ind.FormulaConditions = ecv_FormulaExecutionCondition.Forced;
            }
        }

        /// <summary>
        /// Always creates a new lookup, even with no map, so later callers that read it find an
        /// empty dictionary rather than a stale one.
        /// </summary>
        void ReadTemplateGroupLayerInfo()
        {
            _templateGroupLayerLookup = new GroupLayerInfoDictionary();
            if (_templateMap == null)
                return;

            _templateGroupLayerLookup.ReadGroupLayerInfo(_templateMap);
        }

        /// <summary>
        /// Translates each group key to its layer name, then gathers every sublayer name of those
        /// groups. The result may hold duplicates when groups share layers.
        /// </summary>
        List<string> GetAllGroupSublayerNames(List<string> groupKeys)
        {
            string grpName;
            List<string> allSublayers = new List<string>();
            foreach (string k in groupKeys)
            {
                grpName = RALayers.LookupLayerName(k);
                allSublayers.AddRange(_templateGroupLayerLookup.GetGroupSublayerNames(grpName));
            }
            return allSublayers;
        }

        /// <summary>
        /// Rebuilds the template's group layer tree in the active scenario map, falling back to the
        /// base scenario map. It marks which groups hold loaded layers, creates the missing ones,
        /// orders subgroups inside their parents and top-level groups in the map by their template
        /// index, and finally moves each loaded layer into its group at its sublayer position.
        /// </summary>
        void MoveLayersToGroups(List<string> loadedTemplateLayers)
        {
            if (_templateGroupLayerLookup == null)
                return;

            IMap map = (IMap)_analysis.Document.ActiveScenarioMap;
            if (map == null)
                map = (IMap)_analysis.Scenarios.BaseScenario.Map;

            List<string> existingGroups = ArcUtilites.GetGroupLayerNames(map);
            IGroupLayer curGrpLayer = null;
            IMapLayers mapLayers = (IMapLayers)map;
            GroupLayerInfo grpLayerInfo;
            List<string> subGroups = new List<string>();
            List<string> topLevelGroups = new List<string>();

            // Drawing is delayed while layers move and resumed at the end, so the map redraws
            // once.
            map.DelayDrawing(true);

            // go through group layer info and find which group layers to include based on whether
            // or not the loaded template layers are part of the group
            _templateGroupLayerLookup.SetIncludeAll(false);
            foreach (string name in _templateGroupLayerLookup.Keys)
            {
                grpLayerInfo = _templateGroupLayerLookup[name];
                foreach (string sublayerName in grpLayerInfo.SublayerNames)
                {
                    if (loadedTemplateLayers.Contains(sublayerName))
                    {
                        grpLayerInfo.Include = true;
                        // An empty parent name marks a top-level group. The parent key is assumed
                        // to exist in the lookup.
                        if (grpLayerInfo.ParentGroupName != "")
                            _templateGroupLayerLookup[grpLayerInfo.ParentGroupName].Include = true;
                        break;
                    }
                }

                if (grpLayerInfo.ParentGroupName == "")
                    topLevelGroups.Add(name);
                else
                    subGroups.Add(name);
            }
            // save the include for second level groups because adding each group requires a parent group
            foreach (string name in subGroups)
            {
                grpLayerInfo = _templateGroupLayerLookup[name];
                if (grpLayerInfo.Include)
                    _templateGroupLayerLookup[grpLayerInfo.ParentGroupName].Include = true;
            }

            ProgressMonitor.ProgressMonitorForm progressForm = ProgressMonitor.ProgressMonitorForm.Instance;
            // Two loops below each step once per group, hence twice the number of groups.
            progressForm.MaxStepValue = _templateGroupLayerLookup.Keys.Count * 2;
            progressForm.StepValue = 0;

            // add required group layers
            foreach (string name in _templateGroupLayerLookup.Keys)
            {
                grpLayerInfo = _templateGroupLayerLookup[name];

                // create a new group layer
                if (grpLayerInfo.Include && !existingGroups.Contains(name)) // just create them all at once, then sort by sublayer then index
                {
                    // Each new group takes its scale range, tips and visibility from the template
                    // and starts collapsed.
                    curGrpLayer = new GroupLayerClass();
                    curGrpLayer.Name = grpLayerInfo.Name;
                    curGrpLayer.MaximumScale = grpLayerInfo.MaximumScale;
                    curGrpLayer.MinimumScale = grpLayerInfo.MinimumScale;
                    curGrpLayer.ShowTips = grpLayerInfo.ShowTips;
                    curGrpLayer.Visible = grpLayerInfo.Visible;
                    curGrpLayer.Expanded = false;
                    map.AddLayer(curGrpLayer);
                }
                progressForm.StepValue += 1;
            }
            // sort the group layers by index
            ArrayList listKeys = _templateGroupLayerLookup.GetListSortedByIndex(subGroups);
            foreach (GroupLayerInfo gl in listKeys)
            {
                ILayer existingLyr = (ILayer)ArcUtilites.GetGroupLayerByName(map, gl.Name);
                IGroupLayer parentLayer = (IGroupLayer)ArcUtilites.GetGroupLayerByName(map, gl.ParentGroupName);

                // A subgroup or parent that was not created, because it was excluded, is skipped.
                if (existingLyr != null && parentLayer != null)
                    mapLayers.MoveLayerEx(null, parentLayer, existingLyr, gl.Index);
            }

            listKeys = _templateGroupLayerLookup.GetListSortedByIndex(topLevelGroups);
            foreach (GroupLayerInfo gl in listKeys)
            {
                ILayer existingLyr = (ILayer)ArcUtilites.GetGroupLayerByName(map, gl.Name);
                if (existingLyr != null)
                    mapLayers.MoveLayer(existingLyr, gl.Index);
            }

            // add the layers now that we have the group layers in place
            ILayer lyr;
            int i;
            string mapName = map.Name;

            // Loaded layers are moved into the group that lists them, at the position of their
            // index in the sublayer list. A layer that fails to move is left where it is.
            foreach (string name in _templateGroupLayerLookup.Keys)
            {
                curGrpLayer = ArcUtilites.GetLayerByName(map, name) as IGroupLayer;
                if (curGrpLayer != null)
                {
                    for (i = 0; i < _templateGroupLayerLookup[name].SublayerNames.Count; i++)
                    {
                        string lyrName = _templateGroupLayerLookup[name].SublayerNames[i];
                        if (loadedTemplateLayers.Contains(lyrName))
                        {
                            ICVLayer CVLyr = _analysis.Layers[lyrName];
                            if (CVLyr != null)
                            {
                                lyr = CVLyr.GetArcLayer(mapName) as ILayer;
                                if (lyr != null)
                                {
                                    try { mapLayers.MoveLayerEx(null, curGrpLayer, lyr, i); }
                                    catch (Exception) { }
                                }
                            } // if CVLyr
                        } // if _loadedLayers.Contains
                    }
                }
                progressForm.StepValue += 1;
            }

            map.DelayDrawing(false);
        }
        #endregion

        #region Data importing methods
        /// <summary>
        /// Returns an intersect filter whose geometry is a bag of the selected tracts' shapes from
        /// the study region geodatabase. It returns null when the tract feature class does not open
        /// or no tract matches. The bag takes the feature class's spatial reference so the filter
        /// compares like with like.
        /// </summary>
        ISpatialFilter GetSelTractSpatialFilter(string srcDataDirectory, List<string> tractFips)
        {
            ISpatialFilter spatFilter = null;
            IFeatureClass tractFC = ArcUtilites.OpenGDBDataset(Path.Combine(
                srcDataDirectory, RegionFeatureSchema.GDBName),
                RegionFeatureSchema.TractFCName) as IFeatureClass;
            if (tractFC == null) return null;

            ESRI.ArcGIS.Geometry.IGeometryBag geomBag = new ESRI.ArcGIS.Geometry.GeometryBagClass();
            ESRI.ArcGIS.Geometry.IGeometryCollection geomColl = (ESRI.ArcGIS.Geometry.IGeometryCollection)geomBag;

            ESRI.ArcGIS.Geodatabase.IGeoDataset geoDataset = (ESRI.ArcGIS.Geodatabase.IGeoDataset)tractFC;

            ESRI.ArcGIS.Geometry.ISpatialReference spatRef = geoDataset.SpatialReference;
            geomBag.SpatialReference = spatRef;

            // The tract FIPS codes are joined into an IN list. For example, codes "A" and "B" give
            // a where clause of the form TractIdField IN (list), built by CreateQueryList.
            string tractList = Utilities.CreateQueryList(new ArrayList(tractFips), true);
            IQueryFilter qFilter = new QueryFilterClass();
            qFilter.WhereClause = RegionFeatureSchema.TractIdField + " IN (" + tractList + ")";
            IFeatureCursor tractCursor = null;
            object missing = Type.Missing;

            using (ESRI.ArcGIS.ADF.ComReleaser releaser = new ESRI.ArcGIS.ADF.ComReleaser())
            {
                // A recycling cursor reuses one feature object, so ShapeCopy is taken instead of
                // Shape, giving each geometry in the bag its own copy.
                tractCursor = tractFC.Search(qFilter, true);
                releaser.ManageLifetime(tractCursor);
                IFeature tractFeat;
                while ((tractFeat = tractCursor.NextFeature()) != null)
                    geomColl.AddGeometry(tractFeat.ShapeCopy, ref missing, ref missing);

                if (geomColl.GeometryCount > 0)
                {
                    spatFilter = new SpatialFilterClass();
                    spatFilter.Geometry = (ESRI.ArcGIS.Geometry.IGeometry)geomColl;
                    spatFilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects;
                }
            }
            return spatFilter;
        }

        /// <summary>
        /// For each selected layer that exists in the target, deletes the scenario's old features
        /// and loads geometries from the study region geodatabase that matches the layer's hazard
        /// type. The features are limited to the selected tracts, counties and tract filter. Errors
        /// for a layer are recorded and the next layer is tried. Returns false only when cancelled.
        /// </summary>
        bool LoadFeatureData(RiskAssessmentSettings _raSettings, string scenario, ISpatialFilter tractFilter)
        {
            ICVDataset webDataset;
            ecv_RAHazardEventType layerType;
            string geodatabase;
            string srcDataDirectory = _raSettings.HazusRegionsPath;
            ICVLayer targetLayer;
            ProgressMonitor.ProgressMonitorForm progressForm = ProgressMonitor.ProgressMonitorForm.Instance;

            // The bar starts at 1 out of the dataset count plus one, and each successful layer
            // adds one step.
            progressForm.MaxStepValue = ((ICollection)_templateAnalysis.Datasets).Count + 1;
            progressForm.StepValue = 1;
            bool cancelled = false;

            string errStr = "";
            foreach (ICVLayer oLayer in _layers)
            {
                if (progressForm.Cancelled)
                {
                    cancelled = true;
                    break;
                }
                try
                {
                    webDataset = null;
                    targetLayer = _analysis.Layers[oLayer.Name];
                    if (targetLayer != null)
                        webDataset = targetLayer.Dataset;

                    if (webDataset != null)
                    {
                        // first clean any features that are in the database that match the src region + scenario
                        _dataLoader.DeleteScenarioFeatures(webDataset, scenario);

                        layerType = _dataLoader.GetDatasetEventType(webDataset);
                        geodatabase = ""; // the event database that contains feature geometries for this layer
                        // A layer for all hazards takes the first event's study region. Otherwise
                        // the first event whose hazard flags are all contained in the layer's type
                        // is used. For example, a Flood event matches a Flood | Hurricane layer.
                        if (layerType == ecv_RAHazardEventType.All)
                            geodatabase = _raSettings.HazardEvents[0].StudyRegion;
                        else
                        {
                            foreach (HazardEvent he in _raSettings.HazardEvents)
                            {
                                if ((he.HazardType & layerType) == he.HazardType)
                                {
                                    geodatabase = he.StudyRegion;
                                    break;
                                }
                            }
                        }
                        // When no event matches the layer's hazard type, the layer's old scenario
                        // features are still deleted but nothing is loaded.
                        if (!string.IsNullOrEmpty(geodatabase))
                        {
                            geodatabase = Path.Combine(srcDataDirectory, geodatabase);
                            _dataLoader.LoadFeatureData(webDataset, scenario,
                                geodatabase, _raSettings.SelectedTractFips,
                                _raSettings.SelectedCountyFips, tractFilter);
                        }
                    }
                    progressForm.StepValue = progressForm.StepValue + 1;
                }
                catch (Exception ex)
                {
                    errStr += "\t- " + oLayer.Name + Environment.NewLine + "\t" + ex.Message + Environment.NewLine;
                }
            }
            if (errStr != "")
                _runErrors += "There were error(s) loading feature data for the following datasets:" + Environment.NewLine + errStr;

            return !cancelled;
        }

        /// <summary>
        /// For each template dataset whose first layer exists in the target, loads tabular data for
        /// every hazard event. Datasets with a feature source boundary get SQL data for the
        /// selected tracts, skipping the IDs already loaded. The others get their features reloaded
        /// into each event's scenario, and a single record is added when nothing loads. Returns
        /// false only when cancelled.
        /// </summary>
        bool LoadSQLData(RiskAssessmentSettings _raSettings, string loadedScenario, ISpatialFilter tractFilter)
        {
            ICVDataset targDataset;
            ICVLayer targLayer;
            List<string> loadedIDs;
            string errStr = "";
            bool cancelled = false;

            ProgressMonitor.ProgressMonitorForm progressForm = ProgressMonitor.ProgressMonitorForm.Instance;
            // One step per dataset per hazard event, plus the starting step. For example, 10
            // datasets and 2 events give a maximum of 21.
            progressForm.MaxStepValue = ((ICollection)_templateAnalysis.Datasets).Count * _raSettings.HazardEvents.Count + 1;
            progressForm.StepValue = 1;
            System.Windows.Forms.Application.DoEvents();

            try
            {
                foreach (ICVDataset templateDS in _templateAnalysis.Datasets)
                {
                    if (progressForm.Cancelled)
                    {
                        cancelled = true;
                        break;
                    }

                    // the _analysis will most likely have hazus datasets that are saved
                    // with the analysis, so we need to retrieve the target dataset from
                    // the layer and not rely on the template version of the dataset
                    targLayer = _analysis.Layers[((ICVLayer)templateDS.Layers[0]).Name];
                    if (targLayer != null)
                        targDataset = _analysis.Layers[((ICVLayer)templateDS.Layers[0]).Name].Dataset;
                    else
                        targDataset = null;

                    if (targDataset != null)
                    {
                        // IDs already present in the first scenario are passed to every event's
                        // SQL load.
                        loadedIDs = _dataLoader.GetLoadedIds(targDataset, loadedScenario);

                        // load data only for loaded event DBs
                        foreach (HazardEvent he in _raSettings.HazardEvents)
                        {
                            try
                            {
                                if (_dataLoader.HasFeatureSourceBoundary(targDataset))
                                {
                                    if (!_dataLoader.LoadSQLData(targDataset, he, _raSettings.SelectedTractFips, loadedIDs))
                                        errStr += "Layer: " + _analysis.Layers[((ICVLayer)templateDS.Layers[0]).Name] + "; Hazus study region: " + he.StudyRegion + "; error loading sql data." + Environment.NewLine;
                                }
                                else
                                {
                                    // Boundary-less datasets are refilled per event scenario with
                                    // no tract or county lists, relying only on the tract spatial
                                    // filter.
                                    _dataLoader.DeleteScenarioFeatures(targDataset, he.ScenarioName);
                                    if (!_dataLoader.LoadFeatureData(targDataset, he.ScenarioName,
                                        Path.Combine(_raSettings.HazusRegionsPath, he.StudyRegion),
                                        null, null, tractFilter))
                                    {
                                        // create record for layer if no features loaded
                                        _dataLoader.AddRecord(targDataset, he.ScenarioName);
                                    }
                                }

                            }
                            catch (Exception ex)
                            {
                                errStr += "\tLayer: " + _analysis.Layers[((ICVLayer)templateDS.Layers[0]).Name]
                                    + "; Hazus study region: " + he.StudyRegion
                                    + "; " + ex.Message + Environment.NewLine;
                            }
                            // Advances once per event even after an error, and skipped datasets
                            // jump by the event count. This keeps the bar's total consistent with
                            // the maximum set above.
                            progressForm.StepValue = progressForm.StepValue + 1;
                        }
                    }
                    else
                        progressForm.StepValue = progressForm.StepValue + _raSettings.HazardEvents.Count;
                }
            } //try
            catch (Exception ex)
            {
                // An error outside the per-event try stops the remaining datasets, but the method
                // still returns true unless cancel was seen.
                errStr += "\t" + ex.Message + Environment.NewLine;
            } //catch
            finally
            { 
                if (errStr != "")
                    _runErrors += "There were errors loading sql data for the following layer(s).  Check that all data were loaded as expected:" + Environment.NewLine + Environment.NewLine + errStr;
            }
            return !cancelled;
        }

        /// <summary>
        /// Figure out which assumptions pertain to which scenario and set the assumption's recurrence value in the 
        /// scenario to the recurrence value stored in the run settings.
        /// </summary>
        /// <param name="raSettings"></param>
        void InitializeAssumptionValues(RiskAssessmentSettings raSettings)
        {
            // For each hazard event with an existing scenario, sets the assumption named by the
            // time pattern plus the event's upper-cased abbreviation to the event's recurrence in
            // that scenario. For example, an abbreviation "eq" would give "Recurrence Time Horizon
            // - EQ". Values outside the assumption's range are not set and are reported in
            // _runErrors.
            ICVScenario scenario;
            ICVAssumption assumption;
            ICVValue value;

            ArrayList outOfRange = new ArrayList();
            string haz, name;

            ICVContinuousRange cRange;
            foreach (HazardEvent he in raSettings.HazardEvents)
            {
                scenario = _analysis.Scenarios[he.ScenarioName];
                if (scenario != null)
                {
                    haz = HazusStudyRegion.GetEventAbbreviation(he.HazardType).ToUpper();
                    name = ASSMPTN_TIME_PATTERN + haz;
                    assumption = _analysis.Assumptions[name];
                    if (assumption != null)
                    {
                        value = new CVValue(he.Recurrence);
                        // An assumption without a range accepts any value and is set directly.
                        if (assumption.Range != null)
                        {
                            if (assumption.Range.InRange(value))
                            {
                                // note that the two below lines have no effect for discrete ranges
                                cRange = assumption.Range as ICVContinuousRange;
                                if (cRange != null)
                                {
                                    // For a continuous range the recurrence also becomes the range
                                    // default and the default label, in addition to the scenario
                                    // value.
                                    cRange.Default = value.AsNumber();
                                    assumption.DefaultLabel = value.AsString();
                                }
                                assumption.SetValue(scenario, value);
                            }
                            else
                                outOfRange.Add(name);
                        }
                        else
                            assumption.SetValue(scenario, value);
                    }
                }
            }

            if (outOfRange.Count > 0)
            {
                _runErrors += "The following assumptions could not be set to the supplied recurrence value because the value is out of range:" + Environment.NewLine;
                foreach (string s in outOfRange)
                    _runErrors += "\t" + s + Environment.NewLine;
            }
        }

        /// <summary>
        /// Creates indexes on the target attributes that the selected indicators ask to index, then
        /// on those requested by the dynamic attributes of every template layer. Template
        /// attributes are matched to the target by layer name and attribute name, and missing ones
        /// are skipped. Returns false when the user confirms a cancel.
        /// </summary>
        bool CreateAttributeIndexes()
        {
            ICVAttribute targetAttrib;
            ICVLayer targetLayer;

            bool cancelled = false;
            ProgressMonitor.ProgressMonitorForm progressForm = ProgressMonitor.ProgressMonitorForm.Instance;
            // One step per selected indicator and per template layer, matching the two loops.
            progressForm.MaxStepValue = _indicators.Count + ((ICollection)_templateAnalysis.Layers).Count;
            progressForm.StepValue = 0;

            foreach (ICVIndicator templateIndicator in _indicators)
            {
                foreach (ICVAttribute templateAttrib in templateIndicator.AttributesToIndex)
                {
                    if (progressForm.Cancelled)
                    {
                        if (MessageBox.Show(RAResourceLoader.LoadString("msg_confirmcancel"), "Cancel Process", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                        {
                            cancelled = true;
                            // The jump leaves both nested loops at once, reaching the return with
                            // cancelled set.
                            goto SkipThis;
                        }
                        progressForm.Cancelled = false;
                    }

                    targetLayer = _analysis.Layers[templateAttrib.Layer.Name];
                    if (targetLayer != null)
                    {
                        targetAttrib = targetLayer.Attributes[templateAttrib.Name];
                        if (targetAttrib != null)
                            targetAttrib.CreateIndex();
                    }
                }
                progressForm.StepValue += 1;
            }

            foreach (ICVLayer templateLayer in _templateAnalysis.Layers)
            {
                foreach (ICVAttribute templateAttrib in templateLayer.GetDynamicAttributes())
                {
                    foreach (ICVAttribute templateDependentAttrib in templateAttrib.AttributesToIndex)
                    {
                        if (progressForm.Cancelled)
                        {
                            if (MessageBox.Show(RAResourceLoader.LoadString("msg_confirmcancel"), "Cancel Process", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                            {
                                cancelled = true;
                                goto SkipThis;
                            }    
                            progressForm.Cancelled = false;
                        }
                        targetLayer = _analysis.Layers[templateLayer.Name];
                        if (targetLayer != null)
                        {
                            targetAttrib = targetLayer.Attributes[templateDependentAttrib.Name];
                            if (targetAttrib != null)
                                targetAttrib.CreateIndex();
                        }
                    }
                }
                progressForm.StepValue += 1;
            }

            SkipThis:
            return !cancelled;
        }

        /// <summary>
        /// Applies each newly loaded layer's stored renderer from its embedded layer file, in the
        /// active scenario map or else the base scenario map. Class-break renderers are then
        /// adjusted to the loaded data. Returns false when the user confirms a cancel. Layers
        /// processed before the cancel keep their new renderers.
        /// </summary>
        bool SetRenderers()
        {
            ICVLayer sourceLayer;
            IGeoFeatureLayer feature;
            IClassBreaksRenderer cbRenderer;
            IClassBreaksUIProperties uiProperties;
            IFeatureRenderer renderer, renToSet;
            string name;
            ProgressMonitor.ProgressMonitorForm progressForm = ProgressMonitor.ProgressMonitorForm.Instance;

            bool cancelLoad = false;
            if (_analysis.ActiveMapIsScenario)
                name = _analysis.ActiveMapName;
            else
                name = _analysis.Scenarios.BaseScenario.Name;

            progressForm.MaxStepValue = _loadedLyrNames.Count;
            progressForm.StepValue = 0;
            foreach (string layerName in _loadedLyrNames)
            {
                if (progressForm.Cancelled)
                {
                    if (MessageBox.Show(RAResourceLoader.LoadString("msg_confirmcancel"), "Cancel Process", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                    {
                        cancelLoad = true;
                        break;
                    }
                    progressForm.Cancelled = false;
                }
                feature = null;
                sourceLayer = _analysis.Layers[layerName];
                if (sourceLayer != null)
                    feature = sourceLayer.GetArcLayer(name) as IGeoFeatureLayer;
                if (feature != null)
                {
                    renToSet = ApplyStoredLyrFileRenderer(layerName, feature);
                    if (renToSet is IClassBreaksRenderer)
                    {
                        cbRenderer = (IClassBreaksRenderer)renToSet;
                        uiProperties = (IClassBreaksUIProperties)cbRenderer;
                        // Three-break renderers only get their minimum break set to 0. Renderers
                        // on a field containing "lossratio" keep the stored breaks. Any other
                        // class-break renderer is rebuilt from the layer's data with the stored
                        // color ramp, and the last argument is true for six breaks.
                        if (cbRenderer.BreakCount == 3) // likely reg ag or comm ag
                            cbRenderer.MinimumBreak = 0;
                        else if (!cbRenderer.Field.ToLower().Contains("lossratio"))
                        {
                            renderer = ArcUtilites.CreateClassBreaksRenderer(
                                feature.FeatureClass, cbRenderer, uiProperties.ColorRamp, (cbRenderer.BreakCount == 6));
                            if (renderer != null)
                                feature.Renderer = renderer;
                        }
                    }
                    else if (renToSet != null)
                        feature.Renderer = renToSet;
                }
            }

            ((IMxDocument)_analysis.Document.Document).UpdateContents();

            return !cancelLoad;
        }

        /// <summary>
        /// Copies the renderer and renderer property page from the embedded layer file named after
        /// the layer onto the given feature layer. The resource is written to a temporary .lyr file
        /// because LayerFile.Open takes a file path. Returns null when the resource, file or
        /// feature layer is missing. Exceptions are swallowed, returning whatever renderer was
        /// assigned before the failure.
        /// </summary>
        IFeatureRenderer ApplyStoredLyrFileRenderer(string layerName, IGeoFeatureLayer geoFL)
        {
            string resourceKey = LAYER_FILES_FOLDER + "." + layerName + ".lyr";
            System.IO.Stream lyrStream = RAResourceLoader.GetStream(resourceKey);
            if (lyrStream == null) return null;

            string tempFile = "";
            IFeatureRenderer fRenderer = null;
            try
            {
                tempFile = System.IO.Path.GetTempFileName();
                tempFile = System.IO.Path.ChangeExtension(tempFile, "lyr");
                using (FileStream fs = new FileStream(tempFile, FileMode.Create))
                {
                    // The buffer has one extra byte, but only Length bytes are written. For
                    // example, a 500-byte stream gives a 501-byte buffer and a 500-byte write.
                    byte[] b = new byte[lyrStream.Length + 1];
                    lyrStream.Read(b, 0, Convert.ToInt32(lyrStream.Length));
                    fs.Write(b, 0, b.Length - 1);
                    fs.Flush();
                    fs.Close();
                }

                ILayerFile layerFile = new LayerFileClass();
                try
                {
                    if (!layerFile.get_IsPresent(tempFile))
                        return null;
                    layerFile.Open(tempFile);
                    IGeoFeatureLayer gfl = layerFile.Layer as IGeoFeatureLayer;
                    if (gfl == null)
                        return null;

                    // transfer renderer & renderer property page ID to feature layer
                    ESRI.ArcGIS.esriSystem.IObjectCopy copier = new ESRI.ArcGIS.esriSystem.ObjectCopyClass();
                    // The renderer is copied so the feature layer does not keep the layer file's
                    // object, which is closed below.
                    fRenderer = (IFeatureRenderer)copier.Copy(gfl.Renderer);
                    geoFL.Renderer = fRenderer;

                    ESRI.ArcGIS.esriSystem.UID uid = new ESRI.ArcGIS.esriSystem.UIDClass();
                    // A new UID with the same value carries over the symbology property page.
                    uid.Value = gfl.RendererPropertyPageClassID.Value;
                    geoFL.RendererPropertyPageClassID = uid;
                }
                catch { }
                finally {
                    if (layerFile != null)
                        layerFile.Close(); }
                File.Delete(tempFile);
            }
            catch { }

            return fRenderer;
        }

        /// <summary>
        /// When at least one newly loaded layer exists, saves the current view for those layers as
        /// a named view state. The base name is made unique against existing view states, and the
        /// state dictionary is serialized to a string.
        /// </summary>
        void SaveView()
        {
            string viewStateName = "Hazus Risk Assessment Initial View";
            ListDictionary state = new ListDictionary();
            string serializedState = null;

            List<ICVLayer> ourLayers = new System.Collections.Generic.List<ICVLayer>();
            ICVLayer theLayer;
            foreach (string lyrName in _loadedLyrNames)
            {
                theLayer = _analysis.Layers[lyrName];
                if (theLayer != null)
                    ourLayers.Add(theLayer);
            }
            if (ourLayers.Count > 0)
            {
                viewStateName = _analysis.ViewStates.GetValidName(viewStateName);
                _analysis.Application.FormsManager.SaveCurrentView(state, ourLayers);

                serializedState = RenmeLix.Utility.ListDictionarySerializer.Serialize(state);
                _analysis.ViewStates.NewViewState(viewStateName, "", serializedState);
            }
        }
        #endregion

        #region Cleanup methods
        /// <summary>
        /// Calls Dispose, swallowing any exception it throws.
        /// </summary>
        ~RiskAssessmentEngine()
        {
            try
            {
                this.Dispose();
            }
            catch { }
        }
        /// <summary>
        /// Empties the selection lists, disposes the data loader and template analysis, and
        /// releases the template map COM object. Each part's errors are swallowed so later parts
        /// still run. The template fields are set to null only after they are released.
        /// </summary>
        public void Dispose()
        {
            try
            {
                if (_layers != null)
                    _layers.Clear();
                if (_indicators != null)
                    _indicators.Clear();
                if (_assmptns != null)
                    _assmptns.Clear();
                if (_alerts != null)
                    _alerts.Clear();
                if (_dataLoader != null)
                    _dataLoader.Dispose();
            }
            catch { }

            if (_templateAnalysis != null)
            {
                try
                {
                    _templateAnalysis.Dispose();
                    _templateAnalysis = null;
                }
                catch { }
            }

            if (_templateMap != null)
            {
                try
                {
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(_templateMap);
                    _templateMap = null;
                }
                catch { }
            }
        }
        #endregion
    }
}
