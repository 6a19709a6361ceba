// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto): class-break renderer UI properties (the colour ramp's name) and layer files, with the members part 026 (Hazus risk
// assessment) calls. Written from the callers, not the real library. ArcMap's own binary layer files are not read: a
// layer file of the stand-in is a FeatureLayer element as the host stand-in keeps a layer in a map document (its
// name, its renderer as the stand-in's XML serializer writes it) with the renderer's property page in propertyPage.
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using ESRI.ArcGIS.esriSystem;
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
        private ILayer _layer;

        public bool get_IsPresent(string path) { return File.Exists(path); }

        public void Open(string path)
        {
            XElement x = XElement.Load(path);
            FeatureLayerClass layer = new FeatureLayerClass { Name = (string)x.Attribute("name") };
            XElement r = x.Element("Renderer");
            if (r != null && r.HasElements)
                layer.Renderer = new XMLSerializerClass().LoadFromString(r.Elements().First().ToString(), null, null) as IFeatureRenderer;
            if (x.Attribute("propertyPage") != null)
                layer.RendererPropertyPageClassID = new UIDClass { Value = (string)x.Attribute("propertyPage") };
            _layer = layer;
        }

        public ILayer Layer { get { return _layer; } }

        public void Close() { _layer = null; }
    }
}
