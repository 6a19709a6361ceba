// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto): maps (data frames), layers (feature, group,
// standalone table, raster/TIN/CAD placeholders), definition queries, selections, layer extensions,
// renderers kept as data, and a feature index for nearest-feature queries. Drawing is the host's.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.DataSourcesFile;

namespace ESRI.ArcGIS.Carto
{
    public partial interface ILayer
    {
        string Name { get; set; }
        bool Visible { get; set; }
        bool Valid { get; }
        IEnvelope AreaOfInterest { get; }
        double MinimumScale { get; set; }
        double MaximumScale { get; set; }
        bool ShowTips { get; set; }
    }

    public partial interface ILayerExtensions
    {
        int ExtensionCount { get; }
        object get_Extension(int index);
        void AddExtension(object ext);
        void RemoveExtension(int index);
    }

    public partial interface ILayerEffects
    {
        short Brightness { get; set; }
        short Contrast { get; set; }
        short Transparency { get; set; }
        bool SupportsBrightnessChange { get; }
        bool SupportsContrastChange { get; }
        bool SupportsTransparency { get; }
    }

    public partial interface ILayerEffectDIM
    {
        short DimPercentage { get; set; }
    }

    [Guid("6CA416B1-E160-11D2-9F4E-00C04F6BC78E")]
    public partial interface IDataLayer
    {
        IName DataSourceName { get; set; }
    }

    public partial interface IDataLayer2 : IDataLayer
    {
        bool InWorkspace(IWorkspace workspace);
    }

    public partial interface ITableDefinition
    {
        string DefinitionExpression { get; set; }
    }

    public partial interface IFeatureLayerDefinition2 : ITableDefinition
    {
        IFeatureLayer CreateSelectionLayer(string layerName, bool useCurrentSelection, string joinTableNames, string expression);
    }

    public partial interface ITableSelection
    {
        ISelectionSet SelectionSet { get; set; }
    }

    public partial interface IFeatureSelection
    {
        ISelectionSet SelectionSet { get; set; }
    }

    public partial interface IFieldInfo
    {
        string Alias { get; set; }
        bool Visible { get; set; }
        INumberFormat NumberFormat { get; set; }
    }

    public partial class FieldInfoClass : IFieldInfo
    {
        public string Alias { get; set; }
        public bool Visible { get; set; }
        public INumberFormat NumberFormat { get; set; }
    }

    public partial interface ITableFields
    {
        int FieldCount { get; }
        IField get_Field(int index);
        IFieldInfo get_FieldInfo(int index);
        int FindField(string name);
    }

    public partial interface ILayerFields : ITableFields { }

    public partial interface IFeatureRenderer { }
    public partial interface IRasterRenderer { }

    public partial interface IFeatureLayer : ILayer
    {
        IFeatureClass FeatureClass { get; set; }
        IFeatureCursor Search(IQueryFilter queryFilter, bool recycling);
    }

    public partial interface IGeoFeatureLayer : IFeatureLayer
    {
        IFeatureRenderer Renderer { get; set; }
        UID RendererPropertyPageClassID { get; set; }
        IFeatureClass DisplayFeatureClass { get; }
    }

    public partial interface ICompositeLayer
    {
        int Count { get; }
        ILayer get_Layer(int index);
    }

    [Guid("EDAD6644-1810-11D1-86AE-0000F8751720")]
    public partial interface IGroupLayer : ILayer
    {
        bool Expanded { get; set; }
        void Add(ILayer layer);
        void Delete(ILayer layer);
        void Clear();
    }

    public partial interface IStandaloneTable
    {
        string Name { get; set; }
        ITable Table { get; set; }
        bool Valid { get; }
    }

    public partial interface IRasterLayer : ILayer
    {
        void CreateFromDataset(IRasterDataset rasterDataset);
        void CreateFromFilePath(string path);
        string FilePath { get; }
        IRaster Raster { get; }
        IRasterRenderer Renderer { get; set; }
    }

    public partial interface ITinLayer : ILayer
    {
        ITin Dataset { get; set; }
    }

    public partial interface ICadLayer : ILayer
    {
        ICadDrawingDataset CadDrawingDataset { get; set; }
    }

    public partial interface ILayerFactory
    {
        IEnumLayer Create(object data);
    }

    /// <summary>Common layer data: name, visibility, scales, extensions and effects.</summary>
    public abstract partial class LayerBase : ILayer, ILayerExtensions, ILayerEffects, ILayerEffectDIM
    {
        private readonly List<object> _extensions = new List<object>();

        protected LayerBase() { Visible = true; }

        public string Name { get; set; }
        public bool Visible { get; set; }
        public virtual bool Valid { get { return true; } }
        public virtual IEnvelope AreaOfInterest { get { return new EnvelopeClass(); } }
        public double MinimumScale { get; set; }
        public double MaximumScale { get; set; }
        public bool ShowTips { get; set; }

        public int ExtensionCount { get { return _extensions.Count; } }
        public object get_Extension(int index) { return _extensions[index]; }
        public void AddExtension(object ext) { _extensions.Add(ext); }
        public void RemoveExtension(int index) { _extensions.RemoveAt(index); }

        public short Brightness { get; set; }
        public short Contrast { get; set; }
        public short Transparency { get; set; }
        /// <summary>
        /// All three Supports properties report true for every layer in this stub. In ArcMap a
        /// feature layer supports transparency, but brightness and contrast changes are only for
        /// raster layers.
        /// </summary>
        public bool SupportsBrightnessChange { get { return true; } }
        public bool SupportsContrastChange { get { return true; } }
        public bool SupportsTransparency { get { return true; } }
        public short DimPercentage { get; set; }
    }

    /// <summary>A layer on a feature class, with its definition query, selection, field infos and renderer.</summary>
    [Guid("40A9E885-5533-11D0-98BE-00805F7CED21")]
    public partial class FeatureLayerClass : LayerBase, IGeoFeatureLayer, IDataLayer2, IFeatureLayerDefinition2, IFeatureSelection, ITableSelection, ILayerFields, IGeoDataset, ITable
    {
        private IFeatureClass _fc;
        private readonly Dictionary<string, IFieldInfo> _fieldInfos = new Dictionary<string, IFieldInfo>(StringComparer.OrdinalIgnoreCase);
        private ISelectionSet _selection;
        private IName _dataSourceName;

        public FeatureLayerClass() { DefinitionExpression = ""; }

        public IFeatureClass FeatureClass
        {
            get { return _fc; }
            set
            {
                _fc = value;
                if (value != null && string.IsNullOrEmpty(Name)) Name = ((IDataset)value).Name;
                // As in ArcMap, a layer given its data draws with a simple renderer until it is given another.
                if (value != null && Renderer == null) Renderer = new SimpleRendererClass { Symbol = DefaultSymbol(value.ShapeType) };
                _selection = null;
            }
        }

        private static ISymbol DefaultSymbol(esriGeometryType shape)
        {
            IColor grey = new RgbColorClass { Red = 190, Green = 190, Blue = 190 };
            if (shape == esriGeometryType.esriGeometryPoint || shape == esriGeometryType.esriGeometryMultipoint) return new SimpleMarkerSymbolClass { Color = grey, Size = 4 };
            if (shape == esriGeometryType.esriGeometryPolyline) return new SimpleLineSymbolClass { Color = grey, Width = 1 };
            return new SimpleFillSymbolClass();
        }

        public IFeatureClass DisplayFeatureClass { get { return _fc; } }
        public IFeatureRenderer Renderer { get; set; }
        public UID RendererPropertyPageClassID { get; set; }
        public string DefinitionExpression { get; set; }
        public override bool Valid { get { return _fc != null; } }
        public override IEnvelope AreaOfInterest { get { return _fc == null ? new EnvelopeClass() : ((IGeoDataset)_fc).Extent; } }
        public IEnvelope Extent { get { return AreaOfInterest; } }
        public ISpatialReference SpatialReference { get { return _fc == null ? null : ((IGeoDataset)_fc).SpatialReference; } }

        public IName DataSourceName
        {
            get { return _dataSourceName ?? (_fc == null ? null : ((IDataset)_fc).FullName); }
            set
            {
                _dataSourceName = value;
                try { FeatureClass = value == null ? null : value.Open() as IFeatureClass; }
                catch (COMException) { _fc = null; }
            }
        }

        public bool InWorkspace(IWorkspace workspace) { return _fc != null && ((IDataset)_fc).Workspace == workspace; }

        /// <summary>The filter with the definition query joined in.</summary>
        internal IQueryFilter WithDefinition(IQueryFilter filter)
        {
            if (string.IsNullOrEmpty(DefinitionExpression)) return filter;
            ISpatialFilter sf = filter as ISpatialFilter;
            QueryFilterClass q = sf != null ? new SpatialFilterClass { Geometry = sf.Geometry, SpatialRel = sf.SpatialRel, GeometryField = sf.GeometryField } : new QueryFilterClass();
            string w = filter == null ? "" : filter.WhereClause;
            q.WhereClause = string.IsNullOrEmpty(w) ? DefinitionExpression : "(" + DefinitionExpression + ") AND (" + w + ")";
            if (filter != null) q.SubFields = filter.SubFields;
            return q;
        }

        public IFeatureCursor Search(IQueryFilter queryFilter, bool recycling) { return _fc.Search(WithDefinition(queryFilter), recycling); }

        /// <summary>
        /// In this stub joinTableNames is ignored, whereas ArcObjects uses it to name the joined
        /// tables that the new layer keeps.
        /// </summary>
        public IFeatureLayer CreateSelectionLayer(string layerName, bool useCurrentSelection, string joinTableNames, string expression)
        {
            FeatureLayerClass l = new FeatureLayerClass { Name = layerName, FeatureClass = _fc };
            string expr = expression ?? "";
            if (useCurrentSelection && _selection != null && _selection.Count > 0)
            {
                List<int> ids = new List<int>();
                IEnumIDs e = _selection.IDs;
                for (int id = e.Next(); id != -1; id = e.Next()) ids.Add(id);
                string inList = ((ITable)_fc).OIDFieldName + " IN (" + string.Join(",", ids) + ")";
                expr = expr.Length == 0 ? inList : "(" + expr + ") AND " + inList;
            }
            l.DefinitionExpression = expr;
            return l;
        }

        public ISelectionSet SelectionSet
        {
            get
            {
                if (_selection == null && _fc != null) _selection = ((ITable)_fc).Select(null, esriSelectionType.esriSelectionTypeHybrid, esriSelectionOption.esriSelectionOptionEmpty, null);
                return _selection;
            }
            set { _selection = value; if (FeatureLayerSelectionChanged != null) FeatureLayerSelectionChanged(); }
        }

        // ITableFields / ILayerFields
        public int FieldCount { get { return _fc == null ? 0 : _fc.Fields.FieldCount; } }
        public IField get_Field(int index) { return _fc.Fields.get_Field(index); }
        public int FindField(string name) { return _fc == null ? -1 : _fc.FindField(name); }

        public IFieldInfo get_FieldInfo(int index)
        {
            string name = get_Field(index).Name;
            IFieldInfo fi;
            if (!_fieldInfos.TryGetValue(name, out fi))
            {
                fi = new FieldInfoClass { Alias = get_Field(index).AliasName, Visible = true };
                _fieldInfos[name] = fi;
            }
            return fi;
        }

        // ITable through the layer: the layer's rows are those its definition query lets through.
        private ITable T { get { return (ITable)_fc; } }
        public IFields Fields { get { return T.Fields; } }
        public IIndexes Indexes { get { return T.Indexes; } }
        public bool HasOID { get { return true; } }
        public string OIDFieldName { get { return T.OIDFieldName; } }
        public UID CLSID { get { return T.CLSID; } }
        public UID EXTCLSID { get { return T.EXTCLSID; } }
        public void AddField(IField field) { T.AddField(field); }
        public void DeleteField(IField field) { T.DeleteField(field); }
        public void AddIndex(IIndex index) { T.AddIndex(index); }
        public void DeleteIndex(IIndex index) { T.DeleteIndex(index); }
        public IRow CreateRow() { return T.CreateRow(); }
        public IRowBuffer CreateRowBuffer() { return T.CreateRowBuffer(); }
        public IRow GetRow(int oid) { return T.GetRow(oid); }
        public ICursor GetRows(object oids, bool recycling) { return T.GetRows(oids, recycling); }
        ICursor ITable.Search(IQueryFilter queryFilter, bool recycling) { return T.Search(WithDefinition(queryFilter), recycling); }
        public ICursor Update(IQueryFilter queryFilter, bool recycling) { return T.Update(WithDefinition(queryFilter), recycling); }
        public ICursor Insert(bool useBuffering) { return T.Insert(useBuffering); }
        public int RowCount(IQueryFilter queryFilter) { return T.RowCount(WithDefinition(queryFilter)); }
        public void DeleteSearchedRows(IQueryFilter queryFilter) { T.DeleteSearchedRows(WithDefinition(queryFilter)); }
        public ISelectionSet Select(IQueryFilter queryFilter, esriSelectionType selType, esriSelectionOption selOption, IWorkspace selectionContainer)
        {
            return T.Select(WithDefinition(queryFilter), selType, selOption, selectionContainer);
        }
    }

    public partial class FeatureLayer : FeatureLayerClass { }

    public partial class GroupLayerClass : LayerBase, IGroupLayer, ICompositeLayer
    {
        private readonly List<ILayer> _layers = new List<ILayer>();

        public bool Expanded { get; set; }
        public int Count { get { return _layers.Count; } }
        public ILayer get_Layer(int index) { return _layers[index]; }
        public void Add(ILayer layer) { _layers.Add(layer); }
        public void Delete(ILayer layer) { _layers.Remove(layer); }
        public void Clear() { _layers.Clear(); }
        internal void Insert(int index, ILayer layer) { _layers.Insert(Math.Max(0, Math.Min(index, _layers.Count)), layer); }

        public override IEnvelope AreaOfInterest
        {
            get
            {
                EnvelopeClass e = new EnvelopeClass();
                foreach (ILayer l in _layers) e.Union(l.AreaOfInterest);
                return e;
            }
        }
    }

    /// <summary>A table in a map's table list, with its definition query and selection.</summary>
    public partial class StandaloneTableClass : IStandaloneTable, IDataLayer2, ITableDefinition, ITableSelection, ITableFields
    {
        private ITable _table;
        private ISelectionSet _selection;

        public StandaloneTableClass() { DefinitionExpression = ""; }

        public string Name { get; set; }
        public string DefinitionExpression { get; set; }
        public bool Valid { get { return _table != null; } }

        public ITable Table
        {
            get { return _table; }
            set { _table = value; if (value != null && string.IsNullOrEmpty(Name)) Name = ((IDataset)value).Name; _selection = null; }
        }

        public IName DataSourceName
        {
            get { return _table == null ? null : ((IDataset)_table).FullName; }
            set { try { Table = value == null ? null : value.Open() as ITable; } catch (COMException) { _table = null; } }
        }

        public bool InWorkspace(IWorkspace workspace) { return _table != null && ((IDataset)_table).Workspace == workspace; }

        public ISelectionSet SelectionSet
        {
            get
            {
                if (_selection == null && _table != null) _selection = _table.Select(null, esriSelectionType.esriSelectionTypeHybrid, esriSelectionOption.esriSelectionOptionEmpty, null);
                return _selection;
            }
            set { _selection = value; }
        }

        public int FieldCount { get { return _table == null ? 0 : _table.Fields.FieldCount; } }
        public IField get_Field(int index) { return _table.Fields.get_Field(index); }
        /// <summary>
        /// This stub makes a new field info on each call, so an alias or visibility set on it is
        /// lost by the next call. The feature layer here and ArcMap keep one field info per field.
        /// </summary>
        public IFieldInfo get_FieldInfo(int index) { return new FieldInfoClass { Alias = get_Field(index).AliasName, Visible = true }; }
        public int FindField(string name) { return _table == null ? -1 : _table.FindField(name); }
    }

    /// <summary>A raster layer keeps its source path; a layer made from a file path has the ASCII grid raster of that file.</summary>
    public partial class RasterLayerClass : LayerBase, IRasterLayer, IDataLayer2
    {
        /// <summary>
        /// No raster layer here overrides AreaOfInterest, so it stays LayerBase's empty envelope,
        /// unlike ArcObjects, where it is the raster's extent.
        /// </summary>
        private string _path;

        public void CreateFromDataset(IRasterDataset rasterDataset)
        {
            IDataset ds = rasterDataset as IDataset;
            // In this stub, CreateFromDataset only records a workspace path plus dataset name and
            // leaves DataSourceName null, whereas ArcObjects links the layer to the dataset
            // itself.
            _path = ds == null ? "" : ds.Workspace.PathName + "\\" + ds.Name;
            if (string.IsNullOrEmpty(Name) && ds != null) Name = ds.Name;
        }

        public void CreateFromFilePath(string path) { _path = path; if (string.IsNullOrEmpty(Name)) Name = System.IO.Path.GetFileName(path); DataSourceName = DataSourcesRaster.AsciiGridRaster.NameOf(path); }
        public string FilePath { get { return _path; } }
        public IRaster Raster { get { return DataSourcesRaster.AsciiGridRaster.Open(_path); } }
        public IRasterRenderer Renderer { get; set; }
        public override bool Valid { get { return System.IO.File.Exists(_path ?? ""); } }
        public IName DataSourceName { get; set; }
        /// <summary>
        /// Always false in this stub, whereas ArcObjects tells whether the raster's data lies in
        /// the given workspace.
        /// </summary>
        public bool InWorkspace(IWorkspace workspace) { return false; }
    }

    /// <summary>A TIN layer placeholder (no TIN engine).</summary>
    public partial class TinLayerClass : LayerBase, ITinLayer
    {
        public ITin Dataset { get; set; }
        public override bool Valid { get { return Dataset != null; } }
    }

    /// <summary>A CAD layer placeholder (no CAD engine).</summary>
    public partial class CadLayerClass : LayerBase, ICadLayer
    {
        public ICadDrawingDataset CadDrawingDataset { get; set; }
        public override bool Valid { get { return CadDrawingDataset != null; } }
    }

    /// <summary>CAD drawings cannot be read here; the factory makes no layers.</summary>
    public partial class CadFeatureLayerFactoryClass : ILayerFactory
    {
        public IEnumLayer Create(object data) { return new EnumLayerList(new List<ILayer>()); }
    }

    internal class EnumLayerList : IEnumLayer
    {
        private readonly List<ILayer> _list;
        private int _pos;
        public EnumLayerList(List<ILayer> list) { _list = list; }
        public ILayer Next() { return _pos < _list.Count ? _list[_pos++] : null; }
        public void Reset() { _pos = 0; }
    }

    public partial interface IFeatureIndex
    {
        IFeatureClass FeatureClass { get; set; }
        IFeatureCursor FeatureCursor { get; set; }
        void Index(ITrackCancel trackCancel, IEnvelope processingExtent);
    }

    public partial interface IFeatureIndex2 : IFeatureIndex
    {
        void set_OutputSpatialReference(string fieldName, ISpatialReference spatialReference);
    }

    public partial interface IIndexQuery2
    {
        void NearestFeatures(IGeometry geometry, out object oids, out double distance);
    }

    /// <summary>Indexes the features of a class (or a cursor) and finds the ones nearest to a geometry.</summary>
    public partial class FeatureIndexClass : IFeatureIndex2, IIndexQuery2
    {
        private readonly List<KeyValuePair<int, NetTopologySuite.Geometries.Geometry>> _items = new List<KeyValuePair<int, NetTopologySuite.Geometries.Geometry>>();

        public IFeatureClass FeatureClass { get; set; }
        public IFeatureCursor FeatureCursor { get; set; }
        /// <summary>
        /// The output spatial reference is ignored in this stub, so distances are measured in the
        /// features' own coordinates, whereas ArcObjects indexes the shapes in that spatial
        /// reference.
        /// </summary>
        public void set_OutputSpatialReference(string fieldName, ISpatialReference spatialReference) { }

        /// <summary>
        /// In this stub trackCancel and processingExtent are ignored. Every non-empty shape from
        /// the cursor, or else from the whole feature class, is indexed, whereas ArcObjects limits
        /// the index to the processing extent.
        /// </summary>
        public void Index(ITrackCancel trackCancel, IEnvelope processingExtent)
        {
            _items.Clear();
            IFeatureCursor c = FeatureCursor ?? (FeatureClass == null ? null : FeatureClass.Search(null, false));
            if (c == null) return;
            for (IFeature f = c.NextFeature(); f != null; f = c.NextFeature())
                if (f.Shape != null && !f.Shape.IsEmpty) _items.Add(new KeyValuePair<int, NetTopologySuite.Geometries.Geometry>(f.OID, NtsConvert.ToNts(f.Shape)));
        }

        public void NearestFeatures(IGeometry geometry, out object oids, out double distance)
        {
            NetTopologySuite.Geometries.Geometry g = NtsConvert.ToNts(geometry);
            double best = double.MaxValue;
            List<int> found = new List<int>();
            foreach (KeyValuePair<int, NetTopologySuite.Geometries.Geometry> kv in _items)
            {
                double d = g.Distance(kv.Value);
                if (d < best) { best = d; found.Clear(); found.Add(kv.Key); }
                else if (d == best) found.Add(kv.Key);
            }
            oids = found.Count == 0 ? null : found.ToArray();
            distance = found.Count == 0 ? 0 : best;
        }
    }
}
