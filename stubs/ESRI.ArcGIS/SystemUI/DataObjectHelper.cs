// Stand-in for the ArcObjects API (ESRI.ArcGIS.SystemUI): the data object helper a drop on a map control hands over,
// holding the WinForms data object. Written from the callers, not the real library.
namespace ESRI.ArcGIS.SystemUI
{
    public partial interface IDataObjectHelper
    {
        object InternalObject { get; }
    }
}
