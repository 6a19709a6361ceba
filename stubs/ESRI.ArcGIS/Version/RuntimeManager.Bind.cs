// Stand-in for the ArcGIS runtime binding (ESRI.ArcGIS.RuntimeManager, ESRI.ArcGIS.ProductCode): there is
// one runtime, the stand-in itself, so binding to any product succeeds.
namespace ESRI.ArcGIS
{
    public enum ProductCode
    {
        Engine = 1,
        Desktop = 2,
        Server = 3,
        ArcReader = 4
    }

    public static partial class RuntimeManager
    {
        public static bool Bind(ProductCode product) { return true; }
    }
}
