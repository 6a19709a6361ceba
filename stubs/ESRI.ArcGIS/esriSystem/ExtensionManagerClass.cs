// Stand-in for the ArcObjects API (esriSystem.ExtensionManager): the extension manager of ArcGIS itself.
// ArcGIS's own extensions (Network Analyst and the others) are not rebuilt: each one asked for is found
// unavailable, as on a machine without its licence. Written from the callers, not the real library.
using System.Runtime.InteropServices;

namespace ESRI.ArcGIS.esriSystem
{
    [ProgId("esriSystem.ExtensionManager")]
    public partial class ExtensionManagerClass : IExtensionManager
    {
        private sealed class UnavailableExtension : IExtension, IExtensionConfig
        {
            public string Name { get; set; }
            public string Description { get { return Name; } }
            public string ProductName { get { return Name; } }
            public esriExtensionState State { get { return esriExtensionState.esriESUnavailable; } set { } }
            public void Startup(ref object initializationData) { }
            public void Shutdown() { }
        }

        public int ExtensionCount { get { return 0; } }
        public IExtension get_Extension(int index) { return null; }

        public IExtension FindExtension(object nameOrID)
        {
            UID uid = nameOrID as UID;
            return new UnavailableExtension { Name = uid != null ? uid.Value as string : nameOrID as string };
        }
    }
}
