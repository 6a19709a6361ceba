// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto): the display table of a layer, the display field of layers
// and tables, layer weights, IFeatureLayer2 and the map's table collection, with the members 007 uses. Written
// from the callers, not the real library.
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Carto
{
    public partial interface IDisplayTable
    {
        ITable DisplayTable { get; }
        ICursor SearchDisplayTable(IQueryFilter queryFilter, bool recycling);
    }

    public partial interface IFeatureLayer
    {
        string DisplayField { get; set; }
    }

    public partial interface IFeatureLayer2 : IFeatureLayer
    {
        esriGeometryType ShapeType { get; }
    }

    public partial interface ILayerPosition
    {
        double LayerWeight { get; set; }
    }

    public partial interface IStandaloneTable
    {
        string DisplayField { get; set; }
    }

    public partial interface ITableCollection
    {
        int TableCount { get; }
        ITable get_Table(int index);
        void RemoveTable(ITable table);
    }

    public partial interface IUniqueValueRenderer
    {
        string DefaultLabel { get; set; }
    }

    public partial class UniqueValueRendererClass
    {
        public string DefaultLabel { get; set; }
    }

    public partial class FeatureLayerClass : IDisplayTable, IFeatureLayer2, ILayerPosition
    {
        public string DisplayField { get; set; }
        public double LayerWeight { get; set; }
        public esriGeometryType ShapeType { get { return FeatureClass == null ? esriGeometryType.esriGeometryNull : FeatureClass.ShapeType; } }
        /// <summary>
        /// This stub returns the layer itself as its display table, so no joined fields appear. In
        /// ArcObjects, the display table of a layer with joins also holds the fields of the joined
        /// tables.
        /// </summary>
        public ITable DisplayTable { get { return (ITable)this; } }
        public ICursor SearchDisplayTable(IQueryFilter queryFilter, bool recycling) { return ((ITable)this).Search(queryFilter, recycling); }
    }

    public partial class StandaloneTableClass
    {
        public string DisplayField { get; set; }
    }

    public partial class MapClass
    {
        public int TableCount { get { return _tables.Count; } }
        public ITable get_Table(int index) { return _tables[index].Table; }
        public void RemoveTable(ITable table) { IStandaloneTable t = _tables.Find(x => x.Table == table); if (t != null) RemoveStandaloneTable(t); }
    }
}
