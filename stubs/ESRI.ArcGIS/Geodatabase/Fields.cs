// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geodatabase): fields, field collections, geometry
// definitions, indexes and the field checker, kept as plain data.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Geodatabase
{
    public partial interface IField
    {
        string Name { get; }
        string AliasName { get; }
        esriFieldType Type { get; }
        int Length { get; }
        int Precision { get; }
        int Scale { get; }
        bool IsNullable { get; }
        bool Required { get; }
        bool Editable { get; }
        object DefaultValue { get; }
        IGeometryDef GeometryDef { get; }
    }

    public partial interface IFieldEdit : IField
    {
        new string Name { get; set; }
        new string AliasName { get; set; }
        new esriFieldType Type { get; set; }
        new IGeometryDef GeometryDef { get; set; }
        string Name_2 { set; }
        string AliasName_2 { set; }
        esriFieldType Type_2 { set; }
        int Length_2 { set; }
        int Precision_2 { set; }
        int Scale_2 { set; }
        bool IsNullable_2 { set; }
        bool Required_2 { set; }
        bool Editable_2 { set; }
        object DefaultValue_2 { set; }
        IGeometryDef GeometryDef_2 { set; }
    }

    public partial interface IField
    {
        bool CheckValue(object value);
    }

    public partial class FieldClass : IFieldEdit
    {
        /// <summary>True when the value can be stored in the field (type and length).</summary>
        public bool CheckValue(object value)
        {
            try { GdbTable.Coerce(this, value); return true; }
            catch (System.Runtime.InteropServices.COMException) { return false; }
            catch (OverflowException) { return false; }
        }

        private string _alias;

        public FieldClass()
        {
            IsNullable = true;
            Editable = true;
            Type = esriFieldType.esriFieldTypeString;
        }

        public string Name { get; set; }
        public string AliasName { get { return string.IsNullOrEmpty(_alias) ? Name : _alias; } set { _alias = value; } }
        public esriFieldType Type { get; set; }
        public int Length { get; set; }
        public int Precision { get; set; }
        public int Scale { get; set; }
        public bool IsNullable { get; set; }
        public bool Required { get; set; }
        public bool Editable { get; set; }
        public object DefaultValue { get; set; }
        public IGeometryDef GeometryDef { get; set; }

        public string Name_2 { set { Name = value; } }
        public string AliasName_2 { set { AliasName = value; } }
        public esriFieldType Type_2
        {
            set
            {
                Type = value;
                if (value == esriFieldType.esriFieldTypeOID) { Editable = false; IsNullable = false; Required = true; }
            }
        }
        public int Length_2 { set { Length = value; } }
        public int Precision_2 { set { Precision = value; } }
        public int Scale_2 { set { Scale = value; } }
        public bool IsNullable_2 { set { IsNullable = value; } }
        public bool Required_2 { set { Required = value; } }
        public bool Editable_2 { set { Editable = value; } }
        public object DefaultValue_2 { set { DefaultValue = value; } }
        public IGeometryDef GeometryDef_2 { set { GeometryDef = value; } }

        internal FieldClass Copy()
        {
            FieldClass f = (FieldClass)MemberwiseClone();
            if (GeometryDef is GeometryDefClass) f.GeometryDef = ((GeometryDefClass)GeometryDef).Copy();
            return f;
        }

        internal static FieldClass From(IField field)
        {
            FieldClass f = field as FieldClass;
            if (f != null) return f.Copy();
            return new FieldClass
            {
                Name = field.Name, AliasName = field.AliasName, Type = field.Type, Length = field.Length, Precision = field.Precision,
                Scale = field.Scale, IsNullable = field.IsNullable, Required = field.Required, Editable = field.Editable,
                DefaultValue = field.DefaultValue, GeometryDef = field.GeometryDef
            };
        }
    }

    public partial class Field : FieldClass { }

    public partial interface IFields
    {
        int FieldCount { get; }
        IField get_Field(int index);
        int FindField(string name);
        int FindFieldByAliasName(string name);
    }

    public partial interface IFieldsEdit : IFields
    {
        new int FieldCount { get; set; }
        void AddField(IField field);
        void DeleteField(IField field);
        void set_Field(int index, IField field);
    }

    public partial class FieldsClass : IFieldsEdit
    {
        internal readonly List<IField> List = new List<IField>();

        public int FieldCount
        {
            get { return List.Count; }
            set
            {
                while (List.Count < value) List.Add(null);
                while (List.Count > value) List.RemoveAt(List.Count - 1);
            }
        }

        public IField get_Field(int index) { return List[index]; }
        public void set_Field(int index, IField field) { List[index] = field; }
        public void AddField(IField field) { List.Add(field); }
        public void DeleteField(IField field) { List.Remove(field); }

        /// <summary>Index of the field of that name (case is ignored, a "table." prefix too), or -1.</summary>
        public int FindField(string name)
        {
            if (name == null) return -1;
            string n = name.Trim().Trim('"', '[', ']');
            for (int i = 0; i < List.Count; i++)
                if (List[i] != null && string.Equals(List[i].Name, n, StringComparison.OrdinalIgnoreCase)) return i;
            int dot = n.LastIndexOf('.');
            if (dot >= 0) return FindField(n.Substring(dot + 1));
            return -1;
        }

        public int FindFieldByAliasName(string name)
        {
            for (int i = 0; i < List.Count; i++)
                if (List[i] != null && string.Equals(List[i].AliasName, name, StringComparison.OrdinalIgnoreCase)) return i;
            return -1;
        }

        internal FieldsClass Copy()
        {
            FieldsClass f = new FieldsClass();
            f.List.AddRange(List.Where(x => x != null).Select(x => (IField)FieldClass.From(x)));
            return f;
        }
    }

    public partial class Fields : FieldsClass { }

    public partial interface IGeometryDef
    {
        esriGeometryType GeometryType { get; }
        ISpatialReference SpatialReference { get; }
        bool HasM { get; }
        bool HasZ { get; }
        int GridCount { get; }
        int AvgNumPoints { get; }
    }

    public partial interface IGeometryDefEdit : IGeometryDef
    {
        new esriGeometryType GeometryType { get; set; }
        new ISpatialReference SpatialReference { get; set; }
        new bool HasM { get; set; }
        new bool HasZ { get; set; }
        new int GridCount { get; set; }
        new int AvgNumPoints { get; set; }
        void set_GridSize(int index, double size);
    }

    public partial class GeometryDefClass : IGeometryDefEdit
    {
        public esriGeometryType GeometryType { get; set; }
        public ISpatialReference SpatialReference { get; set; }
        public bool HasM { get; set; }
        public bool HasZ { get; set; }
        public int GridCount { get; set; }
        public int AvgNumPoints { get; set; }
        /// <summary>
        /// The size given here is dropped and GridCount is left as it was in this stub; ArcObjects
        /// keeps it as the grid size at that index of the spatial index.
        /// </summary>
        public void set_GridSize(int index, double size) { }
        internal GeometryDefClass Copy() { return (GeometryDefClass)MemberwiseClone(); }
    }

    public partial interface IIndex
    {
        string Name { get; }
        IFields Fields { get; }
        bool IsAscending { get; }
        bool IsUnique { get; }
    }

    public partial interface IIndexEdit : IIndex
    {
        new string Name { get; set; }
        new IFields Fields { get; set; }
        new bool IsAscending { get; set; }
        new bool IsUnique { get; set; }
    }

    public partial class IndexClass : IIndexEdit
    {
        public string Name { get; set; }
        public IFields Fields { get; set; }
        public bool IsAscending { get; set; }
        public bool IsUnique { get; set; }
    }

    public partial interface IIndexesEdit
    {
        void AddIndex(IIndex index);
        void DeleteIndex(IIndex index);
    }

    public partial interface IIndexes
    {
        int IndexCount { get; }
        IIndex get_Index(int index);
        IndexList Index { get; }
        bool FindIndex(string name, out int indexPosition);
        IEnumIndex FindIndexesByFieldName(string fieldName);
    }

    public partial interface IEnumIndex
    {
        IIndex Next();
        void Reset();
    }

    /// <summary>The indexes of a table (IIndexes.Index[i] is read through get_Index).</summary>
    public partial class IndexesClass : IIndexes, IIndexesEdit
    {
        public void AddIndex(IIndex index) { List.Add(index); }
        public void DeleteIndex(IIndex index) { List.RemoveAll(i => string.Equals(i.Name, index.Name, StringComparison.OrdinalIgnoreCase)); }

        internal readonly List<IIndex> List = new List<IIndex>();

        public int IndexCount { get { return List.Count; } }
        public IIndex get_Index(int index) { return List[index]; }

        public IndexList Index { get { return new IndexList(List); } }

        public bool FindIndex(string name, out int indexPosition)
        {
            indexPosition = List.FindIndex(i => string.Equals(i.Name, name, StringComparison.OrdinalIgnoreCase));
            return indexPosition >= 0;
        }

        public IEnumIndex FindIndexesByFieldName(string fieldName)
        {
            return new EnumIndex(List.Where(i => i.Fields != null && i.Fields.FindField(fieldName) >= 0).ToList());
        }
    }

    /// <summary>Indexer view of an index list (lets callers write Indexes.Index[i]).</summary>
    public partial class IndexList
    {
        private readonly List<IIndex> _list;
        internal IndexList(List<IIndex> list) { _list = list; }
        public IIndex this[int i] { get { return _list[i]; } }
    }

    internal class EnumIndex : IEnumIndex
    {
        private readonly List<IIndex> _list;
        private int _pos;
        public EnumIndex(List<IIndex> list) { _list = list; }
        public IIndex Next() { return _pos < _list.Count ? _list[_pos++] : null; }
        public void Reset() { _pos = 0; }
    }

    public partial interface IFieldError
    {
        esriFieldNameErrorType FieldError { get; }
        int FieldIndex { get; }
    }

    public partial interface IEnumFieldError
    {
        IFieldError Next();
        void Reset();
    }

    internal class FieldErrorInfo : IFieldError
    {
        public esriFieldNameErrorType FieldError_;
        public esriFieldNameErrorType FieldError { get { return FieldError_; } }
        public int FieldIndex { get; set; }
    }

    internal class EnumFieldError : IEnumFieldError
    {
        internal readonly List<IFieldError> List = new List<IFieldError>();
        private int _pos;
        public IFieldError Next() { return _pos < List.Count ? List[_pos++] : null; }
        public void Reset() { _pos = 0; }
    }

    public partial interface IFieldChecker
    {
        object ValidateWorkspace { get; set; }
        object InputWorkspace { get; set; }
        void Validate(IFields inputFields, out IEnumFieldError error, out IFields fixedFields);
        int ValidateTableName(string tableName, out string fixedName);
    }

    /// <summary>
    /// Checks field and table names for the target workspace: letters, digits and underscores, starting with a
    /// letter, at most 64 characters, no SQL reserved word, no duplicate; the fixed names replace what is wrong.
    /// </summary>
    public partial class FieldCheckerClass : IFieldChecker
    {
        private static readonly HashSet<string> Reserved = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
        {
            "ADD", "ALL", "ALTER", "AND", "AS", "ASC", "BETWEEN", "BY", "COLUMN", "CREATE", "DATE", "DELETE", "DESC", "DISTINCT",
            "DROP", "EXISTS", "FROM", "GROUP", "HAVING", "IN", "INDEX", "INSERT", "INTO", "IS", "JOIN", "LIKE", "NOT", "NULL",
            "OR", "ORDER", "SELECT", "SET", "TABLE", "UPDATE", "VALUES", "WHERE"
        };
        private const int MaxLength = 64;

        public object ValidateWorkspace { get; set; }
        public object InputWorkspace { get; set; }

        /// <summary>
        /// This stub never reads ValidateWorkspace or InputWorkspace and checks every workspace
        /// against the same fixed reserved words, allowed characters and 64-character limit;
        /// ArcObjects' field checker takes these rules from the ValidateWorkspace.
        /// </summary>
        public void Validate(IFields inputFields, out IEnumFieldError error, out IFields fixedFields)
        {
            EnumFieldError errors = new EnumFieldError();
            FieldsClass fixedList = new FieldsClass();
            HashSet<string> seen = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            for (int i = 0; i < inputFields.FieldCount; i++)
            {
                FieldClass f = FieldClass.From(inputFields.get_Field(i));
                string name = f.Name ?? "";
                esriFieldNameErrorType kind = esriFieldNameErrorType.esriNoFieldError;
                if (Reserved.Contains(name)) { kind = esriFieldNameErrorType.esriSQLReservedWord; name = name + "_"; }
                else if (!Regex.IsMatch(name, "^[A-Za-z][A-Za-z0-9_]*$"))
                {
                    kind = esriFieldNameErrorType.esriInvalidCharacter;
                    name = Regex.Replace(name, "[^A-Za-z0-9_]", "_");
                    if (name.Length == 0 || !char.IsLetter(name[0])) name = "F" + name;
                }
                if (name.Length > MaxLength) { kind = esriFieldNameErrorType.esriInvalidFieldNameLength; name = name.Substring(0, MaxLength); }
                string unique = name;
                for (int n = 1; seen.Contains(unique); n++) { kind = esriFieldNameErrorType.esriDuplicatedFieldName; unique = name + "_" + n; }
                seen.Add(unique);
                if (kind != esriFieldNameErrorType.esriNoFieldError) errors.List.Add(new FieldErrorInfo { FieldError_ = kind, FieldIndex = i });
                f.Name = unique;
                fixedList.AddField(f);
            }
            error = errors.List.Count == 0 ? null : errors;
            fixedFields = fixedList;
        }

        public int ValidateTableName(string tableName, out string fixedName) { return (int)CheckTableName(tableName, out fixedName); }

        private esriTableNameErrorType CheckTableName(string tableName, out string fixedName)
        {
            fixedName = tableName ?? "";
            if (Reserved.Contains(fixedName)) { fixedName += "_"; return esriTableNameErrorType.esriTableSQLReservedWord; }
            if (fixedName.Length > 0 && !char.IsLetter(fixedName[0])) { fixedName = "T" + Regex.Replace(fixedName, "[^A-Za-z0-9_]", "_"); return esriTableNameErrorType.esriTableInvalidStartingCharacter; }
            if (!Regex.IsMatch(fixedName, "^[A-Za-z0-9_]*$")) { fixedName = Regex.Replace(fixedName, "[^A-Za-z0-9_]", "_"); return esriTableNameErrorType.esriTableInvalidCharacter; }
            return esriTableNameErrorType.esriTableNameNoError;
        }
    }
}
