using System;
using System.Collections.Generic;
using RenmeLix.Analysis;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using System.IO;
using RenmeLix.Utility;
using System.Runtime.InteropServices;
using System.Collections;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.esriSystem;
using System.Windows.Forms;
using RenmeLix.BasicUI;

namespace RenmeLix.TemplateUtil
{
    /// <summary>
    /// Helper methods for opening templates
    /// </summary>
    public class DatasetHelper
    {
        /// <summary>
        /// Open a dataset, creating it if it doesn't exist
        /// </summary>
        /// <param name="wkspCVA">RenmeLix Analysis workspace</param>
        /// <param name="analysis">RenmeLix Anlaysis</param>
        /// <param name="dsType">Dataset type to open</param>
        /// <param name="geomType">Geometry type of dataset</param>
        /// <param name="datasetName">Basename of dataset</param>
        /// <param name="isDynamic">Is this data dynamic or static?</param>
        /// <returns></returns>
        public static IDataset GetDataset(AnalysisWorkspace wkspCVA, ICVAnalysis analysis, ecv_DatasetType dsType, ecv_GeometryType geomType,
            string datasetName, bool isDynamic)
        {
            // Returns null when anything below throws, including failures in opening, creating or
            // locking, so callers cannot tell a failure from a missing dataset.
            IDataset dataset = null;
            bool isFeature = (dsType == ecv_DatasetType.FeatureClass);
            try
            {
                // OPEN
                dataset = OpenDataset(wkspCVA.AOWorkspace, datasetName);

                // WHAT IF OPENED HAS WRONG TYPE
                if (dataset != null)
                {
                    // An existing dataset is reused only if it matches the requested kind; feature
                    // classes must also match the geometry type, because geomType is cast straight
                    // to esriGeometryType.
                    if (((dsType == ecv_DatasetType.TableClass) && (dataset.Type != esriDatasetType.esriDTTable)) ||
                        ((dsType == ecv_DatasetType.Raster) && (dataset.Type != esriDatasetType.esriDTRasterDataset)) ||
                        ((isFeature) && ((!(dataset is IFeatureClass)) || (((IFeatureClass)dataset).ShapeType !=
                            (esriGeometryType)geomType))))
                    {
                        // DREAM UP NEW UNIQUE BASENAME
                        IWorkspace2 ws2 = (IWorkspace2)wkspCVA.AOWorkspace;
                        // The name check uses the requested dataset type, so a name held by a
                        // different type may still count as free, depending on how the workspace
                        // scopes names.
                        esriDatasetType nameType;
                        switch (dsType)
                        {
                            case ecv_DatasetType.FeatureClass:
                                nameType = esriDatasetType.esriDTFeatureClass;
                                break;
                            case ecv_DatasetType.TableClass:
                                nameType = esriDatasetType.esriDTTable;
                                break;
                            case ecv_DatasetType.Raster:
                                nameType = esriDatasetType.esriDTRasterDataset;
                                break;
                            default:
                                nameType = esriDatasetType.esriDTAny;
                                break;
                        }
                        // Appends numbers until the workspace reports no dataset of that type with
                        // the name, so the new dataset never overwrites the mismatched one.
                        while (ws2.get_NameExists(nameType, datasetName))
                            datasetName = StringMod.AppendNumber(datasetName);

                        // The mismatched dataset is released and cleared so the create branch
                        // below runs with the new name.
                        Marshal.ReleaseComObject(dataset);
                        dataset = null;
                    }
                }

                // WHAT IF NOT OPENED
                if (dataset == null)
                {
                    // GET SPATIAL REFERENCE IN WHICH TO CREATE
                    ISpatialReference sp = analysis.Scenarios.BaseScenario.Map.SpatialReference;
                    // The bounds start at zero and are overwritten either by the domain or by the
                    // visible map extent.
                    double easting1 = 0;
                    double northing1 = 0;
                    double easting2 = 0;
                    double northing2 = 0;
                    bool hasDomains = false;
                    try
                    {
                        // Reads the x and y domain of the map's spatial reference; when it throws,
                        // the domain is treated as not yet set.
                        sp.GetDomain(out easting1, out easting2, out northing1, out northing2);
                    }
                    catch (Exception) { hasDomains = true; }
                    // Here hasDomains means the domain was missing, so it is filled from the
                    // visible extent of the base scenario map, which must therefore be an
                    // IActiveView.
                    if (hasDomains)
                    {
                        IActiveView v = analysis.Scenarios.BaseScenario.Map as IActiveView;
                        v.ScreenDisplay.DisplayTransformation.VisibleBounds.QueryCoords(
                            out easting1, out northing1, out easting2, out northing2);
                        // SetDomain takes xmin, xmax, ymin, ymax, while QueryCoords returned them
                        // as xmin, ymin, xmax, ymax; the local names map one order onto the other.
                        sp.SetDomain(easting1, easting2, northing1, northing2);
                    }

                    // CREATE NEW
                    if (isFeature)
                    {
                        // Simple features with a "SHAPE" field; creation goes through the analysis
                        // workspace so the isDynamic flag is applied there.
                        IFeatureClassName fcName = new FeatureClassNameClass();
                        fcName.ShapeType = (esriGeometryType)geomType;
                        fcName.ShapeFieldName = "SHAPE";
                        fcName.FeatureType = esriFeatureType.esriFTSimple;
                        ((IDatasetName)fcName).Name = datasetName;
                        dataset = wkspCVA.NewFeatureClass(fcName, sp, isDynamic) as IDataset;
                    }
                    else
                    {
                        if (dsType == ecv_DatasetType.TableClass)
                        {
                            ITableName tName = new TableNameClass();
                            ((IDatasetName)tName).Name = datasetName;
                            dataset = wkspCVA.NewTableClass(tName, isDynamic) as IDataset;
                        }
                        else
                        {
                            // Any other dataset type creates nothing and returns null.
                            if (dsType == ecv_DatasetType.Raster)
                                dataset = CreateRasterDataset(wkspCVA.AOWorkspace, datasetName, sp) as
                                    IDataset;
                        }

                    }

                    // Static data has its class extension cleared under an exclusive schema lock.
                    if (!isDynamic && dataset != null)
                    {
                        ISchemaLock lk = dataset as ISchemaLock;
                        IClassSchemaEdit edit = dataset as IClassSchemaEdit;
                        try
                        {
                            // The exclusive lock is only taken when the extension can also be
                            // edited, which keeps the acquire and the release in the finally block
                            // paired.
                            if ((lk != null) && (edit != null))
                                lk.ChangeSchemaLock(esriSchemaLock.esriExclusiveSchemaLock);
                            if (edit != null)
                                edit.AlterClassExtensionCLSID(null, null);
                        }
                        catch (Exception) { } // Still fine, but just not a static widget
                        finally
                        {
                            // Always falls back to a shared lock, even if the alter failed, so the
                            // dataset is not left exclusively locked.
                            if ((lk != null) && (edit != null))
                                lk.ChangeSchemaLock(esriSchemaLock.esriSharedSchemaLock);
                            edit = null;
                            lk = null;
                        }
                    }
                }
            }
            catch (Exception) { } // Just leave result null
            return dataset;
        }


        /// <summary>
        /// Open existing file geodatabase, creating it if does not exist (and optional param is true)
        /// </summary>
        /// <param name="path">path to an existing ArcInfo Workspace (required)</param>
        /// <param name="gdbName">Basename of geodatabase to open</param>
        /// <param name="createIfDoesNotExist">If geodb does not exist, should it be created?</param>
        /// <returns></returns>
        public static IWorkspace OpenWorkspace(string path, string gdbName, bool createIfDoesNotExist)
        {
            IWorkspaceFactory wsFac = null;
            IWorkspace result = null;

            // OPEN FILE GEODATABASE WORKSPACE FACTORY
            wsFac = Activator.CreateInstance(Type.GetTypeFromProgID(
                "esriDataSourcesGDB.FileGDBWorkspaceFactory")) as IWorkspaceFactory;
            // An existing folder named gdbName under path is treated as the geodatabase and opened
            // rather than created.
            if (System.IO.Directory.Exists(Path.Combine(path, gdbName)))
                result = wsFac.OpenFromFile(Path.Combine(path, gdbName), 0);
            else
            {
                // Returns null when the geodatabase is missing and creation was not asked for.
                if (createIfDoesNotExist)
                {
                      // Create returns a name object, which has to be opened to get the workspace.
                      result = (wsFac.Create(path, gdbName, null, 0) as IName).Open() as IWorkspace;
                }
            }

            return result;
        }

        /// <summary>
        /// Open dataset using information contained in given workspace
        /// </summary>
        /// <param name="ws">AO Workspace</param>
        /// <param name="datasetName">Basename of dataset</param>
        /// <returns></returns>
        public static IDataset OpenDataset(IWorkspace ws, string datasetName)
        {
            IDataset result = null;
            if (ws != null)
            {
                // OPEN DATASET IF EXISTS
                IEnumDatasetName enumNames = ws.get_DatasetNames(esriDatasetType.esriDTAny);
                enumNames.Reset();
                IDatasetName nextName = enumNames.Next();
                while (nextName != null)
                {
                    // The name match ignores case, and the first match of any dataset type wins,
                    // so callers must check the type of the result.
                    if (string.Compare(nextName.Name, datasetName, true) == 0)
                    {
                        result = (nextName as IName).Open() as IDataset;
                        break;
                    }
                    nextName = enumNames.Next();
                }
            }
            return result;
        }

        /// <summary>
        /// Create an 8-bit unsigned raster dataset
        /// </summary>
        /// <param name="ws">Geodatabase to create inside</param>
        /// <param name="datasetName">Name for raster dataset</param>
        /// <param name="spatialReference">Projection for raster dataset</param>
        /// <returns></returns>
        public static IRasterDataset CreateRasterDataset(IWorkspace ws, string datasetName, 
            ISpatialReference spatialReference)
        {
            // GET IRASTERWORKSPACEEX AND CREATE RASTERDEF AND RASTERSTORAGEDEF OBJECTS
            int numBands = 3;
            // Three bands of unsigned 8-bit pixels with default storage; returns null when the
            // workspace cannot hold rasters.
            rstPixelType pixelType = rstPixelType.PT_UCHAR;
            IRasterWorkspaceEx rws = ws as IRasterWorkspaceEx;
            if (rws == null)
                return null;

            IRasterStorageDef2 rasterStorage = new RasterStorageDefClass();
            IRasterDef2 rasterDef = new RasterDefClass();
            rasterDef.SpatialReference = spatialReference;

            IRasterDataset rasDS = rws.CreateRasterDataset(datasetName, numBands, pixelType,
                (IRasterStorageDef)rasterStorage, "", (IRasterDef)rasterDef, null);

            return rasDS;
        }
    }

    /// <summary>
    /// Dictionary which stores information (name, index) for all group layers within an input map
    /// </summary>
    public class GroupLayerInfoDictionary : Dictionary<string, GroupLayerInfo>
    {
        /// <summary>
        /// This class holds group layer information for ArcMap group layers in a dictionary
        /// using the group layer name as the key.
        /// </summary>
        public GroupLayerInfoDictionary() { }

        /// <summary>
        /// Return List of GroupLayerInfoa sorted by order given in input array list.
        /// </summary>
        /// <param name="keys"></param>
        /// <returns></returns>
        public ArrayList GetListSortedByIndex(List<string> keys)
        {
            ArrayList sortedList = new ArrayList();
            foreach (string key in keys)
            {
                // Keys with no entry are skipped, and the result is ordered by map index, not by
                // the order of the keys.
                if (this.ContainsKey(key)) sortedList.Add(this[key]);
            }
            sortedList.Sort(new GroupLayerIndexComparer());
            return sortedList;
        }

        /// <summary>
        /// Set the "Include" value to the input bool for all stored GroupLayerInfo objects.
        /// </summary>
        /// <param name="include"></param>
        public void SetIncludeAll(bool include)
        {
            foreach (GroupLayerInfo info in this.Values)
            {
                info.Include = include;
            }
        }

        /// <summary>
        /// Read group layers in input map and store information about them in the dictionary
        /// </summary>
        /// <param name="map">IMap to inspect</param>
        public void ReadGroupLayerInfo(IMap map)
        {
            // Only top-level layers are scanned here; nested groups are reached through recursion
            // with their parent's name.
            for (int i=0; i<map.LayerCount; i++)
            {
                ICompositeLayer gLayer = map.get_Layer(i) as ICompositeLayer;
                if (gLayer != null) StoreGroupLayerInfo(gLayer, i, "");
            }
        }

        /// <summary>
        /// Internal method to store the group layer information
        /// </summary>
        private void StoreGroupLayerInfo(ICompositeLayer groupLayer, int indx, string parentGroup)
        {
            try
            {
                IGroupLayer gl = groupLayer as IGroupLayer;
                // Composite layers that are not group layers are ignored, along with their
                // children.
                if (gl == null) return;

                string name = ((ILayer)groupLayer).Name;
                GroupLayerInfo info = new GroupLayerInfo(name, indx, parentGroup);
                info.MaximumScale = gl.MaximumScale;
                info.MinimumScale = gl.MinimumScale;
                info.ShowTips = gl.ShowTips;
                info.Visible = gl.Visible;
                for (int i = 0; i < groupLayer.Count; i++)
                {
                    ILayer layer = groupLayer.get_Layer(i);
                    info.SublayerNames.Add(layer.Name);
                    // A nested group's index is its position inside its parent, not in the map, so
                    // indexes are only comparable between siblings.
                    if (layer is ICompositeLayer) StoreGroupLayerInfo((ICompositeLayer)layer, i, name);
                }
                // Keyed by name, so a later group with the same name replaces an earlier one;
                // children are stored before their parent.
                this[name] = info;
            }
            catch { } // fail silently
        }

        /// <summary>
        /// Get names for all sublayers in a group layer, recursively including those in nested group layers
        /// </summary>
        /// <param name="groupLayerName"></param>
        /// <returns></returns>
        public List<string> GetGroupSublayerNames(string groupLayerName)
        {
            List<string> sublayerNames = new List<string>();
            if (this.ContainsKey(groupLayerName))
            {
                foreach (string s in this[groupLayerName].SublayerNames)
                {
                    sublayerNames.Add(s);
                    // Recursion expands sublayers that are themselves stored groups; a group that
                    // contains its own name would recurse without end.
                    sublayerNames.AddRange(GetGroupSublayerNames(s));
                }
            }
            return sublayerNames;
        }
    }

    /// <summary>
    /// Compares objects (GroupLayerInfo, maybe others too) based on the integer index of their 
    /// corresponding GroupLayer in the Map (here, as assigned by ArcMap)
    /// </summary>
    public class GroupLayerIndexComparer : IComparer
    {
        #region IComparer Members

        public int Compare(object x, object y)
        {
            GroupLayerInfo gx = x as GroupLayerInfo;
            GroupLayerInfo gy = y as GroupLayerInfo;
            // If either object is not a GroupLayerInfo, their ToString text is compared; null
            // input throws.
            if ((gx == null) || (gy == null)) return x.ToString().CompareTo(y.ToString());
            return (gx.Index).CompareTo(gy.Index);
        }

        #endregion

    }

    /// <summary>
    /// Contains information about a GroupLayer currently in an ArcMap project, 
    /// including Name, Index, ParentGroup, and names of all sublayers in the group
    /// </summary>
    public class GroupLayerInfo
    {
        private string _layerName;
        private int _index;
        private string _parentLayerName;
        private double _minScale;
        private double _maxScale;
        private bool _showTips;
        private bool _visible;
        private List<string> _subLayerNames;
        private bool _include;

        /// <summary>
        /// Initialize empty GroupLayerInfo
        /// </summary>
        public GroupLayerInfo() : this("", -1, "") { }
        /// <summary>
        /// Initialize GroupLayerInfo with given name, index (in ArcMap's internal list of ILayers), and parent GroupLayer
        /// </summary>
        /// <param name="name"></param>
        /// <param name="index"></param>
        /// <param name="parentGroupName"></param>
        public GroupLayerInfo(string name, int index, string parentGroupName)
        {
            _layerName = name;
            _index = index;
            _parentLayerName = parentGroupName;
            _subLayerNames = new List<string>();
            // New entries start excluded until SetIncludeAll or the caller sets Include.
            _include = false;
        }

        /// <summary>
        /// Name of the GroupLayer, which in a typical map should be unique
        /// </summary>
        public string Name
        {
            get { return _layerName; }
            set { _layerName = value; }
        }

        /// <summary>
        /// Index of the GroupLayer in the list of ILayer objects maintained by ArcMap.
        /// </summary>
        public int Index
        {
            get { return _index; }
            set { _index = value; }
        }

        /// <summary>
        /// Name of the parent GroupLayer of this GroupLayer.  It may be ""
        /// if GroupLayer is the parent.
        /// </summary>
        public string ParentGroupName
        {
            get { return _parentLayerName; }
            set { _parentLayerName = value; }
        }

        /// <summary>
        /// Names of the sublayers within this GroupLayer, perhaps including nested GroupLayers
        /// </summary>
        public List<string> SublayerNames
        {
            get { return _subLayerNames; }
            set { _subLayerNames = value; }
        }

        /// <summary>
        /// Minimum scale at which the layer will be shown in the map
        /// </summary>
        public double MinimumScale
        {
            get { return _minScale; }
            set { _minScale = value; }
        }

        /// <summary>
        /// Maximum scale at which the layer will be shown in the map
        /// </summary>
        public double MaximumScale
        {
            get { return _maxScale; }
            set { _maxScale = value; }
        }

        /// <summary>
        /// A bool to store whether to show tips for the layer
        /// </summary>
        public bool ShowTips
        {
            get { return _showTips; }
            set { _showTips = value; }
        }

        /// <summary>
        /// A bool to store whether the group layer was visible
        /// </summary>
        public bool Visible
        {
            get { return _visible; }
            set { _visible = value; }
        }

        /// <summary>
        /// A bool to denote whether this GroupLayer should be created by an extension manager, 
        /// particularly when interacting with maps from templates.
        /// </summary>
        public bool Include
        {
            get { return _include; }
            set { _include = value; }
        }
    }
}
