// Stand-in for the ArcObjects API (ESRI.ArcGIS.esriSystem): property sets, memory streams and their
// persistence, sets, names, object copy, component category enumeration, statistics results and number
// formats, written from the parts' calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;

namespace ESRI.ArcGIS.esriSystem
{
    public partial interface IPropertySet
    {
        int Count { get; }
        object GetProperty(string name);
        void SetProperty(string name, object value);
        void RemoveProperty(string name);
        void GetAllProperties(out object names, out object values);
        void GetProperties(object names, out object values);
        void SetProperties(object names, object values);
        bool IsEqual(IPropertySet propertySet);
    }

    public partial interface IPersist
    {
        void GetClassID(out Guid pClassID);
    }

    public partial interface IPersistStream : IPersist
    {
        void IsDirty();
        void Load(IStream pstm);
        void Save(IStream pstm, int fClearDirty);
        void GetSizeMax(out _ULARGE_INTEGER pcbSize);
    }

    public partial struct _ULARGE_INTEGER { public ulong QuadPart; }
    public partial struct _LARGE_INTEGER { public long QuadPart; }

    public partial interface IStream
    {
        void RemoteRead(out byte pv, uint cb, out uint pcbRead);
        void RemoteWrite(ref byte pv, uint cb, out uint pcbWritten);
        void RemoteSeek(_LARGE_INTEGER dlibMove, uint dwOrigin, out _ULARGE_INTEGER plibNewPosition);
    }

    public partial interface IMemoryBlobStream : IStream
    {
        int Size { get; }
    }

    /// <summary>A stream over a growing byte buffer.</summary>
    public partial class MemoryBlobStreamClass : IMemoryBlobStream
    {
        internal readonly MemoryStream Data = new MemoryStream();

        public int Size { get { return (int)Data.Length; } }

        public void RemoteRead(out byte pv, uint cb, out uint pcbRead)
        {
            int b = Data.ReadByte();
            pv = b < 0 ? (byte)0 : (byte)b;
            pcbRead = b < 0 ? 0u : 1u;
        }

        public void RemoteWrite(ref byte pv, uint cb, out uint pcbWritten)
        {
            Data.WriteByte(pv);
            pcbWritten = 1;
        }

        public void RemoteSeek(_LARGE_INTEGER dlibMove, uint dwOrigin, out _ULARGE_INTEGER plibNewPosition)
        {
            long p = Data.Seek(dlibMove.QuadPart, dwOrigin == 0 ? SeekOrigin.Begin : dwOrigin == 1 ? SeekOrigin.Current : SeekOrigin.End);
            plibNewPosition = new _ULARGE_INTEGER { QuadPart = (ulong)p };
        }

        internal void WriteString(string s)
        {
            byte[] b = System.Text.Encoding.UTF8.GetBytes(s ?? "");
            byte[] len = BitConverter.GetBytes(b.Length);
            Data.Write(len, 0, 4);
            Data.Write(b, 0, b.Length);
        }

        internal string ReadString()
        {
            byte[] len = new byte[4];
            if (Data.Read(len, 0, 4) < 4) return null;
            byte[] b = new byte[BitConverter.ToInt32(len, 0)];
            Data.Read(b, 0, b.Length);
            return System.Text.Encoding.UTF8.GetString(b);
        }
    }

    /// <summary>Named values; names are compared without case. Saved to a stream as text, nested persistable objects by type name.</summary>
    public partial class PropertySetClass : IPropertySet, IPersistStream
    {
        private readonly List<KeyValuePair<string, object>> _items = new List<KeyValuePair<string, object>>();

        public int Count { get { return _items.Count; } }

        private int IndexOf(string name) { return _items.FindIndex(k => string.Equals(k.Key, name, StringComparison.OrdinalIgnoreCase)); }

        public object GetProperty(string name)
        {
            int i = IndexOf(name);
            if (i < 0) throw new COMException("The property was not found: " + name, -2147220648);
            return _items[i].Value;
        }

        public void SetProperty(string name, object value)
        {
            int i = IndexOf(name);
            if (i < 0) _items.Add(new KeyValuePair<string, object>(name, value));
            else _items[i] = new KeyValuePair<string, object>(name, value);
        }

        public void RemoveProperty(string name)
        {
            int i = IndexOf(name);
            if (i >= 0) _items.RemoveAt(i);
        }

        public void GetAllProperties(out object names, out object values)
        {
            names = _items.Select(k => (object)k.Key).ToArray();
            values = _items.Select(k => k.Value).ToArray();
        }

        public void GetProperties(object names, out object values)
        {
            values = ((IEnumerable)names).Cast<object>().Select(n => { int i = IndexOf(Convert.ToString(n)); return i < 0 ? null : _items[i].Value; }).ToArray();
        }

        public void SetProperties(object names, object values)
        {
            object[] n = ((IEnumerable)names).Cast<object>().ToArray();
            object[] v = ((IEnumerable)values).Cast<object>().ToArray();
            for (int i = 0; i < n.Length; i++) SetProperty(Convert.ToString(n[i]), v[i]);
        }

        public bool IsEqual(IPropertySet propertySet)
        {
            if (propertySet == null || propertySet.Count != Count) return false;
            object n, v;
            propertySet.GetAllProperties(out n, out v);
            object[] names = (object[])n, values = (object[])v;
            for (int i = 0; i < names.Length; i++)
            {
                int j = IndexOf(Convert.ToString(names[i]));
                if (j < 0 || !string.Equals(Convert.ToString(_items[j].Value, CultureInfo.InvariantCulture), Convert.ToString(values[i], CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase)) return false;
            }
            return true;
        }

        public void GetClassID(out Guid pClassID) { pClassID = new Guid("588E5A11-D09B-11D1-AA7C-00C04FA33A15"); }
        public void IsDirty() { }
        public void GetSizeMax(out _ULARGE_INTEGER pcbSize) { pcbSize = new _ULARGE_INTEGER { QuadPart = 0 }; }

        public void Save(IStream pstm, int fClearDirty)
        {
            MemoryBlobStreamClass s = (MemoryBlobStreamClass)pstm;
            s.WriteString(_items.Count.ToString(CultureInfo.InvariantCulture));
            foreach (KeyValuePair<string, object> kv in _items)
            {
                s.WriteString(kv.Key);
                object v = kv.Value;
                if (v is IPersistStream)
                {
                    s.WriteString("P:" + v.GetType().AssemblyQualifiedName);
                    ((IPersistStream)v).Save(pstm, fClearDirty);
                }
                else if (v == null) s.WriteString("N:");
                else s.WriteString(TypeCode(v) + ":" + Convert.ToString(v, CultureInfo.InvariantCulture));
            }
        }

        private static string TypeCode(object v)
        {
            if (v is int) return "I";
            if (v is double) return "D";
            if (v is bool) return "B";
            if (v is short) return "H";
            return "S";
        }

        public void Load(IStream pstm)
        {
            MemoryBlobStreamClass s = (MemoryBlobStreamClass)pstm;
            _items.Clear();
            int n = int.Parse(s.ReadString(), CultureInfo.InvariantCulture);
            for (int i = 0; i < n; i++)
            {
                string name = s.ReadString();
                string v = s.ReadString();
                string kind = v.Substring(0, 1), text = v.Substring(2);
                object value;
                switch (kind)
                {
                    case "P":
                        IPersistStream p = (IPersistStream)Activator.CreateInstance(Type.GetType(text, true));
                        p.Load(pstm);
                        value = p;
                        break;
                    case "N": value = null; break;
                    case "I": value = int.Parse(text, CultureInfo.InvariantCulture); break;
                    case "D": value = double.Parse(text, CultureInfo.InvariantCulture); break;
                    case "B": value = bool.Parse(text); break;
                    case "H": value = short.Parse(text, CultureInfo.InvariantCulture); break;
                    default: value = text; break;
                }
                _items.Add(new KeyValuePair<string, object>(name, value));
            }
        }
    }

    public partial class PropertySet : PropertySetClass { }

    public partial interface ISet
    {
        int Count { get; }
        void Add(object unk);
        void Remove(object unk);
        void RemoveAll();
        bool Find(object unk);
        object Next();
        void Reset();
    }

    public partial class SetClass : ISet
    {
        private readonly List<object> _items = new List<object>();
        private int _pos;

        public int Count { get { return _items.Count; } }
        public void Add(object unk) { if (!_items.Contains(unk)) _items.Add(unk); }
        public void Remove(object unk) { _items.Remove(unk); }
        public void RemoveAll() { _items.Clear(); _pos = 0; }
        public bool Find(object unk) { return _items.Contains(unk); }
        public object Next() { return _pos < _items.Count ? _items[_pos++] : null; }
        public void Reset() { _pos = 0; }
    }

    public partial interface IName
    {
        object Open();
        string NameString { get; set; }
    }

    public partial interface IEnumName
    {
        IName Next();
        void Reset();
    }

    public partial interface IEnumNameEdit
    {
        void Add(IName name);
    }

    public partial class NamesEnumeratorClass : IEnumName, IEnumNameEdit
    {
        internal readonly List<IName> Items = new List<IName>();
        private int _pos;
        public void Add(IName name) { Items.Add(name); }
        public IName Next() { return _pos < Items.Count ? Items[_pos++] : null; }
        public void Reset() { _pos = 0; }
    }

    public partial interface IObjectCopy
    {
        object Copy(object pInObject);
    }

    /// <summary>Deep copies: a clone for IClone objects, a stream round trip for persistable ones.</summary>
    public partial class ObjectCopyClass : IObjectCopy
    {
        public object Copy(object pInObject)
        {
            if (pInObject == null) return null;
            if (pInObject is IClone) return ((IClone)pInObject).Clone();
            if (pInObject is IPersistStream)
            {
                MemoryBlobStreamClass s = new MemoryBlobStreamClass();
                ((IPersistStream)pInObject).Save(s, 0);
                s.Data.Position = 0;
                IPersistStream copy = (IPersistStream)Activator.CreateInstance(pInObject.GetType());
                copy.Load(s);
                return copy;
            }
            return pInObject;
        }
    }

    public partial interface ICategoryFactory
    {
        UID CategoryID { get; set; }
        object CreateNext();
    }

    /// <summary>Creates, one after the other, an instance of each registered class of a component category.</summary>
    public partial class CategoryFactoryClass : ICategoryFactory
    {
        private UID _cat;
        private List<Guid> _classes;
        private int _pos;

        public UID CategoryID
        {
            get { return _cat; }
            set { _cat = value; _classes = null; _pos = 0; }
        }

        public object CreateNext()
        {
            if (_classes == null) _classes = ESRI.ArcGIS.ADF.CATIDs.ComponentCategory.ClassesIn(Convert.ToString(_cat.Value));
            while (_pos < _classes.Count)
            {
                Type t = ComClassFinder.FindType(_classes[_pos++].ToString("B"));
                if (t != null) return Activator.CreateInstance(t);
            }
            return null;
        }
    }

    public partial interface IStatisticsResults
    {
        int Count { get; }
        double Maximum { get; }
        double Minimum { get; }
        double Mean { get; }
        double StandardDeviation { get; }
        double Sum { get; }
    }

    public partial interface IStringArray
    {
        int Count { get; }
        string get_Element(int index);
        void Add(string element);
        void RemoveAll();
    }

    public partial class StrArrayClass : IStringArray
    {
        private readonly List<string> _items = new List<string>();
        public int Count { get { return _items.Count; } }
        public string get_Element(int index) { return _items[index]; }
        public void Add(string element) { _items.Add(element); }
        public void RemoveAll() { _items.Clear(); }
    }

    public partial interface INumberFormat
    {
        string ValueToString(double value);
    }

    public partial interface INumericFormat
    {
        esriRoundingOptionEnum RoundingOption { get; set; }
        int RoundingValue { get; set; }
    }

    public partial class NumericFormatClass : INumericFormat, INumberFormat
    {
        public esriRoundingOptionEnum RoundingOption { get; set; }
        public int RoundingValue { get; set; }

        public string ValueToString(double value)
        {
            return RoundingOption == esriRoundingOptionEnum.esriRoundNumberOfDecimals
                ? value.ToString("F" + RoundingValue, CultureInfo.CurrentCulture)
                : value.ToString("G" + Math.Max(1, RoundingValue), CultureInfo.CurrentCulture);
        }
    }
}
