using System;
using System.Runtime.InteropServices;
using System.IO;
using System.Threading;
using Microsoft.VisualBasic;
using System.Runtime;
using System.Windows.Forms;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.ADF;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Catalog;
using ESRI.ArcGIS.CatalogUI;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using RenmeLix.ProgressMonitor;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using ActiproSoftware.Wizard;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.BuildOut
{
    /// <summary>
    /// COM identity for ArcMap registration; it must match ClassId below, and changing it orphans
    /// existing toolbar placements that refer to the old CLSID.
    /// </summary>
    [Guid("14941E72-C09F-4B84-B61A-DEEF48B867CC")]
    [ComVisible(true)]
    [ProgId("RenmeLix.Buildout.LaunchWizardCmd")]
    public class CVLaunchBOWizardCmd : CVBaseCommand
    {
        #region class constructor
        /// <summary>
        /// The bitmap name is resolved through CVResourceLoader in the base constructor, so a
        /// missing resource surfaces when the command is constructed.
        /// </summary>
        public CVLaunchBOWizardCmd() : base("LaunchBOWizard", "Build-Out Wizard", "cvtoolbar_launchbowizard.bmp")
        {
            _sToolTip = "Open the Build-Out wizard";
            // this is the message that will appear in the status bar for the command; There is only one message, and it is not state dependent;
            // either the tool is enabled or it is disabled.
            // NOTE: this is the bogus default message that should be changed by the extension at a higher level if a better message is
            // available
            _sDefaultMessage = "Create or run a build-out analysis";
            // NOTE: open MxCommandS360.htm with FrontPage - find context ids (my extensions), find this number tag: 516
            // The numbertag corresponds to section of the What's This help
            _iHelpContextId = 516;
        }
        #endregion


        /// <summary>
        /// Duplicates the Guid attribute as a string; keep the two identical.
        /// </summary>
        public const string ClassId = "14941E72-C09F-4B84-B61A-DEEF48B867CC";
        public const string InterfaceId = "BE886FAB-3A57-48DD-A9E4-072D327AABA7";
        public const string EventsId = "8C50262D-E56E-4392-B019-3D2A6F157772";
        public const string ProgId = "RenmeLix.Buildout.LaunchWizardCmd";

        /// <summary>
        /// Shared singleton progress form; every exit path of OnClick must hide it, or it stays on
        /// screen over the application window.
        /// </summary>
        ProgressMonitorForm m_ProgressMonitorForm = ProgressMonitorForm.Instance;

        #region Overrides of CVBaseCommand

        /// <summary>
        /// Occurs when this command is created
        /// </summary>
        /// <param name="hook">Instance of the application</param>
        public override void OnCreate(object hook)
        {
            Application = (IApplication)hook;
        }

        /// <summary>
        /// Runs the whole build-out: clone the scenario environment, show the wizard on the clone,
        /// copy accepted settings back (into a new scenario if the name changed), make sure the
        /// schema exists, set up and optionally run the model, then report. A wizard result other
        /// than OK or Cancel returns without any change. Cancel still saves the settings ("saved");
        /// only OK runs the model.
        /// </summary>
        public override void OnClick()
        {
            string sState;
            RenmeLix.Analysis.ICVAnalysis analysis = null;
            IBuildOutAnalysisEnvironment boaEnv = null;

            // "old" (current) environment
            IBuildOutAnalysisEnvironment boaEnvNew = null;  // "new" environment - a clone of the old one

            IBuildOutAnalysisEnvironmentManager boaEnvMgr = null;
            IBuildOutDecisionTool boaTool = null;
            DialogResult wizardResult = DialogResult.None;

            bool bCreatedSchema;
            RenmeLix.Analysis.ICVScenario scenario = null;

            String sScenario;
            string sReason = "";

            IUniqueValueRenderer javb_changerules = null;

            // Captured before the try so the finally block can always restore the thread culture.
            System.Globalization.CultureInfo oldCultureInfo = System.Globalization.CultureInfo.CurrentCulture;

            try
            {
                // Keeps the user's culture for everything except numbers, which use invariant
                // formatting, so decimals are written and parsed with '.' during the run (for
                // example 2.5 never becomes "2,5").
                System.Globalization.CultureInfo newCultureInfo = new System.Globalization.CultureInfo(oldCultureInfo.Name);
                newCultureInfo.NumberFormat = System.Globalization.CultureInfo.InvariantCulture.NumberFormat;
                System.Threading.Thread.CurrentThread.CurrentCulture = newCultureInfo;

                analysis = Extension.ActiveAnalysis;

                boaTool = (IBuildOutDecisionTool)(analysis.Tools["Build-Out"]);
                boaEnvMgr = (IBuildOutAnalysisEnvironmentManager)boaTool;

                sScenario = analysis.ActiveMapName;
                scenario = analysis.Scenarios[sScenario];
                // Environments are keyed by scenario ID, not by name, so a renamed scenario keeps
                // its settings.
                boaEnv = boaEnvMgr.GetAnalysisEnvironment(scenario.ID);  // get (or create) the BOA ArcEngine environment
                if (boaEnv == null)
                {
                    boaEnv = boaEnvMgr.Add(scenario.ID);  // create a new one 
                }

                // make sure scenario name and def query are still correct
                boaEnv.StorageQueryFilter.WhereClause = AnalysisWorkspace.GetScenarioDefinition(sScenario);
                boaEnv.Name = scenario.Name;
                // Must follow the name and filter updates so Initialize sees the current scenario
                // definition.
                boaEnv.Initialize((IMap)analysis.Scenarios[sScenario].Map); // force BOA and analysis environments to agree.

                // create a copy of boa env and use it for wizard to prevent changes to the original env.
                // This will allow us to decide whether to keep the new one or not.
                boaEnvNew = (IBuildOutAnalysisEnvironment)boaEnv.Clone();
                // The clone gets its own rules collection read from the workspace, so edits made
                // in the wizard do not touch the original rules until they are copied back below.
                boaEnvNew.LandUseRules = new LandUseRulesCollection(boaEnv.BuildOutWorkspace, boaEnv.StorageQueryFilter.WhereClause);
                wizardResult = LaunchWizard(analysis, ref boaEnvNew);
                if (wizardResult != System.Windows.Forms.DialogResult.OK && wizardResult != System.Windows.Forms.DialogResult.Cancel)
                    return;

                // Every exit after this point is expected to reach a DecisionToolFinish call,
                // either in the branches below or in the finally block.
                analysis.DecisionToolStart("Build-Out");

                // set up progress monitor
                m_ProgressMonitorForm.Title = "Build-Out Wizard";
                m_ProgressMonitorForm.StepValue = 0;
                m_ProgressMonitorForm.OverallValue = 0;
                // Six overall progress steps; keep in step with whatever advances OverallValue.
                m_ProgressMonitorForm.MaxOverallValue = 6;
                m_ProgressMonitorForm.ShowOverallValue = true;
                m_ProgressMonitorForm.ShowCancelButton = true;
                m_ProgressMonitorForm.Message = "Saving properties";
                m_ProgressMonitorForm.Show(analysis.Application.FormsManager.AppWindow);

                // Lets the progress form paint before the long work below blocks the UI thread.
                System.Windows.Forms.Application.DoEvents();

                // flag analysis as dirty
                analysis.Dirty = true;

                // propagate new scenario if needed, then modify boa env with settings from Wizard
                // now that environment always gets created (or grabbed) above, see if the name got changed in 
                // the wizard to determine whether a new scenario (and env!) to be created.
                if (!boaEnvNew.Name.ToLower().Equals(sScenario.ToLower()))
                {
                    // create new scenario, copy def query
                    scenario = analysis.Scenarios.NewScenario(boaEnvNew.Name, false, scenario);
                    // From here on sScenario names the new scenario, so the scenario definition
                    // lookup below uses the new name.
                    sScenario = boaEnvNew.Name;
                    boaTool.NewScenarioCreated = true;

                    // create the new BOA environment (clone)
                    boaEnv = boaEnvMgr.GetAnalysisEnvironment(scenario.ID);
                    boaEnv.Name = boaEnvNew.Name;
                    boaEnv.InputLayer = boaEnvNew.InputLayer;
                    boaEnv.ConstraintLayers = boaEnvNew.ConstraintLayers;
                    boaEnv.ExistingBuildingLayers = boaEnvNew.ExistingBuildingLayers;
                    boaEnv.OutputFloorAreaUnits = boaEnvNew.OutputFloorAreaUnits;
                    boaEnv.MinLotSize = boaEnvNew.MinLotSize;
                    boaEnv.MinLotSizeUnit = boaEnvNew.MinLotSizeUnit;
                    boaEnv.UseMinLotSize = boaEnvNew.UseMinLotSize;
                    boaEnv.LandUseRules = boaEnvNew.LandUseRules;
                    boaEnv.ExecutionLevel = boaEnvNew.ExecutionLevel;
                    boaEnv.ValueSources = boaEnvNew.ValueSources;
                    boaEnv.BuildingPlacerRandomTries = boaEnvNew.BuildingPlacerRandomTries;
                    boaEnv.StorageQueryFilter.WhereClause = AnalysisWorkspace.GetScenarioDefinition(sScenario);
                    boaEnv.Initialize((IMap)analysis.Scenarios[sScenario].Map);
                }
                else
                {
                    // no need to propagate new scenario, just write info from wizard into of current environment
                    boaEnv.InputLayer = boaEnvNew.InputLayer;
                    boaEnv.ConstraintLayers = boaEnvNew.ConstraintLayers;
                    boaEnv.ExistingBuildingLayers = boaEnvNew.ExistingBuildingLayers;
                    boaEnv.OutputFloorAreaUnits = boaEnvNew.OutputFloorAreaUnits;
                    boaEnv.MinLotSize = boaEnvNew.MinLotSize;
                    boaEnv.MinLotSizeUnit = boaEnvNew.MinLotSizeUnit;
                    boaEnv.UseMinLotSize             = boaEnvNew.UseMinLotSize;
                    boaEnv.LandUseRules              = boaEnvNew.LandUseRules;
                    boaEnv.ExecutionLevel            = boaEnvNew.ExecutionLevel;
                    boaEnv.ValueSources              = boaEnvNew.ValueSources;
                    boaEnv.BuildingPlacerRandomTries = boaEnvNew.BuildingPlacerRandomTries;
                }

                // Cancel before a land-use layer is chosen: the settings above are kept, there is
                // nothing to set up yet.
                if (boaEnv.InputLayer == null)
                {
                    analysis.DecisionToolFinish("Build-Out", false);
                    m_ProgressMonitorForm.Hide(analysis.Application.FormsManager.AppWindow);
                    return;
                }

                // Records whether this run created the schema, so a failed setup removes only a
                // schema it created itself.
                bCreatedSchema = false;
                sState = "";
                if (!
                    boaEnv.BuildOutWorkspace.GetSchemaStatus(ref sState, true))
                {
                    // create the database schema
                    if (!boaEnv.BuildOutWorkspace.CreateSchema(boaEnv.SpatialReference))
                    {
                        m_ProgressMonitorForm.Hide(analysis.Application.FormsManager.AppWindow);
                        WaitCursor.Pop();
                        return;
                    }
                    bCreatedSchema = true;
                }

                // load input data into building model 
                try
                {
                    // changes to the unique values renderer based
                    // on changes in the rules table, which gets updated 
                    // by wizard.
                    javb_changerules = boaEnv.InputLayer.CopyUniqueValueRender(true);

                    // Without an existing unique value renderer on the input layer, a single-field
                    // renderer is built from the land-use rules instead.
                    if (javb_changerules == null)
                    {
                        javb_changerules = new UniqueValueRenderer() as IUniqueValueRenderer;
                        javb_changerules.FieldCount = 1;
                        javb_changerules.UseDefaultSymbol = false;
                        boaEnv.LandUseRules.PopulateUniqueValueRenderer(javb_changerules);
                    }

                    // The renderer is always pointed at the buildable-area use-code field,
                    // whatever field the copied renderer used before.
                    javb_changerules.set_Field(0, BuildOutWorkspace.FieldName(BuildOutWorkspace.cvboObjectClasses.CLASS_BUILDABLEAREA, BuildOutWorkspace.cvboFields.FIELD_USECODE));

                    if (boaTool.SetupAnalysis((IFeatureRenderer)javb_changerules) == false)
                    {
                        // setup cancelled
                        throw new BuildoutException("Build-Out Analysis setup failed", RenmeLix.Utility.ecv_ErrorLevel.Fatal);
                    }
                }
                catch (Exception ex)
                {
                    // delete Buildout workspace
                    if (bCreatedSchema)
                        boaEnv.BuildOutWorkspace.ClearSchema();
                    // The message records whether the schema was cleared, which helps tell a
                    // partial state apart when diagnosing.
                    throw new BuildoutException("Analysis Setup Cleaned up: " + bCreatedSchema.ToString(), ex, RenmeLix.Utility.ecv_ErrorLevel.Fatal);
                }

                // push the rules "changes" from the building model to the GUI model.
                boaEnv.LandUseRules.Flush(boaEnv.BuildOutWorkspace, AnalysisWorkspace.ScenarioFieldName, boaEnv.Name,  true);

                // Only OK runs the model; Cancel still keeps the settings and rules saved above.
                if (wizardResult == DialogResult.OK)
                {
                    boaEnv.Analysis = analysis;
                    if (RunBuildout(boaEnv))
                    {
                        CreateReport(boaEnv);
                        // make sure map view is fresh (crude)
                        analysis.Document.RefreshView(null);
                    }
                    // Called even when RunBuildout fails or is cancelled, so the decision tool is
                    // always closed.
                    analysis.DecisionToolFinish("Build-Out", true);
                    // this avoids any update to the canvas after the edit that the wizard performems when copying building model to boaEnv.InputLayer.
                    analysis.Application.EditorEvents.EditEvents &= ~ecv_EditEvents.RecordModified;
                    sReason = "completed";
                }
                else // save for later run is an "outcome"
                {
                    analysis.DecisionToolFinish("Build-Out", false);
                    sReason = "saved";
                }

                // Reset so a later run does not see the new-scenario flag left from this one.
                boaTool.NewScenarioCreated = false;
                m_ProgressMonitorForm.Hide(analysis.Application.FormsManager.AppWindow);
                RenmeLix.BasicUI.MessageBox.Show(this.AppWindow, "Build-Out " + sReason, Window.RenmeLix_Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk);
                return;
            }
            catch (Exception exc)
            {
                // analysis is null if the active analysis lookup itself threw, and this line would
                // then throw again from inside the handler.
                m_ProgressMonitorForm.Hide(analysis.Application.FormsManager.AppWindow);
                WaitCursor.Clear();
                CVError.ShowError(AppWindow, new RenmeLix.Utility.ExtensionException("Build-Out Wizard Launch Error", exc, RenmeLix.Utility.ecv_ErrorLevel.Fatal));
                return;
            }
            finally
            {
                // Restores the caller's culture on every path, including early returns and
                // exceptions.
                System.Threading.Thread.CurrentThread.CurrentCulture = oldCultureInfo;
                if (boaEnvNew != null)
                {
                    ((IDisposable)boaEnvNew).Dispose();
                    boaEnvNew = null;
                }
                // added for release that previously was returning NULL for this canvascursor event.
                analysis.DecisionToolFinish("E178B3D2-5988-4EB2-BAFE-500A483D4339", false);
                boaTool = null;
                analysis = null;
                scenario = null;
            }
        }

        /// <summary>
        /// Occurs when this command needs to be enabled or disabled.
        /// </summary>
        public override bool Enabled
        {
            get
            {
                // determines whether command is enabled
                //
                //  enabling criteria:  1. extension is enabled
                //                      2. active analysis exists
                //                      3. input layer exists
                //                      4. polygon feature class with projected coord system exists
                //
                //  disabling criteria: 1. analysis is being edited (active ArcEngine analysis workspace edit session)
                //

                // assume disabled
                bool bEnabled = false;

                RenmeLix.Analysis.ICVApplication extension = null;
                RenmeLix.Analysis.ICVAnalysis analysis = null;

                // get extension
                IExtensionConfig s360ext = (IExtensionConfig)FindS360Extension(Application);
                extension = (RenmeLix.Analysis.ICVApplication)s360ext;

                // is extension is enabled?
                if (s360ext.State == esriExtensionState.esriESEnabled)
                {
                    analysis = extension.ActiveAnalysis;
                    // is an analysis active?
                    if (analysis != null)
                    {
                        RenmeLix.Analysis.ICVAnalysis theCurrentAnalysis = this.Extension.ActiveAnalysis;
                        // The cast result is only null-checked; a tool that is missing or of
                        // another type makes this throw rather than take the else branch.
                        if ((IBuildOutDecisionTool)theCurrentAnalysis.Tools["Build-Out"] != null)
                        {
                            // Make sure the current frame is a Scenario.
                            // Without this, the build-out starts up fine and then dies at best, 
                            // but, at worst, with an exception
                            if (theCurrentAnalysis.ActiveMapIsScenario)
                            {
                                // A scenario map without a spatial reference cannot supply the
                                // reference later used by CreateSchema, so the command stays
                                // disabled.
                                if (ArcHelper.GetDataFrameSpatRef(theCurrentAnalysis.Scenarios[theCurrentAnalysis.ActiveMapName].Map) != null)
                                {
                                    // analysis is not in an edit session?
                                    if (!analysis.EditingAnalysisWorkspace)
                                    {
                                        // there is a usable input layer in the current scenario?
                                        if (ValidInputLayer())
                                        {
                                            // yay, we're good!
                                            bEnabled = true;
                                            // The enabled state uses the tooltip as the status
                                            // message; each disabled branch sets its own reason
                                            // instead.
                                            _sMessage = _sToolTip;
                                        }
                                        else  // no input layer available
                                        {
                                            _sMessage = _sCaption + " Disabled: At least ONE POLYGON layer with PROJECTED COORDINATE SYSTEM must be in the scenario."; // active data frame is a scenario
                                        }
                                    }
                                    else // inside edit session
                                    {
                                        _sMessage = _sCaption + " Disabled: Build-Out can not be run during an edit session."; // active data frame is a scenario
                                    }
                                }
                                else
                                {
                                    _sMessage = _sCaption + " Disabled: Active scenario does not have a spatial reference."; // active data frame is a scenario
                                }
                            }
                            else
                            {
                                _sMessage = _sCaption + " Disabled: Active data frame is NOT a scenario.";
                            }
                        }
                        else
                        {
                            _sMessage = _sCaption + " Disabled: Build-Out decision tool not found.";
                        }
                    }
                    else
                    {
                        _sMessage = _sCaption + " Disabled: Current document is NOT an analysis."; // no active analysis
                    }
                }
                else
                {
                    _sMessage = _sCaption + " Disabled: Scenario 360 extension is disabled."; // extension disabled
                }
                return bEnabled;
            }
        }

        #endregion

        #region CLASS private methods
        /// <summary>
        /// Handles presentation of CVBuildoutWizard form.
        /// </summary>
        /// <param name="analysis"></param>
        private DialogResult LaunchWizard(RenmeLix.Analysis.ICVAnalysis analysis, ref IBuildOutAnalysisEnvironment boaEnv)
        {
            // Fills the wizard from boaEnv, shows it modally and writes the user's choices back
            // into boaEnv through the ref parameter. Only scalar settings and the input layer are
            // copied back; rules and layer collections are shared object references, so the wizard
            // edits them in place. Any exception is reported and turned into Cancel.
            BuildoutWizard frmWizard = null;
            IMxDocument theMxDocument = (IMxDocument)Application.Document;
            DialogResult wizardResult = DialogResult.None;
            BuildOutMap buildOutMap = boaEnv.BuildOutMap;
            try
            {
                frmWizard = new BuildoutWizard();
                frmWizard.Document = theMxDocument;
                frmWizard.ScenarioName = boaEnv.Name;
                frmWizard.Analysis = analysis;
                // These flags tell the wizard whether results from an earlier run already exist in
                // storage for this scenario.
                frmWizard.HasNumericResults = boaEnv.BuildOutWorkspace.ObjectCount(BuildOutWorkspace.cvboObjectClasses.CLASS_BUILDABLEAREA, boaEnv.StorageQueryFilter) > 0;
                frmWizard.HasSpatialResults = boaEnv.BuildOutWorkspace.ObjectCount(BuildOutWorkspace.cvboObjectClasses.CLASS_BUILDINGS, boaEnv.StorageQueryFilter) > 0;

                ILayerParameterCollection landuseCandidates = frmWizard.LandUseLayerCandidates;
                // The extra true on the land-use call only is the one difference between it and
                // the other candidate loads.
                buildOutMap.LoadLayerParameters(esriGeometryType.esriGeometryPolygon, ref landuseCandidates, false, true);
                ILayerParameterCollection constraintCandidates = frmWizard.ConstraintLayerCandidates;
                buildOutMap.LoadLayerParameters(esriGeometryType.esriGeometryPolygon, ref constraintCandidates, false);
                ILayerParameterCollection buildingCandidates = frmWizard.BuildingsLayerCandidates;
                buildOutMap.LoadLayerParameters(esriGeometryType.esriGeometryPoint, ref buildingCandidates, false);
                ILayerParameterCollection roadCandidates = frmWizard.RoadsLayerCandidates;
                buildOutMap.LoadLayerParameters(esriGeometryType.esriGeometryPolyline, ref roadCandidates, false);

                // hack to prevent inputlayer from getting to close (within pt tolerance) from 
                // a layer in the candidates list (too close for inputlayer equality) and thus,
                // giving rise to a landuse selection that does not appear in the layer candidates list.
                int foundLutIndex = -1;
                // If several candidates share the same LayerID, the last match wins.
                foreach (InputLayerParameter item in frmWizard.LandUseLayerCandidates)
                {
                    if (boaEnv.InputLayer != null && item.LayerID == boaEnv.InputLayer.LayerID)
                    {
                        foundLutIndex = frmWizard.LandUseLayerCandidates.IndexOf(item);
                    }
                }
                if (foundLutIndex >= 0)
                {
                    // Replaces the matching candidate with the stored input layer object, so the
                    // wizard's selection is found in its own list by reference.
                    frmWizard.LandUseLayerCandidates[foundLutIndex] = (InputLayerParameter)boaEnv.InputLayer;
                }

                frmWizard.LandUseLayer = (InputLayerParameter)boaEnv.InputLayer;
                frmWizard.LandUseRules = boaEnv.LandUseRules;
                frmWizard.MinLotSize = boaEnv.MinLotSize;
                frmWizard.MinLotSizeUnit = boaEnv.MinLotSizeUnit;
                frmWizard.UseMinLotSize = boaEnv.UseMinLotSize;
                frmWizard.ConstraintLayers = boaEnv.ConstraintLayers;
                frmWizard.BuildingsLayers = boaEnv.ExistingBuildingLayers;
                frmWizard.ValueSources = boaEnv.ValueSources;
                frmWizard.BuildingPlacerRandomTries = boaEnv.BuildingPlacerRandomTries;
                frmWizard.OutputFloorAreaUnit = boaEnv.OutputFloorAreaUnits;
                // Parents the modal dialog to the ArcMap main window.
                wizardResult = frmWizard.ShowDialog( new Win32Window( new System.IntPtr( Application.hWnd ) ) );

                // record the outcome of wizard so those "decisions" can be processed by calling participant after return here.
                boaEnv.InputLayer = frmWizard.LandUseLayer;
                boaEnv.Name = frmWizard.ScenarioName;
                boaEnv.ExecutionLevel = frmWizard.ExecutionLevel;
                boaEnv.OutputFloorAreaUnits = frmWizard.OutputFloorAreaUnit;
                boaEnv.BuildingPlacerRandomTries = frmWizard.BuildingPlacerRandomTries;
                boaEnv.MinLotSize = frmWizard.MinLotSize;
                boaEnv.MinLotSizeUnit = frmWizard.MinLotSizeUnit;
                boaEnv.UseMinLotSize = frmWizard.UseMinLotSize;
            }
            catch (Exception ex)
            {
                wizardResult = DialogResult.Cancel;
                CVError.ShowError(AppWindow, new RenmeLix.Utility.ExtensionException("Build-Out Wizard Launch Error", ex, RenmeLix.Utility.ecv_ErrorLevel.Fatal));
            }
            finally
            {
                if (frmWizard != null)
                {
                    // Released before Dispose so the form does not keep a reference to the map
                    // document.
                    frmWizard.Document = null;
                    try { frmWizard.Dispose(); }
                    catch (Exception)
                    {
                        // E_HANDLE on dispose - not quite sure of significance here but it
                        // seems to be ok to ignore.  Happens when two wizards are brought up in
                        // the same session (warning annotation and solar) and cancellder here.
                    }
                    finally { frmWizard = null; }
                }
                theMxDocument = null;
                // Lets the closed wizard's window finish tearing down before the caller shows the
                // progress form.
                System.Windows.Forms.Application.DoEvents();
            }
            return wizardResult;
        }


        /// <summary>
        /// Searches for a valid input layer (polygon layer with a projected coordinate system)
        /// </summary>
        /// <returns></returns>
        private bool ValidInputLayer()
        {
            // True when the focus map holds at least one polygon feature layer with a projected
            // coordinate system. Any exception counts as "none found".
            IMap map = null;
            IFeatureLayer2 layer = null;
            IGeoDataset geoDs = null;

            // get the map (from the active data frame)
            // active data frame may or may not be a scenario (we are checking that somewhere else)
            map = ((IMxDocument)Application.Document).FocusMap;

            // see if there are any layers first
            if (map.LayerCount > 0)
            {
                try
                {
                    // The layer array is fetched by a fixed layer-type GUID; the shape check below
                    // still filters each layer.
                    ILayer[] featureLayerArray = ArcHelper.GetLayerArray(map, "{6CA416B1-E160-11D2-9F4E-00C04F6BC78E}"); // polygon layer guid
                    foreach (ILayer curLayer in featureLayerArray)
                    {    // for each feature layer
                        if (curLayer is IFeatureLayer2)
                        {
                            // cast the layer to feature layer and cast the feature layer to a geodataset
                            // so we can get the spatial reference and see if it is projected
                            layer = (IFeatureLayer2)curLayer;
                            if (layer.ShapeType == esriGeometryType.esriGeometryPolygon)
                            {
                                geoDs = (IGeoDataset)layer;
                                if (geoDs.SpatialReference != null && geoDs.SpatialReference is IProjectedCoordinateSystem)
                                {
                                    return true;
                                }
                            }
                        }
                    }
                }
                catch (Exception)
                {
                } // don't care - no access to data, so no valid input layers available.
            }
            return false;
        }

        /// <summary>
        /// This method creates a report of the Buildout
        /// </summary>
        private void CreateReport(IBuildOutAnalysisEnvironment BOAEnv)
        {
            BuildOutReport focusReport = null;
            string sReportName = null, sFullReportName = null;

            ICVAnalysis analysis = Extension.ActiveAnalysis;

            // Slashes in the short date are replaced with dots so the name can be used as a file
            // name. A second report on the same day gets " 2" added; a third clashes again,
            // because only one suffix is ever tried.
            sReportName = "Build-Out " + StringMod.ValidateName(BOAEnv.Name) + " " + System.DateTime.Now.ToShortDateString().Replace("/", ".");
            if (analysis.Reports.Contains(sReportName))
                sReportName = sReportName + " 2";
            focusReport = (BuildOutReport)(analysis.Reports.NewReport(sReportName, ecv_ReportType.BuildOutResults));
            focusReport.Environment = BOAEnv;

            // build complete path for new report
            sFullReportName = System.IO.Path.Combine(analysis.Path, "Reports");
            sFullReportName = System.IO.Path.Combine(sFullReportName, focusReport.Name);
            focusReport.CreateReport(sFullReportName);
        }

        /// <summary>
        /// Called after all input data has been setup.
        /// </summary>
        /// <returns></returns>
        private bool RunBuildout(IBuildOutAnalysisEnvironment environment)
        {
            // Runs the model inside one editor operation on the build-out workspace. Returns false
            // on cancel or failure, in which case the edits are discarded by StopEditing(false).
            BuildOutEngine model = null;
            bool bStopSuccessful = true;
            bool bOperationPending = false;

            UID uidEditor = new UIDClass();
            uidEditor.Value = ("esriEditor.Editor");
            ESRI.ArcGIS.Editor.IEditor editor = (ESRI.ArcGIS.Editor.IEditor)Application.FindExtensionByCLSID(uidEditor);
            try
            {
                // A failed start is tried once more; a second failure escapes this method before
                // any cleanup runs.
                editor.StartEditing(environment.BuildOutWorkspace.Workspace);
            }
            catch
            {
                editor.StartEditing(environment.BuildOutWorkspace.Workspace);
            }

            try
            {
                WaitCursor.Push();
                System.Windows.Forms.Application.DoEvents();
                model = new BuildOutEngine(environment.BuildOutWorkspace);
                editor.StartOperation();
                // Tracks whether an operation is open, so AbortOperation is called only when one
                // was started.
                bOperationPending = true;
                ModelStatistics result = model.Execute(environment);
                // Calculation failures for single features do not stop the run; they are listed
                // and the user is offered a saved copy.
                if (result.Errors.Count > 0)
                {
                    string sMessage = "Input features and calculation execption message:" + Environment.NewLine + Environment.NewLine;

                    foreach (CalculationFailure cf in result.Errors)
                    {
                        sMessage += "Feature ID:" + cf.InputFeatureOID.ToString() + Environment.NewLine + cf.Exception.Message +
                                        Environment.NewLine + Environment.NewLine;
                    }

                    string caption = "Scenario 360 Build-Out";
                    string mainMessage = "Build-Out calculations failed for some input features (see details below)." + 
                                        Environment.NewLine + Environment.NewLine + "Would you like to save this information?";
                    DialogResult saveResult = RenmeLix.BasicUI.MessageBox.Show(this.AppWindow, mainMessage, caption, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, sMessage, 400, false);
                    if (saveResult == DialogResult.Yes)
                    {
                        // save text file
                        SaveFileDialog saveFile = new SaveFileDialog();
                        saveFile.Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*";
                        saveFile.Title = caption;
                        saveFile.FileName = "Build-Out Calculation Errors.txt";
                        if (saveFile.ShowDialog( new Win32Window(this.Application.hWnd) ) == System.Windows.Forms.DialogResult.OK)
                        {
                            try
                            {
                                // Any error while writing the file is swallowed, so a failed save
                                // does not roll back the run.
                                System.IO.StreamWriter stream = new StreamWriter(saveFile.OpenFile());
                                if (stream != null)
                                {
                                    stream.WriteLine(caption);
                                    stream.WriteLine(new string('-', caption.Length));
                                    stream.WriteLine("");
                                    stream.WriteLine(System.DateTime.Now.ToString("f"));
                                    stream.WriteLine("");
                                    stream.WriteLine(sMessage);
                                    stream.Close();
                                }
                            }
                            catch (Exception) { }
                        }
                    }
                }

                // The progress form's Cancel discards every edit made by the model.
                if (m_ProgressMonitorForm.Cancelled)
                {
                    if(bOperationPending) editor.AbortOperation();
                    bStopSuccessful = false;
                }
                else
                {
                    m_ProgressMonitorForm.Hide(AppWindow);
                    editor.StopOperation("Build-Out");
                }
                bOperationPending = false;
                WaitCursor.Pop();
            }
            catch (Exception e)
            {
                if (bOperationPending) editor.AbortOperation();
                WaitCursor.Clear();
                System.Windows.Forms.Application.UseWaitCursor = false;
                CVError.ShowError(AppWindow, "Build-Out Model Execution Failed.", e, RenmeLix.Utility.ecv_ErrorLevel.Fatal);
                bStopSuccessful = false;
            }
            finally
            {
                editor.StopEditing(bStopSuccessful);
                editor = null;

                if (model != null)
                {
                    ((IDisposable)model).Dispose();
                    model = null;
                }
            }

            return bStopSuccessful;
        }

        /// <summary>
        /// Wraps a raw window handle so ArcMap's main window can parent WinForms dialogs. The int
        /// overload exists because IApplication.hWnd is an int.
        /// </summary>
        private class Win32Window : System.Windows.Forms.IWin32Window
        {
            private IntPtr _hWnd;

            public Win32Window(int hWnd)
            {
                _hWnd = new System.IntPtr( hWnd );
            }
            public Win32Window(IntPtr hWnd)
            {
                _hWnd = hWnd;
            }
            public IntPtr Handle
            {
                get { return _hWnd; }
            }
        }

        #endregion
    }
}
