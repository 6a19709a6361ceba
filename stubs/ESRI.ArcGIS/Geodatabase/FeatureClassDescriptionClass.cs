// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geodatabase): the object-class description a new table or feature
// class is created from. The geodatabase stand-in keeps no class extensions, so its CLSIDs only name the plain
// feature class (no extension).
using ESRI.ArcGIS.esriSystem;

namespace ESRI.ArcGIS.Geodatabase
{
    public interface IObjectClassDescription
    {
        UID InstanceCLSID { get; }
        UID ClassExtensionCLSID { get; }
    }

    public class FeatureClassDescriptionClass : IObjectClassDescription
    {
        public UID InstanceCLSID { get { return new UIDClass { Value = "esriGeodatabase.Feature" }; } }
        public UID ClassExtensionCLSID { get { return null; } }
    }

    public class ObjectClassDescriptionClass : IObjectClassDescription
    {
        public UID InstanceCLSID { get { return new UIDClass { Value = "esriGeodatabase.Row" }; } }
        public UID ClassExtensionCLSID { get { return null; } }
    }
}
