// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto): class-break renderer UI properties (the colour ramp's name) and layer files, with the members part 026 (Hazus risk
// assessment) calls. Written from the callers, not the real library. Layer files are ArcMap's own binary format,
// which the stand-in does not read: Open refuses, and the callers keep their layers' own renderers.
using System;
using System.IO;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Carto
{
    public partial interface IClassBreaksUIProperties
    {
        string ColorRamp { get; set; }
    }

    public partial class ClassBreaksRendererClass : IClassBreaksUIProperties
    {
        public string ColorRamp { get; set; }
    }

    public partial interface ILayerFile
    {
        bool get_IsPresent(string path);
        void Open(string path);
        ILayer Layer { get; }
        void Close();
    }

    public partial class LayerFileClass : ILayerFile
    {
        public bool get_IsPresent(string path) { return File.Exists(path); }

        public void Open(string path)
        {
            throw new NotSupportedException("The ArcObjects stand-in does not read layer files: " + path);
        }

        public ILayer Layer { get { return null; } }

        public void Close() { }
    }
}
