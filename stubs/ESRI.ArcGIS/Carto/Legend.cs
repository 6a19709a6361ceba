// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto): the legend of a map (one item per layer: its name, then a
// patch and label per legend class of its renderer; a group layer's item names each member layer, then its classes),
// its format, the legend information renderers give, the service sublayer interfaces, map surrounds and their frames,
// with the members part 020 (Symbol Saver) uses. The legend is laid out and drawn plainly with GDI+ on the display's
// Graphics, in pixels. Written from the callers, not the real library.
using System;
using System.Collections.Generic;
using System.Drawing;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.esriSystem;

namespace ESRI.ArcGIS.Carto
{
    public enum esriRectanglePosition { esriTopSide = 1, esriLeftSide = 2, esriBottomSide = 4, esriRightSide = 8 }

    public partial interface IIMSSubLayer { }
    public partial interface IMapServerSublayer { }
    public partial interface IWMSLayer { }

    public partial interface ILegendClass
    {
        string Label { get; set; }
        string Description { get; set; }
        ISymbol Symbol { get; set; }
    }

    public partial class LegendClassClass : ILegendClass
    {
        public string Label { get; set; }
        public string Description { get; set; }
        public ISymbol Symbol { get; set; }
    }

    public partial interface ILegendGroup
    {
        string Heading { get; set; }
        int ClassCount { get; }
        ILegendClass get_Class(int index);
    }

    public partial class LegendGroupClass : ILegendGroup
    {
        private readonly List<ILegendClass> _classes = new List<ILegendClass>();
        public LegendGroupClass() { Heading = ""; }
        internal LegendGroupClass(params ILegendClass[] classes) : this() { _classes.AddRange(classes); }
        public string Heading { get; set; }
        public int ClassCount { get { return _classes.Count; } }
        public ILegendClass get_Class(int index) { return _classes[index]; }
    }

    /// <summary>What a renderer shows in a legend.</summary>
    public partial interface ILegendInfo
    {
        int LegendGroupCount { get; }
        ILegendGroup get_LegendGroup(int index);
    }

    public partial interface ILegendFormat
    {
        double GroupGap { get; set; }
        double TitleGap { get; set; }
        double LayerNameGap { get; set; }
        double HeadingGap { get; set; }
        double HorizontalPatchGap { get; set; }
        double VerticalPatchGap { get; set; }
        double VerticalItemGap { get; set; }
        esriRectanglePosition TitlePosition { get; set; }
        bool ShowTitle { get; set; }
        ITextSymbol TitleSymbol { get; set; }
        double DefaultPatchWidth { get; set; }
        double DefaultPatchHeight { get; set; }
        void Scale(double dx, double dy);
    }

    public partial class LegendFormatClass : ILegendFormat
    {
        public LegendFormatClass()
        {
            GroupGap = TitleGap = LayerNameGap = HeadingGap = HorizontalPatchGap = VerticalPatchGap = VerticalItemGap = 5;
            ShowTitle = true;
            TitleSymbol = new TextSymbolClass();
            DefaultPatchWidth = 28;
            DefaultPatchHeight = 14;
        }

        public double GroupGap { get; set; }
        public double TitleGap { get; set; }
        public double LayerNameGap { get; set; }
        public double HeadingGap { get; set; }
        public double HorizontalPatchGap { get; set; }
        public double VerticalPatchGap { get; set; }
        public double VerticalItemGap { get; set; }
        public esriRectanglePosition TitlePosition { get; set; }
        public bool ShowTitle { get; set; }
        public ITextSymbol TitleSymbol { get; set; }
        public double DefaultPatchWidth { get; set; }
        public double DefaultPatchHeight { get; set; }

        /// <summary>Multiplies the gaps and patch sizes.</summary>
        public void Scale(double dx, double dy)
        {
            GroupGap *= dy; TitleGap *= dy; LayerNameGap *= dy; HeadingGap *= dy; VerticalPatchGap *= dy; VerticalItemGap *= dy;
            HorizontalPatchGap *= dx; DefaultPatchWidth *= dx; DefaultPatchHeight *= dy;
        }
    }

    public partial interface ILegendClassFormat
    {
        ITextSymbol LabelSymbol { get; set; }
    }

    public partial class LegendClassFormatClass : ILegendClassFormat
    {
        public LegendClassFormatClass() { LabelSymbol = new TextSymbolClass(); }
        public ITextSymbol LabelSymbol { get; set; }
    }

    public partial interface ILegendItem
    {
        ILayer Layer { get; set; }
        ITextSymbol LayerNameSymbol { get; set; }
        ITextSymbol HeadingSymbol { get; set; }
        ILegendClassFormat LegendClassFormat { get; set; }
        void CreateGraphics(IDisplay display, ILegendFormat format);
    }

    /// <summary>A layer's item: the layer name, then per legend group its heading (when set) and its classes; a group layer's members' under their names.</summary>
    public partial class HorizontalLegendItemClass : ILegendItem
    {
        private readonly List<KeyValuePair<string, ISymbol>> _lines = new List<KeyValuePair<string, ISymbol>>();
        private ILegendFormat _format = new LegendFormatClass();

        public HorizontalLegendItemClass()
        {
            LayerNameSymbol = new TextSymbolClass();
            HeadingSymbol = new TextSymbolClass();
            LegendClassFormat = new LegendClassFormatClass();
        }

        public ILayer Layer { get; set; }
        public ITextSymbol LayerNameSymbol { get; set; }
        public ITextSymbol HeadingSymbol { get; set; }
        public ILegendClassFormat LegendClassFormat { get; set; }

        /// <summary>Takes the layer's legend (its renderer's groups and classes) as it is now.</summary>
        public void CreateGraphics(IDisplay display, ILegendFormat format)
        {
            // The display is not used and no graphic elements are made here. The item only gathers
            // its heading and class lines, which Layout measures, and draws when it is given a
            // Graphics. In ArcObjects this call builds the item's graphics for the display.
            _format = format ?? _format;
            _lines.Clear();
            Add(Layer);
        }

        /// <summary>A group layer's members each by name with their own legends, then the layer's renderer's groups and classes.</summary>
        private void Add(ILayer layer)
        {
            ICompositeLayer composite = layer as ICompositeLayer;
            for (int i = 0; composite != null && i < composite.Count; i++)
            {
                _lines.Add(new KeyValuePair<string, ISymbol>(composite.get_Layer(i).Name, null));
                Add(composite.get_Layer(i));
            }
            object renderer = layer is IGeoFeatureLayer ? (object)((IGeoFeatureLayer)layer).Renderer : layer is IRasterLayer ? ((IRasterLayer)layer).Renderer : null;
            ILegendInfo info = renderer as ILegendInfo;
            if (info == null) return;
            for (int g = 0; g < info.LegendGroupCount; g++)
            {
                ILegendGroup group = info.get_LegendGroup(g);
                if (!string.IsNullOrEmpty(group.Heading)) _lines.Add(new KeyValuePair<string, ISymbol>(group.Heading, null));
                for (int c = 0; c < group.ClassCount; c++)
                    _lines.Add(new KeyValuePair<string, ISymbol>(group.get_Class(c).Label ?? "", group.get_Class(c).Symbol ?? new SimpleFillSymbolClass()));
            }
        }

        /// <summary>Lays the item out from the top-left point (pixels); draws it when g is given. Returns its size.</summary>
        internal SizeF Layout(Graphics g, PointF at)
        {
            using (Bitmap one = new Bitmap(1, 1))
            using (Graphics own = Graphics.FromImage(one))
                return Layout(g, g ?? own, at);
        }

        private SizeF Layout(Graphics g, Graphics measure, PointF at)
        {
            float y = at.Y, width = 0;
            y += Text(measure, g, Layer == null ? "" : Layer.Name, LayerNameSymbol, at.X, y, ref width) + (float)_format.LayerNameGap;
            foreach (KeyValuePair<string, ISymbol> line in _lines)
            {
                if (line.Value == null)
                {
                    y += Text(measure, g, line.Key, HeadingSymbol, at.X, y, ref width) + (float)_format.HeadingGap;
                    continue;
                }
                float pw = (float)_format.DefaultPatchWidth, ph = (float)_format.DefaultPatchHeight;
                if (g != null) Patch(g, line.Value, new RectangleF(at.X, y, pw, ph));
                float labelWidth = 0;
                float h = Text(measure, g, line.Key, LegendClassFormat.LabelSymbol, at.X + pw + (float)_format.HorizontalPatchGap, y, ref labelWidth);
                width = Math.Max(width, pw + (float)_format.HorizontalPatchGap + labelWidth);
                y += Math.Max(ph, h) + (float)_format.VerticalPatchGap;
            }
            return new SizeF(width, y - at.Y);
        }

        private static float Text(Graphics measure, Graphics g, string text, ITextSymbol symbol, float x, float y, ref float width)
        {
            using (Font font = FontDisp.ToFont(symbol.Font))
            {
                SizeF size = measure.MeasureString(text, font);
                if (g != null)
                    using (Brush b = new SolidBrush(SimpleDisplayClass.ToColor(symbol.Color))) g.DrawString(text, font, b, x, y);
                width = Math.Max(width, size.Width);
                return size.Height;
            }
        }

        private static void Patch(Graphics g, ISymbol symbol, RectangleF r)
        {
            // Only the symbol's colour, its hollow fill style, its outline and its marker size are
            // drawn, as a plain rectangle, circle or horizontal line. ArcObjects draws the symbol
            // itself into the patch.
            IColor color = symbol is IFillSymbol ? ((IFillSymbol)symbol).Color : symbol is IMarkerSymbol ? ((IMarkerSymbol)symbol).Color : symbol is ILineSymbol ? ((ILineSymbol)symbol).Color : null;
            Color c = SimpleDisplayClass.ToColor(color);
            if (symbol is IFillSymbol)
            {
                if (!SimpleDisplayClass.IsNull(color) && (symbol as ISimpleFillSymbol)?.Style != esriSimpleFillStyle.esriSFSHollow) using (Brush b = new SolidBrush(c)) g.FillRectangle(b, r);
                ILineSymbol outline = ((IFillSymbol)symbol).Outline;
                if (outline != null && !SimpleDisplayClass.IsNull(outline.Color))
                    using (Pen p = new Pen(SimpleDisplayClass.ToColor(outline.Color), Math.Max(1f, (float)outline.Width))) g.DrawRectangle(p, r.X, r.Y, r.Width, r.Height);
            }
            else if (symbol is IMarkerSymbol)
            {
                float d = Math.Min(r.Height, (float)Math.Max(4, ((IMarkerSymbol)symbol).Size));
                if (!SimpleDisplayClass.IsNull(color)) using (Brush b = new SolidBrush(c)) g.FillEllipse(b, r.X + (r.Width - d) / 2, r.Y + (r.Height - d) / 2, d, d);
            }
            else
                using (Pen p = new Pen(c, Math.Max(1f, (float)((ILineSymbol)symbol).Width))) g.DrawLine(p, r.Left, r.Top + r.Height / 2, r.Right, r.Top + r.Height / 2);
        }
    }

    public partial class HorizontalLegendItem : HorizontalLegendItemClass { }

    public partial interface IMapSurround
    {
        string Name { get; set; }
        IMap Map { get; set; }
    }

    public partial interface ILegend : IMapSurround
    {
        ILegendFormat Format { get; set; }
        int ItemCount { get; }
        ILegendItem this[int index] { get; }
        void AddItem(ILegendItem item);
        void RemoveItem(int index);
        void ClearItems();
        void Refresh();
        void QueryBounds(IDisplay display, IEnvelope oldBounds, IEnvelope newBounds);
        void Draw(IDisplay display, ITrackCancel trackCancel, IEnvelope bounds);
    }

    /// <summary>A map's legend: setting the map makes one item per layer of the map, top to bottom.</summary>
    [System.Runtime.InteropServices.Guid("BDE8F1A1-B7A0-11D1-AD0A-0000F8754D20")]
    public partial class LegendClass : ILegend
    {
        private readonly List<ILegendItem> _items = new List<ILegendItem>();
        private IMap _map;

        public LegendClass() { Name = "Legend"; Format = new LegendFormatClass(); }

        public string Name { get; set; }
        public ILegendFormat Format { get; set; }

        public IMap Map
        {
            get { return _map; }
            set
            {
                _map = value;
                _items.Clear();
                if (value != null)
                    for (int i = 0; i < value.LayerCount; i++) _items.Add(new HorizontalLegendItemClass { Layer = value.get_Layer(i) });
            }
        }

        public int ItemCount { get { return _items.Count; } }
        public ILegendItem this[int index] { get { return _items[index]; } }
        public void AddItem(ILegendItem item) { _items.Add(item); }
        public void RemoveItem(int index) { _items.RemoveAt(index); }
        public void ClearItems() { _items.Clear(); }

        /// <summary>Each item takes its layer's legend again.</summary>
        public void Refresh()
        {
            foreach (ILegendItem item in _items) item.CreateGraphics(null, Format);
        }

        /// <summary>The size the legend takes (in pixels), from the origin.</summary>
        public void QueryBounds(IDisplay display, IEnvelope oldBounds, IEnvelope newBounds)
        {
            // The display and oldBounds are ignored, so the bounds always start at 0,0 in pixels.
            // ArcObjects works out the new bounds on the display from where oldBounds lies.
            SizeF size = Layout(null, PointF.Empty);
            newBounds.PutCoords(0, 0, size.Width, size.Height);
        }

        /// <summary>Draws the items from the top-left corner of the bounds on the display (within the device).</summary>
        public void Draw(IDisplay display, ITrackCancel trackCancel, IEnvelope bounds)
        {
            SimpleDisplayClass d = display as SimpleDisplayClass;
            // On any display other than a SimpleDisplayClass that has a Graphics, nothing is
            // drawn, and trackCancel is never checked. ArcObjects draws the legend on any display.
            if (d == null || d.Graphics == null) return;
            Rectangle r = d.ToDevice(bounds);
            Layout(d.Graphics, new PointF(Math.Max(0, r.Left), Math.Max(0, r.Top)));
        }

        private SizeF Layout(Graphics g, PointF at)
        {
            float y = at.Y, width = 0;
            foreach (ILegendItem item in _items)
            {
                SizeF size = ((HorizontalLegendItemClass)item).Layout(g, new PointF(at.X, y));
                width = Math.Max(width, size.Width);
                y += size.Height + (float)Format.VerticalItemGap;
            }
            return new SizeF(width, Math.Max(0, y - at.Y - (float)Format.VerticalItemGap));
        }
    }

    public partial class Legend : LegendClass { }

    /// <summary>The legend coclass of the newer type library (same class).</summary>
    public partial class LegendClass_2 : LegendClass { }

    public partial interface IMapSurroundFrame
    {
        IMapSurround MapSurround { get; set; }
        IMapFrame MapFrame { get; set; }
    }

    public partial class MapSurroundFrameClass : IMapSurroundFrame, IElement
    {
        public IMapSurround MapSurround { get; set; }
        public IMapFrame MapFrame { get; set; }
        public IGeometry Geometry { get; set; }
        public bool Locked { get; set; }
        public void Activate(IDisplay display) { }
        public void Deactivate() { }
        public void Draw(IDisplay display, ITrackCancel trackCancel) { if (MapSurround is ILegend && Geometry != null) ((ILegend)MapSurround).Draw(display, trackCancel, Geometry.Envelope); }
        public bool HitTest(double x, double y, double tolerance) { return ElementBounds.Hit(Geometry, x, y, tolerance); }
        public void QueryBounds(IDisplay display, IEnvelope bounds) { ElementBounds.Query(Geometry, bounds); }
        /// <summary>
        /// The body is empty, so the outline polygon is left as the caller passed it. ArcObjects
        /// fills it with the element's outline.
        /// </summary>
        public void QueryOutline(IDisplay display, IPolygon outline) { }
        /// <summary>
        /// This stub always gives null here. ArcObjects gives the element's selection tracker,
        /// which is used to select, move and resize it.
        /// </summary>
        public ISelectionTracker SelectionTracker { get { return null; } }
    }

    public partial class MapSurroundFrame : MapSurroundFrameClass { }

    public partial interface IMapFrame
    {
        IMapSurroundFrame CreateSurroundFrame(UID clsid, IMapSurround optionalStyle);
    }

    public partial class MapFrameClass
    {
        /// <summary>A frame for a new surround of the class named (such as a legend), showing this frame's map.</summary>
        public IMapSurroundFrame CreateSurroundFrame(UID clsid, IMapSurround optionalStyle)
        {
            IMapSurround surround = optionalStyle ?? (IMapSurround)Activator.CreateInstance(ComClassFinder.FindType(Convert.ToString(clsid.Value)));
            surround.Map = Map;
            return new MapSurroundFrameClass { MapFrame = this, MapSurround = surround };
        }
    }
}
