// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto): a standalone table in a map is also the dataset and the
// table it shows (IDataset, ITable), as ArcMap's is; its rows are those its definition query lets through. A
// feature layer is the dataset of its feature class (IDataset) as well.
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;

namespace ESRI.ArcGIS.Carto
{
    public partial class StandaloneTableClass : IDataset, ITable
    {
        private IDataset TableDataset { get { return (IDataset)_table; } }

        string IDataset.Name { get { return TableDataset.Name; } }
        string IDataset.BrowseName { get { return TableDataset.BrowseName; } set { TableDataset.BrowseName = value; } }
        string IDataset.Category { get { return TableDataset.Category; } }
        esriDatasetType IDataset.Type { get { return TableDataset.Type; } }
        IName IDataset.FullName { get { return TableDataset.FullName; } }
        IWorkspace IDataset.Workspace { get { return TableDataset.Workspace; } }
        IEnumDataset IDataset.Subsets { get { return TableDataset.Subsets; } }
        bool IDataset.CanDelete() { return TableDataset.CanDelete(); }
        void IDataset.Delete() { TableDataset.Delete(); }
        bool IDataset.CanRename() { return TableDataset.CanRename(); }
        void IDataset.Rename(string name) { TableDataset.Rename(name); }

        private IQueryFilter WithDefinition(IQueryFilter filter)
        {
            if (string.IsNullOrEmpty(DefinitionExpression)) return filter;
            QueryFilterClass q = new QueryFilterClass();
            string w = filter == null ? "" : filter.WhereClause;
            q.WhereClause = string.IsNullOrEmpty(w) ? DefinitionExpression : "(" + DefinitionExpression + ") AND (" + w + ")";
            if (filter != null) q.SubFields = filter.SubFields;
            return q;
        }

        IFields IClass.Fields { get { return _table.Fields; } }
        IIndexes IClass.Indexes { get { return _table.Indexes; } }
        bool IClass.HasOID { get { return _table.HasOID; } }
        string IClass.OIDFieldName { get { return _table.OIDFieldName; } }
        UID IClass.CLSID { get { return _table.CLSID; } }
        UID IClass.EXTCLSID { get { return _table.EXTCLSID; } }
        int IClass.FindField(string name) { return _table.FindField(name); }
        void IClass.AddField(IField field) { _table.AddField(field); }
        void IClass.DeleteField(IField field) { _table.DeleteField(field); }
        void IClass.AddIndex(IIndex index) { _table.AddIndex(index); }
        void IClass.DeleteIndex(IIndex index) { _table.DeleteIndex(index); }
        IRow ITable.CreateRow() { return _table.CreateRow(); }
        IRowBuffer ITable.CreateRowBuffer() { return _table.CreateRowBuffer(); }
        IRow ITable.GetRow(int oid) { return _table.GetRow(oid); }
        ICursor ITable.GetRows(object oids, bool recycling) { return _table.GetRows(oids, recycling); }
        ICursor ITable.Search(IQueryFilter queryFilter, bool recycling) { return _table.Search(WithDefinition(queryFilter), recycling); }
        ICursor ITable.Update(IQueryFilter queryFilter, bool recycling) { return _table.Update(WithDefinition(queryFilter), recycling); }
        ICursor ITable.Insert(bool useBuffering) { return _table.Insert(useBuffering); }
        int ITable.RowCount(IQueryFilter queryFilter) { return _table.RowCount(WithDefinition(queryFilter)); }
        void ITable.DeleteSearchedRows(IQueryFilter queryFilter) { _table.DeleteSearchedRows(WithDefinition(queryFilter)); }
        ISelectionSet ITable.Select(IQueryFilter queryFilter, esriSelectionType selType, esriSelectionOption selOption, IWorkspace selectionContainer)
        {
            return _table.Select(WithDefinition(queryFilter), selType, selOption, selectionContainer);
        }
    }

    public partial class FeatureLayerClass : IDataset
    {
        private IDataset ClassDataset { get { return (IDataset)_fc; } }

        string IDataset.Name { get { return ClassDataset.Name; } }
        string IDataset.BrowseName { get { return ClassDataset.BrowseName; } set { ClassDataset.BrowseName = value; } }
        string IDataset.Category { get { return ClassDataset.Category; } }
        esriDatasetType IDataset.Type { get { return ClassDataset.Type; } }
        IName IDataset.FullName { get { return ClassDataset.FullName; } }
        IWorkspace IDataset.Workspace { get { return ClassDataset.Workspace; } }
        IEnumDataset IDataset.Subsets { get { return ClassDataset.Subsets; } }
        bool IDataset.CanDelete() { return ClassDataset.CanDelete(); }
        void IDataset.Delete() { ClassDataset.Delete(); }
        bool IDataset.CanRename() { return ClassDataset.CanRename(); }
        void IDataset.Rename(string name) { ClassDataset.Rename(name); }
    }
}
