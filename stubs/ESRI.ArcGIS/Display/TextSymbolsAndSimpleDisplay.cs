// Stand-in for the ArcObjects API (ESRI.ArcGIS.Display): text symbols and their fonts (stdole.IFontDisp), a display drawn on a device context, the
// display transformation's bounds and resolution, the null colour, the fill symbol's default outline and the marker symbol's default, with the
// members part 020 (Symbol Saver) uses to draw a legend into a bitmap. Written from the callers, not the real library.
// A device context here is the handle Graphics.GetHdc hands out, passed as an int as the callers do; the stand-in
// keeps the whole handle of each one handed out, so a display started on it draws on it (Graphics.FromHdc).
using System;
using System.Collections.Generic;
using System.Drawing;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.esriSystem;
using HarmonyLib;

namespace ESRI.ArcGIS.Display
{
    public enum esriScreenCache { esriNoScreenCache = -1, esriAllScreenCaches = -2 }

    public partial interface ITextSymbol : ISymbol
    {
        stdole.IFontDisp Font { get; set; }
        IColor Color { get; set; }
    }

    public partial class TextSymbolClass : ITextSymbol
    {
        public TextSymbolClass() { Font = new FontDisp(); Color = new RgbColorClass(); }
        public stdole.IFontDisp Font { get; set; }
        public IColor Color { get; set; }
    }

    public partial class TextSymbol : TextSymbolClass { }

    /// <summary>A font as data (the OLE font object a text symbol carries): Arial 8 pt unless set.</summary>
    internal class FontDisp : stdole.IFontDisp
    {
        public string Name { get; set; } = "Arial";
        public decimal Size { get; set; } = 8m;
        public bool Bold { get; set; }
        public bool Italic { get; set; }
        public bool Underline { get; set; }
        public bool Strikethrough { get; set; }
        public short Weight { get; set; } = 400;
        public short Charset { get; set; }

        /// <summary>The GDI+ font of a font object's face, size and style.</summary>
        internal static Font ToFont(stdole.IFontDisp font)
        {
            FontStyle style = (font.Bold ? FontStyle.Bold : 0) | (font.Italic ? FontStyle.Italic : 0) | (font.Underline ? FontStyle.Underline : 0) | (font.Strikethrough ? FontStyle.Strikeout : 0);
            return new Font(font.Name, (float)font.Size, style, GraphicsUnit.Point);
        }
    }

    public partial class RgbColorClass
    {
        /// <summary>No colour at all (transparent).</summary>
        public bool NullColor { get; set; }
    }

    public partial class SimpleFillSymbolClass
    {
        /// <summary>A new fill symbol is grey with a thin black outline, as ArcMap's default.</summary>
        public SimpleFillSymbolClass()
        {
            Color = new RgbColorClass { Red = 190, Green = 190, Blue = 190 };
            Outline = new SimpleLineSymbolClass { Color = new RgbColorClass(), Width = 0.4 };
        }
    }

    public partial class SimpleMarkerSymbolClass
    {
        /// <summary>A new marker symbol is a black circle 8 points across, with no outline.</summary>
        public SimpleMarkerSymbolClass() { Color = new RgbColorClass(); Size = 8; }
    }

    public partial interface IDisplay
    {
        void StartDrawing(int hDC, short cacheID);
        void FinishDrawing();
        void SetSymbol(ISymbol symbol);
        void DrawRectangle(IEnvelope rectangle);
    }

    public partial interface IDisplayTransformation
    {
        IEnvelope Bounds { get; set; }
        double Resolution { get; set; }
    }

    public partial class DisplayTransformationClass
    {
        public DisplayTransformationClass() : this(new EnvelopeClass(), new tagRECT()) { }

        /// <summary>The full extent; the stand-in shows the whole of it (it is also the visible bounds).</summary>
        public IEnvelope Bounds { get { return _extent; } set { _extent = value; } }

        /// <summary>Dots per inch of the device.</summary>
        public double Resolution { get; set; }
    }

    /// <summary>A display that draws on the Graphics whose device context it was started on.</summary>
    public partial class SimpleDisplayClass : IDisplay
    {
        private ISymbol _symbol;

        public IDisplayTransformation DisplayTransformation { get; set; }
        public int hDC { get; private set; }

        /// <summary>The Graphics drawn on between StartDrawing and FinishDrawing (null when the handle is unknown).</summary>
        internal Graphics Graphics { get; private set; }

        public void StartDrawing(int hDC, short cacheID)
        {
            this.hDC = hDC;
            IntPtr handle = DeviceContexts.Find(hDC);
            Graphics = handle == IntPtr.Zero ? null : Graphics.FromHdc(handle);
        }

        public void FinishDrawing()
        {
            if (Graphics != null) Graphics.Dispose();
            Graphics = null;
            hDC = 0;
        }

        public void SetSymbol(ISymbol symbol) { _symbol = symbol; }

        // Geometries drawn on a display leave no mark (see SymbolsAndDrawing.cs); the legend draws its rectangles.
        public void DrawPolygon(IGeometry geometry) { }
        public void DrawPolyline(IGeometry geometry) { }
        public void DrawPoint(IGeometry geometry) { }
        public void DrawMultipoint(IGeometry geometry) { }

        public void DrawRectangle(IEnvelope rectangle)
        {
            if (Graphics == null || DisplayTransformation == null) return;
            Rectangle r = ToDevice(rectangle);
            IFillSymbol fill = _symbol as IFillSymbol;
            if (fill != null && !IsNull(fill.Color))
                using (Brush b = new SolidBrush(ToColor(fill.Color))) Graphics.FillRectangle(b, r);
            ILineSymbol line = fill != null ? fill.Outline : _symbol as ILineSymbol;
            if (line != null && line.Width > 0 && !IsNull(line.Color))
                using (Pen p = new Pen(ToColor(line.Color), (float)line.Width)) Graphics.DrawRectangle(p, r);
        }

        /// <summary>A map rectangle in device pixels.</summary>
        internal Rectangle ToDevice(IEnvelope rectangle)
        {
            tagRECT d = new tagRECT();
            DisplayTransformation.TransformRect(rectangle, ref d, (int)esriDisplayTransformationEnum.esriTransformToDevice);
            return Rectangle.FromLTRB(d.left, d.top, d.right, d.bottom);
        }

        internal static bool IsNull(IColor color) { return color == null || (color is RgbColorClass && ((RgbColorClass)color).NullColor); }

        internal static Color ToColor(IColor color)
        {
            int rgb = color == null ? 0 : color.RGB;
            return Color.FromArgb(rgb & 0xFF, (rgb >> 8) & 0xFF, (rgb >> 16) & 0xFF);
        }
    }

    public partial class SimpleDisplay : SimpleDisplayClass { }

    /// <summary>The device context handles Graphics.GetHdc handed out, found by their low 32 bits.</summary>
    internal static class DeviceContexts
    {
        private static readonly Dictionary<int, IntPtr> _handles = new Dictionary<int, IntPtr>();

        [System.Runtime.CompilerServices.ModuleInitializer]
        internal static void Install()
        {
            Harmony harmony = new Harmony("ESRI.ArcGIS.DeviceContexts");
            harmony.Patch(typeof(Graphics).GetMethod(nameof(Graphics.GetHdc), Type.EmptyTypes),
                postfix: new HarmonyMethod(typeof(DeviceContexts).GetMethod(nameof(Remember), System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.NonPublic)));
        }

        private static void Remember(IntPtr __result)
        {
            lock (_handles) _handles[unchecked((int)__result.ToInt64())] = __result;
        }

        internal static IntPtr Find(int hDC)
        {
            IntPtr handle;
            lock (_handles) return _handles.TryGetValue(hDC, out handle) ? handle : IntPtr.Zero;
        }
    }
}
