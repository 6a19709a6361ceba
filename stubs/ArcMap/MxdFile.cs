// Stand-in for the ArcMap host program: opens and saves .mxd map documents in the stand-in's own XML format:
//   <MapDocument version="1"> <Map name focus xmin ymin xmax ymax> <SpatialReference/> layers </Map>... </MapDocument>
//   <FeatureLayer name visible definitionQuery> <DataSource factory workspace dataset/> <Renderer/> <Extension/>
//   <GroupLayer name visible> layers </GroupLayer>, <Layer type name visible/> for other kinds (kept by name only),
//   <StandaloneTable name definitionQuery> <DataSource .../> </StandaloneTable> for the map's table list,
//   <Element clsid>saved bytes</Element> for a map's graphic elements that save themselves (IPersistStream).
// Workspace paths inside the document's folder are stored relative to it, so an analysis folder can move.
// Renderers and layer extensions are kept as data (through the stand-in's XML serializer: their fields, written and read back as they are).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

namespace ArcMap
{
    internal static partial class MxdFile
    {
        private static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        // Renderers and layer extensions are kept as data through the stand-in's XML serializer.
        private static XElement Serialized(object obj)
        {
            return XElement.Parse(new ESRI.ArcGIS.esriSystem.XMLSerializerClass().SaveToString(obj, null, null));
        }

        private static object Deserialized(XElement x)
        {
            return new ESRI.ArcGIS.esriSystem.XMLSerializerClass().LoadFromString(x.ToString(), null, null);
        }

        public static void Save(HostDocument doc, string path)
        {
            string folder = Path.GetDirectoryName(Path.GetFullPath(path));
            XElement root = new XElement("MapDocument", new XAttribute("version", 1));
            foreach (IMap map in doc.MapList)
            {
                XElement m = new XElement("Map", new XAttribute("name", map.Name ?? ""), new XAttribute("focus", map == doc.FocusMap));
                IActiveView view = map as IActiveView;
                IEnvelope e = view == null ? null : view.Extent;
                if (e != null && !e.IsEmpty)
                    m.Add(new XAttribute("xmin", e.XMin.ToString("R", Inv)), new XAttribute("ymin", e.YMin.ToString("R", Inv)),
                          new XAttribute("xmax", e.XMax.ToString("R", Inv)), new XAttribute("ymax", e.YMax.ToString("R", Inv)));
                // the data frame's coordinate system, kept as data as ArcMap keeps it in the document
                if (map.SpatialReference != null) m.Add(new XElement("SpatialReference", Serialized(map.SpatialReference)));
                for (int i = 0; i < map.LayerCount; i++) m.Add(WriteLayer(map.get_Layer(i), folder));
                IStandaloneTableCollection tables = map as IStandaloneTableCollection;
                for (int i = 0; tables != null && i < tables.StandaloneTableCount; i++)
                {
                    IStandaloneTable t = tables.get_StandaloneTable(i);
                    if (t.Table == null) continue;
                    m.Add(new XElement("StandaloneTable", new XAttribute("name", t.Name ?? ""),
                        new XAttribute("definitionQuery", ((ITableDefinition)t).DefinitionExpression ?? ""), DataSource((IDataset)t.Table, folder)));
                }
                // Only each map's extent, coordinate system, layers, standalone tables and
                // self-saving elements are written. ArcMap also keeps the page layout and the rest
                // of the document, which are not kept here.
                WriteElements(map, m);
                root.Add(m);
            }
            new XDocument(root).Save(path);
        }

        private static XElement WriteLayer(ILayer layer, string folder)
        {
            XElement x;
            if (layer is IGroupLayer)
            {
                x = new XElement("GroupLayer");
                ICompositeLayer c = (ICompositeLayer)layer;
                for (int i = 0; i < c.Count; i++) x.Add(WriteLayer(c.get_Layer(i), folder));
            }
            else if (layer is IFeatureLayer)
            {
                IFeatureLayer fl = (IFeatureLayer)layer;
                x = new XElement("FeatureLayer");
                ITableDefinition def = layer as ITableDefinition;
                if (def != null && !string.IsNullOrEmpty(def.DefinitionExpression)) x.Add(new XAttribute("definitionQuery", def.DefinitionExpression));
                IDataset ds = fl.FeatureClass as IDataset;
                if (ds != null) x.Add(DataSource(ds, folder));
                IGeoFeatureLayer geo = layer as IGeoFeatureLayer;
                if (geo != null && geo.Renderer != null) x.Add(new XElement("Renderer", Serialized(geo.Renderer)));
            }
            else x = new XElement("Layer", new XAttribute("type", layer.GetType().FullName));
            List<XAttribute> attrs = new List<XAttribute> { new XAttribute("name", layer.Name ?? ""), new XAttribute("visible", layer.Visible) };
            attrs.AddRange(x.Attributes());
            x.ReplaceAttributes(attrs);
            ILayerExtensions exts = layer as ILayerExtensions;
            if (exts != null)
                for (int i = 0; i < exts.ExtensionCount; i++) x.Add(new XElement("Extension", Serialized(exts.get_Extension(i))));
            return x;
        }

        private static XElement DataSource(IDataset ds, string folder)
        {
            IWorkspace ws = ds.Workspace;
            string wsPath = Path.GetFullPath(ws.PathName);
            // A workspace inside the document's folder is always stored as a relative path here.
            // ArcMap stores relative paths only when the document's relative-pathnames option is
            // turned on.
            if (wsPath.StartsWith(folder + Path.DirectorySeparatorChar)) wsPath = wsPath.Substring(folder.Length + 1);
            return new XElement("DataSource", new XAttribute("factory", ws.WorkspaceFactory.GetType().FullName),
                new XAttribute("workspace", wsPath), new XAttribute("dataset", ds.Name));
        }

        /// <summary>Reads the maps of a document; the focus map comes back in focus.</summary>
        public static List<IMap> Load(string path, out IMap focus)
        {
            string folder = Path.GetDirectoryName(Path.GetFullPath(path));
            XElement root = XDocument.Load(path).Root;
            if (root == null || root.Name != "MapDocument") throw new InvalidDataException(path + " is not a map document of this program.");
            List<IMap> maps = new List<IMap>();
            focus = null;
            foreach (XElement m in root.Elements("Map"))
            {
                IMap map = MapSupport.CreateMap((string)m.Attribute("name"));
                XElement sr = m.Element("SpatialReference");
                if (sr != null && sr.HasElements) map.SpatialReference = Deserialized(sr.Elements().First()) as ISpatialReference;
                foreach (XElement l in m.Elements()) { ILayer layer = ReadLayer(l, folder); if (layer != null) AddAtBottom(map, layer); }
                foreach (XElement t in m.Elements("StandaloneTable"))
                {
                    try
                    {
                        ITable table = (ITable)Workspace(t.Element("DataSource"), folder).OpenTable((string)t.Element("DataSource").Attribute("dataset"));
                        ((IStandaloneTableCollection)map).AddStandaloneTable(new StandaloneTableClass { Table = table, Name = (string)t.Attribute("name"), DefinitionExpression = (string)t.Attribute("definitionQuery") ?? "" });
                    }
                    catch (Exception ex) { Console.Error.WriteLine("ArcMap: table " + (string)t.Attribute("name") + ": data source not found: " + ex.Message); }
                }
                if (m.Attribute("xmin") != null && map is IActiveView)
                {
                    EnvelopeClass e = new EnvelopeClass();
                    e.PutCoords(D(m, "xmin"), D(m, "ymin"), D(m, "xmax"), D(m, "ymax"));
                    ((IActiveView)map).Extent = e;
                }
                ReadElements(m, map);
                maps.Add(map);
                if ((bool?)m.Attribute("focus") == true) focus = map;
            }
            return maps;
        }

        private static double D(XElement x, string name) { return double.Parse((string)x.Attribute(name), Inv); }

        /// <summary>Layers are listed top first; AddLayer puts a layer on top, so each goes in below the ones read.</summary>
        private static void AddAtBottom(IMap map, ILayer layer)
        {
            IMapLayers ml = map as IMapLayers;
            if (ml != null) ml.InsertLayer(layer, false, map.LayerCount); else map.AddLayer(layer);
        }

        private static ILayer ReadLayer(XElement x, string folder)
        {
            ILayer layer;
            switch (x.Name.LocalName)
            {
                case "GroupLayer":
                    GroupLayerClass g = new GroupLayerClass();
                    foreach (XElement c in x.Elements().Where(e => e.Name != "Extension")) { ILayer child = ReadLayer(c, folder); if (child != null) g.Add(child); }
                    layer = g;
                    break;
                case "FeatureLayer":
                    FeatureLayerClass fl = new FeatureLayerClass();
                    XElement src = x.Element("DataSource");
                    if (src != null)
                    {
                        try { fl.FeatureClass = OpenFeatureClass(src, folder); }
                        catch (Exception ex) { Console.Error.WriteLine("ArcMap: layer " + (string)x.Attribute("name") + ": data source not found: " + ex.Message); }
                    }
                    fl.DefinitionExpression = (string)x.Attribute("definitionQuery") ?? "";
                    XElement r = x.Element("Renderer");
                    if (r != null && r.HasElements) fl.Renderer = Deserialized(r.Elements().First()) as IFeatureRenderer;
                    layer = fl;
                    break;
                case "Layer":
                    Type t = typeof(MapClass).Assembly.GetType((string)x.Attribute("type") ?? "");
                    layer = t == null ? null : Activator.CreateInstance(t) as ILayer;
                    if (layer == null) return null;
                    break;
                default:
                    return null;
            }
            layer.Name = (string)x.Attribute("name");
            layer.Visible = (bool?)x.Attribute("visible") ?? true;
            ILayerExtensions exts = layer as ILayerExtensions;
            if (exts != null)
                foreach (XElement e in x.Elements("Extension").Where(e => e.HasElements))
                {
                    object ext = Deserialized(e.Elements().First());
                    if (ext != null) exts.AddExtension(ext);
                }
            return layer;
        }

        private static IFeatureClass OpenFeatureClass(XElement src, string folder)
        {
            return Workspace(src, folder).OpenFeatureClass((string)src.Attribute("dataset"));
        }

        private static IFeatureWorkspace Workspace(XElement src, string folder)
        {
            Type factoryType = typeof(MapClass).Assembly.GetType((string)src.Attribute("factory"), true);
            IWorkspaceFactory factory = (IWorkspaceFactory)Activator.CreateInstance(factoryType);
            string ws = (string)src.Attribute("workspace");
            if (!Path.IsPathRooted(ws)) ws = Path.Combine(folder, ws);
            return (IFeatureWorkspace)factory.OpenFromFile(ws, 0);
        }
    }
}
