// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto): the map types the host interfaces (IMxDocument) name.
// Empty partial declarations only; their members are declared with the Carto classes of the stand-in.
namespace ESRI.ArcGIS.Carto
{
    public partial interface IMap { }
    /// <summary>The document's maps (data frames), as the host keeps them.</summary>
    public partial interface IMaps
    {
        int Count { get; }
        [System.Runtime.CompilerServices.IndexerName("Item")]
        IMap this[int index] { get; }
        void Add(IMap map);
        void Remove(IMap map);
        void RemoveAt(int index);
        void Reset();
        IMap Next();
    }
    public partial interface IActiveView { }
    public partial interface IPageLayout { }
}

namespace ESRI.ArcGIS.Carto
{
    public partial interface IFeatureLayer { }
}

namespace ESRI.ArcGIS.Geodatabase
{
    public partial interface IWorkspace { }
    public partial interface IObject { }
}

namespace ESRI.ArcGIS.Analyst3D
{
    public partial interface IScene { }
}
