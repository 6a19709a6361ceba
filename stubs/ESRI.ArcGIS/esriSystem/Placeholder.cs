// Stand-in for the ArcObjects API (esriSystem namespace): plain working replacement written from the callers.
namespace ESRI.ArcGIS.esriSystem
{
}
