// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geodatabase): attribute domains (coded value and range), the
// workspace's list of them (held with the open workspace), model names of fields and the other members 007's
// build-out schema uses. Written from the callers, not the real library.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;

namespace ESRI.ArcGIS.Geodatabase
{
    public enum esriDomainType
    {
        esriDTRange = 1,
        esriDTCodedValue = 2,
        esriDTString = 3
    }

    public enum esriMergePolicyType { esriMPTSumValues = 1, esriMPTAreaWeighted = 2, esriMPTDefaultValue = 3 }

    public enum esriSplitPolicyType { esriSPTGeometryRatio = 1, esriSPTDuplicate = 2, esriSPTDefaultValue = 3 }

    public partial interface IDomain
    {
        string Name { get; set; }
        string Description { get; set; }
        esriFieldType FieldType { get; set; }
        esriDomainType Type { get; }
        esriMergePolicyType MergePolicy { get; set; }
        esriSplitPolicyType SplitPolicy { get; set; }
    }

    public partial interface ICodedValueDomain
    {
        int CodeCount { get; }
        object get_Value(int index);
        string get_Name(int index);
        void AddCode(object value, string name);
    }

    public partial interface IRangeDomain
    {
        object MinValue { get; set; }
        object MaxValue { get; set; }
    }

    public partial interface IEnumDomain
    {
        IDomain Next();
        void Reset();
    }

    public partial interface IWorkspaceDomains
    {
        IDomain get_DomainByName(string name);
        int AddDomain(IDomain domain);
        IEnumDomain Domains { get; }
        bool get_CanDeleteDomain(string name);
        void DeleteDomain(string name);
    }

    public abstract class DomainBase : IDomain
    {
        public string Name { get; set; }
        public string Description { get; set; }
        public esriFieldType FieldType { get; set; }
        public abstract esriDomainType Type { get; }
        public esriMergePolicyType MergePolicy { get; set; }
        public esriSplitPolicyType SplitPolicy { get; set; }
    }

    public partial class CodedValueDomainClass : DomainBase, ICodedValueDomain
    {
        private readonly List<KeyValuePair<object, string>> _codes = new List<KeyValuePair<object, string>>();
        public override esriDomainType Type { get { return esriDomainType.esriDTCodedValue; } }
        public int CodeCount { get { return _codes.Count; } }
        public object get_Value(int index) { return _codes[index].Key; }
        public string get_Name(int index) { return _codes[index].Value; }
        public void AddCode(object value, string name) { _codes.Add(new KeyValuePair<object, string>(value, name)); }
    }

    public partial class RangeDomainClass : DomainBase, IRangeDomain
    {
        public override esriDomainType Type { get { return esriDomainType.esriDTRange; } }
        public object MinValue { get; set; }
        public object MaxValue { get; set; }
    }

    internal sealed class EnumDomain : IEnumDomain
    {
        private readonly List<IDomain> _list;
        private int _pos;
        public EnumDomain(IEnumerable<IDomain> list) { _list = list.ToList(); }
        public IDomain Next() { return _pos < _list.Count ? _list[_pos++] : null; }
        public void Reset() { _pos = 0; }
    }

    /// <summary>The model name a field carries in a schema (IModelInfo of the real library).</summary>
    public partial interface IModelInfo
    {
        string ModelName { get; set; }
    }

    public partial interface IField
    {
        IDomain Domain { get; }
        bool DomainFixed { get; }
    }

    public partial interface IFieldEdit
    {
        new int Length { get; set; }
        new int Precision { get; set; }
        new int Scale { get; set; }
        new bool IsNullable { get; set; }
        new bool Required { get; set; }
        new bool Editable { get; set; }
        new object DefaultValue { get; set; }
        new IDomain Domain { get; set; }
        new bool DomainFixed { get; set; }
    }

    public partial class FieldClass : IModelInfo
    {
        public IDomain Domain { get; set; }
        public bool DomainFixed { get; set; }
        public string ModelName { get { return _modelName ?? ""; } set { _modelName = value; } }
        private string _modelName;
    }

    /// <summary>Looks a name up in the workspace: <c>NameExists[type, name]</c>.</summary>
    public sealed class NameExistsIndex
    {
        private readonly IWorkspace2 _ws;
        internal NameExistsIndex(IWorkspace2 ws) { _ws = ws; }
        public bool this[esriDatasetType type, string name] { get { return _ws.get_NameExists(type, name); } }
    }

    public partial interface IWorkspace2
    {
        NameExistsIndex NameExists { get; }
    }

    public partial interface IWorkspaceEdit
    {
        void EnableUndoRedo();
        void DisableUndoRedo();
    }

    public partial interface IFeatureWorkspaceManage
    {
        bool CanDelete(ESRI.ArcGIS.esriSystem.IName name);
        void DeleteByName(IDatasetName name);
    }

    public partial interface IClassSchemaEdit3 : IClassSchemaEdit
    {
    }

    public partial interface IObjectClassName
    {
    }

    public partial class ObjectClassNameClass : DatasetNameBase, IObjectClassName, ITableName
    {
    }

    public partial class GdbWorkspace : IWorkspaceDomains, IFeatureWorkspaceManage
    {
        private readonly Dictionary<string, IDomain> _domains = new Dictionary<string, IDomain>(StringComparer.OrdinalIgnoreCase);

        public IDomain get_DomainByName(string name) { IDomain d; return _domains.TryGetValue(name, out d) ? d : null; }
        public int AddDomain(IDomain domain)
        {
            if (_domains.ContainsKey(domain.Name)) throw new COMException("Domain exists: " + domain.Name);
            _domains[domain.Name] = domain;
            // Returns the number of domains after the add, not a domain ID as the ArcObjects
            // workspace does.
            return _domains.Count;
        }
        public IEnumDomain Domains { get { return new EnumDomain(_domains.Values); } }
        /// <summary>
        /// Answers true for any stored domain, even one a field still uses, whereas the ArcObjects
        /// workspace answers false for a domain that is in use.
        /// </summary>
        public bool get_CanDeleteDomain(string name) { return _domains.ContainsKey(name); }
        public void DeleteDomain(string name) { _domains.Remove(name); }
        public NameExistsIndex NameExists { get { return new NameExistsIndex(this); } }
        /// <summary>
        /// Both methods do nothing in this stub, so undo and redo recording is never switched,
        /// unlike an ArcObjects edit workspace, where these turn it on and off.
        /// </summary>
        public void EnableUndoRedo() { }
        public void DisableUndoRedo() { }
        public void DeleteByName(IDatasetName name) { GdbTable t; if (_tables.TryGetValue(name.Name, out t)) DeleteTable(t); }
        public bool CanDelete(ESRI.ArcGIS.esriSystem.IName name) { IDatasetName n = name as IDatasetName; return n != null && get_NameExists(n.Type, n.Name); }
    }
}
