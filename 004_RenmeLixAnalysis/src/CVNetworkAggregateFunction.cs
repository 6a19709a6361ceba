/*
 * Computes aggregate values over a road network. It builds an origin–destination cost-matrix
 * solver on the network dataset named by one operand, loads origins from the formula's input layer
 * and destinations from the target layer, solves, and hands the solved context to the subclass's
 * ProcessResults. The solver context, last scenario, status bar, progress dialog and result tables
 * persist between calls, so later calls reuse earlier loads and solves until
 * CleanupTemporaryCalculations releases everything. Aggregate expects the "__layer" and
 * "__scenario" local variables to be set. Verify checks the license and the network, snap and
 * search-distance operands before any run.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;

using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geoprocessor;
using ESRI.ArcGIS.Geoprocessing;
using ESRI.ArcGIS.AnalysisTools;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Output;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.SpatialAnalyst;
using ESRI.ArcGIS.GeoDatabaseUI;

using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.NetworkAnalyst;

using RenmeLix.Utility;
using RenmeLix.ExcelUtil;

namespace RenmeLix.Analysis
{
    /// <summary>
    /// Abstract base for network formulas. Subclasses implement ProcessResults and read the solved
    /// rows through _originsTbl, _linesTbl and GetODRowByName.
    /// </summary>
    public abstract class CVNetworkAggregateFunction : CVSpatialAggregateFormula
    {
        /// <summary>
        /// Receives the solver's messages during Solve. Aggregate replaces it with a new collection
        /// after setup, so it holds only messages from the latest solve.
        /// </summary>
        protected IGPMessages _Messages;
        /// <summary>
        /// When "__singlerowupdate" is true, this feature is loaded as the only origin. This class
        /// reads the field but never assigns it.
        /// </summary>
        protected IFeature _Feature;
        /// <summary>
        /// Stays cached across calls and is rebuilt only when the network dataset changes. It is
        /// released in CleanupTemporaryCalculations.
        /// </summary>
        protected INAContext _odMatrixContext;
        /// <summary>
        /// Name of the network attribute used as the solver's impedance.
        /// </summary>
        protected string _costName;
        /// <summary>
        /// Guid.Empty means no locations have been loaded into the current context, which forces a
        /// full load of origins and destinations.
        /// </summary>
        protected Guid _lastScenario;

        /// <summary>
        /// Operand positions for the network attribute, snap tolerance and search distance. The
        /// constructor sets operand 0 as the target field, which supplies the destination layer.
        /// </summary>
        protected int _networkArg = 1;
        protected int _snapArg = 2;
        protected int _searchDistanceArg = 3;

        /// <summary>
        /// When there are more origins than this, PrepNAOutputs exports the result tables to
        /// scratch storage and indexes them.
        /// </summary>
        protected const int _minNumExport = 2000;
        
        protected int _costFieldIndx;

        /// <summary>
        /// Taken from the hosting application when a solver is built, and cleared on cleanup. The
        /// load and solve progress bars and the cancel trackers use it.
        /// </summary>
        private IStatusBar _statusBar;

        /// <summary>
        /// Created when a solver is built or lazily by InitProgressDialog. CloseProgressDialog sets
        /// it back to null.
        /// </summary>
        private IProgressDialog2 _Dlg;
        protected string _progressTitle = "Processing network...";

        /// <summary>
        /// After a solve, these point either at the context's Origins and ODLines classes or at
        /// exported scratch copies of them.
        /// </summary>
        protected ITable _originsTbl;
        protected ITable _linesTbl;

        /// <summary>
        /// Runs after each solve, or against the previous solve when nothing was reloaded.
        /// Aggregate ignores the return value and swallows any exception it throws.
        /// </summary>
        protected abstract bool ProcessResults(INAContext NAContext);

        /// <summary>
        /// Target field index 0 makes the first operand the destination lookup. An empty
        /// _lastScenario makes the first Aggregate load everything.
        /// </summary>
        public CVNetworkAggregateFunction(ICVAnalysis analysis, string sOpName, int iArgCount, ecv_FormulaReturnType ReturnType)
            : base(analysis, sOpName, ecv_OperatorType.Function, iArgCount, 1, ReturnType)
        {
            _iTargetField = 0;
            _lastScenario = Guid.Empty;
            _costFieldIndx = -1;
        }

        /// <summary>
        /// Rebuilds the solver only when the network dataset changes, and reloads origins and
        /// destinations only when the solver is rebuilt, the scenario changes or a single row is
        /// being updated. When nothing needs reloading, ProcessResults runs again against the last
        /// solve.
        /// </summary>
        protected void Aggregate()
        {
            INetworkDataset pNDS = null;
            ICVLayer pNetworkLayer = null;
            ICVAttribute pNetworkAttr = null;
            double snapDist = 0;
            double cutoff = 0;

            // The license check enables the Network Analyst extension. If it fails, the method
            // throws before any cached state changes.
            if (!CheckNetworkAnalystLicense())
            {
                throw new CVFormulaException(Position, OperatorName, "You must have a license for Network Analyst to use the Network functions.");
            }

            _Messages = new GPMessagesClass();

            // A single lookup provides both the cost attribute (its element) and the network layer
            // that owns the dataset.
            ICVLookup netLookup = GetLookup(_networkArg);
            pNetworkAttr = (ICVAttribute)netLookup.GetElement();
            _costName = pNetworkAttr.FieldName;
            pNetworkLayer = netLookup.GetLayer();
            pNDS = ((INetworkLayer)(pNetworkLayer.GetArcLayer())).NetworkDataset;

            // The dataset is compared by reference. On the first call or with a different network,
            // the old context is released and a new one is built.
            if (_odMatrixContext == null || _odMatrixContext.NetworkDataset != pNDS)
            {
                if (_odMatrixContext != null)
                {
                    try { Marshal.ReleaseComObject(_odMatrixContext); }
                    catch (Exception) { }
                    _odMatrixContext = null;
                }

                // Snap tolerance and cutoff are evaluated only here. While the same network
                // dataset is reused, changes to those operands do not reach the solver until a new
                // context is built.
                snapDist = Convert.ToDouble(GetOperand(_snapArg).Execute());
                cutoff = Convert.ToDouble(GetOperand(_searchDistanceArg).Execute());

                _odMatrixContext = CreateODCostMatrixSolver(pNDS);
                // A new context holds no locations, so resetting the scenario forces both origins
                // and destinations to load below.
                _lastScenario = Guid.Empty;
                SetSolverSettings(_odMatrixContext, pNetworkAttr.FieldName, snapDist, cutoff);
                // The document's parent is cast to IApplication to get the status bar that all
                // later progress bars use.
                _statusBar = ((IApplication)Analysis.Document.Document.Parent).StatusBar;
                CreateProgressDialog();                
            }

            ICVFormula filterFormula = null;
            // The selection operand is optional. It is read only when the formula has enough
            // operands to include it.
            if (_Operands.Count > _iSelectionField)
            {
                filterFormula = GetOperand(_iSelectionField);
            }

            _Messages = new GPMessagesClass();// clear list after setup

            // "__layer" is the origin layer and "__scenario" is the active scenario. Both are
            // required by the load logic below.
            ICVLayer pOriginInputLayer = (ICVLayer)GetLocalVariable("__layer", true);
            
            // pNetworkLayer is reused here to hold the destination layer from the target-field
            // lookup.
            pNetworkLayer = GetLookup(_iTargetField).GetLayer();
            ICVScenario scenario = (ICVScenario)GetLocalVariable("__scenario", true);

            IFeatureLayer pOriginLayer;
            int originCount = 0;
            int destinationsCount = 0;

            bool loadDest = false;
            bool loadOrigin = false;
            bool singleRowUpdate = false;
            // When the variable is absent, singleRowUpdate stays false.
            object singleRowUpdateObj = GetLocalVariable("__singlerowupdate", true);
            if (singleRowUpdateObj != null) { singleRowUpdate = System.Convert.ToBoolean(singleRowUpdateObj); }
            

            // On the first call and on a new solver everything is loaded. After a scenario switch,
            // only layers whose contents can differ between scenarios (dynamic and not linked) are
            // reloaded; static layers keep the locations already loaded.
            if (_lastScenario.Equals(Guid.Empty))
            {
                loadOrigin = true;
                loadDest = true;
                _lastScenario = scenario.ID;
            }
            else if (!scenario.ID.Equals(_lastScenario))
            {
                // Example: a switch to a new scenario with a static origin layer still reloads
                // origins when singleRowUpdate is true, because then only _Feature is loaded.
                if ((pOriginInputLayer.IsDynamic && !pOriginInputLayer.IsLinked) || singleRowUpdate)
                {
                    loadOrigin = true;
                }
                if (pNetworkLayer.IsDynamic && !pNetworkLayer.IsLinked)
                {
                    loadDest = true;
                }
                _lastScenario = scenario.ID;
            }
            else if (singleRowUpdate)
            {
                // In the same scenario, a single-row update reloads only the origins. The
                // destinations from the earlier load are kept.
                loadOrigin = true;
            }

            if (loadOrigin)
            {
                // _Feature replaces every existing origin. originCount is 1 only when the feature
                // snapped to the network. The count is used only for progress and for the export
                // threshold in PrepNAOutputs.
                if (singleRowUpdate)
                {
                    if(LoadNALocation("Origins", _Feature, true))
                    {
                        originCount = 1;
                    }
                    else
                    {
                        originCount = 0;
                    }
                }
                else
                {
                    // The row count sets the progress-bar range and is later compared with
                    // _minNumExport.
                    pOriginLayer = (pOriginInputLayer.GetArcLayer(scenario.Name)) as IFeatureLayer;
                    originCount = ((ITable)pOriginLayer).RowCount(null);

                    InitProgressDialog("Loading " + pOriginInputLayer.Name + "...");
                    _statusBar.ShowProgressBar("Loading " + pOriginInputLayer.Name + "...", 0, originCount, 1, true);
                    LoadNANetworkLocations("Origins", pOriginLayer);
                    _statusBar.HideProgressBar();
                }
            }


            if (loadDest)
            {
                // pOriginLayer is reused here to hold the destination feature layer for the
                // current scenario.
                pOriginLayer = (pNetworkLayer.GetArcLayer(scenario.Name)) as IFeatureLayer;
                ICursor pCursor = null; //Might be needed below for loading our network locations

                destinationsCount = 0;
                if(filterFormula != null)
                {
                    // An empty where clause means the selection could not be expressed as a query.
                    // Rows are then filtered by the base aggregation instead.
                    string sWhere = CVFormulaInfo.CreateWhereClause(filterFormula);

                    IQueryFilter qf = null;
                    if (!String.IsNullOrEmpty(sWhere))
                    {
                        qf = new QueryFilterClass();
                        qf.WhereClause = sWhere;
                        // The cursor opened with the filter is handed to the bulk loader below. A
                        // failed query leaves it null.
                        try{ pCursor = ArcHelper.QueryDataset(pOriginLayer, qf, true); } 
                        catch (Exception) { pCursor = null; }
                    }

                    // When no where clause can be built or the query fails, the destinations are
                    // cleared and the base aggregation walks the rows and ProcessRow adds each one
                    // to Destinations individually. destinationsCount stays 0, so the bulk load
                    // below is skipped.
                    if (pCursor == null)
                    {
                        InitProgressDialog("Loading " + pNetworkLayer.Name + "...");
                        // destinationsCount is still 0 at this point, so the progress bar range is
                        // 0 to 0.
                        _statusBar.ShowProgressBar("Loading " + pNetworkLayer.Name + "...", 0, destinationsCount, 1, true);

                        ((INAClass)_odMatrixContext.NAClasses.get_ItemByName("Destinations")).DeleteAllRows();
                        // The base aggregation walks the target rows and calls ProcessRow for each
                        // one, which appends a destination without clearing the others.
                        base.Aggregate();

                        _statusBar.HideProgressBar();
                    }
                    else
                    {
                        // The count uses the same filter as the cursor, so it matches the rows the
                        // loader will read.
                        destinationsCount = ((ITable)pOriginLayer).RowCount(qf);
                    }
                }
                else
                {
                    // pCursor stays null here, so LoadNANetworkLocations opens its own cursor over
                    // all features.
                    destinationsCount = ((ITable)pOriginLayer).RowCount(null);
                }

                if (destinationsCount > 0)
                {
                    InitProgressDialog("Loading " + pNetworkLayer.Name + "...");
                    _statusBar.ShowProgressBar("Loading " + pNetworkLayer.Name + "...", 0, destinationsCount, 1, true);
                    LoadNANetworkLocations("Destinations", pOriginLayer, pCursor);
                    _statusBar.HideProgressBar();
                }
            }


            int err = 0;
            bool bWriteFields = true;
            try
            {
                // A solve runs only when something was reloaded. Otherwise ProcessResults reads
                // the tables left by the last PrepNAOutputs.
                if (loadOrigin | loadDest)
                {
                    InitProgressDialog("Calculating network distance...");
                    ITrackCancel trackCancel = new CancelTrackerClass() as ITrackCancel;
                    // Solve reports its progress through the status bar's progress bar.
                    trackCancel.Progressor = (IProgressor)_statusBar.ProgressBar;

                    _odMatrixContext.Solver.Solve(_odMatrixContext, _Messages, trackCancel);
                    // destinationsCount is 0 when destinations were loaded row by row or not
                    // reloaded at all, so PrepNAOutputs gets the true number only after a bulk
                    // destination load.
                    PrepNAOutputs(originCount, destinationsCount);
                    _statusBar.HideProgressBar();
                    CloseProgressDialog();
                }
            }
            catch (COMException comEx)
            {
                // Only this one error code, or any non-COM exception, stops ProcessResults from
                // running. Other COM errors leave bWriteFields true, so ProcessResults still reads
                // the context.
                if (comEx.ErrorCode == -2147200995) { bWriteFields = false; }
            }
            catch (Exception)
            {
                bWriteFields = false;
            }

            try
            {
                // Failures in the subclass's result handling are swallowed, so Aggregate always
                // returns normally from here.
                if (bWriteFields) { ProcessResults(_odMatrixContext); }
            }
            catch (Exception)
            { 
            }
        }

        /// <summary>
        /// Called by the base aggregation for each destination row in the filtered fallback path.
        /// Each row is appended to Destinations, and returning true continues the walk.
        /// </summary>
        public override bool ProcessRow(IRow row)
        {
            LoadNALocation("Destinations", (IFeature)row, false);
            return true;
        }

        /// <summary>
        /// Resets all cached state so the next Aggregate builds a new solver and reloads
        /// everything. Exported scratch tables are deleted, but the context's own NA classes are
        /// only released.
        /// </summary>
        public override void CleanupTemporaryCalculations()
        {
            base.CleanupTemporaryCalculations();
            _lastScenario = Guid.Empty;
            _statusBar = null;

            CloseProgressDialog();

            IDataset tmp = _originsTbl as IDataset;
            try
            {
                if (tmp != null && !(tmp is INAClass))
                {
                    tmp.Delete();
                }
                if (_originsTbl != null) { Marshal.ReleaseComObject(_originsTbl); }
            }
            catch { }
            finally { _originsTbl = null; }

            tmp = _linesTbl as IDataset;
            try
            {
                if (tmp != null && !(tmp is INAClass))
                {
                    tmp.Delete();
                }
                if (_linesTbl != null) { Marshal.ReleaseComObject(_linesTbl); }
            }
            catch { }
            finally { _linesTbl = null; }

            if (_odMatrixContext != null) 
            {
                try { Marshal.ReleaseComObject(_odMatrixContext); }
                catch { }
            }
            _odMatrixContext = null;
        }
      
        /// <summary>
        /// CreateContext and UpdateContext need the network's data element rather than the opened
        /// dataset.
        /// </summary>
        private IDENetworkDataset GetDENetworkDataset(INetworkDataset aNDS)
        {
            return (IDENetworkDataset)((IDatasetComponent)aNDS).DataElement;
        }

        /// <summary>
        /// Builds an OD cost-matrix context named "ODMatrix" and binds it to the dataset. The
        /// context's own solver remains reachable through Solver, which SetSolverSettings uses
        /// after the local wrapper is released.
        /// </summary>
        private INAContext CreateODCostMatrixSolver(INetworkDataset aNDS)
        {
            IDENetworkDataset pDEDataSet = null;
            INASolver pNaSolver = null;
            INAContext pNAContext = null;

            pDEDataSet = GetDENetworkDataset(aNDS);
            pNaSolver = new NAODCostMatrixSolverClass();
            INAContextEdit pNAContextEdit = (INAContextEdit)pNaSolver.CreateContext(pDEDataSet, "ODMatrix");
            pNAContextEdit.Bind(aNDS, new GPMessagesClass());

            pNAContext = (INAContext)pNAContextEdit;
            try { Marshal.ReleaseComObject(pNaSolver); }
            catch (Exception) { }
            pNaSolver = null;

            return pNAContext;
        }

        /// <summary>
        /// Configures the solver for nearest-destination analysis, then applies the settings with
        /// UpdateContext. Without that final call the changes would not be pushed into the context.
        /// </summary>
        private void SetSolverSettings(INAContext aContext, string sCostFieldName, double snap, double cutoff)
        {
            IStringArray pArray = null;

            INASolver pNaSolver = aContext.Solver;
            INASolverSettings pSolverSettings = (INASolverSettings)pNaSolver;
            pSolverSettings.ImpedanceAttributeName = sCostFieldName;

            aContext.Locator.SnapTolerance = snap;
            ((INALocator2)(aContext.Locator)).MaxSnapTolerance = snap + 1;
            // The array is cleared and assigned back so the solver uses no restriction attributes.
            pArray = pSolverSettings.RestrictionAttributeNames;
            pArray.RemoveAll();
            pSolverSettings.RestrictionAttributeNames = pArray;
            pSolverSettings.RestrictUTurns = esriNetworkForwardStarBacktrack.esriNFSBNoBacktrack;
            pSolverSettings.UseHierarchy = false;
            pSolverSettings.IgnoreInvalidLocations = true;

            INAODCostMatrixSolver pODMatrixSolver = pNaSolver as INAODCostMatrixSolver;
            // A cutoff of 0 or less removes any distance limit.
            if (cutoff <= 0) { pODMatrixSolver.DefaultCutoff = null; }
            else { pODMatrixSolver.DefaultCutoff = cutoff; }
            // Each origin is matched with only its single cheapest destination.
            pODMatrixSolver.DefaultTargetDestinationCount = 1;

            // Only costs are produced, with no route line geometry.
            pODMatrixSolver.OutputLines = esriNAOutputLineType.esriNAOutputLineNone; 

            pNaSolver.UpdateContext(aContext, GetDENetworkDataset(aContext.NetworkDataset), new GPMessagesClass());
        }

        /// <summary>
        /// Opens its own recycling cursor over all features and releases it after loading.
        /// </summary>
        private void LoadNANetworkLocations(string naClassName, IFeatureLayer srcFeatLyr)
        {
            ICursor pCursor = (ICursor) srcFeatLyr.Search(null, true);
            LoadNANetworkLocations(naClassName, srcFeatLyr, pCursor); 
            Marshal.ReleaseComObject(pCursor);
        }

        /// <summary>
        /// Point and multipoint layers go through the NAClassLoader. Other geometry types are
        /// snapped centroid by centroid in LoadNALocations. Both paths clear the class first, and
        /// the method returns true only when every feature read was located.
        /// </summary>
        private bool LoadNANetworkLocations(string naClassName, IFeatureLayer srcFeatLyr, ICursor cur)
        {
            esriGeometryType geoType = srcFeatLyr.FeatureClass.ShapeType;
            bool loadedAll = false;

            bool closeCursor = false;
            if (cur == null)
            {
                cur = (ICursor)srcFeatLyr.Search(null, true);
                closeCursor = true;
            }

            if ((geoType == esriGeometryType.esriGeometryPoint) || (geoType == esriGeometryType.esriGeometryMultipoint))
            {
                INAClass pNAClass = (_odMatrixContext.NAClasses.get_ItemByName(naClassName)) as INAClass; //Tool will always have three NAClasses for origins, destinations, and lines

                // Delete existing rows in the NAClasses. 
                pNAClass.DeleteAllRows();

                INAClassLoader pNAClassLoader = new NAClassLoaderClass();
                pNAClassLoader.Locator = _odMatrixContext.Locator;
                pNAClassLoader.NAClass = pNAClass;

                INAClassFieldMap pNAClassFieldMap = new NAClassFieldMapClass();
                // Same-named fields are mapped automatically. Name takes the source OID, so
                // results can be matched back to features by object ID through GetODRowByName.
                pNAClassFieldMap.CreateMapping(pNAClass.ClassDefinition, cur.Fields);
                pNAClassFieldMap.set_MappedField("Name", srcFeatLyr.FeatureClass.OIDFieldName);
                pNAClassLoader.FieldMap = pNAClassFieldMap;

                INALocator3 pLocator3 = _odMatrixContext.Locator as INALocator3;
                // Locations do not snap onto restricted network elements. The restricted elements
                // are cached for this context first.
                pLocator3.ExcludeRestrictedElements = true;
                pLocator3.CacheRestrictedElements(_odMatrixContext);

                int nLoaded = 0;
                int nSeen = 0;

                ITrackCancel parentTracker = new CancelTrackerClass();
                parentTracker.Progressor = _statusBar.ProgressBar;
                // Clicks and key presses cannot cancel the load.
                parentTracker.CancelOnClick = false;
                parentTracker.CancelOnKeyPress = false;
                ((ITrackCancel2)parentTracker).TrackMouseMove(false);

                RenmeLix.BasicUI.WaitCursor.Show();
                try
                {
                    pNAClassLoader.Load(cur, parentTracker, ref nLoaded, ref nSeen);
                }
                catch (Exception ex)
                {
                    throw (ex);
                }
                RenmeLix.BasicUI.WaitCursor.Clear();

                // Example: 500 features seen and 498 loaded gives false. Aggregate ignores this
                // result.
                loadedAll = nLoaded == nSeen;
                ((INAContextEdit)(_odMatrixContext)).ContextChanged();
            }
            else
            {
                RenmeLix.BasicUI.WaitCursor.Show();
                loadedAll = LoadNALocations(naClassName, (IFeatureCursor)cur, true);
                RenmeLix.BasicUI.WaitCursor.Clear();
            }

            if (closeCursor) { Marshal.ReleaseComObject(cur); cur = null; }

            return loadedAll;
        }

        /// <summary>
        /// Snaps one feature's center to the network and inserts it with its OID as Name. The
        /// feature is inserted even when it could not be located, and the method then returns
        /// false. Origins use deleteExisting true to replace all rows, while ProcessRow uses false
        /// to append.
        /// </summary>
        private bool LoadNALocation(string naClassName, IFeature feature, bool deleteExisting)
        {
            bool loadedAll = true;
            INAClass pNAClass = (_odMatrixContext.NAClasses.get_ItemByName(naClassName)) as INAClass; //Tool will always have three NAClasses for origins, destinations, and lines

            if (deleteExisting) { pNAClass.DeleteAllRows(); }

            IFeatureCursor cursor = null;
            IFeatureBuffer buffer = null;
            INALocation location = null;
            IPoint searchPoint = null;
            IPoint snappedPoint = null;
            double searchDistance = 0;

            // The locator searches every network source for the closest position, not only the
            // first source that matches.
            _odMatrixContext.Locator.FindClosestAmongAllAgents = true;

            IFeatureClass fClass = (IFeatureClass)pNAClass;
            cursor = fClass.Insert(true);
            buffer = fClass.CreateFeatureBuffer();
            searchPoint = GetCenter(feature.Shape);
            _odMatrixContext.Locator.QueryLocationByPoint(searchPoint, ref location, ref snappedPoint, ref searchDistance);

            // A feature that cannot be located is still inserted below, and it only marks the
            // result false.
            if (location == null || !location.IsLocated || snappedPoint == null) { loadedAll = false; }

            buffer = fClass.CreateFeatureBuffer();
            FillNALocationBuffer(buffer, snappedPoint, location, feature.OID);
            cursor.InsertFeature(buffer);

            cursor.Flush();
            Marshal.ReleaseComObject(cursor);
            cursor = null;

            ((INAContextEdit)(_odMatrixContext)).ContextChanged();

            return loadedAll;
        }

        /// <summary>
        /// Does the same work as LoadNALocation for every feature in the cursor, inserting through
        /// one buffered cursor and flushing at the end. Returns false if any feature failed to
        /// snap.
        /// </summary>
        private bool LoadNALocations(string naClassName, IFeatureCursor featCursor, bool deleteExisting)
        {
            INAClass pNAClass = (_odMatrixContext.NAClasses.get_ItemByName(naClassName)) as INAClass; //Tool will always have three NAClasses for origins, destinations, and lines
            bool loadedAll = true;

            if (deleteExisting) { pNAClass.DeleteAllRows(); }


            ITrackCancel trackCancel = new CancelTrackerClass();
            trackCancel.Progressor = _statusBar.ProgressBar;
            trackCancel.CancelOnClick = false;
            trackCancel.CancelOnKeyPress = false;
            ((ITrackCancel2)trackCancel).TrackMouseMove(false);

            IFeatureCursor cursor = null;
            IFeatureBuffer buffer = null;
            INALocation location = null;
            IPoint searchPoint = null;
            IPoint snappedPoint = null;
            double distance = 0;

            _odMatrixContext.Locator.FindClosestAmongAllAgents = true;

            IFeatureClass fClass = (IFeatureClass)pNAClass;
            cursor = fClass.Insert(true);
            buffer = fClass.CreateFeatureBuffer();

            IFeature feat;
            int iInsertCounter = 0;
            while ((feat = featCursor.NextFeature()) != null)
            {
                searchPoint = GetCenter(feat.Shape);
                _odMatrixContext.Locator.QueryLocationByPoint(searchPoint, ref location, ref snappedPoint, ref distance);

                if (location == null || !location.IsLocated || snappedPoint == null) { loadedAll = false; }
                FillNALocationBuffer(buffer, snappedPoint, location, feat.OID);
                cursor.InsertFeature(buffer);
                if (iInsertCounter > 200) { cursor.Flush(); }
                iInsertCounter++;

                // Advances the status-bar progress for each feature.
                trackCancel.Continue();
            }

            cursor.Flush();
            Marshal.ReleaseComObject(cursor);
            cursor = null;

            ((INAContextEdit)(_odMatrixContext)).ContextChanged();

            return loadedAll;
        }

        /// <summary>
        /// Returns true when the Network Analyst extension can be found and set to enabled. Any
        /// exception, including a missing extension, gives false. The check itself leaves the
        /// extension enabled.
        /// </summary>
        private bool CheckNetworkAnalystLicense()
        {
            try
            {
                ((IExtensionConfig)ArcHelper.FindMxExtension(Analysis.Document.Document.Parent, "esriNetworkAnalystUI.NetworkAnalystExtension")).State = esriExtensionState.esriESEnabled;
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Points are used as they are and polygons use their centroid. Other shapes use the
        /// centroid of their envelope. Example: a line from (0,0) to (10,4) gives (5,2).
        /// </summary>
        private IPoint GetCenter(IGeometry geom)
        {
            if (geom is IPoint) { return (IPoint)geom; }
            else if (geom is IArea) { return ((IArea)geom).Centroid; }
            else { return ((IArea)geom.Envelope).Centroid; }
        }

        /// <summary>
        /// Writes the snapped point and the network position. Name holds the feature OID as text,
        /// which is what GetODRowByName searches for.
        /// </summary>
        private void FillNALocationBuffer(IFeatureBuffer feature, IPoint pt, INALocation loc, int uniqueID)
        {
            feature.Shape = pt;

            SetValue(feature, "Name", uniqueID.ToString());
            SetValue(feature, "SourceID", loc.SourceID);
            SetValue(feature, "SourceOID", loc.SourceOID);
            SetValue(feature, "PosAlong", loc.SourcePosition);
            SetValue(feature, "SideOfEdge", loc.Side);
        }

        /// <summary>
        /// Fields that the class lacks are skipped without error.
        /// </summary>
        private void SetValue(IFeatureBuffer row, string field, object value)
        {
            int fieldIndx = 0;
            fieldIndx = row.Fields.FindField(field);
            if (fieldIndx >= 0)
            {
                row.set_Value(fieldIndx, value);
            }
        }

        /// <summary>
        /// The step progressor is hidden and cancel is disabled, so the dialog shows only the title
        /// and description.
        /// </summary>
        private void CreateProgressDialog()
        {
            IProgressDialogFactory pProgFac = null;
            pProgFac = new ProgressDialogFactoryClass();

            ITrackCancel pCanceller = new CancelTrackerClass();
            _Dlg = (IProgressDialog2)pProgFac.Create(pCanceller, 0);

            ((IStepProgressor)_Dlg).Hide();
            _Dlg.Title = _progressTitle;
            _Dlg.CancelEnabled = false;
            _Dlg.ShowDialog();
        }

        /// <summary>
        /// Recreates the dialog when an earlier close has set it to null.
        /// </summary>
        private void InitProgressDialog(string message)
        {
            if (_Dlg == null)
            {
                CreateProgressDialog();
            }

            _Dlg.Description = message;
        }

        /// <summary>
        /// _Dlg is set to null even when hiding the dialog throws.
        /// </summary>
        private void CloseProgressDialog()
        {
            try { if (_Dlg != null) { _Dlg.HideDialog(); } return; }
            catch { return; }
            finally { _Dlg = null; }
        }

        /// <summary>
        /// Sets _originsTbl and _linesTbl for ProcessResults. Example: 1500 origins read the NA
        /// classes directly, while 2001 origins export both tables to scratch storage and index
        /// Name and OriginID. If either export fails, that table falls back to its NA class.
        /// </summary>
        protected virtual void PrepNAOutputs(int originsCount, int destinationsCount)
        {
            // The tables of the last solve are stale: exported copies are deleted, NA classes dropped.
            foreach (IDataset old in new IDataset[] { _originsTbl as IDataset, _linesTbl as IDataset })
            {
                try { if (old != null && !(old is INAClass)) { old.Delete(); Marshal.ReleaseComObject(old); } }
                catch { }
            }
            _originsTbl = null;
            _linesTbl = null;

            if (originsCount > _minNumExport)
            {
                string field;

                try
                {
                    _originsTbl = ExportNATable("Origins");
                    field = "nameIndx";
                    ArcHelper.AddIndexToDataTable(_originsTbl, ref field, "Name");
                }
                catch { _originsTbl = null; }

                try
                {
                    _linesTbl = ExportNATable("ODLines");
                    field = "originIDIndex";
                    ArcHelper.AddIndexToDataTable(_linesTbl, ref field, "OriginID");
                }
                catch { _linesTbl = null; }
            }

            // NA classes are used directly when there were too few origins or the export failed.
            if (_originsTbl == null) { _originsTbl = (ITable)_odMatrixContext.NAClasses.get_ItemByName("Origins"); }
            if (_linesTbl == null) { _linesTbl = (ITable)_odMatrixContext.NAClasses.get_ItemByName("ODLines"); }
        }

        /// <summary>
        /// Copies an NA class in full, with no filter or selection, into the default scratch file
        /// geodatabase under a name such as "odOrigins", adjusted if needed to be valid there.
        /// Returns the opened copy.
        /// </summary>
        protected ITable ExportNATable(string naClassName)
        {
            IWorkspace workspace = null;
            IScratchWorkspaceFactory scratchFac = (IScratchWorkspaceFactory)Activator.CreateInstance(Type.GetTypeFromProgID("esriDataSourcesGDB.FileGDBScratchWorkspaceFactory"));
            workspace = scratchFac.DefaultScratchWorkspace;

            WorkspaceNamesChecker checker = new WorkspaceNamesChecker(workspace);
            string fcName = "od" + naClassName;
            string fcOutputName = fcName;
            checker.ValidateTableName(fcName, ref fcOutputName);
            checker.Dispose();

            IDatasetName outputDSName;

            outputDSName = new TableNameClass();
            outputDSName.WorkspaceName = (IWorkspaceName)((IDataset)workspace).FullName;
            outputDSName.Name = fcOutputName;

            IExportOperation exportOp = new ExportOperationClass();
            IDataset naClassDS = (ITable)_odMatrixContext.NAClasses.get_ItemByName(naClassName) as IDataset;

            exportOp.ExportTable((IDatasetName)naClassDS.FullName, null, null, outputDSName, 0);
            return (ITable)((IName)outputDSName).Open();
        }

        /// <summary>
        /// Returns the first row whose NAME equals the given value, fetching only Name and
        /// ObjectID, or null if none matches. Single quotes are doubled, so O'Neil becomes
        /// 'O''Neil', and a null name searches for an empty string.
        /// </summary>
        protected IRow GetODRowByName(ITable table, string name)
        {
            IQueryFilter pQF = new QueryFilterClass();
            pQF.WhereClause = "NAME = '" + (name ?? string.Empty).Replace("'", "''") + "'";
            pQF.SubFields = "Name,ObjectID";

            ICursor pCur = table.Search(pQF, true);
            IRow retVal = pCur.NextRow();
            Marshal.ReleaseComObject(pCur);

            return retVal;
        }

        #region Implementation of (base) ICVFormula interface methods

        public override void Verify()
        {
            Verify(null);
        }

        /// <summary>
        /// Runs the base checks, the license check, and then checks on each optional operand that
        /// is present.
        /// </summary>
        public override void Verify(ICVFormulaErrorCollector ErrList)
        {
            base.Verify(ErrList);

            if (!CheckNetworkAnalystLicense())
            {
                MyThrow(new CVFormulaException(Position, OperatorName, "You must have a license for Network Analyst to use the Network functions."), ErrList);
            }

            #region Verify network layer and attribute
            // Errors of type CVFormulaLayerNotTargettedException that point at the network operand
            // are collected first and removed afterwards, because a collection cannot be changed
            // while it is being enumerated.
            if (_Operands.Count > _networkArg)
            {
                ICVFormula pOp = null;
                ICVLookup pLookup = null;
                ICVLayer pNetworkLayer = null;
                ArrayList tmpErr = new ArrayList();

                if (ErrList != null)
                {
                    foreach (Exception ex in ErrList.Errors)
                    {
                        if (ex is CVFormulaLayerNotTargettedException && ((CVFormulaLayerNotTargettedException)ex).Position == GetOperand(_networkArg).Position)
                        {
                            tmpErr.Add(ex);
                        }
                    }

                    foreach (Exception tmp in tmpErr) { ErrList.Errors.Remove(tmp); }
                }

                pOp = GetOperand(_networkArg);

                try
                {
                    // The operand must be an attribute lookup on a layer whose dataset is a
                    // network dataset, with a resolvable attribute element.
                    if (pOp is CVOpLookup)
                    {
                        pLookup = GetLookup(_networkArg);

                        if (pLookup.Type != ecv_LookupType.Attribute)
                        {
                            MyThrow(new CVFormulaInvalidArgumentException(pOp.Position, pOp.OperatorName, "Argument must be a network attribute"), ErrList);
                        }
                        else
                        {
                            pNetworkLayer = pLookup.GetLayer();
                            if (pNetworkLayer == null) { MyThrow(new CVFormulaInvalidArgumentException(pOp.Position, pOp.OperatorName, "No layer specified"), ErrList); }
                            else if (pNetworkLayer.Dataset.SourceType != ecv_DatasetType.NetworkDataset)
                            {
                                MyThrow(new CVFormulaInvalidArgumentException(pOp.Position, pOp.OperatorName, "Argument must be a network attribute"), ErrList);
                            }
                            else if ((ICVAttribute)pLookup.GetElement() == null)
                            {
                                MyThrow(new CVFormulaInvalidArgumentException(pOp.Position, pOp.OperatorName, "Argument must be a network attribute"), ErrList);
                            }
                        }
                    }
                    else
                    {
                        MyThrow(new CVFormulaInvalidArgumentException(pOp.Position, pOp.OperatorName, "Argument must be a network attribute"), ErrList);
                    }
                }
                catch (Exception)
                {
                    MyThrow(new CVFormulaInvalidArgumentException(pOp.Position, pOp.OperatorName, "Invalid argument"), ErrList);
                }
            }
            #endregion

            #region Verify Snap tolerance
            if (_Operands.Count > _snapArg)
            {
                ICVFormula pForm = null;
                pForm = GetOperand(_snapArg);

                // The return-type flags must include the Number bit. Constants pass because only
                // lookups are checked further, and a lookup must target an assumption or an
                // indicator.
                if ((pForm.ReturnType & ecv_FormulaReturnType.Number) != ecv_FormulaReturnType.Number)
                {
                    MyThrow(new CVFormulaArgumentTypeException(pForm.Position, OperatorName, _snapArg, pForm.ReturnType, ecv_FormulaReturnType.Number), ErrList);
                }
                else if (pForm is CVOpLookup)
                {
                    ICVLookup pLookup = GetLookup(_snapArg);

                    if (pLookup == null)
                    {
                        MyThrow(new CVFormulaInvalidLookupException(pForm.Position, ecv_InvalidLookupReason.SyntaxError, ""), ErrList);
                    }
                    if (pLookup.Type != ecv_LookupType.Assumption && pLookup.Type != ecv_LookupType.Indicator)
                    {
                        MyThrow(new CVFormulaLookupTargetException(pForm.Position, "constant, assumption, or indicator"), ErrList);
                    }
                }
            }
            #endregion

            #region Verify Search Distance
            if (_Operands.Count > _searchDistanceArg)
            {
                ICVFormula pForm = null;
                pForm = GetOperand(_searchDistanceArg);

                // The search distance follows the same rules as the snap tolerance.
                if ((pForm.ReturnType & ecv_FormulaReturnType.Number) != ecv_FormulaReturnType.Number)
                {
                    MyThrow(new CVFormulaArgumentTypeException(pForm.Position, OperatorName, _searchDistanceArg, pForm.ReturnType, ecv_FormulaReturnType.Number), ErrList);
                    return;
                }
                else if (pForm is CVOpLookup)
                {
                    ICVLookup pLookup = GetLookup(_searchDistanceArg);

                    if (pLookup == null)
                    {
                        MyThrow(new CVFormulaInvalidLookupException(pForm.Position, ecv_InvalidLookupReason.SyntaxError, ""), ErrList);
                    }
                    if (pLookup.Type != ecv_LookupType.Assumption && pLookup.Type != ecv_LookupType.Indicator)
                    {
                        MyThrow(new CVFormulaLookupTargetException(pForm.Position, "constant, assumption, or indicator"), ErrList);
                    }
                }
            }
            #endregion
        }
        #endregion
    }
}
