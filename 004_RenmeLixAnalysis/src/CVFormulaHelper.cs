/*
 * Provides static helpers that formula evaluation uses to turn formulas into ArcGIS query filters,
 * cursors and feature indexes, to run a geoprocessing intersect, to extract raster cells, to parse
 * and resolve lookup strings, and to measure geometries and name their units. Selection formulas
 * go through CVFormulaInfo to become query filters. CombineFilters merges those with caller
 * filters, and QueryDataSet reports through bSelect whether the caller must still evaluate the
 * formula row by row. Lookup text goes through GetLookupStrings to get canonical names and then
 * through ParseLookup to get a typed ICVLookup; GetLookup executes a lookup operator so that it
 * returns that object. Many methods catch every exception and return null, an empty string or
 * nothing, so callers must check results instead of relying on exceptions.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Windows.Forms;
using System.Drawing;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;

using ESRI.ArcGIS.DataSourcesGDB;
using ESRI.ArcGIS.DataSourcesRaster;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Geoprocessing;
using ESRI.ArcGIS.Geoprocessor;
using ESRI.ArcGIS.SpatialAnalyst;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;

using RenmeLix.Utility;

namespace RenmeLix.Analysis
{
    /// <summary>
    /// Holds no fields and only static members, so calls can come in any order; per-row state is
    /// passed through formula local variables such as "__scenario", "__layer" and "__currentrow"
    /// rather than stored here.
    /// </summary>
    public class CVFormulaHelper
    {
        /// Force a simplify operation to deal with self-intersecting areal geometries
        /// that may result from certain spatial operations
        public static IGeometry Simplify(IGeometry geom)
        {
            // Only geometries that implement ITopologicalOperator2 are touched; any other geometry
            // is returned unchanged. Setting IsKnownSimple to false before Simplify makes the
            // operation rework the geometry instead of trusting a cached "simple" flag. The same
            // object is modified and returned.
            if (geom is ITopologicalOperator2)
            {
                ((ITopologicalOperator2)geom).IsKnownSimple = false;
                ((ITopologicalOperator)geom).Simplify();
            }
            return geom;
        }

        #region  Functions for Spatial Operations

        // check whether all lookups use the target layer
        // if they do not, the lookup store the wrong feature in the local variable
        // we do not have an adequate mechanism for caching relevant lookups in the beginning
        internal static bool AllLookupLayersMatchTarget(ICVFormula searchFormula, ICVLayer targetLayer)
        {
            // Walks the operand tree depth first. Each CVOpLookup operand is resolved by executing
            // it through GetLookup, and the first layer that is not the same object as targetLayer
            // returns false. Other operands are searched only if they are formulas themselves. A
            // formula with no operands, or with no lookups anywhere, yields true.
            for (int i = 0; i < searchFormula.Operands.Count; i++)
            {
                if (searchFormula.Operands[i] is CVOpLookup)
                {
                    // The comparison is by reference between layer objects, so a different
                    // ICVLayer instance for the same data counts as a mismatch.
                    if (GetLookup((ICVFormula)searchFormula.Operands[i]).GetLayer() != targetLayer)
                        return false;
                }
                else
                {
                    ICVFormula f = searchFormula.Operands[i] as ICVFormula;
                    if (f != null && !AllLookupLayersMatchTarget(f, targetLayer))
                        return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Returns the OIDs of target rows that pass the selection, an empty array when none pass,
        /// or null when the set could not be worked out. Null comes back for a null selection, for
        /// a selection whose lookups refer to another layer, when no usable where clause exists and
        /// the layer has 2000 or more rows, and on any exception. The database where clause is
        /// tried first; direct evaluation of the formula per feature is the fallback.
        /// </summary>
        public static int[] GetTargetOIDsThatPassSelection(ICVLayer targetLayer, string scenarioName, ICVFormula selectionFormula)
        {
            try
            {
                // Per-feature evaluation below stores only the target feature in local variables,
                // so a lookup on any other layer could not be answered; such selections are
                // rejected up front.
                if (selectionFormula != null && AllLookupLayersMatchTarget(selectionFormula, targetLayer))
                {
                    IFeatureCursor fc = null;
                    // An empty where clause means the formula cannot be expressed in SQL; fc then
                    // stays null and control drops to the evaluation fallback.
                    string whereClause = CVFormulaInfo.CreateWhereClause(selectionFormula);
                    if (!string.IsNullOrEmpty(whereClause))
                    {
                        IQueryFilter qf = new QueryFilterClass();
                        qf.WhereClause = whereClause;
                        try
                        {
                            // A failing query, for example one whose SQL the data source rejects,
                            // is swallowed so that the fallback path can still run.
                            fc = (IFeatureCursor)ArcHelper.QueryDataset(targetLayer.GetArcLayer(scenarioName), qf, true);
                        }
                        catch (Exception)
                        {
                            fc = null;
                        }
                    }
                    ArrayList selectionOIDs = new ArrayList();

                    if (fc != null)
                    {
                        IFeature f = fc.NextFeature();
                        while (f != null)
                        {
                            selectionOIDs.Add(f.OID);
                            f = fc.NextFeature();
                        }
                        Marshal.ReleaseComObject(fc);
                        // The ArrayList holds boxed ints; ToArray with typeof(int) produces a
                        // typed int[] for the caller.
                        return (int[])selectionOIDs.ToArray(typeof(int));
                    }
                    else if (((ITable)targetLayer.GetArcLayer(scenarioName)).RowCount(null) < 2000)
                    {
                        fc = (IFeatureCursor)ArcHelper.QueryDataset(targetLayer.GetArcLayer(scenarioName), true);
                        IFeature f = fc.NextFeature();
                        while (f != null)
                        {
                            // The formula reads the current feature from two local variables, both
                            // set before Execute. The layer key is "__layer" plus the lowercased
                            // layer name, so a layer named "Parcels" uses "__layerparcels".
                            selectionFormula.SetLocalVariable("__layer" + targetLayer.Name.ToLower(), f);
                            selectionFormula.SetLocalVariable("__currentrow", f);
                            // The formula result is coerced with Convert.ToBoolean, so a numeric
                            // result of 0 counts as not selected and any other number as selected.
                            if (Convert.ToBoolean(selectionFormula.Execute()))
                                selectionOIDs.Add(f.OID);
                            f = fc.NextFeature();
                        }
                        Marshal.ReleaseComObject(fc);
                        // Both variables are cleared after the loop so that later executions of
                        // the same formula do not pick up the last feature read here.
                        selectionFormula.SetLocalVariable("__layer" + targetLayer.Name.ToLower(), null);
                        selectionFormula.SetLocalVariable("__currentrow", null);
                        return (int[])selectionOIDs.ToArray(typeof(int));
                    }
                }
            }
            catch (Exception)
            {
            }
            return null;
        }

        ///<summary>
        ///<para>Create a feature index query of the (cached) targetLayer with the extent of the hostLayer.</para>
        /// </summary>
        public static IIndexQuery2 CreateFeatureIndexQuery(ICVLayer hostLayer, ICVLayer targetLayer, string scenarioName, int[] selectionOIDs)
        {
            // Builds an in-memory spatial index of target features, projected into the host's
            // spatial reference and limited to the host's extent, so that later queries with host
            // geometries can find nearby targets. With explicit OIDs only those features are
            // indexed; with no OIDs a dynamic layer is indexed through its scenario cursor, and a
            // static layer through the feature class itself. Any failure returns null.
            try
            {
                IFeatureLayer hostFeatLayer = hostLayer.GetArcLayer() as IFeatureLayer;
                IFeatureLayer featLayer = targetLayer.GetArcLayer() as IFeatureLayer;
                if (featLayer == null || hostFeatLayer == null)
                    return null;

                IFeatureClass fc = featLayer.FeatureClass;
                IGeoDataset gd = (IGeoDataset)fc;

                IGeoDataset hostgd = (IGeoDataset)hostFeatLayer.FeatureClass;

                IFeatureIndex2 featIndex = new FeatureIndexClass();
                featIndex.FeatureClass = featLayer.FeatureClass;
                // The output spatial reference is attached to the target's shape field so that
                // indexed shapes come back in the host's coordinates and can be compared directly
                // with host geometries.
                featIndex.set_OutputSpatialReference(fc.ShapeFieldName, hostgd.SpatialReference);
                IFeatureCursor targetCursor = null;
                try
                {
                    if (selectionOIDs == null)
                    {
                        if (targetLayer.IsDynamic)
                            targetCursor = (IFeatureCursor)ArcHelper.QueryDataset(targetLayer.GetArcLayer(scenarioName), true);
                    }
                    else
                    {
                        IGeoDatabaseBridge2 gdbBridge2 = new GeoDatabaseHelperClass();
                        // GeoDatabaseHelper fetches exactly the features whose OIDs are listed,
                        // which is how a prior GetTargetOIDsThatPassSelection result narrows the
                        // index.
                        targetCursor = gdbBridge2.GetFeatures(fc, ref selectionOIDs, true);
                    }
                }
                catch (Exception)
                {
                    // If the cursor cannot be created, the index is built from the whole feature
                    // class instead of failing.
                    targetCursor = null;
                }
                if (targetCursor != null)
                    featIndex.FeatureCursor = targetCursor;
                // Only target features within the host extent are indexed; targets lying entirely
                // outside it will not be found by index queries.
                featIndex.Index(null, hostgd.Extent); //build the index based on the hostlayer
                if (targetCursor != null)
                    Marshal.ReleaseComObject(targetCursor);
                return (IIndexQuery2)featIndex;
            }
            catch (Exception)
            {
                return null;
            }
        }

        ///<summary>
        ///<para>Create a feature index query of the target layer with the extent of the hostLayer.</para>
        /// </summary>
        public static IIndexQuery2 CreateFeatureIndexQuery(ICVLayer hostLayer, ICVLayer targetLayer, ICVScenario scenario, ICVFormula SelectionFormula)
        {
            // Like the OID overload, but the indexed rows come from QueryDataSet with the
            // selection formula, and the index covers the union of target and host extents instead
            // of the host extent alone. If QueryDataSet returns null and the layer is dynamic, a
            // plain scenario cursor is used. Any exception, including one from QueryDataSet,
            // returns null.
            try
            {
                IFeatureLayer featLayer = targetLayer.GetArcLayer() as IFeatureLayer;
                IFeatureLayer hostFeatLayer = hostLayer.GetArcLayer() as IFeatureLayer;
                if (featLayer == null || hostFeatLayer == null)
                    return null;

                IGeoDataset gd = (IGeoDataset)featLayer.FeatureClass;
                IGeoDataset hostgd = (IGeoDataset)hostFeatLayer.FeatureClass;

                IFeatureIndex2 featIndex = new FeatureIndexClass();
                featIndex.FeatureClass = featLayer.FeatureClass;
                featIndex.set_OutputSpatialReference(hostFeatLayer.FeatureClass.ShapeFieldName, hostgd.SpatialReference);
                bool bSelect = true;
                // QueryDataSet reads scenario.Name, so scenario must be non-null here. The bSelect
                // value it writes is not consulted; the index holds whatever rows the cursor
                // yields.
                IFeatureCursor targetCursor = QueryDataSet(targetLayer, null, SelectionFormula, scenario, ref bSelect) as IFeatureCursor;
                try
                {
                    if (targetCursor == null && targetLayer.IsDynamic)
                        targetCursor = (IFeatureCursor)ArcHelper.QueryDataset(targetLayer.GetArcLayer(scenario.Name), true);
                }
                catch (Exception)
                {
                    targetCursor = null;
                }
                if (targetCursor != null)
                    featIndex.FeatureCursor = targetCursor;

                // The search envelope covers both layers so that targets outside the host extent
                // but within reach of it are still indexed.
                IEnvelope searchEnv = gd.Extent.Envelope;
                searchEnv.Union(hostgd.Extent.Envelope);
                // A degenerate envelope, such as a single point or points along one horizontal
                // line, has zero width or height. Scaling a zero dimension by any ratio leaves it
                // zero, so a fixed amount of 10 map units is used instead.
                if (searchEnv.Width == 0.0 || searchEnv.Height == 0.0)
                {
                    searchEnv.Expand(10.0, 10.0, false);
                }
                else
                {
                    // Otherwise the envelope grows by a ratio about its center, e.g. a 1000 by 400
                    // envelope becomes 1100 by 440.
                    searchEnv.Expand(1.1, 1.1, true);
                }
                featIndex.Index(null, searchEnv);
                if (targetCursor != null)
                    Marshal.ReleaseComObject(targetCursor);
                return (IIndexQuery2)featIndex;
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// Runs the geoprocessing Intersect tool on the stored sources of two layers, writes the
        /// result into the default file-geodatabase scratch workspace, and returns the output as a
        /// feature class. It returns null when the tool does not succeed or anything throws.
        /// </summary>
        public static IFeatureClass IntersectFeatureClasses(ICVLayer layer1, ICVLayer layer2, string scenarioName)
        {
            IFeatureClass fClass = null;
            try
            {
                ESRI.ArcGIS.AnalysisTools.Intersect intersect = new ESRI.ArcGIS.AnalysisTools.Intersect();

                // Each input path is the dataset source path, then the feature dataset name if
                // there is one, then the class name, with ".shp" added for shapefile workspaces;
                // e.g. source S, feature dataset F and class C give "S\F\C", or "S\F\C.shp" for a
                // shapefile.
                string pname1 = layer1.Dataset.SourcePath;
                string fdsname = layer1.Dataset.DatasetProps.FDSName;
                if (fdsname != "")
                    pname1 += "\\" + fdsname;
                pname1 += "\\" + layer1.Dataset.DatasetProps.ClassName;
                if (layer1.Dataset.DatasetProps.WorkspaceProperties.Type == ecv_WorkspaceType.Shapefile)
                    pname1 += ".shp";

                string pname2 = layer2.Dataset.SourcePath;
                fdsname = layer2.Dataset.DatasetProps.FDSName;
                if (fdsname != "")
                    pname2 += "\\" + fdsname;
                pname2 += "\\" + layer2.Dataset.DatasetProps.ClassName;
                if (layer2.Dataset.DatasetProps.WorkspaceProperties.Type == ecv_WorkspaceType.Shapefile)
                    pname2 += ".shp";

                // Intersect takes a multivalue input: each path is quoted in single quotes and the
                // two are separated by a semicolon.
                intersect.in_features = "'" + pname1 + "';'" + pname2 + "'";

                //Name output based on input layer names
                string outname = "";
                string tname = "";
                // The output name uses at most 10 characters of each layer name, e.g.
                // "LandUseParcels" and "Zones" give "LandUsePar_INT_Zones"; ValidateTableName then
                // adjusts it to a name the scratch workspace accepts.
                if (layer1.Name.Length > 10)
                    tname = layer1.Name.Substring(0, 10);
                else
                    tname = layer1.Name;
                outname = tname + "_INT_";
                if (layer2.Name.Length > 10)
                    tname = layer2.Name.Substring(0, 10);
                else
                    tname = layer2.Name;
                outname += tname;
                Geoprocessor gp = new Geoprocessor();
                
                FileGDBScratchWorkspaceFactory scratchWsFact = new FileGDBScratchWorkspaceFactory();
                IWorkspace scratchWs = scratchWsFact.DefaultScratchWorkspace;
                outname = gp.ValidateTableName(outname, scratchWs.PathName);
                intersect.out_feature_class = scratchWs.PathName + "\\" + outname;

                // Overwrite is on, so repeating the intersect with the same two layer names
                // replaces the earlier output instead of failing on an existing name.
                gp.AddOutputsToMap = false;
                gp.OverwriteOutput = true;
                IGeoProcessorResult gpresult = (IGeoProcessorResult)gp.Execute(intersect, null);
                // Tool messages go only to debug output; they are not reported to the caller.
                for (int i = 0; i < gp.MessageCount - 1; i++)
                    System.Diagnostics.Debug.Print(gp.GetMessage(i));

                //convert Gp table to feature class
                IGPUtilities gputil = new GPUtilities();
                // A failed or missing result leaves fClass null; DecodeFeatureLayer turns the
                // tool's output value into the feature class returned.
                if (gpresult != null && gpresult.Status == esriJobStatus.esriJobSucceeded)
                {
                    IQueryFilter outputFilter;
                    gputil.DecodeFeatureLayer(gpresult.GetOutput(0), out fClass, out outputFilter);
                }
                // The GPUtilities object is released on the success path; an exception above skips
                // this release.
                gputil.ReleaseInternals();
                Marshal.ReleaseComObject(gputil);
            }
            catch (Exception)
            {
                fClass = null;
            }
            return fClass;
        }

        ///<summary>
        /// Attempts to add the data from the specified ICVLayer to the current Spatial Cache.
        /// If the specified layer is already in the cache the function returns quickly.
        /// This method requires an active ArcGIS Editor session.
        /// </summary>
        ///<param name="layer">RenmeLix dataset layer</param>
        public static void AddCVLayerToSpatialCache(ICVLayer layer)
        {
            // Grows the workspace spatial cache so that it covers this layer's extent. Non-feature
            // layers return at once. Nothing is done when the cache is full or already contains
            // the layer extent. Every exception is swallowed, including the null dereference that
            // occurs when the workspace does not implement ISpatialCacheManager2.
            IFeatureLayer fLayer = layer.GetArcLayer() as IFeatureLayer;
            if (fLayer == null)
                return;
            try
            {
                IDataset ds = fLayer.FeatureClass as IDataset;
                ISpatialCacheManager2 cacheMgr = ds.Workspace as ISpatialCacheManager2;
                if (!cacheMgr.CacheIsFull)
                {
                    IGeoDataset geoDataset = ds as IGeoDataset;
                    IEnvelope extent = cacheMgr.CacheExtent;
                    IEnvelope layerExtent = geoDataset.Extent.Envelope;
                    // An empty cache is filled with just this layer's extent.
                    if (extent == null || extent.IsEmpty)
                        cacheMgr.FillCache(layerExtent);
                    else
                    {
                        IRelationalOperator relOp = extent as IRelationalOperator;
                        // When the cache does not contain the layer, it is refilled with the union
                        // of both extents, e.g. a cache over x 0..100 and a layer over x 50..150
                        // give a refill over x 0..150, so layers cached earlier stay covered.
                        if (!relOp.Contains(layerExtent))
                        {
                            extent = extent.Envelope;
                            extent.Union(layerExtent);
                            cacheMgr.FillCache(extent);
                        }
                    }
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// For the specified formula and all formulas and operators that are operands,
        /// call GetTemporaryVariables and store those in an ArrayList.
        /// </summary>
        public static System.Collections.ArrayList GetFormulaTemporaryVariables(ICVFormula formula, bool removeVariable)
        {
            // Collects temporary variables depth first: the formula's own come first, then each
            // operand's in operand order. Duplicates are kept, and the result is never null, only
            // empty. The foreach casts every operand to ICVFormula, so an operand that is not a
            // formula throws InvalidCastException.
            ArrayList temporaryVars = null;
            ArrayList retval = new ArrayList();

            temporaryVars = formula.GetTemporaryVariables(removeVariable);
            if ((temporaryVars != null) && (temporaryVars.Count > 0))
                retval.AddRange(temporaryVars);

            foreach (ICVFormula operand in formula.Operands)
            {
                temporaryVars = GetFormulaTemporaryVariables(operand, removeVariable);
                if ((temporaryVars != null) && (temporaryVars.Count > 0))
                    retval.AddRange(temporaryVars);
            }
            return retval;
        }

        /// Create a spatial filter (if formula has either "Near" or "Distance" in a Lookup*SearchFormula or uses INTERSECTS etc) 
        /// or a query filter from the CVFormula, based on the containing spatial operator if any.
        public static ISpatialFilter CreateQueryFilter(ICVLayer layer, ICVFormula SelectionFormula)
        {
            // Reads the scenario from the formula's "__scenario" local variable. Dynamic layers
            // get a filter built for that scenario's name, so the variable must be set for them;
            // static layers ignore it. The result is cast directly to ISpatialFilter, so a plain
            // IQueryFilter result throws InvalidCastException, while a null result stays null.
            ICVScenario scenario = null;
            IQueryFilter qf = null;
            scenario = (ICVScenario)SelectionFormula.GetLocalVariable("__scenario", true);
            if (layer.IsDynamic)
                qf = CVFormulaInfo.CreateQueryFilter(SelectionFormula, scenario.Name);
            else
                qf = CVFormulaInfo.CreateQueryFilter(SelectionFormula);

            return (ISpatialFilter)qf;
        }

        /// <summary>
        /// Builds an intersects filter whose geometry covers the search layer's features, so that
        /// candidates can be fetched in one spatial query. Small layers contribute a bag of every
        /// matching shape; layers with more than maxNumFeatures rows contribute only their extent
        /// envelope, which usedExtent reports. Returns null if there is no lookup, no layer, no
        /// feature layer or no matching feature, or on any error. The finally block runs GC.Collect
        /// on every exit, including the early returns inside the try.
        /// </summary>
        public static IQueryFilter CreateSpatialSearchFilter(CVSpatialOverlapAggregateFormula searchFormula, int maxNumFeatures, out bool usedExtent)
        {
            ISpatialFilter retValue = null;

            usedExtent = false;
            try
            {
                string sScenarioName = "";
                ICVFormula spatialFormula = searchFormula;

                ICVLookup lookupSearch = searchFormula.GetLookupLayer();
                if (lookupSearch == null) return null;
                ICVLayer lookupSearchLayer = lookupSearch.GetLayer();
                if (lookupSearchLayer == null) return null;

                //Set scenario for search layer
                if (lookupSearch.ScenarioSpecified && searchFormula.Analysis.Scenarios.Contains(lookupSearch.ScenarioName))
                {
                    sScenarioName = lookupSearch.ScenarioName;
                }
                else
                {
                    sScenarioName = ((ICVScenario)searchFormula.GetLocalVariable("__scenario", true)).Name;
                }
                object searchArcLayerObj = lookupSearchLayer.GetArcLayer(sScenarioName);

                IFeatureLayer featLayer = searchArcLayerObj as IFeatureLayer;
                IGeometry searchGeometry = null;
                if (featLayer != null)
                {
                    IQueryFilter qfSearch = null;

                    //for dynamic (child) layers without a where clause for this scenario, add scenarioid = qf
                    if (lookupSearchLayer.IsDynamic && !lookupSearchLayer.IsLinked && lookupSearchLayer.Attributes.GetByFieldName(AnalysisWorkspace.ScenarioFieldName) != null)
                    {
                        qfSearch = new QueryFilterClass();
                        qfSearch.WhereClause = AnalysisWorkspace.GetScenarioDefinition(sScenarioName);
                    }

                    // also create a filter for the selection if it uses only lookups 
                    // those that refer to another layer would not work here
                    ICVFormula selection = searchFormula.GetSelectionFormula();
                    IQueryFilter selectionFilter = null;
                    if (selection != null)
                    {
                        // The selection is pushed down only when every lookup in it targets the
                        // search layer, since a lookup on another layer cannot be turned into a
                        // where clause here.
                        if (AllLookupLayersMatchTarget(selection, lookupSearchLayer))
                            selectionFilter = CVFormulaInfo.CreateQueryFilter(selection);
                    }
                    bool success = false;
                    // When neither filter exists, CombineFilters returns a new empty QueryFilter,
                    // so qfSearch is never null afterwards. The success flag is not used here.
                    qfSearch = CombineFilters(qfSearch, selectionFilter, ref success);

                    try
                    {
                        //Test the number of features
                        if (featLayer.FeatureClass.FeatureCount(qfSearch) > maxNumFeatures)
                        {
                            // The envelope is the extent of the whole layer, not only of the rows
                            // that pass qfSearch.
                            searchGeometry = ((IGeoDataset)featLayer).Extent.Envelope;
                            usedExtent = true;
                        }
                    }
                    catch (Exception)
                    {
                        searchGeometry = null;
                    }
                    if (searchGeometry == null)
                    {
                        //Union geometry of the whole search layer
                        ICursor landUseCursor = null;
                        try
                        {
                            landUseCursor = ArcHelper.QueryDataset(searchArcLayerObj, qfSearch, true);
                            // Copies of every matching shape are gathered in a geometry bag, which
                            // the spatial filter below accepts as one query geometry.
                            IGeometryCollection landUseCollection = new GeometryBagClass();
                            object Missing1 = Type.Missing;
                            IFeature feature = (IFeature)landUseCursor.NextRow();
                            while (feature != null)
                            {
                                landUseCollection.AddGeometry(feature.ShapeCopy, ref Missing1, ref Missing1);
                                feature = (IFeature)landUseCursor.NextRow();
                            }
                            // With no matching features searchGeometry stays null, so the method
                            // returns null instead of a filter with an empty geometry.
                            if (landUseCollection.GeometryCount > 0)
                                searchGeometry = (IGeometry)landUseCollection;
                            usedExtent = false;
                        }
                        catch (Exception)
                        {
                        }
                        finally
                        {
                            if (landUseCursor != null)
                                Marshal.ReleaseComObject(landUseCursor);
                        }
                    }

                    if (searchGeometry != null)
                    {
                        // Starting from the formula's own filter keeps any where clause it
                        // produced. Geometry, the search layer's shape field and the intersects
                        // relation are then set on top of it, replacing whatever relation the
                        // formula gave.
                        retValue = CVFormulaInfo.CreateQueryFilter(spatialFormula, sScenarioName) as ISpatialFilter;
                        if (retValue == null)
                            retValue = new SpatialFilterClass();
                        retValue.Geometry = searchGeometry;
                        retValue.GeometryField = featLayer.FeatureClass.ShapeFieldName;
                        retValue.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects;
                    }
                    else
                    {
                        retValue = null;
                    }
                }
                else
                {
                    return null;
                }
            }
            catch
            {
                retValue = null;
            }
            finally
            {
                GC.Collect();
            }
            return retValue;
        }

        /// <summary>
        /// Always asks for a search cursor rather than an update cursor.
        /// </summary>
        public static ICursor QueryDataSet(ICVLayer layer, IQueryFilter qf, ICVFormula SelectionFormula, ICVScenario scenario, ref bool bSelect)
        {
            return QueryDataSet(layer, qf, SelectionFormula, scenario, true, ref bSelect);
        }

        /// <summary>
        /// Query a dataset with the specified criteria. If the specified scenario does not exist
        /// or is not a child of the base scenario, the dataset cursor for the base scenario will
        /// be returned.
        /// </summary>
        public static ICursor QueryDataSet(ICVLayer layer, IQueryFilter qf, ICVFormula SelectionFormula, ICVScenario scenario, bool searchCursor, ref bool bSelect)
        {
            // The bSelect contract: false means the returned rows already satisfy
            // SelectionFormula; true means the cursor may hold extra rows and the caller must
            // evaluate the formula on each one. A null formula queries with qf alone. A selection
            // that cannot become a filter or that clashes spatially with qf sets true. A fully
            // expressible selection sets false. When the query fails, the method falls back to an
            // unfiltered cursor with true.
            IQueryFilter selQF = null;
            IQueryFilter qfNew = null;
            bool success = true;

            if (SelectionFormula == null)
            {
                // no selection - just do the regular query
                bSelect = false;
                if (searchCursor)
                    return ArcHelper.QueryDataset(layer.GetArcLayer(scenario.Name), qf, true);
                else
                    return ArcHelper.UpdateDataset(layer.GetArcLayer(scenario.Name), qf, scenario.Name, true);
            }
            else
            {
                // CreateQueryFilter returns null for selections that cannot be expressed as a
                // filter, such as an iif expression.
                selQF = CVFormulaInfo.CreateQueryFilter(SelectionFormula);
                // Filters are combined before the null check; with selQF null, qfNew is qf itself,
                // or a new empty filter when qf is also null.
                qfNew = CombineFilters(qf, selQF, ref success);
                // selection is not a spatial filter and not empty
                // e.g. selection is "iif(value=0, true, false)"
                if (selQF == null)
                {
                    bSelect = true;   // we will need to evaluate the formula

                    //Exception: Ok, if selection formula is "WHERE x IS SELECTED" and selection already exists, 
                    //just use existing selection set for this layer and scenario.
                    if (SelectionFormula is CVOpWhere && SelectionFormula.Operands.Count == 1 &&
                            SelectionFormula.Operands[0] is CVOpIsSelected)
                    {
                        string sScenarioName;
                        if (layer.IsLinked)
                            sScenarioName = "";
                        else
                            sScenarioName = scenario.Name;

                        object arcLayer = layer.GetArcLayer(sScenarioName);
                        ISelectionSet selSet = null;
                        if (arcLayer is IFeatureLayer)
                            selSet = ((IFeatureSelection)arcLayer).SelectionSet;
                        else if (arcLayer is IStandaloneTable)
                            selSet = ((ITableSelection)arcLayer).SelectionSet;

                        // If the arc layer is neither a feature layer nor a standalone table, or
                        // it has no selection set, the code falls through to the general query
                        // with bSelect still true.
                        if (selSet != null)
                        {
                            ICursor cursor = null;
                            if (searchCursor)
                                selSet.Search(qfNew, true, out cursor);
                            else
                                ((ISelectionSet2)selSet).Update(qfNew, true, out cursor);

                            // The selection set already is the answer, so the formula is not
                            // re-evaluated; an empty selection set yields a cursor with no rows.
                            bSelect = false;  //if an empty selection set, return no rows
                            return cursor;
                        }
                    }
                }
                else if (!success)
                {
                    // success is false when both filters are spatial with defined relations; the
                    // combined filter then keeps only the first geometry, so the formula has to be
                    // re-evaluated on each row.
                    bSelect = true;   // we will need to evaluate the formula
                }
                else
                {
                    bSelect = false;   // selection formula has no extra criteria (significance at this level?)
                }
            }

            try
            {
                if (searchCursor)
                    return ArcHelper.QueryDataset(layer.GetArcLayer(scenario.Name), qfNew, true);
                else
                    return ArcHelper.UpdateDataset(layer.GetArcLayer(scenario.Name), qfNew, scenario.Name, true);
            }
            catch (Exception)
            {
                // When the filtered query fails, an unfiltered cursor is returned and bSelect is
                // forced to true so that the caller applies the selection itself.
                bSelect = true;
                if (searchCursor)
                    return ArcHelper.QueryDataset(layer.GetArcLayer(scenario.Name), true);
                else
                    return ArcHelper.UpdateDataset(layer.GetArcLayer(scenario.Name), scenario.Name, true);
            }
        }

        /// <summary>
        /// Query an IGeometry dataset with the specified criteria. If the selection criterion is not a simple
        /// operator such as WHERE TYPE_CODE=4001 it will return all rows and tell the caller that the selection
        /// formula must be evaluated.
        /// </summary>
        public static ICursor QueryDataSet(IFeatureClass featureCls, IQueryFilter qf, ICVFormula SelectionFormula, ICVScenario scenario, ref bool bSelect)
        {
            // Same bSelect contract as the layer overload, working directly on a feature class. It
            // has no "IS SELECTED" shortcut and always returns a search cursor.
            IQueryFilter selQF = null;
            IQueryFilter qfNew = null;
            bool success = true;

            if (SelectionFormula == null)
            {
                // no selection - just do the regular query
                bSelect = false;
                return ArcHelper.QueryDataset(featureCls, qf, true);
            }
            else
            {
                selQF = CVFormulaInfo.CreateQueryFilter(SelectionFormula);
                qfNew = CombineFilters(qf, selQF, ref success);
                // selection is not a spatial filter and not empty
                // e.g. selection is "iif(value=0, true, false)"
                if (selQF == null)
                {
                    bSelect = true;   // we will need to evaluate the formula
                }
                 else if (!success)
                {
                    bSelect = true;   // we will need to evaluate the formula
                }
                else
                {
                   bSelect = false;   // selection formula has no extra criteria (significance at this level?)
                }
            }

            try
            {
                return ArcHelper.QueryDataset(featureCls, qfNew, true);
            }
            catch (Exception)
            {
                bSelect = true;
                return ArcHelper.QueryDataset(featureCls, true);
            }
        }

        /// <summary>
        /// Merges two filters into one. When one input is null the other is returned as the same
        /// object, not a copy, so later changes to the result also change that input. When both are
        /// null a new empty QueryFilter is returned. When both are present a new filter is built:
        /// spatial if either input is spatial, with where clauses joined by AND. success becomes
        /// false only when two spatial filters both have defined relations and cannot be merged.
        /// </summary>
        public static IQueryFilter CombineFilters(IQueryFilter qf1, IQueryFilter qf2, ref bool success)
        {
            IQueryFilter qfNew = null;
            success = true;

            if (qf1 == null && qf2 == null)
            {
                qfNew = new QueryFilterClass();
            }
            else if (qf1 == null)
            {
                qfNew = qf2;
            }
            else if (qf2 == null)
            {
                qfNew = qf1;
            }
            else
            {
                if (qf1 is ISpatialFilter && qf2 is ISpatialFilter)
                {
                    ISpatialFilter sfTake = null;
                    ISpatialFilter sf1 = null;
                    ISpatialFilter sf2 = null;

                    // when we combine two filters that are both spatial, we need
                    // to figure out whether they are compatible
                    // e.g. east of ([some polygon shape]) and within ([some polygon shape])
                    // is compatible and can be combined to be the more restrictive one
                    // however rel types such as near() and contains are not compatible
                    // and we will just run the second query completely separately from the
                    // first, and then intersect the results

                    sf1 = (ISpatialFilter)qf1;
                    sf2 = (ISpatialFilter)qf2;

                    // if one of the geometries is empty, use the other one
                    ISpatialFilter sfPolygon = new SpatialFilterClass();
                    qfNew = sfPolygon;
                    // An undefined relation marks a spatial filter with no real spatial part, so
                    // the other filter's geometry and relation are taken. When both are undefined,
                    // sf2 is taken.
                    if (sf1.SpatialRel == esriSpatialRelEnum.esriSpatialRelUndefined)
                    {
                        sfTake = sf2;
                    }
                    else if (sf2.SpatialRel == esriSpatialRelEnum.esriSpatialRelUndefined)
                    {
                        sfTake = sf1;
                    }
                    else
                    {
                        // Two defined relations, e.g. near and contains, cannot be reduced to one
                        // filter; sf1's geometry is still copied so that the result is a valid
                        // spatial filter, and callers re-evaluate the formula.
                        success = false;
                        sfTake = sf1;  // just pick one, we won't use the result
                    }
                    sfPolygon.Geometry = sfTake.Geometry;
                    sfPolygon.SpatialRel = sfTake.SpatialRel;
                }
                else if (qf1 is ISpatialFilter || qf2 is ISpatialFilter)
                {
                    //it doesn't matter too much; 
                    ISpatialFilter spatial;
                    ISpatialFilter newSpatial;
                    newSpatial = new SpatialFilterClass();
                    qfNew = newSpatial;
                    if (qf1 is ISpatialFilter)
                        spatial = (ISpatialFilter)qf1;
                    else
                        spatial = (ISpatialFilter)qf2;
                    // Only a spatial filter that has a geometry passes it on; the relation is
                    // copied in either case.
                    if (spatial.Geometry != null)
                    {
                        newSpatial.Geometry = spatial.Geometry;
                    }
                    newSpatial.SpatialRel = spatial.SpatialRel;
                }
                else
                {
                    qfNew = new QueryFilterClass();
                }
                if (qf1.WhereClause != "" && qf2.WhereClause != "")
                {
                    // Each clause is wrapped in parentheses so that OR inside either one keeps its
                    // meaning, e.g. "A=1 OR B=2" and "C>5" give "(A=1 OR B=2) AND (C>5)".
                    qfNew.WhereClause = String.Format("({0}) AND ({1})", qf1.WhereClause, qf2.WhereClause);
                }
                else if (qf1.WhereClause != "")
                {
                    qfNew.WhereClause = qf1.WhereClause;
                }
                else if (qf2.WhereClause != "")
                {
                    qfNew.WhereClause = qf2.WhereClause;
                }
            }
            return qfNew;
        }

        public static IRaster CutRaster(ICVLayer rasterLayer, IGeometry stencil, string sScenario)
        {
            // Extracts the raster cells that lie under a stencil geometry. An empty scenario name
            // uses the base layer. Polygons use polygon extraction; polylines, paths and rings
            // sample their vertices; single segments sample their midpoint; points and multipoints
            // sample their points. Each result is then clipped to the input raster's extent.
            // Geometry types not listed leave the result null.
            ILayer tLayer = null;
            IGeoDataset outputGeoDataset = null;
            IGeoDataset inputGeoDataset = null;
            RasterExtractionOpClass RasterExtractionOp = new RasterExtractionOpClass();
            RasterGeometryProcClass RasterGeoProc = new RasterGeometryProcClass();

            if (sScenario != "")
            {
                tLayer = (ILayer)rasterLayer.GetArcLayer(sScenario);
            }
            else
            {
                tLayer = (ILayer)rasterLayer.GetArcLayer();
            }

            inputGeoDataset = (IGeoDataset)((IRasterLayer)tLayer).Raster;

            switch (stencil.GeometryType)
            {
                case esriGeometryType.esriGeometryPolygon:
                    // Passing true keeps the cells inside the polygon.
                    outputGeoDataset = RasterExtractionOp.Polygon(inputGeoDataset, (IPolygon)stencil, true);
                    if (outputGeoDataset is IRasterBandCollection)
                    {
                        IRasterBand rasterband = null;
                        double[] bcolors = null;
                        // Only the first band is inspected for the empty-colormap case.
                        rasterband = ((IRasterBandCollection)outputGeoDataset).Bands.Next();
                        if (rasterband.Colormap != null)
                            bcolors = (double[])rasterband.Colormap.BlueValues;
                        // bcolors is only read when a colormap exists, so it is never dereferenced
                        // while null.
                        if (rasterband.Colormap != null && bcolors.Length == 0)
                        {
                            //empty table
                            IPointCollection tempPointCol = null;
                            IArea tempArea = null;
                            tempPointCol = new ESRI.ArcGIS.Geometry.MultipointClass();
                            tempArea = (IArea)stencil;
                            object Missing1 = Type.Missing;
                            object Missing2 = Type.Missing;
                            // For an empty colormap table, the polygon extraction is replaced by a
                            // single-point extraction at the polygon's centroid.
                            tempPointCol.AddPoint(tempArea.Centroid, ref Missing1, ref Missing2);
                            outputGeoDataset = RasterExtractionOp.Points(inputGeoDataset, tempPointCol, true);
                        }
                    }
                    RasterGeoProc.Clip(inputGeoDataset.Extent, (IRaster)outputGeoDataset);
                    break;
                case esriGeometryType.esriGeometryPolyline:
                case esriGeometryType.esriGeometryPath:
                case esriGeometryType.esriGeometryRing:
                    // A polyline's point collection is its vertices, so values are taken at the
                    // vertices only, not at every cell the line crosses.
                    IPointCollection pointCol = (IPointCollection)stencil;
                    outputGeoDataset = RasterExtractionOp.Points(inputGeoDataset, pointCol, true);
                    RasterGeoProc.Clip(inputGeoDataset.Extent, (IRaster)outputGeoDataset);
                    break;
                case esriGeometryType.esriGeometryLine:
                case esriGeometryType.esriGeometryCircularArc:
                case esriGeometryType.esriGeometryBezier3Curve:
                case esriGeometryType.esriGeometryEllipticArc:
                    pointCol = null;
                    MultipointClass pointCollection = new MultipointClass();
                    // Single segments are sampled at their own midpoint.
                    PointClass newpoint = new PointClass();
                    ((ICurve)stencil).QueryPoint(esriSegmentExtension.esriNoExtension, 0.5, true, newpoint);
                    pointCol = (IPointCollection)pointCollection;
                    object Missing4 = Type.Missing;
                    object Missing5 = Type.Missing;
                    pointCol.AddPoint(newpoint, ref Missing4, ref Missing5);
                    outputGeoDataset = RasterExtractionOp.Points(inputGeoDataset, pointCol, true);
                    RasterGeoProc.Clip(inputGeoDataset.Extent, (IRaster)outputGeoDataset);
                    break;
                case esriGeometryType.esriGeometryPoint:
                case esriGeometryType.esriGeometryMultipoint:
                    pointCol = null;
                    // Point extraction takes a point collection, so a single point is first
                    // wrapped in a multipoint.
                    if (stencil.GeometryType == esriGeometryType.esriGeometryPoint)
                    {
                        pointCol = (IPointCollection)new ESRI.ArcGIS.Geometry.MultipointClass();
                        object Missing1 = Type.Missing;
                        object Missing2 = Type.Missing;
                        pointCol.AddPoint((IPoint)stencil, ref Missing1, ref Missing2);
                    }
                    else
                    {
                        pointCol = (IPointCollection)stencil;
                    }

                    outputGeoDataset = RasterExtractionOp.Points(inputGeoDataset, pointCol, true);
                    RasterGeoProc.Clip(inputGeoDataset.Extent, (IRaster)outputGeoDataset);
                    break;
            }
            return (IRaster)outputGeoDataset;
        }

        /// <summary>
        /// return the size of a raster in pixels
        /// </summary>
        public static SizeF GetRasterSize(ICVLayer rasterLayer)
        {
            // Reads PixelWidth and PixelHeight from the raster's analysis properties and returns
            // them as the width and height of the SizeF. The layer must be a raster layer or the
            // cast throws.
            IRasterAnalysisProps pRaster = null;
            pRaster = (IRasterAnalysisProps)((IRasterLayer)rasterLayer.GetArcLayer()).Raster;
            return new SizeF((float)pRaster.PixelWidth, (float)pRaster.PixelHeight);
        }

        /// <summary>
        /// For a conversion value, find the corresponding factor
        /// </summary>
        public static double GetConversionFactor(string sConversion)
        {
            // The text is lowercased, then either passed whole as one conversion name or split at
            // the first " to " (with spaces on both sides) into from and to units. For example,
            // "Feet to Meters" becomes "feet" and "meters": the separator is at index 4, sFrom is
            // "feet", and the remainder starts at index 8.
            CVUnits conv = CVUnits.Instance;
            sConversion = sConversion.ToLower();

            if (sConversion.IndexOf(" to ") == -1)
                return conv.GetConversionFactor(sConversion);

            //else
            string sFrom = null;
            string sTo = null;

            sFrom = sConversion.Substring(0, sConversion.IndexOf(" to ")).Trim();
            sTo = sConversion.Substring(sFrom.Length + 4).Trim();
            return conv.GetConversionFactor(sFrom, sTo);
        }

        /// <summary>
        /// For a conversion value, determine if it is valid
        /// </summary>
        public static bool IsValidConversion(string sConversion)
        {
            // Uses the same parsing as GetConversionFactor, but asks CVUnits whether the
            // conversion exists instead of for its factor. Here both parts are trimmed after
            // splitting.
            CVUnits conv = CVUnits.Instance;
            sConversion = sConversion.ToLower();

            if (sConversion.IndexOf(" to ") == -1)
                return conv.IsValidConversion(sConversion);

            //else
            string sFrom = null;
            string sTo = null;

            sFrom = sConversion.Substring(0, sConversion.IndexOf(" to "));
            sTo = sConversion.Substring(sFrom.Length + 4);

            sFrom = sFrom.Trim();
            sTo = sTo.Trim();
            return conv.IsValidConversion(sFrom, sTo);
        }

        //verify that parent is a logical operator, IIf, or then or else
        public static void UIVerifyParent(
            CVFormula formula,
            CVFormulaErrorCollector ErrList)
        {
            // Climbs through Then and Else nodes to the formula above them. That formula must be
            // an IIf or an If, and it must be the root, with no parent of its own. When ErrList is
            // null the first failed rule throws; otherwise each failed rule adds an error and
            // checking continues, so both errors can be recorded. After a climb, errors carry the
            // position and operator name of the Then or Else node. The cast to CVFormula requires
            // the parent to be a CVFormula.
            if (formula.Parent != null)
            {
                if (formula.Parent is CVOpThen || formula.Parent is CVOpElse)
                {
                    UIVerifyParent((CVFormula)formula.Parent, ErrList);
                    return;
                }
                if (!(formula.Parent is CVOpIIf || formula.Parent is CVOpIf))
                {
                    if (ErrList == null)
                        throw new CVFormulaVerifyException(
                            formula.Position,
                            formula.OperatorName,
                            RenmeLix.Utility.CVResourceLoader.LoadErrorString("err_formula_invalidinputcontainer"));

                    ErrList.AddError(new CVFormulaVerifyException(
                            formula.Position,
                            formula.OperatorName,
                            RenmeLix.Utility.CVResourceLoader.LoadErrorString("err_formula_invalidinputcontainer")));
                }
                if (formula.Parent.Parent != null)
                {
                    if (ErrList == null)
                        throw new CVFormulaVerifyException(
                            formula.Position,
                            formula.OperatorName,
                            RenmeLix.Utility.CVResourceLoader.LoadErrorString("err_formula_invalidinputparentcontainer"));

                    ErrList.AddError(new CVFormulaVerifyException(
                            formula.Position,
                            formula.OperatorName,
                            RenmeLix.Utility.CVResourceLoader.LoadErrorString("err_formula_invalidinputparentcontainer")));
                }
            }
        }

        /// <summary>
        /// Parse a comma-delimited list of lookup elements
        /// </summary>
        /// <param name="analysis">The current analysis</param>
        /// <param name="sList">The comma-listed lookup types</param>
        /// <param name="sHostLayer">The host layer</param>
        /// <returns>ICVLookup object</returns>
        public static ICVLookup ParseLookup(
            ICVAnalysis analysis,
            string sList,
            string sHostLayer)
        {
            // Works in two stages: GetLookupStrings splits the text and restores canonical names,
            // then the list overload decides the lookup type and checks that the number of parts
            // fits it.
            List<string> list = GetLookupStrings(analysis, sList, sHostLayer);
            return ParseLookup(analysis, list, sHostLayer);
        }

        /// <summary>
        /// Parse a list of strings as returned by GetLookupStrings to find lookup elements
        /// </summary>
        /// <param name="analysis">The current analysis</param>
        /// <param name="list">The comma-listed lookup types</param>
        /// <param name="sHostLayer">The host layer</param>
        /// <returns>ICVLookup object</returns>
        public static ICVLookup ParseLookup(
            ICVAnalysis analysis,
            List<string> list,
            string sHostLayer)
        {
            // Chooses the lookup type from the first part, ignoring case, and accepts these
            // shapes: Assumption or Indicator with a name and optional scenario; Attribute with a
            // field on the host layer, or a layer and field, or a layer, field and scenario; Layer
            // with a layer name and optional scenario; and Conversion with exactly one conversion
            // text. Anything else, including an empty list or an unknown keyword, becomes an Error
            // lookup that keeps the list.
            ICVLookup lookup = null;

            if (list.Count < 1)
            {
                lookup = new CVLookup(analysis, list, ecv_LookupType.Error, "");
            }
            else if (Convert.ToString(list[0]).ToLower() == "assumption")
            {
                if (list.Count < 2 || list.Count > 3 ||
                    Convert.ToString(list[1]).Length == 0)
                {
                    lookup = new CVLookup(analysis, list, ecv_LookupType.Error, "", "");
                }
                else
                {
                    lookup = new CVLookup(analysis, list, ecv_LookupType.Assumption, Convert.ToString(list[1]));
                    if (list.Count > 2)
                        lookup.ScenarioName = Convert.ToString(list[2]);
                }
            }
            else if (Convert.ToString(list[0]).ToLower() == "attribute")
            {
                // The two-part Attribute form takes its layer from sHostLayer, which must be
                // non-empty and non-null; for example, ["Attribute","Area"] with host "Parcels"
                // refers to Area on Parcels.
                if (list.Count == 2 && sHostLayer.Length > 0 && Convert.ToString(list[1]).Length > 0)
                {
                    lookup = new CVLookup(analysis, list, ecv_LookupType.Attribute, Convert.ToString(list[1]), sHostLayer, false);
                }
                else if (list.Count == 3 && Convert.ToString(list[1]).Length > 0 && Convert.ToString(list[2]).Length > 0)
                {
                    // In the three-part form the field is the third part and the layer the second,
                    // e.g. ["Attribute","Parcels","Area"].
                    lookup = new CVLookup(analysis, list, ecv_LookupType.Attribute, Convert.ToString(list[2]), Convert.ToString(list[1]), true);
                }
                else if (list.Count == 4 && Convert.ToString(list[1]).Length > 0 && Convert.ToString(list[2]).Length > 0)
                {
                    lookup = new CVLookup(analysis, list, ecv_LookupType.Attribute, Convert.ToString(list[2]), Convert.ToString(list[1]), true);
                    lookup.ScenarioName = Convert.ToString(list[3]);
                }
                else
                {
                    lookup = new CVLookup(analysis, list, ecv_LookupType.Error, "", "");
                }
            }
            else if (Convert.ToString(list[0]).ToLower() == "indicator")
            {
                if (list.Count < 2 || list.Count > 3 ||
                    Convert.ToString(list[1]).Length == 0)
                {
                    lookup = new CVLookup(analysis, list, ecv_LookupType.Error, "", "");
                }
                else
                {
                    lookup = new CVLookup(analysis, list, ecv_LookupType.Indicator, Convert.ToString(list[1]));
                    if (list.Count > 2)
                        lookup.ScenarioName = Convert.ToString(list[2]);
                }
            }
            else if (Convert.ToString(list[0]).ToLower() == "layer")
            {
                if (list.Count < 2 || list.Count > 3 ||
                    Convert.ToString(list[1]).Length == 0)
                {
                    lookup = new CVLookup(analysis, list, ecv_LookupType.Error, "", "");
                }
                else
                {
                    // Layer lookups have no element name; the layer name comes from the second
                    // part.
                    lookup = new CVLookup(analysis, list, ecv_LookupType.Layer, "", Convert.ToString(list[1]), true);
                    if (list.Count > 2)
                        lookup.ScenarioName = Convert.ToString(list[2]);
                }
            }
            else if (Convert.ToString(list[0]).ToLower() == "conversion")
            {
                if (list.Count != 2 || Convert.ToString(list[1]).Length == 0)
                {
                    lookup = new CVLookup(analysis, list, ecv_LookupType.Error, "", "");
                }
                else
                {
                    lookup = new CVLookup(analysis, list, ecv_LookupType.Conversion, Convert.ToString(list[1]));
                }
            }
            else
            {
                lookup = new CVLookup(analysis, list, ecv_LookupType.Error, "");
            }
            return lookup;
        }

        /// <summary>
        /// Parse a comma-delimited list of lookup elements, which may have fully
        /// qualified names or names that include wildcards. This method returns a list
        /// of fully qualified names.
        /// </summary>
        /// <param name="analysis">The current analysis</param>
        /// <param name="sList">Comma-delimited list of lookup types</param>
        /// <param name="sHostLayer">The name of the host layer</param>
        /// <returns></returns>
        public static List<string> GetLookupStrings(
            ICVAnalysis analysis,
            string sList,
            string sHostLayer)
        {
            // Splits the text at ':' characters (not commas), then trims and lowercases each part.
            // Parts are then restored to canonical names by looking them up in the analysis by
            // position and lookup type. For example, "Attribute: Parcels : Area" becomes
            // ["Attribute", the layer's Name, the attribute's Name]. Names that cannot be resolved
            // keep their lowercased text, because every resolution error is swallowed. Empty input
            // gives an empty list.
            int i = 0;
            int j = 0;
            string s = null;
            string sType = null;
            List<string> list = new List<string>();
            bool bLastElem = false;

            ICVLayer layer = null;
            ICVAttribute attribute = null;

            i = 0;
            j = sList.IndexOf(":");
            if (sList.Length == 0)
                bLastElem = true;

            while (!bLastElem)
            {
                // For "a:b" the first pass takes "a" and moves i past the colon; the second pass
                // finds no more colons, takes "b" up to the end of the string and ends the loop.
                if (j == -1)
                {
                    bLastElem = true;
                    j = sList.Length;
                }

                s = sList.Substring(i, j - i).Trim().ToLower();
                if (!bLastElem)
                {
                    i = j + 1;
                    j = sList.IndexOf(":", i);
                }

                if (list.Count == 0)
                {
                    // Known keywords get the capitalization that the switch statements below and
                    // ParseLookup compare against. An unknown keyword stays lowercase, so no later
                    // part is resolved and ParseLookup returns an Error lookup.
                    switch (s.ToLower())
                    {
                        case "attribute":
                            s = "Attribute";
                            break;
                        case "layer":
                            s = "Layer";
                            break;
                        case "assumption":
                            s = "Assumption";
                            break;
                        case "indicator":
                            s = "Indicator";
                            break;
                        case "conversion":
                            s = "Conversion";
                            break;
                    }
                    sType = s;
                }
                else if (list.Count == 1)
                {
                    try
                    {
                        switch (sType)
                        {
                            case "Attribute":
                                // For Attribute, the second part is the field of the host layer
                                // when it is also the last part; otherwise it names a layer.
                                // "shape" is mapped to "Shape" without consulting any layer, and
                                // with an empty host layer the field keeps its lowercase text.
                                if (bLastElem)
                                {
                                    //field name
                                    if (s == "shape") //hack
                                        s = "Shape";
                                    else if (sHostLayer != "")
                                        s = analysis.Layers[sHostLayer].Attributes[s].Name;
                                }
                                else
                                {
                                    //layer name
                                    if (analysis.Layers.Contains(s))
                                        s = analysis.Layers[s].Name;
                                }
                                break;
                            case "Assumption":
                                // If the name is not found, the indexer or the Name access throws
                                // and the catch keeps the lowercase text, so a bad name survives
                                // as typed and surfaces later instead of failing here.
                                s = analysis.Assumptions[s].Name;
                                break;
                            case "Indicator":
                                s = analysis.Indicators[s].Name;
                                break;
                            case "Layer":
                                s = analysis.Layers[s].Name;
                                break;
                        }
                    }
                    catch
                    {
                    }
                }
                else if (list.Count == 2)
                {
                    try
                    {
                        // The third part is the field for Attribute, resolved against the layer
                        // named by the already resolved second part, or a scenario name for
                        // Assumption and Indicator.
                        switch (sType)
                        {
                            case "Attribute":
                                layer = analysis.Layers[Convert.ToString(list[1])];
                                if (layer != null)
                                {
                                    attribute = layer.Attributes[s];
                                    if (attribute != null)
                                        s = attribute.Name;
                                }
                                break;
                            case "Assumption":
                            case "Indicator":
                                if (analysis.Scenarios.Contains(s))
                                    s = analysis.Scenarios[s].Name;
                                break;
                        }
                    }
                    catch
                    {
                    }
                }
                else if (list.Count == 3)
                {
                    //sScenario
                    try
                    {
                        // The fourth part is the Attribute scenario. Any part after the fourth is
                        // added lowercased without resolution, and ParseLookup then treats such a
                        // list as an error.
                        if (sType == "Attribute")
                        {
                            if (analysis.Scenarios.Contains(s))
                                s = analysis.Scenarios[s].Name;
                        }
                    }
                    catch
                    {
                    }
                }

                list.Add(s);
            }

            //ignore last element if an extra "" was added by splitting
            if (list.Count > 0 &&
                Convert.ToString(list[list.Count - 1]) == "")
                list.RemoveAt(list.Count - 1);
            return list;
        }

        /// <summary>
        /// Get the lookup element from the formula if the formula is a lookup.
        /// Because sometimes there CAN be more than one lookup in a formula, as in the case
        /// of the deaggregation conversion attribute, which needs two attributes in a formula, we
        /// call execute on the formula with a local variable to indicate that we
        /// want to just execute the lookup and not call __getattribute. It will
        /// then return the ICVLookup rather than hitting the database.
        /// </summary>
        /// <param name="formula">The formula to look in</param>
        /// <returns>A valid ICVLookup or null</returns>
        public static ICVLookup GetLookup(ICVFormula formula)
        {
            // Uses no host layer, so an Attribute lookup with an empty layer name gets null as its
            // LayerName.
            return GetLookup(formula, null);
        }

        public static ICVLookup GetLookup(ICVFormula formula, string sHostLayer)
        {
            ICVLookup retValue = null;
            // Only lookup operators are executed. Setting "[]lookup" makes Execute return the
            // ICVLookup itself instead of reading the attribute value, and the flag stays set on
            // the formula after the call. Any other formula returns null.
            if (formula is CVOpLookup)
            {
                formula.SetLocalVariable("[]lookup", true);
                retValue = (ICVLookup)formula.Execute();
            }
            // An Attribute lookup written without a layer inherits the host layer, e.g.
            // "Attribute:Area" with host "Parcels" gets LayerName "Parcels"; the lookup object is
            // changed in place.
            if (retValue != null && retValue.Type == ecv_LookupType.Attribute && retValue.LayerName == "")
                retValue.LayerName = sHostLayer;
            return retValue;
        }

        /// <summary>
        /// Get the first lookup element from the formula or the formula hierarchy.
        /// </summary>
        /// <param name="formula">The formula to look in</param>
        /// <returns>A valid ICVLookup or null</returns>
        public static ICVLookup GetFirstLookup(ICVFormula formula, string sHostLayer)
        {
            // Searches depth first in pre-order: the formula itself, then each operand and its
            // subtree in operand order; the first non-null lookup ends the search. Each operand is
            // cast to ICVFormula, so a non-formula operand throws.
            if (formula is CVOpLookup)
                return GetLookup(formula, sHostLayer);

            ICVLookup retVal = null;
            for (int i = 0; i < formula.Operands.Count; i++)
            {
                retVal = GetFirstLookup((ICVFormula)formula.Operands[i], sHostLayer);
                if (retVal != null)
                    break;
            }
            return retVal;
        }

        /// <summary>
        /// Create a new ESRI geometry based on the esriGeometryType
        /// </summary>
        /// <param name="type">The type</param>
        /// <returns>A valid IGeometry object</returns>
        public static IGeometry NewGeometry(esriGeometryType type)
        {
            // Maps each supported geometry type to a new empty geometry object and writes the type
            // name to debug output. Types without a case, such as a null geometry type, reach the
            // default branch and raise a critical AnalysisException instead of returning null.
            IGeometry geom = null;
            switch (type)
            {
                case esriGeometryType.esriGeometryBag:
                    System.Diagnostics.Debug.WriteLine("GeometryBag");
                    geom = (IGeometry)new GeometryBagClass();
                    break;
                case esriGeometryType.esriGeometryBezier3Curve:
                    System.Diagnostics.Debug.WriteLine("Bezier3Curve");
                    geom = (IGeometry)new BezierCurveClass();
                    break;
                case esriGeometryType.esriGeometryCircularArc:
                    System.Diagnostics.Debug.WriteLine("CircularArc");
                    geom = (IGeometry)new CircularArcClass();
                    break;
                case esriGeometryType.esriGeometryEllipticArc:
                    System.Diagnostics.Debug.WriteLine("Elliptic");
                    geom = (IGeometry)new EllipticArcClass();
                    break;
                case esriGeometryType.esriGeometryEnvelope:
                    System.Diagnostics.Debug.WriteLine("Envelope");
                    geom = (IGeometry)new EnvelopeClass();
                    break;
                case esriGeometryType.esriGeometryLine:
                    System.Diagnostics.Debug.WriteLine("Line");
                    geom = (IGeometry)new LineClass();
                    break;
                case esriGeometryType.esriGeometryMultiPatch:
                    System.Diagnostics.Debug.WriteLine("MultiPatch");
                    geom = (IGeometry)new MultiPatchClass();
                    break;
                case esriGeometryType.esriGeometryMultipoint:
                    System.Diagnostics.Debug.WriteLine("Multipoint");
                    geom = (IGeometry)new MultipointClass();
                    break;
                case esriGeometryType.esriGeometryPath:
                    System.Diagnostics.Debug.WriteLine("Path");
                    geom = (IGeometry)new PathClass();
                    break;
                case esriGeometryType.esriGeometryPoint:
                    System.Diagnostics.Debug.WriteLine("Point");
                    geom = (IGeometry)new PointClass();
                    break;
                case esriGeometryType.esriGeometryPolygon:
                    System.Diagnostics.Debug.WriteLine("Polygon");
                    geom = (IGeometry)new PolygonClass();
                    break;
                case esriGeometryType.esriGeometryPolyline:
                    System.Diagnostics.Debug.WriteLine("Polyline");
                    geom = (IGeometry)new PolylineClass();
                    break;
                case esriGeometryType.esriGeometryRay:
                    System.Diagnostics.Debug.WriteLine("Ray");
                    geom = (IGeometry)new RayClass();
                    break;
                case esriGeometryType.esriGeometryRing:
                    System.Diagnostics.Debug.WriteLine("Ring");
                    geom = (IGeometry)new RingClass();
                    break;
                case esriGeometryType.esriGeometrySphere:
                    System.Diagnostics.Debug.WriteLine("Sphere");
                    geom = (IGeometry)new SphereClass();
                    break;
                case esriGeometryType.esriGeometryTriangleFan:
                    System.Diagnostics.Debug.WriteLine("TriangleFan");
                    geom = (IGeometry)new TriangleFanClass();
                    break;
                case esriGeometryType.esriGeometryTriangleStrip:
                    System.Diagnostics.Debug.WriteLine("TriangleScript");
                    geom = (IGeometry)new TriangleStripClass();
                    break;
                default:
                    break;
            }

            if (geom == null)
                throw new AnalysisException(
                    CVResourceLoader.CreateErrorString(
                    "err_formula_cantcreategeometrytype",
                    new String[] { type.ToString() }),
                    ecv_ErrorLevel.Critical);

            return geom;
        }

        /// <summary>
        /// Create a polygon that is the result of a buffering operation with the given
        /// buffer distance
        /// </summary>
        /// <param name="searchGeometry">The geometry to buffer around </param>
        /// <param name="bufferDist">The buffer distance</param>
        /// <returns>An IPolygon that is the union of the buffers</returns>
        public static IPolygon BufferGeometry(IGeometry searchGeometry, double bufferDist)
        {
            // The buffer result is taken with "as IPolygon", so a buffer that is not a polygon
            // makes the method return null. Clearing IsKnownSimple before Simplify forces
            // self-intersections from overlapping buffer parts to be resolved.
            IPolygon polyBuffer = ((ITopologicalOperator)searchGeometry).Buffer(bufferDist) as IPolygon;
            ITopologicalOperator2 topoOp2 = polyBuffer as ITopologicalOperator2;
            if (topoOp2 != null)
            {
                topoOp2.IsKnownSimple = false;
                topoOp2.Simplify();
            }
            return polyBuffer;
        }

        /// <summary>
        /// Given an IEnvelope and a clip poygon, create the difference.
        /// </summary>
        public static IPolygon GetDifferencePolygon(IEnvelope sourceExtent, IPolygon clipPolygon)
        {
            //get source envelope as a polygon
            IPolygon sourcePolygon = new PolygonClass();
            ((ISegmentCollection)sourcePolygon).SetRectangle(sourceExtent);
            // The rectangle polygon takes the envelope's spatial reference so that the difference
            // is computed in the same coordinate system as the clip polygon.
            sourcePolygon.SpatialReference = sourceExtent.SpatialReference;

            //get difference between the two polygons
            IPolygon holePolygon = (IPolygon)((ITopologicalOperator2)sourcePolygon).Difference(clipPolygon);
            // The result is the part of the extent outside the clip polygon; e.g. a 10 by 10
            // extent with the left half clipped leaves the right 5 by 10 rectangle. It is
            // simplified the same way as in BufferGeometry.
            ITopologicalOperator2 topoOp2 = (ITopologicalOperator2)holePolygon;
            topoOp2.IsKnownSimple = false;
            topoOp2.Simplify();
            return holePolygon;
        }

        /// <summary>
        /// Figure out how to get the areas of different geometry types
        /// </summary>
        /// <param name="geo"></param>
        /// <returns></returns>
        public static double GetArea(IGeometry geo)
        {
            // Returns a measure suited to the geometry's dimension: length for linear types, area
            // for polygons and rings, the number of points for a multipoint, and 1 for a point.
            // Math.Abs keeps polygon results non-negative even when the reported area is negative.
            // Any other type, an envelope for example, throws CVFormulaException.
            switch (geo.GeometryType)
            {
                case esriGeometryType.esriGeometryPolyline:
                case esriGeometryType.esriGeometryLine:
                case esriGeometryType.esriGeometryCircularArc:
                case esriGeometryType.esriGeometryBezier3Curve:
                case esriGeometryType.esriGeometryEllipticArc:
                    return ((ICurve)geo).Length;
                case esriGeometryType.esriGeometryPolygon:
                case esriGeometryType.esriGeometryRing:
                    return Math.Abs(((IArea)geo).Area);
                case esriGeometryType.esriGeometryMultipoint:
                    return ((IPointCollection)geo).PointCount;
                case esriGeometryType.esriGeometryPoint:
                    return 1;
                default:
                    throw new CVFormulaException("GetArea", CVResourceLoader.CreateErrorString(
                                                           "err_formula_cantgetareaoftype",
                                                           new String[] { geo.GeometryType.ToString() }));
            }
        }

        /// <summary>
        /// Figure out how to get the lengths of different geometry types
        /// </summary>
        /// <param name="geo"></param>
        /// <returns></returns>
        public static double GetLength(IGeometry geo)
        {
            // Polygons, envelopes, rings and multipatches are read through ICurve.Length, which
            // gives their boundary length; linear types give their length; multipoints give their
            // point count and points give 1. Unlike GetArea, unknown types return 0 instead of
            // throwing.
            switch (geo.GeometryType)
            {
                case esriGeometryType.esriGeometryPolyline:
                case esriGeometryType.esriGeometryPolygon:
                case esriGeometryType.esriGeometryEnvelope:
                case esriGeometryType.esriGeometryMultiPatch:
                case esriGeometryType.esriGeometryRing:

                case esriGeometryType.esriGeometryLine:
                case esriGeometryType.esriGeometryCircularArc:
                case esriGeometryType.esriGeometryBezier3Curve:
                case esriGeometryType.esriGeometryEllipticArc:
                    return ((ICurve)geo).Length;

                case esriGeometryType.esriGeometryMultipoint:
                    return ((IPointCollection)geo).PointCount;

                case esriGeometryType.esriGeometryPoint:
                    return 1;

                default:
                    return 0;
            }
        }

        ///<summary>
        /// Calculate the angle of the first segment for a geometry; if geo has no segments the return value is -1
        /// otherwise return an angle in the form North=0 (or, 0-359.9)
        /// used for theme shape lookups
        /// </summary>
        public static double GetShapeAzimuth(IGeometry geo)
        {
            // Empty geometries and geometries without segments, such as points, return -1.
            ISegmentCollection segs = geo as ISegmentCollection;
            if (geo.IsEmpty || segs == null || segs.SegmentCount == 0)
                return -1;

            double retVal = -1;
            ILine ln = new ESRI.ArcGIS.Geometry.LineClass();
            ln.PutCoords(segs.get_Segment(0).FromPoint, segs.get_Segment(0).ToPoint);
            // A zero-length first segment has no direction. The fallback takes the subcurve from
            // distance 0 to 0.5 along the geometry (asRatio false, so 0.5 is a distance in map
            // units) and uses the tangent at the middle of that piece. ln is reset to null first,
            // so the result stays -1 when the geometry is not a curve or the subcurve is empty.
            if (ln.IsEmpty || ln.Length == 0)
            {
                ICurve mygeo;
                ICurve myCopy = geo as ICurve;
                ln = null;
                if (myCopy != null)
                {
                    myCopy.GetSubcurve(0, 0.5, false, out mygeo);
                    if (!mygeo.IsEmpty)
                    {
                        ln = new ESRI.ArcGIS.Geometry.LineClass();
                        mygeo.QueryTangent(esriSegmentExtension.esriNoExtension, 0.5, true, mygeo.Length, ln);
                    }
                }
            }
            if (ln != null)
            {
                // ILine.Angle is in radians, counterclockwise from east. After conversion to
                // degrees, 90 minus the angle gives a clockwise bearing from north: east 0 gives
                // 90, north 90 gives 0, west 180 gives -90 and then 270, south -90 gives 180.
                retVal = ln.Angle * 180 / Math.PI;    //direction in degrees
                retVal = 90 - retVal;   //rotate so that north =0, count clockwise
                if (retVal < 0) retVal += 360;   //if rotated branch to negative, make positive
            }
            return retVal;
        }

        /// <summary>
        /// Given a lookup and an index into the composed formula string, verify
        /// that the formula is suitable for computing a spatial function on and
        /// add an error message to the ErrList if appropriate. If you would like
        /// thrown exceptions to bubble up, pass null for ErrList.
        /// </summary>
        /// <param name="lookup">The lookup to verify</param>
        /// <param name="iPos">The index of the operator in the formula</param>
        /// <param name="sOp">The operator name</param>
        /// <param name="ErrList">An ICVFormulaErrorCollector or null for exceptions</param>
        public static void VerifySpatialLookup(
            ICVLookup lookup,
            int iPos,
            string sOp,
            ICVFormulaErrorCollector ErrList)
        {
            // Defaults to also requiring that attribute lookups point at the shape field.
            VerifySpatialLookup(lookup, iPos, sOp, ErrList, true);
        }

        public static void VerifySpatialLookup(
            ICVLookup lookup,
            int iPos,
            string sOp,
            ICVFormulaErrorCollector ErrList,
            bool bOnlyShapeField)
        {
            // Attribute and Layer lookups must resolve to a feature-class layer; with
            // bOnlyShapeField an Attribute lookup must also name "shape" or the layer's actual
            // shape field, ignoring case. A lookup whose layer is null, and any other lookup type,
            // pass without error. Every exception in the try, not only the verification errors, is
            // thrown when ErrList is null and otherwise added to ErrList.
            ICVLayer layer = null;
            try
            {
                if (lookup.Type == ecv_LookupType.Attribute)
                {
                    layer = lookup.GetLayer();
                    if (layer != null && layer.SourceType != ecv_DatasetType.FeatureClass)
                        throw new CVFormulaNotFeatureLayerException(iPos, sOp, layer.Name);
                    if (layer != null && 
                        bOnlyShapeField &&
                        lookup.ElementName.ToLower() != "shape" &&
                        lookup.ElementName.ToLower() != ArcHelper.GetShapeFieldName(layer.GetArcLayer()).ToLower())
                    {
                        throw new CVFormulaVerifyException(
                            iPos,
                            sOp,
                            CVResourceLoader.LoadErrorString("err_formula_onlyshape"));
                    }
                }
                else if (lookup.Type == ecv_LookupType.Layer)
                {
                    layer = lookup.GetLayer();
                    if (layer != null && layer.SourceType != ecv_DatasetType.FeatureClass)
                        throw new CVFormulaNotFeatureLayerException(iPos, sOp, layer.Name);
                }
            }
            catch (Exception error)
            {
                if (ErrList == null)
                    throw error;
                ErrList.AddError(error);
            }
        }

        /// <summary>
        /// Verify that the value of the formula at a given index falls in the given
        /// integer range (inclusive).
        /// </summary>
        /// <param name="formula">The formula to check</param>
        /// <param name="opIndex">The index of the operand to inspect</param>
        /// <param name="min">The minimum integer value</param>
        /// <param name="max">The maximum integer value</param>
        /// <returns>True if the formula's execution value falls the integer range</returns>
        public static bool VerifyIntegerRange(ICVFormula formula, int opIndex, int min, int max)
        {
            // Fails when the operand's return type lacks the Number flag. Otherwise the operand is
            // executed now and its string form must parse as an Int32 within min to max inclusive.
            // With min 1 and max 10: "5" passes, "11" fails, and "2.5" fails because it does not
            // parse as an integer.
            int index;
            bool retval = true;
            ICVFormula operand = formula.GetOperand(opIndex);
            if ((operand.ReturnType & ecv_FormulaReturnType.Number) == 0)
                retval = false; // numbers only !!
            else if (Int32.TryParse(operand.Execute().ToString(), out index))
            {
                if (index < min || index > max)
                    retval = false;
            }
            else
                retval = false;
            return retval;
        }

        public static ecv_FormulaReturnType GetReturnType(ICVElement elem)
        {
            // Anything not matched below, whether a component type, a range type or a field type,
            // keeps the default Value return type.
            ecv_FormulaReturnType eReturnType = ecv_FormulaReturnType.Value;
            switch (elem.ComponentType)
            {
                case ecv_ComponentType.Assumption:
                    switch (((ICVAssumption)elem).Range.Type)
                    {
                        case ecv_RangeType.ChoiceBoolean:
                            eReturnType = ecv_FormulaReturnType.Boolean;
                            break;
                        case ecv_RangeType.Continuous:
                        case ecv_RangeType.ChoiceNumber:
                            eReturnType = ecv_FormulaReturnType.Number;
                            break;
                        case ecv_RangeType.ChoiceString:
                            eReturnType = ecv_FormulaReturnType.String;
                            break;
                    }
                    break;
                case ecv_ComponentType.Attribute:
                    ICVAttribute attr = (ICVAttribute)elem;
                    switch (attr.FieldProps.DataType)
                    {
                        case ecv_FieldType.Date:
                            eReturnType = ecv_FormulaReturnType.Date;
                            break;
                        case ecv_FieldType.Integer:
                        case ecv_FieldType.Single:
                        case ecv_FieldType.Double:
                        case ecv_FieldType.SmallInteger:
                        case ecv_FieldType.OID:
                            // Numeric fields marked as boolean are reported as Boolean rather than
                            // Number.
                            if (attr.IsBoolean)
                            {
                                eReturnType = ecv_FormulaReturnType.Boolean;
                            }
                            else
                            {
                                eReturnType = ecv_FormulaReturnType.Number;
                            }
                            break;
                        case ecv_FieldType.String:
                            eReturnType = ecv_FormulaReturnType.String;
                            break;
                        case ecv_FieldType.Geometry:
                            eReturnType = ecv_FormulaReturnType.Shape;
                            break;
                        case ecv_FieldType.Blob:
                            {
                                eReturnType = ecv_FormulaReturnType.Object;
                            }
                            break;
                    }
                    break;
                case ecv_ComponentType.Indicator:
                    eReturnType = ecv_FormulaReturnType.Number;
                    break;
            }
            return eReturnType;
        }

        public static string GetUnits(IFeatureLayer iFLyr)
        {
            // The layer is cast to IGeoDataset to reach its spatial reference. For projected
            // systems, factory codes in the groups marked below map to fixed names, and any other
            // code uses the unit's own name. Geographic systems return their angular unit's name.
            // Any other spatial reference, and any exception, leaves the empty string.
            IGeoDataset gDS = null;
            string retVal = "";
            try
            {
                gDS = (IGeoDataset)iFLyr;
                if (gDS.SpatialReference is IProjectedCoordinateSystem)
                {
                    IProjectedCoordinateSystem pPCS = null;
                    pPCS = (IProjectedCoordinateSystem)gDS.SpatialReference;

                    switch (pPCS.CoordinateUnit.FactoryCode)
                    {
                            // foot
                        case 9002:
                        case 9003:
                        case 9005:
                        case 9041:
                        case 9051:
                        case 9061:
                        case 9070:
                        case 9080:
                        case 9081:
                        case 9082:
                        case 9083:
                        case 9094:
                            retVal = "Foot";
                            break;

                            // chain
                        case 9033:
                        case 9042:
                        case 9052:
                        case 9062:
                            retVal = "Chain";
                            break;

                            // link
                        case 9034:
                        case 9039:
                        case 9043:
                        case 9053:
                        case 9063:
                            // The groups below return at once instead of using break; the value
                            // returned is the same either way.
                            return "Link";

                            // foot-based mile
                        case 9035:
                        case 9093:
                            return "Mile";
                            // foot-based Yard
                        case 9037:
                        case 9040:
                        case 9050:
                        case 9060:
                        case 9084:
                        case 9085:
                        case 9086:
                        case 9087:
                            return "Yard";

                        default:
                            retVal = pPCS.CoordinateUnit.Name;
                            break;
                    }
                }
                else if (gDS.SpatialReference is IGeographicCoordinateSystem)
                {
                    retVal = ((IGeographicCoordinateSystem)gDS.SpatialReference).CoordinateUnit.Name;
                }
            }
            catch (Exception)
            {
            }

            return retVal;
        }

        public static string GetUnits(ICVLayer layer)
        {
            // A null layer yields "meters" without consulting any data. Otherwise the arc layer
            // must be a feature layer, and the cast throws before GetUnits is entered if it is
            // not.
            if (layer == null)
                return "meters";
            return GetUnits((IFeatureLayer)(ILayer)layer.GetArcLayer());
        }

        /// <summary>
        /// The area units are derived as follows
        /// 1) polygon layer - linear units squared. For example if the linear units are feet then 
        /// the area units would be square feet.
        /// 2) line layer - linear units
        /// 3) points - feature
        /// </summary>
        /// <param name="layer"></param>
        /// <returns></returns>
        public static string GetAreaUnits(ICVLayer layer)
        {
            // Point and multipoint layers give an empty unit, polygons prefix "sq " (e.g. "Foot"
            // becomes "sq Foot"), and lines and other types keep the linear unit.
            String sUnits = GetUnits(layer);

            switch (layer.SourceProps.GeometryType)
            {
                case ecv_GeometryType.MultiPoint:
                case ecv_GeometryType.Point:
                    sUnits = "";
                    break;
                case ecv_GeometryType.Polygon:
                    sUnits = "sq " + sUnits;
                    break;
            }
            return sUnits;
        }


        public static Boolean IsOrphanAttributeLookup(ICVFormula formula)
        {
            // Reports true when an Attribute lookup refers to an attribute whose layer is not
            // among the formula's target layers; non-lookups and other lookup types give false.
            // The host layer comes from the "__layer" local variable. With no host layer, a lookup
            // that names no layer is an orphan at once. With a host of the same name the lookup is
            // not an orphan. With a host of another name the lookup is switched to the host layer
            // before the check.
            if (formula is CVOpLookup)
            {
                ICVLookup pLookUp = null;
                pLookUp = GetLookup(formula);
                if (pLookUp.Type == ecv_LookupType.Attribute)
                {
                    ICVLayer hostlayer = null;
                    ICVAttribute attribute = null;
                    //get the host layer
                    if (formula.GetLocalVariable("__layer", true) != null)
                    {
                        hostlayer = (ICVLayer)formula.GetLocalVariable("__layer", true);
                    }

                    if (hostlayer == null)
                    {
                        if (!pLookUp.LayerSpecified)
                        {
                            return true;
                        }
                    }
                    else
                    {
                        if (pLookUp.LayerName == hostlayer.Name)
                        {
                            //nothing to do
                            return false;
                        }
                        else
                        {
                            // This rewrites the lookup's layer name in place, so GetElement below
                            // resolves the attribute on the host layer and the change stays on the
                            // lookup for later use.
                            pLookUp.LayerName = hostlayer.Name;
                        }
                    }

                    attribute = (ICVAttribute)pLookUp.GetElement();

                    // An attribute whose layer appears among the formula's target layers is
                    // considered reachable; any other layer makes the lookup an orphan.
                    if (formula.GetTargetLayers().Contains(attribute.Layer))
                    {
                        return false;
                    }
                    else
                    {
                        return true;
                    }
                }
            }

            return false;
        }


        #endregion
    }
}
