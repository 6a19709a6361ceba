// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto and esriSystem): class-break renderers' indexed values
// (Break[i], Label[i], Symbol[i], LowBreak[i]), their normalisation field and classification method, table
// histograms and the natural-breaks and equal-interval classifications, with the members part 026 (Hazus risk
// assessment) calls. Written from the callers, not the real library. ArcObjects' indexed properties are given
// here as a property returning an indexer.
using System;
using System.Collections.Generic;
using System.Linq;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;

namespace ESRI.ArcGIS.Carto
{
    /// <summary>One indexed property of an object: value[i] reads and writes through the object.</summary>
    public sealed class IndexedValue<T>
    {
        private readonly Func<int, T> _get;
        private readonly Action<int, T> _set;
        public IndexedValue(Func<int, T> get, Action<int, T> set) { _get = get; _set = set; }
        public T this[int index] { get { return _get(index); } set { _set(index, value); } }
    }

    public partial interface ISimpleRenderer : IFeatureRenderer { }

    public partial interface IClassBreaksRenderer : IFeatureRenderer
    {
        IndexedValue<double> Break { get; }
        IndexedValue<string> Label { get; }
        IndexedValue<ISymbol> Symbol { get; }
        string NormField { get; set; }
    }

    public partial interface IClassBreaksUIProperties
    {
        IndexedValue<double> LowBreak { get; }
        IUID Method { get; set; }
    }

    public partial class ClassBreaksRendererClass
    {
        private readonly Dictionary<int, string> _labels = new Dictionary<int, string>();
        private readonly Dictionary<int, double> _lowBreaks = new Dictionary<int, double>();

        public IndexedValue<double> Break { get { return new IndexedValue<double>(get_Break, set_Break); } }
        public IndexedValue<ISymbol> Symbol { get { return new IndexedValue<ISymbol>(get_Symbol, set_Symbol); } }

        public IndexedValue<string> Label
        {
            get { return new IndexedValue<string>(i => _labels.ContainsKey(i) ? _labels[i] : "", (i, v) => _labels[i] = v); }
        }

        public IndexedValue<double> LowBreak
        {
            get { return new IndexedValue<double>(i => _lowBreaks.ContainsKey(i) ? _lowBreaks[i] : (i == 0 ? MinimumBreak : get_Break(i - 1)), (i, v) => _lowBreaks[i] = v); }
        }

        public string NormField { get; set; }
        public IUID Method { get; set; }
    }

    public partial interface ITableHistogram
    {
        string Field { get; set; }
        string NormField { get; set; }
        ITable Table { get; set; }
    }

    public partial interface IHistogram
    {
        void GetHistogram(out object doubleValues, out object longFrequencies);
    }

    /// <summary>The distinct values of a field (divided by NormField when set, rows where it is 0 left out), sorted, with their counts.</summary>
    public partial class TableHistogramClass : ITableHistogram, IHistogram
    {
        public string Field { get; set; }
        public string NormField { get; set; }
        public ITable Table { get; set; }

        public void GetHistogram(out object doubleValues, out object longFrequencies)
        {
            SortedDictionary<double, int> counts = new SortedDictionary<double, int>();
            int f = Table.FindField(Field);
            int n = string.IsNullOrEmpty(NormField) ? -1 : Table.FindField(NormField);
            ICursor cur = Table.Search(null, false);
            for (IRow row = cur.NextRow(); row != null; row = cur.NextRow())
            {
                object v = row.get_Value(f);
                if (v == null || v is DBNull) continue;
                double d = Convert.ToDouble(v);
                if (n >= 0)
                {
                    object nv = row.get_Value(n);
                    if (nv == null || nv is DBNull || Convert.ToDouble(nv) == 0) continue;
                    d /= Convert.ToDouble(nv);
                }
                int c;
                counts.TryGetValue(d, out c);
                counts[d] = c + 1;
            }
            doubleValues = counts.Keys.ToArray();
            longFrequencies = counts.Values.ToArray();
        }
    }
}

namespace ESRI.ArcGIS.esriSystem
{
    public partial interface IClassifyGEN
    {
        void Classify(object doubleArrayValues, object longArrayFrequencies, ref int numClasses);
        object ClassBreaks { get; }
        UID ClassID { get; }
    }

    /// <summary>Equal intervals between the smallest and the largest value; ClassBreaks holds the minimum and each upper bound.</summary>
    public partial class EqualIntervalClass : IClassifyGEN
    {
        private double[] _breaks = new double[0];
        public object ClassBreaks { get { return _breaks; } }
        public UID ClassID { get { return new UIDClass { Value = "{62144BE1-E05E-11D1-AAAE-00C04FA334B3}" }; } }

        public void Classify(object doubleArrayValues, object longArrayFrequencies, ref int numClasses)
        {
            double[] v = (double[])doubleArrayValues;
            if (v.Length == 0) { _breaks = new double[0]; numClasses = 0; return; }
            double min = v.Min(), max = v.Max();
            if (max == min) numClasses = 1;
            _breaks = new double[numClasses + 1];
            for (int i = 0; i <= numClasses; i++)
                _breaks[i] = min + (max - min) * i / numClasses;
        }
    }

    /// <summary>Jenks natural breaks over the distinct values weighted by their counts (fewer classes when there are fewer values).</summary>
    public partial class NaturalBreaksClass : IClassifyGEN
    {
        private double[] _breaks = new double[0];
        public object ClassBreaks { get { return _breaks; } }
        public UID ClassID { get { return new UIDClass { Value = "{62144BEA-E05E-11D1-AAAE-00C04FA334B3}" }; } }

        public void Classify(object doubleArrayValues, object longArrayFrequencies, ref int numClasses)
        {
            double[] v = (double[])doubleArrayValues;
            int[] w = ((Array)longArrayFrequencies).Cast<object>().Select(Convert.ToInt32).ToArray();
            int n = v.Length;
            if (n == 0) { _breaks = new double[0]; numClasses = 0; return; }
            int k = Math.Max(1, Math.Min(numClasses, n));
            // cost[i, j]: weighted squared deviation of values i..j; best[c, j]: least cost of c+1 classes over 0..j.
            double[,] best = new double[k, n];
            int[,] from = new int[k, n];
            Func<int, int, double> cost = (i, j) =>
            {
                double sw = 0, s = 0, s2 = 0;
                for (int t = i; t <= j; t++) { sw += w[t]; s += w[t] * v[t]; s2 += w[t] * v[t] * v[t]; }
                return sw == 0 ? 0 : s2 - s * s / sw;
            };
            for (int j = 0; j < n; j++) best[0, j] = cost(0, j);
            for (int c = 1; c < k; c++)
                for (int j = c; j < n; j++)
                {
                    best[c, j] = double.MaxValue;
                    for (int i = c; i <= j; i++)
                    {
                        double b = best[c - 1, i - 1] + cost(i, j);
                        if (b < best[c, j]) { best[c, j] = b; from[c, j] = i; }
                    }
                }
            _breaks = new double[k + 1];
            _breaks[0] = v[0];
            int end = n - 1;
            for (int c = k - 1; c >= 0; c--)
            {
                _breaks[c + 1] = v[end];
                if (c > 0) end = from[c, end] - 1;
            }
            numClasses = k;
        }
    }
}
