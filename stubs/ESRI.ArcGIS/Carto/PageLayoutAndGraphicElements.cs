// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto): the page layout with its map frames, as part 015 (the ArcMap
// extension) uses them; a plain working replacement written from the callers, not the real library. The layout's map
// frames are the document's maps: adding a map frame adds its map to the document (IMaps), deleting one removes it.
// Also the graphic elements a map holds (alert graphics): group, marker, line and polygon elements kept as data.
using System.Collections.Generic;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Carto
{
    public partial interface IElement
    {
        IGeometry Geometry { get; set; }
        bool Locked { get; set; }
    }

    public partial interface IMapFrame
    {
        IMap Map { get; set; }
    }

    public partial interface IGraphicsContainer
    {
        void AddElement(IElement element, int zorder);
        void DeleteElement(IElement element);
        void DeleteAllElements();
        void Reset();
        IElement Next();
    }

    public delegate void IActiveViewEvents_FocusMapChangedEventHandler();

    /// <summary>A map frame element: the frame of one map on the layout.</summary>
    public partial class MapFrameClass : IMapFrame, IElement
    {
        public IMap Map { get; set; }
        public IGeometry Geometry { get; set; }
        public bool Locked { get; set; }
    }

    public partial class MapFrame : MapFrameClass { }

    /// <summary>
    /// The layout: its graphics are the map frames of the document's maps (DocumentMaps, set by the host). The host
    /// raises FocusMapChanged (FireFocusMapChanged) when the focus map changes.
    /// </summary>
    public partial class PageLayoutClass : IPageLayout, IGraphicsContainer
    {
        private readonly List<IElement> _enum = new List<IElement>();
        private int _next;

        public IMaps DocumentMaps { get; set; }

        public event IActiveViewEvents_FocusMapChangedEventHandler FocusMapChanged;

        public void FireFocusMapChanged()
        {
            if (FocusMapChanged != null) FocusMapChanged();
        }

        /// <summary>
        /// In this stub only a map frame with a map does anything, by adding its map to
        /// DocumentMaps; other elements and the zorder are dropped, whereas the ArcObjects page
        /// layout keeps every element added to it.
        /// </summary>
        public void AddElement(IElement element, int zorder)
        {
            IMapFrame frame = element as IMapFrame;
            if (frame != null && frame.Map != null && DocumentMaps != null) DocumentMaps.Add(frame.Map);
        }

        public void DeleteElement(IElement element)
        {
            IMapFrame frame = element as IMapFrame;
            if (frame != null && frame.Map != null && DocumentMaps != null) DocumentMaps.Remove(frame.Map);
        }

        public void DeleteAllElements()
        {
            if (DocumentMaps == null) return;
            while (DocumentMaps.Count > 0) DocumentMaps.RemoveAt(DocumentMaps.Count - 1);
        }

        /// <summary>Starts a walk over one map frame per document map.</summary>
        public void Reset()
        {
            _enum.Clear();
            _next = 0;
            if (DocumentMaps == null) return;
            // Each Reset builds new map frames that have no geometry, and the walk yields only map
            // frames. The ArcObjects layout hands back its own element objects, including text and
            // other graphics, so frames from two walks here are never the same object.
            for (int i = 0; i < DocumentMaps.Count; i++) _enum.Add(new MapFrameClass { Map = DocumentMaps[i] });
        }

        public IElement Next()
        {
            return _next < _enum.Count ? _enum[_next++] : null;
        }
    }

    public partial class PageLayout : PageLayoutClass { }

    public partial interface IElementProperties3
    {
        string Name { get; set; }
        object CustomProperty { get; set; }
    }

    public partial interface IGroupElement
    {
        int ElementCount { get; }
        IElement get_Element(int index);
        void AddElement(IElement element);
        void ClearElements();
    }

    public partial interface IFillShapeElement { IFillSymbol Symbol { get; set; } }
    public partial interface ILineElement { ILineSymbol Symbol { get; set; } }
    public partial interface IMarkerElement { IMarkerSymbol Symbol { get; set; } }

    public partial interface IGraphicsContainerSelect
    {
        bool ElementSelected(IElement element);
        void UnselectElement(IElement element);
        void SelectElement(IElement element);
    }

    public partial interface IBasicMap
    {
        /// <summary>The map's own graphics layer (its graphic elements).</summary>
        IGraphicsLayer BasicGraphicsLayer { get; }
    }

    /// <summary>A graphic element: its geometry, lock, name and custom property.</summary>
    public abstract partial class GraphicElementBase : IElement, IElementProperties3
    {
        public IGeometry Geometry { get; set; }
        public bool Locked { get; set; }
        public string Name { get; set; }
        public object CustomProperty { get; set; }
    }

    public partial class GroupElementClass : GraphicElementBase, IGroupElement
    {
        private readonly List<IElement> _elements = new List<IElement>();
        public int ElementCount { get { return _elements.Count; } }
        public IElement get_Element(int index) { return _elements[index]; }
        public void AddElement(IElement element) { _elements.Add(element); }
        public void ClearElements() { _elements.Clear(); }
    }
    public partial class GroupElement : GroupElementClass { }

    public partial class MarkerElementClass : GraphicElementBase, IMarkerElement { public IMarkerSymbol Symbol { get; set; } }
    public partial class MarkerElement : MarkerElementClass { }
    public partial class LineElementClass : GraphicElementBase, ILineElement { public ILineSymbol Symbol { get; set; } }
    public partial class LineElement : LineElementClass { }
    public partial class PolygonElementClass : GraphicElementBase, IFillShapeElement { public IFillSymbol Symbol { get; set; } }
    public partial class PolygonElement : PolygonElementClass { }

    /// <summary>The map's graphics layer: its elements on top of the layers, with a selection.</summary>
    public partial class MapClass : IGraphicsContainer, IGraphicsContainerSelect
    {
        private readonly List<IElement> _graphics = new List<IElement>();
        private readonly List<IElement> _selectedGraphics = new List<IElement>();
        private int _nextGraphic;
        private BasicGraphicsLayerClass _graphicsLayer;

        /// <summary>The graphic elements, first drawn first.</summary>
        public IList<IElement> Graphics { get { return _graphics; } }

        public IGraphicsLayer BasicGraphicsLayer
        {
            get { return _graphicsLayer ?? (_graphicsLayer = new BasicGraphicsLayerClass()); }
        }

        public void AddElement(IElement element, int zorder) { _graphics.Add(element); }
        public void DeleteElement(IElement element) { _graphics.Remove(element); _selectedGraphics.Remove(element); }
        public void DeleteAllElements() { _graphics.Clear(); _selectedGraphics.Clear(); }
        void IGraphicsContainer.Reset() { _nextGraphic = 0; }
        IElement IGraphicsContainer.Next() { return _nextGraphic < _graphics.Count ? _graphics[_nextGraphic++] : null; }
        public bool ElementSelected(IElement element) { return _selectedGraphics.Contains(element); }
        public void UnselectElement(IElement element) { _selectedGraphics.Remove(element); }
        public void SelectElement(IElement element) { if (_graphics.Contains(element) && !_selectedGraphics.Contains(element)) _selectedGraphics.Add(element); }
    }

    /// <summary>The layer that shows a map's graphic elements.</summary>
    public partial class BasicGraphicsLayerClass : ILayer, IGraphicsLayer
    {
        public BasicGraphicsLayerClass() { Name = "Basic Graphics"; Visible = true; }
        public string Name { get; set; }
        public bool Visible { get; set; }
        public bool Valid { get { return true; } }
        public IEnvelope AreaOfInterest { get { return null; } }
        public double MinimumScale { get; set; }
        public double MaximumScale { get; set; }
        public bool ShowTips { get; set; }
    }

    public partial interface IFrameElement
    {
        object Object { get; }
    }

    public partial interface IMapFrame : IFrameElement { }

    public partial class MapFrameClass
    {
        public object Object { get { return Map; } }
    }

    public partial interface IGraphicsContainer
    {
        /// <summary>The frame element showing the object (a map's map frame), or null.</summary>
        IFrameElement FindFrame(object frameObject);
    }

    public partial class PageLayoutClass
    {
        /// <summary>
        /// A match gives a new frame with no geometry on every call, where ArcObjects returns the
        /// map's existing frame element on the layout.
        /// </summary>
        public IFrameElement FindFrame(object frameObject)
        {
            IMap map = frameObject as IMap;
            if (map == null || DocumentMaps == null) return null;
            for (int i = 0; i < DocumentMaps.Count; i++)
                if (DocumentMaps[i] == map) return new MapFrameClass { Map = map };
            return null;
        }
    }

    public enum esriViewDrawPhase
    {
        esriViewNone = 0,
        esriViewBackground = 1,
        esriViewGeography = 2,
        esriViewGeoSelection = 4,
        esriViewGraphics = 8,
        esriViewGraphicSelection = 16,
        esriViewForeground = 32,
        esriViewAll = 255
    }

    public enum esriSelectionResultEnum
    {
        esriSelectionResultNew = 0,
        esriSelectionResultAdd = 1,
        esriSelectionResultSubtract = 2,
        esriSelectionResultAnd = 3,
        esriSelectionResultXOR = 4
    }

    public partial interface IActiveView
    {
        void PartialRefresh(esriViewDrawPhase phase, object data, IEnvelope envelope);
    }

    public partial interface IMap
    {
        /// <summary>Whether the data frame is expanded in the table of contents.</summary>
        bool Expanded { get; set; }
        double ReferenceScale { get; set; }
    }

    public partial interface IMapLayers
    {
        bool IsLayerVisible(ILayer layer);
    }

    public partial interface IGraphicsContainerSelect
    {
        int ElementSelectionCount { get; }
        IElement get_SelectedElement(int index);
    }

    public partial interface IDataLayer2
    {
        /// <summary>Releases the layer's data source.</summary>
        void Disconnect();
    }

    public partial interface IFeatureSelection
    {
        void SelectFeatures(ESRI.ArcGIS.Geodatabase.IQueryFilter filter, esriSelectionResultEnum method, bool justOne);
    }

    public partial class MapClass
    {
        private bool _expanded = true;
        public bool Expanded { get { return _expanded; } set { _expanded = value; } }
        public double ReferenceScale { get; set; }
        /// <summary>
        /// The phase, data and envelope are ignored here and the whole map is refreshed, whereas
        /// ArcObjects redraws only that phase, within the envelope when one is given.
        /// </summary>
        public void PartialRefresh(esriViewDrawPhase phase, object data, IEnvelope envelope) { Refresh(); }
        /// <summary>A layer is visible when it and every group layer holding it are visible.</summary>
        public bool IsLayerVisible(ILayer layer)
        {
            if (layer == null || !layer.Visible) return false;
            foreach (ILayer top in _layers)
            {
                if (top == layer) return true;
                if (top is ICompositeLayer && top.Visible && InGroup((ICompositeLayer)top, layer)) return true;
            }
            return false;
        }
        private static bool InGroup(ICompositeLayer group, ILayer layer)
        {
            for (int i = 0; i < group.Count; i++)
            {
                ILayer l = group.get_Layer(i);
                if (l == layer) return true;
                if (l is ICompositeLayer && l.Visible && InGroup((ICompositeLayer)l, layer)) return true;
            }
            return false;
        }
        public IFrameElement FindFrame(object frameObject) { return null; }
        public int ElementSelectionCount { get { return _selectedGraphics.Count; } }
        public IElement get_SelectedElement(int index) { return _selectedGraphics[index]; }
    }

    public partial class FeatureLayerClass
    {
        /// <summary>
        /// Disconnect does nothing in this stub; in ArcObjects it releases the layer's data source.
        /// </summary>
        public void Disconnect() { }
        public void SelectFeatures(ESRI.ArcGIS.Geodatabase.IQueryFilter filter, esriSelectionResultEnum method, bool justOne)
        {
            ISelectionSet found = ((ITable)this).Select(filter, ESRI.ArcGIS.Geodatabase.esriSelectionType.esriSelectionTypeIDSet,
                justOne ? ESRI.ArcGIS.Geodatabase.esriSelectionOption.esriSelectionOptionOnlyOne : ESRI.ArcGIS.Geodatabase.esriSelectionOption.esriSelectionOptionNormal, null);
            if (method == esriSelectionResultEnum.esriSelectionResultNew || SelectionSet == null) { SelectionSet = found; return; }
            ESRI.ArcGIS.Geodatabase.esriSetOperation op = method == esriSelectionResultEnum.esriSelectionResultAdd ? ESRI.ArcGIS.Geodatabase.esriSetOperation.esriSetUnion
                : method == esriSelectionResultEnum.esriSelectionResultSubtract ? ESRI.ArcGIS.Geodatabase.esriSetOperation.esriSetDifference
                : method == esriSelectionResultEnum.esriSelectionResultAnd ? ESRI.ArcGIS.Geodatabase.esriSetOperation.esriSetIntersection
                : ESRI.ArcGIS.Geodatabase.esriSetOperation.esriSetSymDifference;
            ISelectionSet result;
            ((ISelectionSet2)SelectionSet).Combine(found, op, out result);
            SelectionSet = result;
        }
    }

    public partial class StandaloneTableClass { public void Disconnect() { } }
    public partial class RasterLayerClass { public void Disconnect() { } }

    /// <summary>A map document's summary properties (File > Map Document Properties).</summary>
    public partial interface IDocumentInfo2
    {
        string Author { get; set; }
        string Category { get; set; }
        string Comments { get; set; }
        string Keywords { get; set; }
        string Subject { get; set; }
        string Title { get; set; }
    }
}

