// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto): the map (data frame) with its layers, group layers,
// standalone tables, units, extent and item-added event. Output draws nothing: the host stand-in draws maps.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Carto
{
    public partial interface IBasicMap
    {
        int LayerCount { get; }
        ISpatialReference SpatialReference { get; set; }
        ILayer get_Layer(int index);
        IEnumLayer get_Layers(UID uid, bool recursive);
        void AddLayer(ILayer layer);
        void DeleteLayer(ILayer layer);
        void ClearLayers();
    }

    public partial interface IMap
    {
        string Name { get; set; }
        int LayerCount { get; }
        ISpatialReference SpatialReference { get; set; }
        esriUnits MapUnits { get; set; }
        esriUnits DistanceUnits { get; set; }
        double MapScale { get; set; }
        ILayer get_Layer(int index);
        IEnumLayer get_Layers(UID uid, bool recursive);
        void AddLayer(ILayer layer);
        void DeleteLayer(ILayer layer);
        void ClearLayers();
        void DelayDrawing(bool delay);
        void DelayEvents(bool delay);
    }

    public partial interface IMapLayers
    {
        void InsertLayer(ILayer layer, bool autoArrange, int index);
        void InsertLayerInGroup(IGroupLayer group, ILayer layer, bool autoArrange, int index);
    }

    public partial interface IStandaloneTableCollection
    {
        int StandaloneTableCount { get; }
        IStandaloneTable get_StandaloneTable(int index);
        void AddStandaloneTable(IStandaloneTable table);
        void RemoveStandaloneTable(IStandaloneTable table);
        void RemoveAllStandaloneTables();
    }

    public partial interface ITableCollection
    {
        void AddTable(ITable table);
    }

    public partial interface IMapAdmin2
    {
        void FireChangeFeatureClass(IFeatureClass oldClass, IFeatureClass newClass);
        void FireChangeTable(ITable oldTable, ITable newTable);
    }

    public partial interface IActiveView
    {
        IEnvelope Extent { get; set; }
        IEnvelope FullExtent { get; set; }
        IMap FocusMap { get; set; }
        tagRECT ExportFrame { get; }
        IScreenDisplay ScreenDisplay { get; }
        void Refresh();
        void ContentsChanged();
        void Output(int hDC, int dpi, ref tagRECT pixelBounds, IEnvelope visibleBounds, ITrackCancel trackCancel);
    }

    public delegate void IActiveViewEvents_ItemAddedEventHandler(object item);
    public delegate void IActiveViewEvents_ItemDeletedEventHandler(object item);
    public delegate void IActiveViewEvents_ContentsChangedEventHandler();

    public partial interface IActiveViewEvents_Event
    {
        event IActiveViewEvents_ItemAddedEventHandler ItemAdded;
        event IActiveViewEvents_ItemDeletedEventHandler ItemDeleted;
        event IActiveViewEvents_ContentsChangedEventHandler ContentsChanged;
    }

    /// <summary>A data frame: its layers (top first), tables, units and extent.</summary>
    public partial class MapClass : IMap, IBasicMap, IMapLayers, IActiveView, IStandaloneTableCollection, ITableCollection, IMapAdmin2, IActiveViewEvents_Event
    {
        private readonly List<ILayer> _layers = new List<ILayer>();
        private readonly List<IStandaloneTable> _tables = new List<IStandaloneTable>();
        private IEnvelope _extent;
        private int _delayEvents;
        private DisplayTransformation _transform;

        public MapClass()
        {
            Name = "Layers";
            MapUnits = esriUnits.esriUnknownUnits;
            DistanceUnits = esriUnits.esriUnknownUnits;
        }

        public event IActiveViewEvents_ItemAddedEventHandler ItemAdded;
        public event IActiveViewEvents_ItemDeletedEventHandler ItemDeleted;
        private event IActiveViewEvents_ContentsChangedEventHandler ContentsChangedEvent;

        event IActiveViewEvents_ContentsChangedEventHandler IActiveViewEvents_Event.ContentsChanged
        {
            add { ContentsChangedEvent += value; }
            remove { ContentsChangedEvent -= value; }
        }

        public string Name { get; set; }
        private ISpatialReference _spatialReference;

        /// <summary>A projected coordinate system in metres (or feet) makes the map units metres (feet), a geographic one decimal degrees, as in ArcMap.</summary>
        public ISpatialReference SpatialReference
        {
            get { return _spatialReference; }
            set
            {
                _spatialReference = value;
                if (value is IGeographicCoordinateSystem) MapUnits = esriUnits.esriDecimalDegrees;
                else if (value is IProjectedCoordinateSystem && ((IProjectedCoordinateSystem)value).CoordinateUnit.MetersPerUnit == 1) MapUnits = esriUnits.esriMeters;
                else if (value is IProjectedCoordinateSystem && Math.Abs(((IProjectedCoordinateSystem)value).CoordinateUnit.MetersPerUnit - 0.3048) < 1e-5) MapUnits = esriUnits.esriFeet;
            }
        }

        public esriUnits MapUnits { get; set; }
        public esriUnits DistanceUnits { get; set; }
        /// <summary>
        /// MapScale only stores the number in this stub, unlike ArcObjects, where setting it zooms
        /// the view and reading it derives the scale from the current extent and display.
        /// </summary>
        public double MapScale { get; set; }
        public IMap FocusMap { get { return this; } set { } }
        public IScreenDisplay ScreenDisplay { get { return new ScreenDisplayClass(this); } }

        /// <summary>The layers of the map, as a list the host stand-in draws from.</summary>
        public IList<ILayer> Layers { get { return _layers; } }

        public int LayerCount { get { return _layers.Count; } }
        public ILayer get_Layer(int index) { return _layers[index]; }

        public IEnumLayer get_Layers(UID uid, bool recursive)
        {
            Type want = uid == null || uid.Value == null ? null : InterfaceOf(Convert.ToString(uid.Value));
            List<ILayer> found = new List<ILayer>();
            Collect(_layers, want, recursive, found);
            return new EnumLayerList(found);
        }

        private static Type InterfaceOf(string guid)
        {
            Guid g = new Guid(guid.Trim('{', '}'));
            return typeof(MapClass).Assembly.GetTypes().FirstOrDefault(t => t.IsInterface && t.GUID == g && t.GetCustomAttributes(typeof(GuidAttribute), false).Length > 0);
        }

        private static void Collect(IEnumerable<ILayer> layers, Type want, bool recursive, List<ILayer> found)
        {
            foreach (ILayer l in layers)
            {
                if (want == null || want.IsInstanceOfType(l)) found.Add(l);
                if (recursive && l is ICompositeLayer)
                {
                    ICompositeLayer c = (ICompositeLayer)l;
                    Collect(Enumerable.Range(0, c.Count).Select(c.get_Layer).ToList(), want, true, found);
                }
            }
        }

        public void AddLayer(ILayer layer)
        {
            _layers.Insert(0, layer);
            if (SpatialReference == null && layer is IGeoDataset) SpatialReference = ((IGeoDataset)layer).SpatialReference;
            Raise(layer);
        }

        public void InsertLayer(ILayer layer, bool autoArrange, int index)
        {
            _layers.Insert(Math.Max(0, Math.Min(index, _layers.Count)), layer);
            if (SpatialReference == null && layer is IGeoDataset) SpatialReference = ((IGeoDataset)layer).SpatialReference;
            Raise(layer);
        }

        public void InsertLayerInGroup(IGroupLayer group, ILayer layer, bool autoArrange, int index)
        {
            GroupLayerClass g = group as GroupLayerClass;
            if (g != null) g.Insert(index, layer); else group.Add(layer);
            Raise(layer);
        }

        private void Raise(object item)
        {
            // With no extent set the view shows the full extent, which the new item may widen.
            if (_extent == null && _transform != null) _transform.SetVisibleBounds(FullExtent, true);
            if (_delayEvents == 0 && ItemAdded != null) ItemAdded(item);
        }

        public void DeleteLayer(ILayer layer)
        {
            if (!_layers.Remove(layer))
                foreach (IGroupLayer g in _layers.OfType<IGroupLayer>()) RemoveFromGroup(g, layer);
            if (_delayEvents == 0 && ItemDeleted != null) ItemDeleted(layer);
        }

        private static void RemoveFromGroup(IGroupLayer g, ILayer layer)
        {
            ICompositeLayer c = (ICompositeLayer)g;
            for (int i = 0; i < c.Count; i++)
            {
                if (c.get_Layer(i) == layer) { g.Delete(layer); return; }
                if (c.get_Layer(i) is IGroupLayer) RemoveFromGroup((IGroupLayer)c.get_Layer(i), layer);
            }
        }

        public void ClearLayers() { _layers.Clear(); }
        /// <summary>
        /// DelayDrawing does nothing in this stub, unlike ArcObjects, where passing true holds back
        /// drawing of the map until it is called again with false.
        /// </summary>
        public void DelayDrawing(bool delay) { }
        public void DelayEvents(bool delay) { _delayEvents = Math.Max(0, _delayEvents + (delay ? 1 : -1)); }

        public int StandaloneTableCount { get { return _tables.Count; } }
        public IStandaloneTable get_StandaloneTable(int index) { return _tables[index]; }
        public void AddStandaloneTable(IStandaloneTable table) { _tables.Add(table); Raise(table); }
        public void RemoveStandaloneTable(IStandaloneTable table) { _tables.Remove(table); if (_delayEvents == 0 && ItemDeleted != null) ItemDeleted(table); }
        public void RemoveAllStandaloneTables() { _tables.Clear(); }
        public void AddTable(ITable table) { AddStandaloneTable(new StandaloneTableClass { Table = table }); }

        /// <summary>Points the layers and tables that use the old class at the new one.</summary>
        public void FireChangeFeatureClass(IFeatureClass oldClass, IFeatureClass newClass)
        {
            foreach (IFeatureLayer l in get_Layers(null, true).AsList().OfType<IFeatureLayer>())
                if (l.FeatureClass == oldClass) l.FeatureClass = newClass;
            RaiseFeatureClassChanged(oldClass, newClass);
        }

        public void FireChangeTable(ITable oldTable, ITable newTable)
        {
            foreach (IStandaloneTable t in _tables) if (t.Table == oldTable) t.Table = newTable;
        }

        public IEnvelope FullExtent
        {
            get
            {
                EnvelopeClass e = new EnvelopeClass { SpatialReference = SpatialReference };
                foreach (ILayer l in _layers) if (l.Visible) e.Union(l.AreaOfInterest);
                return e;
            }
            set { _extent = value; }
        }

        public IEnvelope Extent
        {
            get { return _extent ?? FullExtent; }
            set { _extent = value; if (_transform != null) _transform.SetVisibleBounds(Extent, true); }
        }

        /// <summary>The map's one display transformation; with no extent set it follows the full extent, unannounced.</summary>
        internal DisplayTransformation Transformation
        {
            get
            {
                if (_transform == null) _transform = new DisplayTransformation(Extent, ExportFrame);
                else if (_extent == null) _transform.SetVisibleBounds(FullExtent, false);
                return _transform;
            }
        }

        /// <summary>
        /// The export frame is a fixed 800 by 600 pixels in this stub, unlike ArcObjects, where it
        /// is the device frame of the view's window.
        /// </summary>
        public tagRECT ExportFrame { get { return new tagRECT { left = 0, top = 0, right = 800, bottom = 600 }; } }
        /// <summary>
        /// Refresh does nothing in this stub, unlike ArcObjects, where it redraws the view.
        /// </summary>
        public void Refresh() { }
        public void ContentsChanged() { if (ContentsChangedEvent != null) ContentsChangedEvent(); }
        public void Output(int hDC, int dpi, ref tagRECT pixelBounds, IEnvelope visibleBounds, ITrackCancel trackCancel) { }
    }

    public partial class Map : MapClass { }

    internal static class EnumLayerExtensions
    {
        public static List<ILayer> AsList(this IEnumLayer e)
        {
            List<ILayer> list = new List<ILayer>();
            e.Reset();
            for (ILayer l = e.Next(); l != null; l = e.Next()) list.Add(l);
            return list;
        }
    }

    /// <summary>The map's display: its transformation maps the extent onto the export frame.</summary>
    internal partial class ScreenDisplayClass : IScreenDisplay
    {
        private readonly MapClass _map;
        public ScreenDisplayClass(MapClass map) { _map = map; }
        public IDisplayTransformation DisplayTransformation { get { return _map.Transformation; } set { } } // the map keeps its own
        public void UpdateWindow() { _map.Refresh(); }
        /// <summary>
        /// The device context handle is always 0 in this stub, unlike ArcObjects, where it is the
        /// handle of the display's window.
        /// </summary>
        public int hDC { get { return 0; } }
        // The host draws the map view itself; drawing on the screen display directly draws nothing.
        public void StartDrawing(int hDC, short cacheID) { }
        public void FinishDrawing() { }
        public void SetSymbol(ISymbol symbol) { }
        public void DrawRectangle(IEnvelope rectangle) { }
    }
}

namespace ESRI.ArcGIS.Display
{
    using ESRI.ArcGIS.esriSystem;

    public partial interface IScreenDisplay
    {
        IDisplayTransformation DisplayTransformation { get; }
    }

    public partial interface IDisplayTransformation
    {
        void FromMapPoint(IPoint mapPoint, out int x, out int y);
        IPoint ToMapPoint(int x, int y);
    }

    /// <summary>Linear transformation between a map extent and a pixel frame (y grows downwards).</summary>
    public partial class DisplayTransformationClass : IDisplayTransformation, ITransformEvents_Event
    {
        private IEnvelope _extent;
        private tagRECT _frame;

        public event ITransformEvents_VisibleBoundsUpdatedEventHandler VisibleBoundsUpdated;

        /// <summary>The map's extent changed: the bounds follow it, VisibleBoundsUpdated is raised when announce is set.</summary>
        internal void SetVisibleBounds(IEnvelope extent, bool announce)
        {
            _extent = extent;
            if (announce && VisibleBoundsUpdated != null) VisibleBoundsUpdated(this, false);
        }

        public DisplayTransformationClass(IEnvelope extent, tagRECT frame)
        {
            _extent = extent;
            _frame = frame;
        }

        /// <summary>
        /// This stub maps the extent straight onto the frame with no rotation, unlike ArcObjects,
        /// where a display transformation can carry a rotation.
        /// </summary>
        public void FromMapPoint(IPoint mapPoint, out int x, out int y)
        {
            double w = Math.Max(_extent.Width, 1e-12), h = Math.Max(_extent.Height, 1e-12);
            x = _frame.left + (int)Math.Round((mapPoint.X - _extent.XMin) / w * (_frame.right - _frame.left));
            y = _frame.top + (int)Math.Round((_extent.YMax - mapPoint.Y) / h * (_frame.bottom - _frame.top));
        }

        public IPoint ToMapPoint(int x, int y)
        {
            double fx = (double)(x - _frame.left) / Math.Max(1, _frame.right - _frame.left);
            double fy = (double)(y - _frame.top) / Math.Max(1, _frame.bottom - _frame.top);
            return new PointClass { X = _extent.XMin + fx * _extent.Width, Y = _extent.YMax - fy * _extent.Height, SpatialReference = _extent.SpatialReference };
        }
    }
}
