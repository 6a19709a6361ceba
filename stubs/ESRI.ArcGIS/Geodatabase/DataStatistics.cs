// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geodatabase): data statistics' unique values of a field over a
// cursor, called by parts 017 (Scene) and 026 (Hazus risk assessment). Written from the callers, not the real library.
using System;
using System.Collections;
using System.Collections.Generic;

namespace ESRI.ArcGIS.Geodatabase
{
    public partial interface IDataStatistics
    {
        ICursor Cursor { set; }
        string Field { get; set; }
        IEnumerator UniqueValues { get; }
    }

    public partial class DataStatisticsClass : IDataStatistics
    {
        private ICursor _cursor;
        public ICursor Cursor { set { _cursor = value; } }
        public string Field { get; set; }

        /// <summary>The distinct non-null values of the field in the rows the cursor returns, sorted; reads the cursor to its end.</summary>
        public IEnumerator UniqueValues
        {
            get
            {
                SortedSet<object> values = new SortedSet<object>(Comparer<object>.Create((a, b) => Comparer.Default.Compare(a, b)));
                int f = -1;
                for (IRow row = _cursor.NextRow(); row != null; row = _cursor.NextRow())
                {
                    if (f < 0) f = row.Fields.FindField(Field);
                    object v = row.get_Value(f);
                    if (v != null && !(v is DBNull)) values.Add(v);
                }
                return values.GetEnumerator();
            }
        }
    }
}
