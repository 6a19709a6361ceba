// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto): what part 021 (super templates) needs of a map
// beyond the other parts: moving layers between the map and its group layers, and saving a map into a
// stream (a template keeps its map in a property set) and reading it back. Written from the callers;
// not the real library. A map is kept in the stream as XML text: its name, coordinate system and layers
// (group layers with their layers, feature layers with their data source, definition query and the
// persistable extensions and renderer, other layers by kind and name).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Xml.Linq;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Carto
{
    public partial interface IMapLayers
    {
        void MoveLayer(ILayer layer, int toIndex);
        void MoveLayerEx(IGroupLayer fromGroupLayer, IGroupLayer toGroupLayer, ILayer layer, int toIndex);
    }

    public partial class MapClass : IPersistStream
    {
        private static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        /// <summary>Moves a layer (from the map or a group layer) to a position among the map's layers.</summary>
        public void MoveLayer(ILayer layer, int toIndex)
        {
            MoveLayerEx(null, null, layer, toIndex);
        }

        /// <summary>Moves a layer (from the map or a group layer) into a group layer, or the map when toGroupLayer is null.</summary>
        public void MoveLayerEx(IGroupLayer fromGroupLayer, IGroupLayer toGroupLayer, ILayer layer, int toIndex)
        {
            if (!_layers.Remove(layer))
                foreach (IGroupLayer g in new List<IGroupLayer>(System.Linq.Enumerable.OfType<IGroupLayer>(_layers))) RemoveFromGroup(g, layer);
            if (toGroupLayer == null)
                _layers.Insert(Math.Max(0, Math.Min(toIndex, _layers.Count)), layer);
            else if (toGroupLayer is GroupLayerClass)
                ((GroupLayerClass)toGroupLayer).Insert(toIndex, layer);
            else
                toGroupLayer.Add(layer);
        }

        public void GetClassID(out Guid pClassID) { pClassID = GetType().GUID; }
        public void IsDirty() { }
        /// <summary>
        /// GetSizeMax reports zero in this stub, unlike ArcObjects, where it gives the largest
        /// number of bytes Save may write.
        /// </summary>
        public void GetSizeMax(out _ULARGE_INTEGER pcbSize) { pcbSize = new _ULARGE_INTEGER { QuadPart = 0 }; }

        /// <summary>
        /// Save takes only a MemoryBlobStreamClass and throws InvalidCastException for any other
        /// IStream, unlike ArcObjects, which takes any IStream; it writes XML text rather than the
        /// binary form ArcObjects writes, so a stream saved by one cannot be loaded by the other.
        /// </summary>
        public void Save(IStream pstm, int fClearDirty)
        {
            XElement map = new XElement("Map", new XAttribute("name", Name ?? ""));
            if (SpatialReference != null) map.Add(WriteSpatialReference(SpatialReference));
            foreach (ILayer layer in _layers) map.Add(WriteLayer(layer));
            ((MemoryBlobStreamClass)pstm).WriteString(map.ToString());
        }

        /// <summary>
        /// Load likewise needs a MemoryBlobStreamClass and reads only the XML text that this stub's
        /// Save writes.
        /// </summary>
        public void Load(IStream pstm)
        {
            string text = ((MemoryBlobStreamClass)pstm).ReadString();
            XElement map = XElement.Parse(text ?? "");
            _layers.Clear();
            Name = (string)map.Attribute("name");
            XElement sr = map.Element("SpatialReference");
            SpatialReference = sr == null ? null : ReadSpatialReference(sr);
            foreach (XElement x in map.Elements("Layer")) _layers.Add(ReadLayer(x));
        }

        private static XElement WriteLayer(ILayer layer)
        {
            XElement x = new XElement("Layer", new XAttribute("type", layer.GetType().AssemblyQualifiedName),
                new XAttribute("name", layer.Name ?? ""), new XAttribute("visible", layer.Visible),
                new XAttribute("minScale", layer.MinimumScale.ToString("R", Inv)), new XAttribute("maxScale", layer.MaximumScale.ToString("R", Inv)),
                new XAttribute("showTips", layer.ShowTips));
            if (layer is IGroupLayer)
            {
                x.Add(new XAttribute("expanded", ((IGroupLayer)layer).Expanded));
                ICompositeLayer c = (ICompositeLayer)layer;
                for (int i = 0; i < c.Count; i++) x.Add(WriteLayer(c.get_Layer(i)));
            }
            if (layer is ITableDefinition)
                x.Add(new XAttribute("definition", ((ITableDefinition)layer).DefinitionExpression ?? ""));
            IDatasetName source = layer is IDataLayer ? ((IDataLayer)layer).DataSourceName as IDatasetName : null;
            if (source != null)
                x.Add(new XElement("Source", new XAttribute("name", source.Name ?? ""), new XAttribute("type", source.Type),
                    new XAttribute("factory", source.WorkspaceName == null ? "" : source.WorkspaceName.WorkspaceFactoryProgID ?? ""),
                    new XAttribute("workspace", source.WorkspaceName == null ? "" : source.WorkspaceName.PathName ?? "")));
            if (layer is IGeoFeatureLayer)
                x.Add(WriteObject("Renderer", ((IGeoFeatureLayer)layer).Renderer));
            if (layer is ILayerExtensions)
            {
                ILayerExtensions e = (ILayerExtensions)layer;
                for (int i = 0; i < e.ExtensionCount; i++) x.Add(WriteObject("Extension", e.get_Extension(i)));
            }
            return x;
        }

        private static ILayer ReadLayer(XElement x)
        {
            ILayer layer = (ILayer)Activator.CreateInstance(Type.GetType((string)x.Attribute("type"), true));
            layer.Name = (string)x.Attribute("name");
            layer.Visible = (bool)x.Attribute("visible");
            layer.MinimumScale = double.Parse((string)x.Attribute("minScale"), Inv);
            layer.MaximumScale = double.Parse((string)x.Attribute("maxScale"), Inv);
            layer.ShowTips = (bool)x.Attribute("showTips");
            if (layer is IGroupLayer)
            {
                ((IGroupLayer)layer).Expanded = (bool)x.Attribute("expanded");
                foreach (XElement child in x.Elements("Layer")) ((IGroupLayer)layer).Add(ReadLayer(child));
            }
            XElement source = x.Element("Source");
            if (source != null && layer is IDataLayer)
            {
                DatasetNameBase name = (esriDatasetType)Enum.Parse(typeof(esriDatasetType), (string)source.Attribute("type")) == esriDatasetType.esriDTFeatureClass
                    ? (DatasetNameBase)new FeatureClassNameClass() : new TableNameClass();
                name.Name = (string)source.Attribute("name");
                name.WorkspaceName = new WorkspaceNameClass { WorkspaceFactoryProgID = (string)source.Attribute("factory"), PathName = (string)source.Attribute("workspace") };
                try { ((IDataLayer)layer).DataSourceName = name; }
                catch (Exception) { } // the data is gone: the layer stays, without its data
            }
            if (layer is ITableDefinition && x.Attribute("definition") != null)
                ((ITableDefinition)layer).DefinitionExpression = (string)x.Attribute("definition");
            if (layer is IGeoFeatureLayer && x.Element("Renderer") != null)
                ((IGeoFeatureLayer)layer).Renderer = ReadObject(x.Element("Renderer")) as IFeatureRenderer;
            if (layer is ILayerExtensions)
                foreach (XElement e in x.Elements("Extension"))
                {
                    object ext = ReadObject(e);
                    if (ext != null) ((ILayerExtensions)layer).AddExtension(ext);
                }
            return layer;
        }

        // A persistable object is kept with its class and its own saved bytes; any other is left out.
        private static XElement WriteObject(string element, object value)
        {
            XElement x = new XElement(element);
            IPersistStream p = value as IPersistStream;
            if (p == null) return x;
            MemoryBlobStreamClass s = new MemoryBlobStreamClass();
            p.Save(s, 0);
            x.Add(new XAttribute("type", value.GetType().AssemblyQualifiedName), Convert.ToBase64String(s.Data.ToArray()));
            return x;
        }

        private static object ReadObject(XElement x)
        {
            if (x.Attribute("type") == null) return null;
            IPersistStream p = (IPersistStream)Activator.CreateInstance(Type.GetType((string)x.Attribute("type"), true));
            MemoryBlobStreamClass s = new MemoryBlobStreamClass();
            byte[] bytes = Convert.FromBase64String(x.Value);
            s.Data.Write(bytes, 0, bytes.Length);
            s.Data.Position = 0;
            p.Load(s);
            return p;
        }

        private static XElement WriteSpatialReference(ISpatialReference sr)
        {
            double xMin, xMax, yMin, yMax;
            sr.GetDomain(out xMin, out xMax, out yMin, out yMax);
            return new XElement("SpatialReference", new XAttribute("type", sr.GetType().AssemblyQualifiedName),
                new XAttribute("name", sr.Name ?? ""), new XAttribute("code", sr.FactoryCode),
                new XAttribute("domain", string.Join(" ", xMin.ToString("R", Inv), xMax.ToString("R", Inv), yMin.ToString("R", Inv), yMax.ToString("R", Inv))));
        }

        private static ISpatialReference ReadSpatialReference(XElement x)
        {
            SpatialReferenceBase sr = (SpatialReferenceBase)Activator.CreateInstance(Type.GetType((string)x.Attribute("type"), true));
            sr.Name = (string)x.Attribute("name");
            sr.FactoryCode = (int)x.Attribute("code");
            string[] d = ((string)x.Attribute("domain")).Split(' ');
            sr.SetDomain(double.Parse(d[0], Inv), double.Parse(d[1], Inv), double.Parse(d[2], Inv), double.Parse(d[3], Inv));
            return sr;
        }
    }
}
