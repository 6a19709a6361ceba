// Stand-in for the ArcObjects API (ESRI.ArcGIS.PublisherUI): ArcMap's Publisher extension. The real engine writes
// the map into its published map file format; this one writes the stand-in's own (.pmf, plain XML, read by the
// ArcReader stand-in in PublisherControls/PmfDocument.cs): one <Map> per data frame of the document, group layers
// as <GroupLayer>, a feature layer as a <Layer> naming where its data is (WorkspaceFactory, Workspace, Dataset,
// Definition). The data stays where it is until the packager (Publisher/PackagerEngineClass.cs) copies it.
using System;
using System.Runtime.InteropServices;
using System.Xml;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;

namespace ESRI.ArcGIS.PublisherUI
{
    public partial interface IPMF
    {
        IPropertySet PMFSettings { get; }
        void PMFPublish(string fileName);
    }

    /// <summary>The Publisher extension (found by its ProgID); its commands are not part of the stand-in.</summary>
    [ComVisible(false)]
    [ProgId("esriPublisherUI.Publisher")]
    [Guid("6f2b1a64-3c8e-4a49-9d0e-5b7c1e2f4a10")]
    public partial class PublisherClass : IExtension, IExtensionConfig, IPMF
    {
        private IApplication _app;
        private readonly IPropertySet _settings = new PropertySetClass();

        public PublisherClass() { State = esriExtensionState.esriESDisabled; }

        public string Name { get { return "Publisher"; } }
        public void Startup(ref object initializationData) { _app = initializationData as IApplication; }
        public void Shutdown() { _app = null; }

        public string Description { get { return "Publishes maps for viewing in ArcReader."; } }
        public string ProductName { get { return "Publisher"; } }
        public esriExtensionState State { get; set; }

        public IPropertySet PMFSettings { get { return _settings; } }

        public void PMFPublish(string fileName)
        {
            if (State != esriExtensionState.esriESEnabled) throw new COMException("The Publisher extension is not enabled.");
            IMxDocument doc = (IMxDocument)_app.Document;
            XmlDocument xml = new XmlDocument();
            XmlElement root = xml.CreateElement(PublisherControls.PmfDocument.RootName);
            xml.AppendChild(root);
            root.SetAttribute("FocusMap", doc.FocusMap == null ? "" : doc.FocusMap.Name);
            for (int i = 0; i < doc.Maps.Count; i++)
            {
                IMap map = doc.Maps[i];
                XmlElement m = xml.CreateElement("Map");
                m.SetAttribute("Name", map.Name);
                for (int j = 0; j < map.LayerCount; j++) WriteLayer(m, map.get_Layer(j));
                root.AppendChild(m);
            }
            xml.Save(fileName);
        }

        private static void WriteLayer(XmlElement parent, ILayer layer)
        {
            ICompositeLayer group = layer as ICompositeLayer;
            IFeatureLayer featureLayer = layer as IFeatureLayer;
            if (group == null && featureLayer == null) return;
            XmlElement e = parent.OwnerDocument.CreateElement(group != null ? "GroupLayer" : "Layer");
            e.SetAttribute("Name", layer.Name);
            e.SetAttribute("Visible", layer.Visible ? "true" : "false");
            parent.AppendChild(e);
            if (group != null)
            {
                for (int i = 0; i < group.Count; i++) WriteLayer(e, group.get_Layer(i));
                return;
            }
            IDataset data = featureLayer.FeatureClass as IDataset;
            if (data == null) return;
            GdbWorkspace workspace = data.Workspace as GdbWorkspace;
            if (workspace == null) return;
            e.SetAttribute("WorkspaceFactory", workspace.ProgId);
            e.SetAttribute("Workspace", workspace.PathName);
            e.SetAttribute("Dataset", data.Name);
            ITableDefinition definition = layer as ITableDefinition;
            if (definition != null && !string.IsNullOrEmpty(definition.DefinitionExpression)) e.SetAttribute("Definition", definition.DefinitionExpression);
        }
    }
}
