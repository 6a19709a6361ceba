// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geodatabase): copying data between workspaces (feature
// data converter, data transfer, export), fetching features by id, row sets, spatial cache, and the names
// of datasets the stand-in cannot open (raster, CAD, TIN, network).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Geodatabase
{
    public partial interface IInvalidObjectInfo
    {
        int InvalidObjectID { get; }
        string ErrorDescription { get; }
    }

    public partial interface IEnumInvalidObject
    {
        IInvalidObjectInfo Next();
        void Reset();
    }

    internal class InvalidObjectInfo : IInvalidObjectInfo
    {
        public int InvalidObjectID { get; set; }
        public string ErrorDescription { get; set; }
    }

    internal class EnumInvalidObject : IEnumInvalidObject
    {
        internal readonly List<IInvalidObjectInfo> List = new List<IInvalidObjectInfo>();
        private int _pos;
        public IInvalidObjectInfo Next() { return _pos < List.Count ? List[_pos++] : null; }
        public void Reset() { _pos = 0; }
    }

    public partial interface IFeatureDataConverter
    {
        IEnumInvalidObject ConvertFeatureClass(IFeatureClassName inputName, IQueryFilter inputQueryFilter, IFeatureDatasetName outputFDatasetName, IFeatureClassName outputFClassName, IGeometryDef outputGeometryDef, IFields outputFields, string configKey, int flushInterval, int parentHWND);
        IEnumInvalidObject ConvertTable(IDatasetName inputName, IQueryFilter inputQueryFilter, IDatasetName outputName, IFields outputFields, string configKey, int flushInterval, int parentHWND);
    }

    public partial interface IFeatureDatasetName { }

    public partial interface IFeatureProgress_Event { }

    /// <summary>Copies the rows of a table or feature class into a new one in another workspace.</summary>
    public partial class FeatureDataConverterClass : IFeatureDataConverter, IFeatureProgress_Event
    {
        /// <summary>
        /// Only the input name, filter, output class name and fields are used. outputFDatasetName,
        /// outputGeometryDef, configKey, flushInterval and parentHWND are ignored, so the output is
        /// never placed in a feature dataset, unlike the ArcObjects converter.
        /// </summary>
        public IEnumInvalidObject ConvertFeatureClass(IFeatureClassName inputName, IQueryFilter inputQueryFilter, IFeatureDatasetName outputFDatasetName, IFeatureClassName outputFClassName, IGeometryDef outputGeometryDef, IFields outputFields, string configKey, int flushInterval, int parentHWND)
        {
            return Copy((IDatasetName)inputName, inputQueryFilter, (IDatasetName)outputFClassName, outputFields);
        }

        /// <summary>
        /// configKey, flushInterval and parentHWND are ignored here as well.
        /// </summary>
        public IEnumInvalidObject ConvertTable(IDatasetName inputName, IQueryFilter inputQueryFilter, IDatasetName outputName, IFields outputFields, string configKey, int flushInterval, int parentHWND)
        {
            return Copy(inputName, inputQueryFilter, outputName, outputFields);
        }

        internal static IEnumInvalidObject Copy(IDatasetName inputName, IQueryFilter filter, IDatasetName outputName, IFields outputFields)
        {
            ITable source = (ITable)((IName)inputName).Open();
            IFeatureWorkspace target = (IFeatureWorkspace)((IName)outputName.WorkspaceName).Open();
            IFields fields = outputFields ?? ((FieldsClass)source.Fields).Copy();
            ITable dest = target.CreateTable(outputName.Name, fields, null, null, "");
            EnumInvalidObject errors = new EnumInvalidObject();
            ICursor from = source.Search(filter, false);
            ICursor into = dest.Insert(true);
            for (IRow r = from.NextRow(); r != null; r = from.NextRow())
            {
                try { into.InsertRow(r); }
                catch (COMException e) { errors.List.Add(new InvalidObjectInfo { InvalidObjectID = r.OID, ErrorDescription = e.Message }); }
            }
            into.Flush();
            return errors;
        }
    }

    /// <summary>The coclass interface, as the interop assembly has it: the parts cast a FeatureDataConverterClass to it.</summary>
    public partial interface FeatureDataConverter : IFeatureDataConverter, IFeatureProgress_Event { }

    public partial interface IEnumNameMapping
    {
        void Reset();
    }

    internal class EnumNameMapping : IEnumNameMapping
    {
        internal readonly List<IName> Names = new List<IName>();
        public void Reset() { }
    }

    /// <summary>Copies whole datasets into another workspace under their own names.</summary>
    public partial class GeoDBDataTransferClass
    {
        /// <summary>
        /// The mapping only lists the source names and holds no target names that could be renamed
        /// to settle a conflict, as the ArcObjects mapping does. A true result still means some
        /// name already exists in the target, and Transfer copies under the same names regardless.
        /// </summary>
        public bool GenerateNameMapping(IEnumName fromNames, IName toName, out IEnumNameMapping mapping)
        {
            EnumNameMapping m = new EnumNameMapping();
            fromNames.Reset();
            for (IName n = fromNames.Next(); n != null; n = fromNames.Next()) m.Names.Add(n);
            mapping = m;
            IWorkspace2 target = toName.Open() as IWorkspace2;
            return target != null && m.Names.OfType<IDatasetName>().Any(n => target.get_NameExists(n.Type, n.Name));
        }

        public void Transfer(IEnumNameMapping mapping, IName toName)
        {
            foreach (IDatasetName n in ((EnumNameMapping)mapping).Names.OfType<IDatasetName>())
            {
                DatasetNameBase outName = n.Type == esriDatasetType.esriDTFeatureClass ? (DatasetNameBase)new FeatureClassNameClass() : new TableNameClass();
                outName.Name = n.Name;
                outName.WorkspaceName = (IWorkspaceName)toName;
                FeatureDataConverterClass.Copy(n, null, outName, null);
            }
        }
    }

    public partial interface IGeoDatabaseBridge2
    {
        IFeatureCursor GetFeatures(IFeatureClass featureClass, ref int[] oids, bool recycling);
    }

    public partial class GeoDatabaseHelperClass : IGeoDatabaseBridge2
    {
        public IFeatureCursor GetFeatures(IFeatureClass featureClass, ref int[] oids, bool recycling)
        {
            return (IFeatureCursor)((ITable)featureClass).GetRows(oids, recycling);
        }
    }

    public partial interface IRowEdit
    {
        void DeleteSet(ISet rows);
    }

    public partial class GdbRow : IRowEdit
    {
        /// <summary>Deletes every row of the set.</summary>
        public void DeleteSet(ISet rows)
        {
            rows.Reset();
            for (object o = rows.Next(); o != null; o = rows.Next()) ((IRow)o).Delete();
        }
    }

    public partial interface ISpatialCacheManager2
    {
        bool CacheIsFull { get; }
        IEnvelope CacheExtent { get; }
        void FillCache(IEnvelope extent);
        void EmptyCache();
    }

    /// <summary>The tables are in memory already, so the spatial cache only keeps its extent.</summary>
    public partial class GdbWorkspace : ISpatialCacheManager2
    {
        private IEnvelope _cacheExtent;
        /// <summary>
        /// CacheIsFull stays false even after FillCache, whereas the ArcObjects spatial cache
        /// manager reports true once its cache has been filled.
        /// </summary>
        public bool CacheIsFull { get { return false; } }
        public IEnvelope CacheExtent { get { return _cacheExtent; } }
        public void FillCache(IEnvelope extent) { _cacheExtent = extent; }
        public void EmptyCache() { _cacheExtent = null; }
    }

    public partial interface IDatasetComponent
    {
        object DataElement { get; }
    }

    public partial interface IEnumGeometryBind
    {
        void BindGeometrySource(IQueryFilter outputFilter, object source);
    }

    /// <summary>Enumerates the shapes of a feature class (or of the rows a filter selects).</summary>
    public partial class EnumFeatureGeometryClass : IEnumGeometryBind, IEnumGeometry
    {
        private readonly List<IGeometry> _shapes = new List<IGeometry>();
        private int _pos;

        public void BindGeometrySource(IQueryFilter outputFilter, object source)
        {
            _shapes.Clear();
            IFeatureCursor c = source is IFeatureClass ? ((IFeatureClass)source).Search(outputFilter, false) : (IFeatureCursor)source;
            for (IFeature f = c.NextFeature(); f != null; f = c.NextFeature())
                if (f.Shape != null) _shapes.Add(f.Shape);
            _pos = 0;
        }

        public int Count { get { return _shapes.Count; } }
        public IGeometry Next() { return _pos < _shapes.Count ? _shapes[_pos++] : null; }
        public void Reset() { _pos = 0; }
    }

    /// <summary>Names of datasets the stand-in has no engine for; opening them fails.</summary>
    public abstract partial class UnopenableDatasetName : DatasetNameBase
    {
        public override object Open() { throw new COMException("This kind of data cannot be opened: " + Name, -2147220655); }
    }

    public partial class TinNameClass : UnopenableDatasetName
    {
        public TinNameClass() { Type = esriDatasetType.esriDTTin; }
    }

    public partial interface INetworkDatasetName
    {
        IDatasetName FeatureDatasetName { get; set; }
    }

    public partial class NetworkDatasetNameClass : UnopenableDatasetName, INetworkDatasetName
    {
        public NetworkDatasetNameClass() { Type = esriDatasetType.esriDTNetworkDataset; }
        public IDatasetName FeatureDatasetName { get; set; }
    }

    public partial class RasterDatasetNameClass : UnopenableDatasetName
    {
        public RasterDatasetNameClass() { Type = esriDatasetType.esriDTRasterDataset; }
    }

    public partial interface INetworkAttribute
    {
        string Name { get; }
        esriNetworkAttributeDataType DataType { get; }
    }

    public partial interface INetworkDataset
    {
        int AttributeCount { get; }
        INetworkAttribute get_Attribute(int index);
        INetworkAttribute get_AttributeByName(string name);
    }

    public partial interface IRasterProps
    {
        int Width { get; }
        int Height { get; }
        object NoDataValue { get; }
    }

    public partial interface IRaster2
    {
        object GetPixelValue(int band, int col, int row);
    }

    public partial interface IRasterBandCollection
    {
        IEnumRasterBand Bands { get; }
        ESRI.ArcGIS.DataSourcesRaster.IRasterBand Item(int index);
    }

    public partial interface IEnumRasterBand
    {
        ESRI.ArcGIS.DataSourcesRaster.IRasterBand Next();
        void Reset();
    }


    public partial interface IRasterStatistics
    {
        bool IsValid { get; }
        double Maximum { get; }
        double Minimum { get; }
        double Mean { get; }
        double Mode { get; }
        void Recalculate();
    }
}

namespace ESRI.ArcGIS.DataSourcesFile
{
    using ESRI.ArcGIS.Geodatabase;

    public partial interface IArcInfoTable
    {
        void AddIndex(string fieldName);
        void DeleteIndex(string indexName);
    }

    public partial interface ICadDrawingDataset { }

    public partial class CadDrawingNameClass : UnopenableDatasetName
    {
        public CadDrawingNameClass() { Type = esriDatasetType.esriDTCadDrawing; }
    }
}

namespace ESRI.ArcGIS.DataSourcesRaster
{
    using ESRI.ArcGIS.Geodatabase;

    public partial interface IRasterBand
    {
        IRasterColormap Colormap { get; }
        IRasterStatistics Statistics { get; }
        string Bandname { get; }
        ITable AttributeTable { get; }
    }
}

namespace ESRI.ArcGIS.ADF
{
    /// <summary>Releases the objects it manages when disposed (nothing to release for managed stand-ins).</summary>
    public partial class ComReleaser : IDisposable
    {
        private readonly List<object> _objects = new List<object>();
        public void ManageLifetime(object o) { _objects.Add(o); }
        /// <summary>
        /// Dispose only empties the list, while the ArcObjects ComReleaser releases each managed
        /// COM object through Marshal.ReleaseComObject.
        /// </summary>
        public void Dispose() { _objects.Clear(); }
    }
}
