// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geodatabase): the types 017 uses. A functional surface (TIN or raster)
// is not rebuilt: there is no surface to read heights from. Data statistics lists the distinct values of a field.
using System.Collections;
using System.Collections.Generic;

namespace ESRI.ArcGIS.Geodatabase
{
    public partial interface IFunctionalSurface
    {
        double get_Z(double x, double y);
    }

    /// <summary>A TIN's name; the category it is given (as read back from saved settings) is kept.</summary>
    public partial class TinName : TinNameClass
    {
        private string _category;
        public new string Category { get { return _category ?? base.Category; } set { _category = value; } }
    }

    public partial interface IWorkspaceName
    {
        string BrowseName { get; set; }
    }

    public partial class WorkspaceNameClass
    {
        public string BrowseName { get; set; }
    }

    /// <summary>The distinct values of a field over a cursor's rows, in the order they come.</summary>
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

        public IEnumerator UniqueValues
        {
            get
            {
                List<object> values = new List<object>();
                int index = _cursor.FindField(Field);
                for (IRow row = _cursor.NextRow(); row != null; row = _cursor.NextRow())
                {
                    object v = row.get_Value(index);
                    if (!values.Contains(v)) values.Add(v);
                }
                return values.GetEnumerator();
            }
        }
    }
    public partial class DataStatistics : DataStatisticsClass { }
}
