// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geodatabase): tables and feature classes held in memory
// (GdbTable), their rows and features, search/update/insert cursors, query and spatial filters and
// selection sets. The workspace that owns a table saves it as a plain file (see Workspace.cs).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Geodatabase
{
    public partial interface IRowBuffer
    {
        IFields Fields { get; }
        object get_Value(int index);
        void set_Value(int index, object value);
    }

    public partial interface IRow : IRowBuffer
    {
        int OID { get; }
        bool HasOID { get; }
        ITable Table { get; }
        void Store();
        void Delete();
    }

    public partial interface IObject : IRow
    {
        IObjectClass Class { get; }
    }

    public partial interface IFeatureBuffer : IRowBuffer
    {
        IGeometry Shape { get; set; }
    }

    public partial interface IFeature : IObject, IFeatureBuffer
    {
        new IGeometry Shape { get; set; }
        IGeometry ShapeCopy { get; }
        IEnvelope Extent { get; }
        esriFeatureType FeatureType { get; }
    }

    public partial interface IRowChanges
    {
        object get_OriginalValue(int index);
        bool get_ValueChanged(int index);
    }

    public partial interface IClass
    {
        IFields Fields { get; }
        IIndexes Indexes { get; }
        bool HasOID { get; }
        string OIDFieldName { get; }
        UID CLSID { get; }
        UID EXTCLSID { get; }
        int FindField(string name);
        void AddField(IField field);
        void DeleteField(IField field);
        void AddIndex(IIndex index);
        void DeleteIndex(IIndex index);
    }

    public partial interface IObjectClass : IClass
    {
        string AliasName { get; }
        int ObjectClassID { get; }
    }

    public partial interface ITable : IClass
    {
        IRow CreateRow();
        IRowBuffer CreateRowBuffer();
        IRow GetRow(int oid);
        ICursor GetRows(object oids, bool recycling);
        ICursor Search(IQueryFilter queryFilter, bool recycling);
        ICursor Update(IQueryFilter queryFilter, bool recycling);
        ICursor Insert(bool useBuffering);
        int RowCount(IQueryFilter queryFilter);
        void DeleteSearchedRows(IQueryFilter queryFilter);
        ISelectionSet Select(IQueryFilter queryFilter, esriSelectionType selType, esriSelectionOption selOption, IWorkspace selectionContainer);
    }

    public partial interface IFeatureClass : IObjectClass
    {
        string ShapeFieldName { get; }
        esriGeometryType ShapeType { get; }
        esriFeatureType FeatureType { get; }
        IFeatureDataset FeatureDataset { get; }
        IFeature CreateFeature();
        IFeatureBuffer CreateFeatureBuffer();
        IFeature GetFeature(int oid);
        IFeatureCursor Search(IQueryFilter filter, bool recycling);
        IFeatureCursor Update(IQueryFilter filter, bool recycling);
        IFeatureCursor Insert(bool useBuffering);
        int FeatureCount(IQueryFilter queryFilter);
        ISelectionSet Select(IQueryFilter queryFilter, esriSelectionType selType, esriSelectionOption selOption, IWorkspace selectionContainer);
    }

    public partial interface IDataset
    {
        string Name { get; }
        string BrowseName { get; set; }
        string Category { get; }
        esriDatasetType Type { get; }
        IName FullName { get; }
        IWorkspace Workspace { get; }
        IEnumDataset Subsets { get; }
        bool CanDelete();
        void Delete();
        bool CanRename();
        void Rename(string name);
    }

    public partial interface IGeoDataset
    {
        IEnvelope Extent { get; }
        ISpatialReference SpatialReference { get; }
    }

    public partial interface IFeatureDataset { }

    public partial interface ISchemaLock
    {
        void ChangeSchemaLock(esriSchemaLock schemaLock);
    }

    public partial interface IClassSchemaEdit
    {
        void AlterAliasName(string name);
        void AlterClassExtensionCLSID(UID classExtensionCLSID, IPropertySet classExtensionProperties);
    }

    public partial interface IObjectClassSchemaEvents_Event
    {
        event IObjectClassSchemaEvents_OnAddFieldEventHandler OnAddField;
        event IObjectClassSchemaEvents_OnDeleteFieldEventHandler OnDeleteField;
    }

    public partial interface ICursor
    {
        IFields Fields { get; }
        int FindField(string name);
        IRow NextRow();
        void UpdateRow(IRow row);
        void DeleteRow();
        object InsertRow(IRowBuffer buffer);
        void Flush();
    }

    public partial interface IFeatureCursor
    {
        IFields Fields { get; }
        int FindField(string name);
        IFeature NextFeature();
        void UpdateFeature(IFeature feature);
        void DeleteFeature();
        object InsertFeature(IFeatureBuffer buffer);
        void Flush();
    }

    public partial interface IQueryFilter
    {
        string WhereClause { get; set; }
        string SubFields { get; set; }
        void AddField(string subField);
    }

    public partial interface ISpatialFilter : IQueryFilter
    {
        IGeometry Geometry { get; set; }
        string GeometryField { get; set; }
        esriSpatialRelEnum SpatialRel { get; set; }
    }

    public partial class QueryFilterClass : IQueryFilter
    {
        public QueryFilterClass() { WhereClause = ""; SubFields = "*"; }
        public string WhereClause { get; set; }
        public string SubFields { get; set; }

        public void AddField(string subField)
        {
            if (string.IsNullOrEmpty(SubFields) || SubFields == "*") SubFields = subField;
            else SubFields += "," + subField;
        }
    }

    public partial class QueryFilter : QueryFilterClass { }

    public partial class SpatialFilterClass : QueryFilterClass, ISpatialFilter
    {
        public SpatialFilterClass() { SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects; }
        public IGeometry Geometry { get; set; }
        public string GeometryField { get; set; }
        public esriSpatialRelEnum SpatialRel { get; set; }
    }

    public partial interface IEnumIDs
    {
        int Next();
        void Reset();
    }

    public partial interface ISelectionSet
    {
        int Count { get; }
        IEnumIDs IDs { get; }
        ITable Target { get; }
        void Add(int oid);
        void AddList(int count, ref int oidList);
        void Search(IQueryFilter queryFilter, bool recycling, out ICursor cursor);
        ISelectionSet Select(IQueryFilter queryFilter, esriSelectionType selType, esriSelectionOption selOption, IWorkspace selectionContainer);
    }

    public partial interface ISelectionSet2 : ISelectionSet
    {
        void Update(IQueryFilter queryFilter, bool recycling, out ICursor cursor);
        void Combine(ISelectionSet otherSet, esriSetOperation setOp, out ISelectionSet resultSet);
    }

    internal class EnumIDs : IEnumIDs
    {
        private readonly List<int> _ids;
        private int _pos;
        public EnumIDs(IEnumerable<int> ids) { _ids = ids.ToList(); }
        public int Next() { return _pos < _ids.Count ? _ids[_pos++] : -1; }
        public void Reset() { _pos = 0; }
    }

    /// <summary>A set of object ids of one table.</summary>
    public partial class SelectionSetClass : ISelectionSet2
    {
        internal readonly SortedSet<int> Ids = new SortedSet<int>();
        private readonly GdbTable _table;

        internal SelectionSetClass(GdbTable table) { _table = table; }

        public int Count { get { return Ids.Count; } }
        public IEnumIDs IDs { get { return new EnumIDs(Ids); } }
        public ITable Target { get { return _table; } }
        public void Add(int oid) { Ids.Add(oid); }
        /// <summary>
        /// AddList ignores count and adds only the single id found at oidList. In ArcObjects it
        /// reads count ids from the array that starts at that reference.
        /// </summary>
        public void AddList(int count, ref int oidList) { Ids.Add(oidList); }

        public void Search(IQueryFilter queryFilter, bool recycling, out ICursor cursor)
        {
            cursor = new GdbCursor(_table, _table.Matching(queryFilter).Where(o => Ids.Contains(o)).ToList(), GdbCursor.Kind.Search);
        }

        public void Update(IQueryFilter queryFilter, bool recycling, out ICursor cursor)
        {
            cursor = new GdbCursor(_table, _table.Matching(queryFilter).Where(o => Ids.Contains(o)).ToList(), GdbCursor.Kind.Update);
        }

        public ISelectionSet Select(IQueryFilter queryFilter, esriSelectionType selType, esriSelectionOption selOption, IWorkspace selectionContainer)
        {
            SelectionSetClass s = new SelectionSetClass(_table);
            foreach (int o in _table.Matching(queryFilter)) if (Ids.Contains(o)) s.Ids.Add(o);
            return s;
        }

        public void Combine(ISelectionSet otherSet, esriSetOperation setOp, out ISelectionSet resultSet)
        {
            SelectionSetClass r = new SelectionSetClass(_table);
            HashSet<int> other = new HashSet<int>();
            IEnumIDs e = otherSet.IDs;
            e.Reset();
            for (int id = e.Next(); id != -1; id = e.Next()) other.Add(id);
            switch (setOp)
            {
                case esriSetOperation.esriSetDifference: foreach (int i in Ids) if (!other.Contains(i)) r.Ids.Add(i); break;
                case esriSetOperation.esriSetIntersection: foreach (int i in Ids) if (other.Contains(i)) r.Ids.Add(i); break;
                case esriSetOperation.esriSetSymDifference:
                    foreach (int i in Ids) if (!other.Contains(i)) r.Ids.Add(i);
                    foreach (int i in other) if (!Ids.Contains(i)) r.Ids.Add(i);
                    break;
                default: foreach (int i in Ids) r.Ids.Add(i); foreach (int i in other) r.Ids.Add(i); break;
            }
            resultSet = r;
        }
    }

    /// <summary>A row or feature: a copy of the table's values, written back by Store.</summary>
    public partial class GdbRow : IFeature, IRowChanges
    {
        internal readonly GdbTable Owner;
        internal object[] Values;
        internal object[] Original;
        internal int Oid = -1;

        internal GdbRow(GdbTable owner, object[] values, int oid)
        {
            Owner = owner;
            Values = values;
            Original = (object[])values.Clone();
            Oid = oid;
        }

        public IFields Fields { get { return Owner.Fields; } }
        public int OID { get { return Oid; } }
        public bool HasOID { get { return true; } }
        public ITable Table { get { return Owner; } }
        public IObjectClass Class { get { return Owner; } }
        public esriFeatureType FeatureType { get { return esriFeatureType.esriFTSimple; } }

        public object get_Value(int index)
        {
            if (index == Owner.OidIndex) return Oid;
            object v = Values[index];
            return v ?? DBNull.Value;
        }

        public void set_Value(int index, object value)
        {
            if (index < 0 || index >= Values.Length) throw new COMException("The field index is out of range.", -2147219879);
            Values[index] = GdbTable.Coerce(Owner.FieldList[index], value);
        }

        public IGeometry Shape
        {
            get { int i = Owner.ShapeIndex; return i < 0 ? null : Values[i] as IGeometry; }
            set { int i = Owner.ShapeIndex; if (i >= 0) Values[i] = value; }
        }

        public IGeometry ShapeCopy
        {
            get { IGeometry g = Shape; return g == null ? null : (IGeometry)((IClone)g).Clone(); }
        }

        public IEnvelope Extent { get { IGeometry g = Shape; return g == null ? new EnvelopeClass() : g.Envelope; } }

        public void Store()
        {
            Owner.Editing(Oid < 0 ? 0 : 1, this);
            if (Oid < 0) Oid = Owner.InsertValues(Values);
            else Owner.UpdateValues(Oid, Values);
            Original = (object[])Values.Clone();
        }

        public void Delete() { Owner.Editing(2, this); Owner.DeleteRow(Oid); }

        public object get_OriginalValue(int index) { return index == Owner.OidIndex ? Oid : (Original[index] ?? DBNull.Value); }
        public bool get_ValueChanged(int index) { return !Equals(Original[index], Values[index]); }
    }

    /// <summary>Search, update and insert cursor over a snapshot of the matching object ids.</summary>
    public partial class GdbCursor : ICursor, IFeatureCursor
    {
        internal enum Kind { Search, Update, Insert }

        private readonly GdbTable _table;
        private readonly List<int> _oids;
        private readonly Kind _kind;
        private int _pos;
        private GdbRow _current;

        internal GdbCursor(GdbTable table, List<int> oids, Kind kind)
        {
            _table = table;
            _oids = oids ?? new List<int>();
            _kind = kind;
        }

        public IFields Fields { get { return _table.Fields; } }
        public int FindField(string name) { return _table.FindField(name); }

        public IRow NextRow()
        {
            while (_pos < _oids.Count)
            {
                GdbRow r = _table.GetGdbRow(_oids[_pos++]);
                if (r != null) { _current = r; return r; }
            }
            _current = null;
            return null;
        }

        public IFeature NextFeature() { return (IFeature)NextRow(); }

        public void UpdateRow(IRow row)
        {
            if (_kind != Kind.Update) throw new COMException("This cursor cannot update rows.", -2147219883);
            GdbRow r = (GdbRow)row;
            _table.Editing(1, r);
            _table.UpdateValues(r.Oid, r.Values, false);
        }

        public void UpdateFeature(IFeature feature) { UpdateRow(feature); }

        public void DeleteRow()
        {
            if (_current == null) throw new COMException("There is no current row.", -2147219883);
            _table.Editing(2, _current);
            _table.DeleteRow(_current.Oid, false);
        }

        public void DeleteFeature() { DeleteRow(); }

        public object InsertRow(IRowBuffer buffer)
        {
            GdbRow r = buffer as GdbRow;
            object[] values;
            if (r != null && r.Owner == _table) values = (object[])r.Values.Clone();
            else
            {
                values = new object[_table.FieldList.Count];
                for (int i = 0; i < values.Length; i++)
                {
                    int j = buffer.Fields.FindField(_table.FieldList[i].Name);
                    if (j >= 0 && i != _table.OidIndex) values[i] = buffer.get_Value(j);
                }
            }
            _table.Editing(0, new GdbRow(_table, values, -1));
            return _table.InsertValues(values, false);
        }

        public object InsertFeature(IFeatureBuffer buffer) { return InsertRow(buffer); }

        /// <summary>Writes the rows the cursor changed; what is not flushed is written when the program ends.</summary>
        public void Flush() { if (_table.Dirty) _table.Changed(); }
    }

    /// <summary>
    /// A table or feature class held in memory: its fields, indexes and rows (values by object id). The
    /// workspace loads it from and saves it to a plain file.
    /// </summary>
    public partial class GdbTable : IFeatureClass, ITable, IDataset, IGeoDataset, ISchemaLock, IClassSchemaEdit, IObjectClassSchemaEvents_Event
    {
        internal GdbWorkspace Owner;
        internal string TableName;
        internal readonly List<IField> FieldList = new List<IField>();
        internal readonly IndexesClass IndexList = new IndexesClass();
        internal readonly SortedDictionary<int, object[]> Rows = new SortedDictionary<int, object[]>();
        internal int NextOid = 1;
        internal string Alias;
        internal int ClassId;
        internal UID ExtClsid;
        internal bool Dirty;
        private FieldsClass _fieldsView;

        public event IObjectClassSchemaEvents_OnAddFieldEventHandler OnAddField;
        public event IObjectClassSchemaEvents_OnDeleteFieldEventHandler OnDeleteField;

        internal GdbTable(GdbWorkspace owner, string name, IFields fields)
        {
            Owner = owner;
            TableName = name;
            if (fields != null)
                for (int i = 0; i < fields.FieldCount; i++) FieldList.Add(FieldClass.From(fields.get_Field(i)));
            if (OidIndex < 0) FieldList.Insert(0, new FieldClass { Name = "OBJECTID", Type = esriFieldType.esriFieldTypeOID, Editable = false, IsNullable = false, Required = true });
        }

        internal int OidIndex { get { return FieldList.FindIndex(f => f.Type == esriFieldType.esriFieldTypeOID); } }
        internal int ShapeIndex { get { return FieldList.FindIndex(f => f.Type == esriFieldType.esriFieldTypeGeometry); } }
        internal bool IsFeatureClass { get { return ShapeIndex >= 0; } }

        public IFields Fields
        {
            get
            {
                if (_fieldsView == null) _fieldsView = new FieldsClass();
                _fieldsView.List.Clear();
                _fieldsView.List.AddRange(FieldList);
                return _fieldsView;
            }
        }

        public IIndexes Indexes { get { return IndexList; } }
        public bool HasOID { get { return true; } }
        public string OIDFieldName { get { return FieldList[OidIndex].Name; } }
        public UID CLSID { get { return new UIDClass { Value = IsFeatureClass ? "{52353152-891A-11D0-BEC6-00805F7C4268}" : "{7A566981-C114-11D2-8A28-006097AFF44E}" }; } }
        public UID EXTCLSID { get { return ExtClsid; } }
        public string AliasName { get { return string.IsNullOrEmpty(Alias) ? TableName : Alias; } }
        public int ObjectClassID { get { return ClassId; } }
        public string ShapeFieldName { get { int i = ShapeIndex; return i < 0 ? "" : FieldList[i].Name; } }
        /// <summary>
        /// The feature type is fixed at simple here. ArcObjects reports the class's real type, such
        /// as annotation or dimension.
        /// </summary>
        public esriFeatureType FeatureType { get { return esriFeatureType.esriFTSimple; } }
        /// <summary>
        /// This is always null in this stub, so no class ever reports a containing feature dataset.
        /// ArcObjects returns the dataset a feature class belongs to.
        /// </summary>
        public IFeatureDataset FeatureDataset { get { return null; } }

        public esriGeometryType ShapeType
        {
            get
            {
                int i = ShapeIndex;
                if (i < 0 || FieldList[i].GeometryDef == null) return esriGeometryType.esriGeometryNull;
                return FieldList[i].GeometryDef.GeometryType;
            }
        }

        public int FindField(string name) { return Fields.FindField(name); }

        public void AddField(IField field)
        {
            if (FindField(field.Name) >= 0) throw new COMException("Field already exists: " + field.Name, -2147219884);
            FieldList.Add(FieldClass.From(field));
            foreach (int k in Rows.Keys.ToList())
            {
                object[] v = Rows[k];
                Array.Resize(ref v, FieldList.Count);
                v[v.Length - 1] = field.DefaultValue;
                Rows[k] = v;
            }
            Changed();
            if (OnAddField != null) OnAddField(field.Name);
        }

        public void DeleteField(IField field)
        {
            int i = FindField(field.Name);
            if (i < 0) return;
            FieldList.RemoveAt(i);
            foreach (int k in Rows.Keys.ToList())
            {
                List<object> v = Rows[k].ToList();
                v.RemoveAt(i);
                Rows[k] = v.ToArray();
            }
            IndexList.List.RemoveAll(x => x.Fields != null && x.Fields.FindField(field.Name) >= 0);
            Changed();
            if (OnDeleteField != null) OnDeleteField(field.Name);
        }

        public void AddIndex(IIndex index)
        {
            int dummy;
            if (IndexList.FindIndex(index.Name, out dummy)) throw new COMException("Index already exists: " + index.Name, -2147219880);
            IndexList.List.Add(index);
            Changed();
        }

        public void DeleteIndex(IIndex index)
        {
            IndexList.List.RemoveAll(x => string.Equals(x.Name, index.Name, StringComparison.OrdinalIgnoreCase));
            Changed();
        }

        /// <summary>Marks the table changed and, unless a cursor is writing many rows, saves it.</summary>
        internal void Changed(bool saveNow = true)
        {
            Dirty = true;
            if (saveNow && Owner != null) Owner.TableChanged(this);
        }

        internal static object Coerce(IField field, object value)
        {
            if (value == null || value is DBNull) return null;
            try
            {
                switch (field.Type)
                {
                    case esriFieldType.esriFieldTypeSmallInteger: return Convert.ToInt16(value, CultureInfo.InvariantCulture);
                    case esriFieldType.esriFieldTypeInteger: return Convert.ToInt32(value, CultureInfo.InvariantCulture);
                    case esriFieldType.esriFieldTypeSingle: return Convert.ToSingle(value, CultureInfo.InvariantCulture);
                    case esriFieldType.esriFieldTypeDouble: return Convert.ToDouble(value, CultureInfo.InvariantCulture);
                    case esriFieldType.esriFieldTypeString:
                    case esriFieldType.esriFieldTypeGUID:
                    case esriFieldType.esriFieldTypeGlobalID:
                    case esriFieldType.esriFieldTypeXML:
                        string s = Convert.ToString(value, CultureInfo.InvariantCulture);
                        if (field.Type == esriFieldType.esriFieldTypeString && field.Length > 0 && s.Length > field.Length)
                            throw new COMException("The value is longer than the field " + field.Name + ".", -2147217887);
                        return s;
                    case esriFieldType.esriFieldTypeDate: return Convert.ToDateTime(value, CultureInfo.InvariantCulture);
                    default: return value;
                }
            }
            catch (FormatException)
            {
                throw new COMException("The value type is incompatible with the field type " + field.Name + ".", -2147217900);
            }
            catch (InvalidCastException)
            {
                throw new COMException("The value type is incompatible with the field type " + field.Name + ".", -2147217900);
            }
        }

        internal object FieldValue(object[] values, int oid, string name)
        {
            int i = FindField(name);
            if (i < 0) throw new COMException("An invalid SQL statement was used (no field " + name + ").", -2147220985);
            if (i == OidIndex) return oid;
            return values[i];
        }

        /// <summary>Object ids of the rows that pass the filter's where clause and spatial relation.</summary>
        internal IEnumerable<int> Matching(IQueryFilter filter)
        {
            string where = filter == null ? null : filter.WhereClause;
            ISpatialFilter sf = filter as ISpatialFilter;
            NetTopologySuite.Geometries.Geometry query = (sf != null && sf.Geometry != null && !sf.Geometry.IsEmpty) ? NtsConvert.ToNts(sf.Geometry) : null;
            foreach (KeyValuePair<int, object[]> kv in Rows.ToList())
            {
                object[] values = kv.Value;
                int oid = kv.Key;
                if (!WhereClause.Matches(where, n => FieldValue(values, oid, n))) continue;
                if (query != null)
                {
                    IGeometry shape = ShapeIndex >= 0 ? values[ShapeIndex] as IGeometry : null;
                    if (shape == null || shape.IsEmpty) continue;
                    NetTopologySuite.Geometries.Geometry g = NtsConvert.ToNts(shape);
                    bool ok;
                    switch (sf.SpatialRel)
                    {
                        case esriSpatialRelEnum.esriSpatialRelEnvelopeIntersects: ok = query.EnvelopeInternal.Intersects(g.EnvelopeInternal); break;
                        case esriSpatialRelEnum.esriSpatialRelContains: ok = query.Covers(g); break;
                        case esriSpatialRelEnum.esriSpatialRelWithin: ok = g.Covers(query); break;
                        case esriSpatialRelEnum.esriSpatialRelUndefined: ok = true; break;
                        // Every relation not listed above falls through to a plain intersects
                        // test, including touches, overlaps, crosses and relation strings.
                        // ArcObjects evaluates each of those relations separately.
                        default: ok = query.Intersects(g); break;
                    }
                    if (!ok) continue;
                }
                yield return oid;
            }
        }

        internal GdbRow GetGdbRow(int oid)
        {
            object[] v;
            if (!Rows.TryGetValue(oid, out v)) return null;
            object[] copy = (object[])v.Clone();
            for (int i = 0; i < copy.Length; i++)
                if (copy[i] is IClone) copy[i] = ((IClone)copy[i]).Clone();
            return new GdbRow(this, copy, oid);
        }

        internal int InsertValues(object[] values, bool saveNow = true)
        {
            object[] v = new object[FieldList.Count];
            Array.Copy(values, v, Math.Min(values.Length, v.Length));
            for (int i = 0; i < v.Length; i++)
            {
                if (i == OidIndex) { v[i] = null; continue; }
                if (v[i] == null && FieldList[i].DefaultValue != null && !(FieldList[i].DefaultValue is DBNull)) v[i] = FieldList[i].DefaultValue;
                if (v[i] is IClone) v[i] = ((IClone)v[i]).Clone();
            }
            int oid = NextOid++;
            Rows[oid] = v;
            Changed(saveNow);
            return oid;
        }

        internal void UpdateValues(int oid, object[] values, bool saveNow = true)
        {
            if (!Rows.ContainsKey(oid)) throw new COMException("The row does not exist.", -2147219118);
            object[] v = (object[])values.Clone();
            for (int i = 0; i < v.Length; i++) if (v[i] is IClone) v[i] = ((IClone)v[i]).Clone();
            Rows[oid] = v;
            Changed(saveNow);
        }

        internal void Editing(int kind, IObject row) { if (Owner != null) Owner.Editing(kind, row); }

        internal void DeleteRow(int oid, bool saveNow = true)
        {
            if (Rows.Remove(oid)) Changed(saveNow);
        }

        /// <summary>As in ArcObjects, the new row is inserted at once and has its OID before Store.</summary>
        public IRow CreateRow() { return GetGdbRow(InsertValues(new object[FieldList.Count])); }
        public IRowBuffer CreateRowBuffer() { return new GdbRow(this, new object[FieldList.Count], -1); }
        /// <summary>
        /// CreateFeature and the buffers here give a row with OID -1 that is not in the table until
        /// Store. That matches CreateRowBuffer but not CreateRow just above. In ArcObjects,
        /// CreateFeature assigns a system object id at once.
        /// </summary>
        public IFeature CreateFeature() { return new GdbRow(this, new object[FieldList.Count], -1); }
        public IFeatureBuffer CreateFeatureBuffer() { return new GdbRow(this, new object[FieldList.Count], -1); }

        public IRow GetRow(int oid)
        {
            GdbRow r = GetGdbRow(oid);
            if (r == null) throw new COMException("A requested row object could not be located.", -2147219118);
            return r;
        }

        public IFeature GetFeature(int oid) { return (IFeature)GetRow(oid); }

        public ICursor GetRows(object oids, bool recycling)
        {
            List<int> list = ((System.Collections.IEnumerable)oids).Cast<object>().Select(o => Convert.ToInt32(o)).ToList();
            return new GdbCursor(this, list, GdbCursor.Kind.Search);
        }

        /// <summary>
        /// The recycling flag is ignored: every NextRow returns a fresh copy of the stored values.
        /// In ArcObjects, a recycling cursor reuses one row object for each fetch. The selection
        /// set's Search and Update ignore the flag the same way.
        /// </summary>
        public ICursor Search(IQueryFilter queryFilter, bool recycling) { return new GdbCursor(this, Matching(queryFilter).ToList(), GdbCursor.Kind.Search); }
        public ICursor Update(IQueryFilter queryFilter, bool recycling) { return new GdbCursor(this, Matching(queryFilter).ToList(), GdbCursor.Kind.Update); }
        /// <summary>
        /// useBuffering is ignored, so every InsertRow writes the row into the table immediately.
        /// ArcObjects may hold buffered rows until Flush.
        /// </summary>
        public ICursor Insert(bool useBuffering) { return new GdbCursor(this, null, GdbCursor.Kind.Insert); }
        IFeatureCursor IFeatureClass.Search(IQueryFilter filter, bool recycling) { return (IFeatureCursor)Search(filter, recycling); }
        IFeatureCursor IFeatureClass.Update(IQueryFilter filter, bool recycling) { return (IFeatureCursor)Update(filter, recycling); }
        IFeatureCursor IFeatureClass.Insert(bool useBuffering) { return (IFeatureCursor)Insert(useBuffering); }

        public int RowCount(IQueryFilter queryFilter) { return Matching(queryFilter).Count(); }
        public int FeatureCount(IQueryFilter queryFilter) { return RowCount(queryFilter); }

        public void DeleteSearchedRows(IQueryFilter queryFilter)
        {
            foreach (int oid in Matching(queryFilter).ToList()) Rows.Remove(oid);
            Changed();
        }

        /// <summary>
        /// selType and selectionContainer are ignored. The result is always an id set held in
        /// memory, whatever type or workspace ArcObjects would use.
        /// </summary>
        public ISelectionSet Select(IQueryFilter queryFilter, esriSelectionType selType, esriSelectionOption selOption, IWorkspace selectionContainer)
        {
            SelectionSetClass s = new SelectionSetClass(this);
            if (selOption != esriSelectionOption.esriSelectionOptionEmpty)
                foreach (int oid in Matching(queryFilter))
                {
                    s.Ids.Add(oid);
                    if (selOption == esriSelectionOption.esriSelectionOptionOnlyOne) break;
                }
            return s;
        }

        // IDataset
        public string Name { get { return TableName; } }
        /// <summary>
        /// The setter discards the value, so BrowseName always stays the table name. ArcObjects
        /// stores the browse name that is set.
        /// </summary>
        public string BrowseName { get { return TableName; } set { } }
        public string Category { get { return Owner == null ? "" : Owner.CategoryPrefix + (IsFeatureClass ? " Feature Class" : " Table"); } }
        public esriDatasetType Type { get { return IsFeatureClass ? esriDatasetType.esriDTFeatureClass : esriDatasetType.esriDTTable; } }
        public IWorkspace Workspace { get { return Owner; } }
        /// <summary>
        /// This always gives an empty enumeration, even where ArcObjects would list subsets.
        /// </summary>
        public IEnumDataset Subsets { get { return new EnumDataset(new List<IDataset>()); } }
        public bool CanDelete() { return Owner != null; }
        public void Delete() { if (Owner != null) Owner.DeleteTable(this); }
        public bool CanRename() { return Owner != null; }
        public void Rename(string name) { if (Owner != null) Owner.RenameTable(this, name); }

        public IName FullName
        {
            get
            {
                DatasetNameBase n = IsFeatureClass ? (DatasetNameBase)new FeatureClassNameClass { ShapeType = ShapeType, ShapeFieldName = ShapeFieldName } : new TableNameClass();
                n.Name = TableName;
                n.WorkspaceName = Owner == null ? null : (IWorkspaceName)Owner.FullName;
                n.Type = Type;
                return (IName)n;
            }
        }

        // IGeoDataset
        public IEnvelope Extent
        {
            get
            {
                EnvelopeClass e = new EnvelopeClass { SpatialReference = SpatialReference };
                int i = ShapeIndex;
                if (i >= 0)
                    foreach (object[] v in Rows.Values)
                        if (v[i] is IGeometry && !((IGeometry)v[i]).IsEmpty) e.Union(((IGeometry)v[i]).Envelope);
                return e;
            }
        }

        public ISpatialReference SpatialReference
        {
            get { int i = ShapeIndex; return i < 0 || FieldList[i].GeometryDef == null ? null : FieldList[i].GeometryDef.SpatialReference; }
        }

        // Schema locks: the in-memory class has one user, so a lock is always granted.
        public void ChangeSchemaLock(esriSchemaLock schemaLock) { }

        public void AlterAliasName(string name) { Alias = name; Changed(); }
        public void AlterClassExtensionCLSID(UID classExtensionCLSID, IPropertySet classExtensionProperties) { ExtClsid = classExtensionCLSID; Changed(); }
    }

    public partial interface IEnumDataset
    {
        IDataset Next();
        void Reset();
    }

    internal class EnumDataset : IEnumDataset
    {
        private readonly List<IDataset> _list;
        private int _pos;
        public EnumDataset(List<IDataset> list) { _list = list; }
        public IDataset Next() { return _pos < _list.Count ? _list[_pos++] : null; }
        public void Reset() { _pos = 0; }
    }

    public partial interface ITableSort
    {
        ITable Table { get; set; }
        string Fields { get; set; }
        IQueryFilter QueryFilter { get; set; }
        ICursor Rows { get; }
        void Sort(ITrackCancel trackCancel);
        bool get_Ascending(string field);
        void set_Ascending(string field, bool ascending);
    }

    /// <summary>Sorts the rows of a table on a comma-separated list of fields.</summary>
    public partial class TableSortClass : ITableSort
    {
        private readonly Dictionary<string, bool> _ascending = new Dictionary<string, bool>(StringComparer.OrdinalIgnoreCase);
        private List<int> _sorted;

        public ITable Table { get; set; }
        public string Fields { get; set; }
        public IQueryFilter QueryFilter { get; set; }
        public bool get_Ascending(string field) { bool a; return !_ascending.TryGetValue(field, out a) || a; }
        public void set_Ascending(string field, bool ascending) { _ascending[field] = ascending; }

        /// <summary>
        /// trackCancel is never read, so a sort cannot be cancelled or report progress as it can in
        /// ArcObjects.
        /// </summary>
        public void Sort(ITrackCancel trackCancel)
        {
            GdbTable t = (GdbTable)Table;
            string[] fields = (Fields ?? "").Split(',').Select(f => f.Trim()).Where(f => f.Length > 0).ToArray();
            List<int> oids = t.Matching(QueryFilter).ToList();
            oids.Sort((a, b) =>
            {
                foreach (string f in fields)
                {
                    int c = WhereClause.Compare(t.FieldValue(t.Rows[a], a, f), t.FieldValue(t.Rows[b], b, f));
                    if (c != 0) return get_Ascending(f) ? c : -c;
                }
                return a.CompareTo(b);
            });
            _sorted = oids;
        }

        public ICursor Rows { get { return new GdbCursor((GdbTable)Table, _sorted, GdbCursor.Kind.Search); } }
    }
}
