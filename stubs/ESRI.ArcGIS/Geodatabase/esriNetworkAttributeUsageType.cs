// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geodatabase): how a network attribute is used, and the
// attribute's usage, as part 010 reads them; a plain replacement written from the callers, not the real library.
namespace ESRI.ArcGIS.Geodatabase
{
    public enum esriNetworkAttributeUsageType
    {
        esriNAUTCost = 0,
        esriNAUTDescriptor = 1,
        esriNAUTRestriction = 2,
        esriNAUTHierarchy = 3
    }

    public partial interface INetworkAttribute
    {
        esriNetworkAttributeUsageType UsageType { get; }
    }
}
