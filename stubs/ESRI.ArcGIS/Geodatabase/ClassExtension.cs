// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geodatabase): what part 015's data and sketch jobs use beyond the
// others; a plain working replacement written from the callers, not the real library.
namespace ESRI.ArcGIS.Geodatabase
{
    public partial class FeatureDataConverterClass : FeatureDataConverter { }
}

namespace ESRI.ArcGIS.Geodatabase
{
    /// <summary>What a class extension is handed about its class.</summary>
    public partial interface IClassHelper
    {
        IClass Class { get; }
    }

    /// <summary>An object class's extension (the EXTCLSID of the class), started when the class is opened.</summary>
    public partial interface IClassExtension
    {
        void Init(IClassHelper classHelper, ESRI.ArcGIS.esriSystem.IPropertySet extensionProperties);
        void Shutdown();
    }
}
