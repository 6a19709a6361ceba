// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geodatabase): schema edits of a field (model name, alias, default
// value, domain), deleting a set of features, feature datasets (a stand-in workspace holds none) and query
// definitions, with the members 007 uses. Written from the callers, not the real library.
using System;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.esriSystem;

namespace ESRI.ArcGIS.Geodatabase
{
    public partial interface IClassSchemaEdit3
    {
        void AlterFieldModelName(string fieldName, string modelName);
        void AlterFieldAliasName(string fieldName, string aliasName);
        void AlterDefaultValue(string fieldName, object value);
        void AlterDomain(string fieldName, IDomain domain);
    }

    public partial interface IFeatureEdit
    {
        void DeleteSet(ISet features);
    }

    public partial interface IFeatureDataset
    {
        IFeatureClass CreateFeatureClass(string name, IFields fields, UID clsid, UID extclsid, esriFeatureType featureType, string shapeFieldName, string configKeyword);
    }

    public partial interface IFeatureWorkspace
    {
        IFeatureDataset OpenFeatureDataset(string name);
    }

    public partial class GdbTable : IClassSchemaEdit3
    {
        private FieldClass EditField(string fieldName)
        {
            int i = Fields.FindField(fieldName);
            if (i < 0) throw new COMException("Field not found: " + fieldName, -2147219703);
            return (FieldClass)Fields.get_Field(i);
        }

        public void AlterFieldModelName(string fieldName, string modelName) { EditField(fieldName).ModelName = modelName; }
        public void AlterFieldAliasName(string fieldName, string aliasName) { EditField(fieldName).AliasName = aliasName; }
        public void AlterDefaultValue(string fieldName, object value) { EditField(fieldName).DefaultValue = value; }
        public void AlterDomain(string fieldName, IDomain domain) { EditField(fieldName).Domain = domain; }
    }

    // GdbRow's DeleteSet (IRowEdit) deletes every feature of the set.
    public partial class GdbRow : IFeatureEdit
    {
    }

    public partial interface IQueryDef
    {
        string Tables { get; set; }
        string SubFields { get; set; }
        string WhereClause { get; set; }
        ICursor Evaluate();
    }

    /// <summary>A query definition: the stand-in's workspaces run no SQL of their own, so Evaluate fails as on a
    /// workspace without query support.</summary>
    public partial class QueryDefClass : IQueryDef
    {
        public string Tables { get; set; }
        public string SubFields { get; set; }
        public string WhereClause { get; set; }
        public ICursor Evaluate() { throw new COMException("Query definitions are not supported by this workspace.", -2147216072); }
    }

    public partial interface IFeatureWorkspace
    {
        IQueryDef CreateQueryDef();
    }

    public partial class GdbWorkspace
    {
        public IQueryDef CreateQueryDef() { return new QueryDefClass(); }

        /// <summary>The stand-in's workspaces hold tables and feature classes only, no feature datasets.</summary>
        public IFeatureDataset OpenFeatureDataset(string name)
        {
            throw new COMException("The feature dataset " + name + " does not exist.", -2147220956);
        }
    }
}
