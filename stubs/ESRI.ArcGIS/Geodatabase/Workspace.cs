// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geodatabase): workspaces and names. A geodatabase
// workspace (GdbWorkspace) is a folder (name.gdb or name.mdb) whose tables and feature classes are held
// in memory and saved there as one plain XML file each (schema, rows, shapes as WKT). Simple UPDATE and
// DELETE statements are run by ExecuteSQL with the where clause evaluator.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Geodatabase
{
    public partial interface IWorkspace
    {
        string PathName { get; }
        esriWorkspaceType Type { get; }
        IPropertySet ConnectionProperties { get; }
        IWorkspaceFactory WorkspaceFactory { get; }
        IEnumDatasetName get_DatasetNames(esriDatasetType datasetType);
        IEnumDataset get_Datasets(esriDatasetType datasetType);
        void ExecuteSQL(string sqlStmt);
        bool Exists();
    }

    public partial interface IWorkspace2
    {
        bool get_NameExists(esriDatasetType type, string name);
    }

    public partial interface IFeatureWorkspace
    {
        ITable OpenTable(string name);
        IFeatureClass OpenFeatureClass(string name);
        ITable CreateTable(string name, IFields fields, UID clsid, UID extclsid, string configKeyword);
        IFeatureClass CreateFeatureClass(string name, IFields fields, UID clsid, UID extclsid, esriFeatureType featureType, string shapeFieldName, string configKeyword);
    }

    public partial interface IWorkspaceEdit
    {
        void StartEditing(bool withUndoRedo);
        void StopEditing(bool saveEdits);
        bool IsBeingEdited();
        void StartEditOperation();
        void StopEditOperation();
        void AbortEditOperation();
        void HasEdits(ref bool hasEdits);
    }

    public partial interface IWorkspaceEdit2
    {
        bool IsInEditOperation { get; }
    }

    public partial interface ISQLSyntax
    {
        string GetSpecialCharacter(esriSQLSpecialCharacters sqlSC);
    }

    public partial interface IGeodatabaseRelease
    {
        int MajorVersion { get; }
        int MinorVersion { get; }
        int BugfixVersion { get; }
    }

    public partial interface IDatabaseCompact
    {
        bool CanCompact();
        void Compact();
    }

    public partial interface IWorkspaceFactory
    {
        IWorkspaceName Create(string parentDirectory, string name, IPropertySet connectionProperties, int hWnd);
        IWorkspace Open(IPropertySet connectionProperties, int hWnd);
        IWorkspace OpenFromFile(string fileName, int hWnd);
        bool IsWorkspace(string fileName);
        string GetClassID();
    }

    public partial interface IScratchWorkspaceFactory
    {
        IWorkspace DefaultScratchWorkspace { get; }
        IWorkspace CreateNewScratchWorkspace();
    }

    public partial interface IEnumDatasetName
    {
        IDatasetName Next();
        void Reset();
    }

    internal class EnumDatasetName : IEnumDatasetName
    {
        private readonly List<IDatasetName> _list;
        private int _pos;
        public EnumDatasetName(List<IDatasetName> list) { _list = list; }
        public IDatasetName Next() { return _pos < _list.Count ? _list[_pos++] : null; }
        public void Reset() { _pos = 0; }
    }

    /// <summary>
    /// A geodatabase in a folder. One instance per folder is shared (opening the same path again gives the same
    /// workspace, unless its tables' files were written by another since: a folder put back from a copy). Tables are loaded on first use and written back whenever they change outside an edit session,
    /// or when the edit session stops with saving.
    /// </summary>
    public partial class GdbWorkspace : IWorkspace, IWorkspace2, IFeatureWorkspace, IDataset, IWorkspaceEdit, IWorkspaceEdit2, ISQLSyntax, IGeodatabaseRelease, IDatabaseCompact
    {
        private static readonly Dictionary<string, GdbWorkspace> Open_ = new Dictionary<string, GdbWorkspace>(StringComparer.OrdinalIgnoreCase);

        static GdbWorkspace()
        {
            // Rows written through cursors and not flushed are saved when the program ends.
            AppDomain.CurrentDomain.ProcessExit += (s, e) =>
            {
                lock (Open_)
                    foreach (GdbWorkspace ws in Open_.Values)
                        if (!ws._editing) { try { ws.SaveAll(); } catch (IOException) { } }
            };
        }

        private readonly Dictionary<string, GdbTable> _tables = new Dictionary<string, GdbTable>(StringComparer.OrdinalIgnoreCase);
        private bool _editing, _inOperation;
        private int _nextClassId = 1;
        internal readonly string Path;
        internal readonly string ProgId;
        internal readonly string CategoryPrefix;
        private readonly IWorkspaceFactory _factory;
        private string _filesAsKnown;

        private GdbWorkspace(string path, string progId, string category, IWorkspaceFactory factory)
        {
            Path = path;
            ProgId = progId;
            CategoryPrefix = category;
            _factory = factory;
            Shapefiles = progId != null && progId.IndexOf("Shapefile", StringComparison.OrdinalIgnoreCase) >= 0;
            if (Shapefiles)
                foreach (string f in Directory.GetFiles(path, "*.shp"))
                {
                    GdbTable t = LoadShapefile(f);
                    if (t != null) { t.ClassId = _nextClassId++; _tables[t.TableName] = t; }
                }
            foreach (string f in Directory.GetFiles(path, "*.table.xml"))
            {
                string name = System.IO.Path.GetFileName(f);
                name = name.Substring(0, name.Length - ".table.xml".Length);
                GdbTable t = Load(f);
                if (t != null) { _tables[name] = t; _nextClassId = Math.Max(_nextClassId, t.ClassId + 1); }
            }
            _filesAsKnown = FilesOnDisk();
        }

        /// <summary>The tables' files with their times, as the workspace last read or wrote them.</summary>
        private string FilesOnDisk()
        {
            return string.Join("|", Directory.GetFiles(Path, "*.table.xml").OrderBy(f => f).Select(f => f + File.GetLastWriteTimeUtc(f).Ticks));
        }

        /// <summary>The shared workspace of a geodatabase folder; null when the folder does not exist.</summary>
        internal readonly bool Shapefiles;

        internal static GdbWorkspace OpenFolder(string path, string progId, string category, IWorkspaceFactory factory)
        {
            string full = System.IO.Path.GetFullPath(path).TrimEnd(System.IO.Path.DirectorySeparatorChar);
            lock (Open_)
            {
                GdbWorkspace ws;
                if (Open_.TryGetValue(full, out ws) && Directory.Exists(full) && ws._filesAsKnown == ws.FilesOnDisk()) return ws;
                if (!Directory.Exists(full)) return null;
                ws = new GdbWorkspace(full, progId, category, factory);
                Open_[full] = ws;
                return ws;
            }
        }

        public string PathName { get { return Path; } }
        public esriWorkspaceType Type { get { return Shapefiles ? esriWorkspaceType.esriFileSystemWorkspace : esriWorkspaceType.esriLocalDatabaseWorkspace; } }
        public IWorkspaceFactory WorkspaceFactory { get { return _factory; } }
        public bool Exists() { return Directory.Exists(Path); }

        public IPropertySet ConnectionProperties
        {
            get
            {
                PropertySetClass p = new PropertySetClass();
                p.SetProperty("DATABASE", Path);
                return p;
            }
        }

        // IDataset of the workspace
        public string Name { get { return System.IO.Path.GetFileName(Path); } }
        /// <summary>
        /// The setter ignores its value, so BrowseName always stays the folder name, unlike
        /// ArcObjects, where IDataset.BrowseName can be set.
        /// </summary>
        public string BrowseName { get { return Name; } set { } }
        public string Category { get { return CategoryPrefix; } }
        esriDatasetType IDataset.Type { get { return esriDatasetType.esriDTContainer; } }
        public IWorkspace Workspace { get { return this; } }
        public IEnumDataset Subsets { get { return get_Datasets(esriDatasetType.esriDTAny); } }
        public bool CanDelete() { return false; }
        public void Delete() { throw new COMException("A workspace cannot be deleted.", -2147220968); }
        public bool CanRename() { return false; }
        public void Rename(string name) { throw new COMException("A workspace cannot be renamed.", -2147220968); }

        public IName FullName
        {
            get
            {
                WorkspaceNameClass n = new WorkspaceNameClass();
                n.PathName = Path;
                n.WorkspaceFactoryProgID = ProgId;
                return n;
            }
        }

        public IEnumDatasetName get_DatasetNames(esriDatasetType datasetType)
        {
            return new EnumDatasetName(_tables.Values.Where(t => Fits(t, datasetType)).Select(t => (IDatasetName)t.FullName).ToList());
        }

        public IEnumDataset get_Datasets(esriDatasetType datasetType)
        {
            return new EnumDataset(_tables.Values.Where(t => Fits(t, datasetType)).Cast<IDataset>().ToList());
        }

        private static bool Fits(GdbTable t, esriDatasetType type)
        {
            return type == esriDatasetType.esriDTAny || type == t.Type;
        }

        /// <summary>
        /// The dataset type is ignored: a table or feature class of any type with this name counts,
        /// where ArcObjects looks only among datasets of the given type.
        /// </summary>
        public bool get_NameExists(esriDatasetType type, string name) { return _tables.ContainsKey(name); }

        public ITable OpenTable(string name)
        {
            GdbTable t;
            if (!_tables.TryGetValue(StripOwner(name), out t)) throw new COMException("The table was not found: " + name, -2147220655);
            return t;
        }

        public IFeatureClass OpenFeatureClass(string name)
        {
            GdbTable t = (GdbTable)OpenTable(name);
            if (!t.IsFeatureClass) throw new COMException("Not a feature class: " + name, -2147220655);
            return t;
        }

        private static string StripOwner(string name)
        {
            int dot = name.LastIndexOf('.');
            return dot >= 0 ? name.Substring(dot + 1) : name;
        }

        /// <summary>
        /// clsid and configKeyword are ignored, and extclsid is only stored with the table.
        /// </summary>
        public ITable CreateTable(string name, IFields fields, UID clsid, UID extclsid, string configKeyword)
        {
            if (_tables.ContainsKey(name)) throw new COMException("The table already exists: " + name, -2147220653);
            GdbTable t = new GdbTable(this, name, fields) { ClassId = _nextClassId++, ExtClsid = extclsid };
            _tables[name] = t;
            t.Changed();
            return t;
        }

        /// <summary>
        /// featureType, shapeFieldName and configKeyword are ignored. The spatial reference below
        /// is set on the first geometry field in the list, whatever name shapeFieldName gives.
        /// </summary>
        public IFeatureClass CreateFeatureClass(string name, IFields fields, UID clsid, UID extclsid, esriFeatureType featureType, string shapeFieldName, string configKeyword)
        {
            if (fields == null || Enumerable.Range(0, fields.FieldCount).All(i => fields.get_Field(i).Type != esriFieldType.esriFieldTypeGeometry))
                throw new COMException("A feature class needs a geometry field.", -2147216893);
            // A feature class always has a spatial reference: with none given it is an unknown coordinate system.
            IGeometryDef shapeDef = Enumerable.Range(0, fields.FieldCount).Select(i => fields.get_Field(i)).First(f => f.Type == esriFieldType.esriFieldTypeGeometry).GeometryDef;
            if (shapeDef != null && shapeDef.SpatialReference == null) ((IGeometryDefEdit)shapeDef).SpatialReference = new ESRI.ArcGIS.Geometry.UnknownCoordinateSystemClass();
            return (IFeatureClass)CreateTable(name, fields, clsid, extclsid, "");
        }

        internal void DeleteTable(GdbTable t)
        {
            _tables.Remove(t.TableName);
            string f = FileOf(t.TableName);
            if (File.Exists(f)) File.Delete(f);
            _filesAsKnown = FilesOnDisk();
            foreach (string ext in new[] { ".shp", ".shx", ".dbf", ".prj", ".cpg" })
            {
                string sf = System.IO.Path.Combine(Path, t.TableName + ext);
                if (Shapefiles && File.Exists(sf)) File.Delete(sf);
            }
        }

        internal void RenameTable(GdbTable t, string name)
        {
            if (_tables.ContainsKey(name)) throw new COMException("The name is already used: " + name, -2147220653);
            DeleteTable(t);
            t.TableName = name;
            _tables[name] = t;
            t.Changed();
        }

        /// <summary>Runs "UPDATE table SET field = value[, ...] [WHERE ...]" and "DELETE FROM table [WHERE ...]".</summary>
        public void ExecuteSQL(string sqlStmt)
        {
            // Only UPDATE ... SET and DELETE FROM are understood, and any other statement throws
            // the invalid SQL error. In SET A = 'x, y', B = 2 the quoted branch is tried first, so
            // the comma inside the quotes does not split the first value.
            Match m = Regex.Match(sqlStmt, @"^\s*UPDATE\s+(?<t>[\w.""\[\]]+)\s+SET\s+(?<set>.+?)(\s+WHERE\s+(?<w>.*))?\s*$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            if (m.Success)
            {
                GdbTable t = (GdbTable)OpenTable(m.Groups["t"].Value.Trim('"', '[', ']'));
                List<KeyValuePair<int, string>> sets = new List<KeyValuePair<int, string>>();
                foreach (Match a in Regex.Matches(m.Groups["set"].Value, @"(?<f>[\w""\[\]]+)\s*=\s*(?<v>'(?:[^']|'')*'|[^,]+)"))
                {
                    int fi = t.FindField(a.Groups["f"].Value.Trim('"', '[', ']'));
                    if (fi < 0) throw new COMException("An invalid SQL statement was used: " + sqlStmt, -2147220985);
                    sets.Add(new KeyValuePair<int, string>(fi, a.Groups["v"].Value.Trim()));
                }
                QueryFilterClass qf = new QueryFilterClass { WhereClause = m.Groups["w"].Success ? m.Groups["w"].Value : "" };
                foreach (int oid in t.Matching(qf).ToList())
                {
                    object[] v = (object[])t.Rows[oid].Clone();
                    foreach (KeyValuePair<int, string> s in sets) v[s.Key] = GdbTable.Coerce(t.FieldList[s.Key], Literal(s.Value));
                    t.UpdateValues(oid, v, false);
                }
                t.Changed();
                return;
            }
            m = Regex.Match(sqlStmt, @"^\s*DELETE\s+FROM\s+(?<t>[\w.""\[\]]+)(\s+WHERE\s+(?<w>.*))?\s*$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            if (m.Success)
            {
                GdbTable t = (GdbTable)OpenTable(m.Groups["t"].Value.Trim('"', '[', ']'));
                t.DeleteSearchedRows(new QueryFilterClass { WhereClause = m.Groups["w"].Success ? m.Groups["w"].Value : "" });
                return;
            }
            throw new COMException("An invalid SQL statement was used: " + sqlStmt, -2147220985);
        }

        private static object Literal(string s)
        {
            // A SET value must be a quoted string, NULL or a number. An expression such as B + 1,
            // or a field name, makes double.Parse throw a FormatException rather than the
            // COMException raised for other invalid statements.
            if (s.StartsWith("'")) return s.Substring(1, s.Length - 2).Replace("''", "'");
            if (string.Equals(s, "NULL", StringComparison.OrdinalIgnoreCase)) return null;
            return double.Parse(s, CultureInfo.InvariantCulture);
        }

        // Edit sessions: changes are kept in memory during the session and written when it stops with saving.
        public void StartEditing(bool withUndoRedo) { _editing = true; }

        /// <summary>
        /// Discarding reloads the rows and next object ID of each table that has a file. A table
        /// with no file keeps its in-memory rows, and field or index changes are not restored,
        /// where ArcObjects drops every edit of the session.
        /// </summary>
        public void StopEditing(bool saveEdits)
        {
            _editing = false;
            _inOperation = false;
            if (saveEdits) SaveAll();
            else Reload();
        }

        public bool IsBeingEdited() { return _editing; }
        public void StartEditOperation() { _inOperation = true; }
        public void StopEditOperation() { _inOperation = false; }
        /// <summary>
        /// Aborting only clears the flag: changes made since StartEditOperation stay in memory,
        /// where ArcObjects rolls the operation back.
        /// </summary>
        public void AbortEditOperation() { _inOperation = false; }
        public bool IsInEditOperation { get { return _inOperation; } }

        /// <summary>
        /// For the host's editor, which hears the object class events of the workspace it edits: while the workspace
        /// is being edited, each row about to be created (0), changed (1) or deleted (2) through the row or a cursor.
        /// What a listener sets on the row is written with it.
        /// </summary>
        public event Action<int, IObject> RowEditing;
        internal void Editing(int kind, IObject row) { if (_editing && RowEditing != null) RowEditing(kind, row); }

        public void HasEdits(ref bool hasEdits) { hasEdits = _tables.Values.Any(t => t.Dirty); }

        public string GetSpecialCharacter(esriSQLSpecialCharacters sqlSC)
        {
            switch (sqlSC)
            {
                case esriSQLSpecialCharacters.esriSQL_DelimitedIdentifierPrefix: return ProgId.Contains("Access") ? "[" : "\"";
                case esriSQLSpecialCharacters.esriSQL_DelimitedIdentifierSuffix: return ProgId.Contains("Access") ? "]" : "\"";
                default: return "";
            }
        }

        /// <summary>
        /// Fixed release numbers, the same for every workspace and not read from the stored data.
        /// </summary>
        public int MajorVersion { get { return 3; } }
        public int MinorVersion { get { return 0; } }
        public int BugfixVersion { get { return 0; } }
        /// <summary>
        /// Compacting here only writes the tables with unsaved changes; nothing is reorganised, and
        /// CanCompact is always true.
        /// </summary>
        public bool CanCompact() { return true; }
        public void Compact() { SaveAll(); }

        internal void TableChanged(GdbTable t)
        {
            if (!_editing) Save(t);
        }

        private string FileOf(string table) { return System.IO.Path.Combine(Path, table + ".table.xml"); }

        private void SaveAll() { foreach (GdbTable t in _tables.Values) if (t.Dirty) Save(t); }

        private void Reload()
        {
            foreach (string name in _tables.Keys.ToList())
            {
                string f = FileOf(name);
                if (File.Exists(f)) { GdbTable t = Load(f); if (t != null) Replace(_tables[name], t); }
            }
        }

        private static void Replace(GdbTable target, GdbTable from)
        {
            target.Rows.Clear();
            foreach (KeyValuePair<int, object[]> kv in from.Rows) target.Rows[kv.Key] = kv.Value;
            target.NextOid = from.NextOid;
            target.Dirty = false;
        }

        private void Save(GdbTable t)
        {
            if (!Directory.Exists(Path)) return;
            // In a shapefile workspace only feature classes go to shapefiles; a plain table is
            // still written as a .table.xml file, not as the dBASE file a real shapefile workspace
            // keeps.
            if (Shapefiles && t.IsFeatureClass) { SaveShapefile(t); return; }
            XElement fields = new XElement("Fields");
            foreach (IField f in t.FieldList)
            {
                XElement fe = new XElement("Field",
                    new XAttribute("Name", f.Name ?? ""), new XAttribute("Alias", f.AliasName ?? ""), new XAttribute("Type", f.Type.ToString()),
                    new XAttribute("Length", f.Length), new XAttribute("Precision", f.Precision), new XAttribute("Scale", f.Scale),
                    new XAttribute("Nullable", f.IsNullable), new XAttribute("Required", f.Required), new XAttribute("Editable", f.Editable));
                if (f.DefaultValue != null && !(f.DefaultValue is DBNull)) fe.Add(new XAttribute("Default", ToText(f.DefaultValue)));
                if (f is IModelInfo && ((IModelInfo)f).ModelName != "") fe.Add(new XAttribute("ModelName", ((IModelInfo)f).ModelName));
                if (f.GeometryDef != null)
                {
                    fe.Add(new XAttribute("GeometryType", f.GeometryDef.GeometryType.ToString()));
                    if (f.GeometryDef.SpatialReference != null)
                        fe.Add(new XAttribute("SpatialReference", f.GeometryDef.SpatialReference.Name ?? ""), new XAttribute("FactoryCode", f.GeometryDef.SpatialReference.FactoryCode),
                            new XAttribute("Projected", f.GeometryDef.SpatialReference is IProjectedCoordinateSystem));
                    if (f.GeometryDef.SpatialReference is SpatialReferenceBase && ((SpatialReferenceBase)f.GeometryDef.SpatialReference).Wkt != null)
                        fe.Add(new XAttribute("Wkt", ((SpatialReferenceBase)f.GeometryDef.SpatialReference).Wkt));
                }
                fields.Add(fe);
            }
            XElement indexes = new XElement("Indexes");
            foreach (IIndex i in t.IndexList.List)
                indexes.Add(new XElement("Index", new XAttribute("Name", i.Name ?? ""), new XAttribute("Unique", i.IsUnique), new XAttribute("Ascending", i.IsAscending),
                    new XAttribute("Fields", i.Fields == null ? "" : string.Join(",", Enumerable.Range(0, i.Fields.FieldCount).Select(k => i.Fields.get_Field(k).Name)))));
            XElement rows = new XElement("Rows");
            foreach (KeyValuePair<int, object[]> kv in t.Rows)
            {
                XElement r = new XElement("Row", new XAttribute("OID", kv.Key));
                for (int i = 0; i < kv.Value.Length; i++)
                {
                    if (i == t.OidIndex || kv.Value[i] == null) continue;
                    r.Add(new XElement("V", new XAttribute("F", t.FieldList[i].Name), ToText(kv.Value[i])));
                }
                rows.Add(r);
            }
            XElement root = new XElement("Table", new XAttribute("Name", t.TableName), new XAttribute("Alias", t.Alias ?? ""),
                new XAttribute("ClassID", t.ClassId), new XAttribute("NextOID", t.NextOid),
                new XAttribute("ExtCLSID", t.ExtClsid == null || t.ExtClsid.Value == null ? "" : t.ExtClsid.Value.ToString()),
                fields, indexes, rows);
            root.Save(FileOf(t.TableName));
            _filesAsKnown = FilesOnDisk();
            t.Dirty = false;
        }

        private static string ToText(object v)
        {
            if (v is IGeometry) return ((IGeometry)v).IsEmpty ? "" : NtsConvert.ToNts((IGeometry)v).AsText();
            if (v is DateTime) return ((DateTime)v).ToString("o", CultureInfo.InvariantCulture);
            if (v is byte[]) return Convert.ToBase64String((byte[])v);
            return Convert.ToString(v, CultureInfo.InvariantCulture);
        }

        private GdbTable Load(string file)
        {
            XElement root;
            try { root = XElement.Load(file); }
            catch (Exception) { return null; }
            FieldsClass fields = new FieldsClass();
            foreach (XElement fe in root.Element("Fields").Elements("Field"))
            {
                FieldClass f = new FieldClass
                {
                    Name = (string)fe.Attribute("Name"),
                    AliasName = (string)fe.Attribute("Alias"),
                    Type = (esriFieldType)Enum.Parse(typeof(esriFieldType), (string)fe.Attribute("Type")),
                    Length = (int)fe.Attribute("Length"),
                    Precision = (int)fe.Attribute("Precision"),
                    Scale = (int)fe.Attribute("Scale"),
                    IsNullable = (bool)fe.Attribute("Nullable"),
                    Required = (bool)fe.Attribute("Required"),
                    Editable = (bool)fe.Attribute("Editable")
                };
                if (fe.Attribute("Default") != null) f.DefaultValue = FromText(f, (string)fe.Attribute("Default"), null);
                f.ModelName = (string)fe.Attribute("ModelName");
                if (fe.Attribute("GeometryType") != null)
                {
                    GeometryDefClass gd = new GeometryDefClass { GeometryType = (esriGeometryType)Enum.Parse(typeof(esriGeometryType), (string)fe.Attribute("GeometryType")) };
                    if (fe.Attribute("SpatialReference") != null)
                    {
                        SpatialReferenceBase sr = (bool?)fe.Attribute("Projected") == true ? (SpatialReferenceBase)new ProjectedCoordinateSystemClass() : new GeographicCoordinateSystemClass();
                        sr.Name = (string)fe.Attribute("SpatialReference");
                        sr.FactoryCode = (int)fe.Attribute("FactoryCode");
                        sr.Wkt = (string)fe.Attribute("Wkt");
                        gd.SpatialReference = sr;
                    }
                    f.GeometryDef = gd;
                }
                fields.AddField(f);
            }
            GdbTable t = new GdbTable(this, (string)root.Attribute("Name"), fields)
            {
                Alias = (string)root.Attribute("Alias"),
                ClassId = (int)root.Attribute("ClassID"),
                NextOid = (int)root.Attribute("NextOID")
            };
            string ext = (string)root.Attribute("ExtCLSID");
            if (!string.IsNullOrEmpty(ext)) t.ExtClsid = new UIDClass { Value = ext };
            foreach (XElement ie in root.Element("Indexes").Elements("Index"))
            {
                FieldsClass ifields = new FieldsClass();
                foreach (string fn in ((string)ie.Attribute("Fields")).Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    int k = fields.FindField(fn);
                    if (k >= 0) ifields.AddField(fields.get_Field(k));
                }
                t.IndexList.List.Add(new IndexClass { Name = (string)ie.Attribute("Name"), IsUnique = (bool)ie.Attribute("Unique"), IsAscending = (bool)ie.Attribute("Ascending"), Fields = ifields });
            }
            ISpatialReference srOfShape = t.SpatialReference;
            foreach (XElement re in root.Element("Rows").Elements("Row"))
            {
                object[] v = new object[t.FieldList.Count];
                foreach (XElement ve in re.Elements("V"))
                {
                    int k = t.FindField((string)ve.Attribute("F"));
                    if (k >= 0) v[k] = FromText(t.FieldList[k], ve.Value, srOfShape);
                }
                t.Rows[(int)re.Attribute("OID")] = v;
            }
            t.Dirty = false;
            return t;
        }

        private static object FromText(IField f, string s, ISpatialReference sr)
        {
            switch (f.Type)
            {
                case esriFieldType.esriFieldTypeSmallInteger: return short.Parse(s, CultureInfo.InvariantCulture);
                case esriFieldType.esriFieldTypeInteger: return int.Parse(s, CultureInfo.InvariantCulture);
                case esriFieldType.esriFieldTypeSingle: return float.Parse(s, CultureInfo.InvariantCulture);
                case esriFieldType.esriFieldTypeDouble: return double.Parse(s, CultureInfo.InvariantCulture);
                case esriFieldType.esriFieldTypeDate: return DateTime.Parse(s, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind);
                case esriFieldType.esriFieldTypeBlob: return Convert.FromBase64String(s);
                case esriFieldType.esriFieldTypeGeometry:
                    if (s.Length == 0) return null;
                    return NtsConvert.FromNts(new NetTopologySuite.IO.WKTReader().Read(s), sr);
                default: return s;
            }
        }
    }

    public partial interface IWorkspaceName
    {
        string PathName { get; set; }
        string WorkspaceFactoryProgID { get; set; }
        IPropertySet ConnectionProperties { get; set; }
        string Category { get; }
        esriWorkspaceType Type { get; }
        IWorkspaceFactory WorkspaceFactory { get; }
    }

    public partial interface IDatasetName
    {
        string Name { get; set; }
        string Category { get; }
        esriDatasetType Type { get; }
        IWorkspaceName WorkspaceName { get; set; }
    }

    public partial interface ITableName { }

    public partial interface IFeatureClassName
    {
        IDatasetName FeatureDatasetName { get; set; }
        esriFeatureType FeatureType { get; set; }
        string ShapeFieldName { get; set; }
        esriGeometryType ShapeType { get; set; }
    }

    /// <summary>Names a workspace by factory ProgID and path (or connection properties); Open opens it.</summary>
    public partial class WorkspaceNameClass : IWorkspaceName, IName
    {
        private IPropertySet _props;

        public string PathName { get; set; }
        public string WorkspaceFactoryProgID { get; set; }
        public string NameString { get { return PathName; } set { PathName = value; } }

        public IPropertySet ConnectionProperties
        {
            get
            {
                if (_props != null) return _props;
                PropertySetClass p = new PropertySetClass();
                if (PathName != null) p.SetProperty("DATABASE", PathName);
                return p;
            }
            set { _props = value; }
        }

        public IWorkspaceFactory WorkspaceFactory { get { return WorkspaceFactories.Create(WorkspaceFactoryProgID); } }

        public string Category
        {
            get
            {
                string p = WorkspaceFactoryProgID ?? "";
                if (p.Contains("FileGDB")) return "File Geodatabase";
                if (p.Contains("Access")) return "Personal Geodatabase";
                if (p.Contains("Sde")) return "Spatial Database Connection";
                if (p.Contains("IMS")) return "IMS Feature Service Workspace";
                if (p.Contains("Shapefile")) return "Shapefiles";
                if (p.Contains("Raster")) return "Raster Data";
                if (p.Contains("Tin")) return "TIN Data";
                return "Folder";
            }
        }

        public esriWorkspaceType Type
        {
            get
            {
                string p = WorkspaceFactoryProgID ?? "";
                if (p.Contains("FileGDB") || p.Contains("Access")) return esriWorkspaceType.esriLocalDatabaseWorkspace;
                if (p.Contains("Sde") || p.Contains("IMS") || p.Contains("OLEDB")) return esriWorkspaceType.esriRemoteDatabaseWorkspace;
                return esriWorkspaceType.esriFileSystemWorkspace;
            }
        }

        public object Open()
        {
            IWorkspaceFactory f = WorkspaceFactory;
            if (f == null) throw new COMException("The workspace factory is not available: " + WorkspaceFactoryProgID, -2147221164);
            if (_props != null) return f.Open(_props, 0);
            return f.OpenFromFile(PathName, 0);
        }
    }

    public partial class WorkspaceName : WorkspaceNameClass { }

    /// <summary>Names a table or feature class in a workspace; Open opens it.</summary>
    public abstract partial class DatasetNameBase : IDatasetName, IName
    {
        public string Name { get; set; }
        public IWorkspaceName WorkspaceName { get; set; }
        public esriDatasetType Type { get; set; }
        public string NameString { get { return Name; } set { Name = value; } }

        public string Category
        {
            get { return (WorkspaceName == null ? "" : WorkspaceName.Category + " ") + (Type == esriDatasetType.esriDTFeatureClass ? "Feature Class" : Type == esriDatasetType.esriDTTable ? "Table" : Type.ToString()); }
        }

        public virtual object Open()
        {
            IFeatureWorkspace ws = ((IName)WorkspaceName).Open() as IFeatureWorkspace;
            if (ws == null) throw new COMException("The workspace cannot be opened.", -2147220655);
            // Any type other than a feature class is opened as a table. A FeatureDatasetNameClass
            // therefore goes through OpenTable and fails unless a table has that name, where
            // ArcObjects would give the feature dataset.
            return Type == esriDatasetType.esriDTFeatureClass ? (object)ws.OpenFeatureClass(Name) : ws.OpenTable(Name);
        }
    }

    public partial class TableNameClass : DatasetNameBase, ITableName
    {
        public TableNameClass() { Type = esriDatasetType.esriDTTable; }
    }

    public partial class FeatureClassNameClass : DatasetNameBase, IFeatureClassName, ITableName
    {
        public FeatureClassNameClass() { Type = esriDatasetType.esriDTFeatureClass; FeatureType = esriFeatureType.esriFTSimple; ShapeFieldName = "Shape"; }
        public IDatasetName FeatureDatasetName { get; set; }
        public esriFeatureType FeatureType { get; set; }
        public string ShapeFieldName { get; set; }
        public esriGeometryType ShapeType { get; set; }
    }

    public partial class FeatureDatasetNameClass : DatasetNameBase
    {
        public FeatureDatasetNameClass() { Type = esriDatasetType.esriDTFeatureDataset; }
    }

    /// <summary>Creates a workspace factory from its ProgID.</summary>
    public static partial class WorkspaceFactories
    {
        private static readonly Dictionary<string, Func<IWorkspaceFactory>> Known = new Dictionary<string, Func<IWorkspaceFactory>>(StringComparer.OrdinalIgnoreCase);

        public static void Register(string progId, Func<IWorkspaceFactory> create) { Known[progId] = create; }

        public static IWorkspaceFactory Create(string progId)
        {
            if (progId == null) return null;
            Func<IWorkspaceFactory> f;
            if (Known.TryGetValue(progId, out f)) return f();
            foreach (System.Reflection.Assembly a in AppDomain.CurrentDomain.GetAssemblies())
            {
                Type t;
                try { t = a.GetTypes().FirstOrDefault(x => typeof(IWorkspaceFactory).IsAssignableFrom(x) && !x.IsAbstract && x.GetCustomAttributes(typeof(ProgIdAttribute), false).Cast<ProgIdAttribute>().Any(p => string.Equals(p.Value, progId, StringComparison.OrdinalIgnoreCase))); }
                catch (System.Reflection.ReflectionTypeLoadException) { continue; }
                if (t != null) return (IWorkspaceFactory)Activator.CreateInstance(t);
            }
            return null;
        }
    }
}
