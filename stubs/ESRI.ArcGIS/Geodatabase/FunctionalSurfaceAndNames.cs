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

    public partial class DataStatistics : DataStatisticsClass { }
}
