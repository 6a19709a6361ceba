// Stand-in for the ArcObjects API (ESRI.ArcGIS.Analyst3D): the scene of an ArcScene document. The host's scene is
// one of its maps (the focus map), so a map is also a scene; its scene graph and viewer redraw the host's map view.
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Analyst3D
{
    public partial interface IScene
    {
        string Name { get; set; }
        IEnvelope Extent { get; set; }
        ISceneGraph SceneGraph { get; }
        IEnumLayer get_Layers(UID uid, bool recursive);
        void AddLayer(ILayer layer, bool autoArrange);
    }

    public partial interface ISceneGraph
    {
        ISceneViewer ActiveViewer { get; }
        void Invalidate(object item, bool invalidateData, bool invalidateGeography);
        void RefreshViewers();
    }

    public partial interface ISceneViewer
    {
        void Redraw(bool fullRedraw);
    }

    /// <summary>The scene graph of a map: invalidating and refreshing redraw the map as its view shows it.</summary>
    internal sealed class SceneGraphClass : ISceneGraph, ISceneViewer
    {
        private readonly MapClass _map;
        public SceneGraphClass(MapClass map) { _map = map; }
        public ISceneViewer ActiveViewer { get { return this; } }
        public void Invalidate(object item, bool invalidateData, bool invalidateGeography) { }
        public void RefreshViewers() { ((IActiveView)_map).Refresh(); }
        public void Redraw(bool fullRedraw) { ((IActiveView)_map).Refresh(); }
    }
}

namespace ESRI.ArcGIS.Carto
{
    public partial class MapClass : ESRI.ArcGIS.Analyst3D.IScene
    {
        ESRI.ArcGIS.Analyst3D.ISceneGraph ESRI.ArcGIS.Analyst3D.IScene.SceneGraph { get { return new ESRI.ArcGIS.Analyst3D.SceneGraphClass(this); } }
        void ESRI.ArcGIS.Analyst3D.IScene.AddLayer(ILayer layer, bool autoArrange) { AddLayer(layer); }
    }
}
