// Stand-in for the graph editor component's views and object factory (the TomSawyer and
// TSEDefaultExtFactoryLib types; the component can't be had here). A view says how an object is
// drawn: colours are Windows RGB integers (red in the low byte), as the callers pass them.
using System;
using System.Drawing;
using TSEDefaultExtFactoryLib;

namespace TomSawyer
{
    public class TSObjectView { }

    /// <summary>How a node is drawn: the plain view is a white box with a black border.</summary>
    public class TSNodeView : TSObjectView
    {
        public int backgroundColor { get; set; } = 0xFFFFFF;
        public int borderColor { get; set; } = 0;
        public int borderWidth { get; set; } = 1;
    }

    public class TSEdgeView : TSObjectView
    {
        public int color { get; set; }
        public int width { get; set; } = 1;
    }

    /// <summary>How a label is drawn: its font and justification.</summary>
    public class TSLabelView : TSObjectView
    {
        private TSFont _font = new TSFont();

        /// <summary>A copy of the label's font; change it and hand it back with setNameFont.</summary>
        public stdole.StdFont nameFont => _font.Copy();

        public void setNameFont(stdole.StdFont font, TSObjectFactory factory = null)
        {
            if (font == null) return;
            _font = new TSFont { Name = font.Name, Size = font.Size, Bold = font.Bold, Italic = font.Italic };
            Changed?.Invoke();
        }

        /// <summary>Told when the font changes, so a node label can be placed again for its new size.</summary>
        internal Action Changed;

        public TSNameFitMode fitToNameMode { get; set; }
        public TSHorizontalJustification horizontalJustification { get; set; } = TSHorizontalJustification.hjCenter;
        internal TSFont Font => _font;
    }

    /// <summary>A font description handed to callers as stdole.StdFont.</summary>
    public class TSFont : stdole.StdFont
    {
        public string Name { get; set; } = "Arial";
        public decimal Size { get; set; } = 8;
        public bool Bold { get; set; }
        public bool Italic { get; set; }
        public bool Underline { get; set; }
        public bool Strikethrough { get; set; }
        public short Weight { get => (short)(Bold ? 700 : 400); set => Bold = value >= 600; }
        public short Charset { get; set; }
#pragma warning disable 67
        public event stdole.FontEvents_FontChangedEventHandler FontChanged;
#pragma warning restore 67

        internal TSFont Copy() => new TSFont { Name = Name, Size = Size, Bold = Bold, Italic = Italic };
    }

    public class TSTool
    {
        internal TSTool(string name) { Name = name; }
        /// <summary>TSTool, TSSelectTool, TSMouseZoomTool, TSMarqueeZoomTool or TSPanningTool.</summary>
        public string Name { get; }
    }

    public class TSToolManager
    {
        public TSTool rootTool { get; set; } = new TSTool("TSTool");
    }

    /// <summary>Makes views, tools, lists, points and rectangles; view names are "TomSawyer.DefaultExtFactory#TypeName".</summary>
    public class TSObjectFactory
    {
        private static string TypeName(string progId) => progId?.Substring(progId.LastIndexOf('#') + 1) ?? "";

        public TSNodeView newNodeView(string progId)
        {
            switch (TypeName(progId))
            {
                case "TSEPictureView": return new TSEPictureView();
                case "TSEShapeView": return new TSEShapeView();
                case "TSEPropertyNodeView": return new TSEPropertyNodeView();
                default: return new TSNodeView();
            }
        }

        public TSEdgeView newEdgeView(string progId) =>
            TypeName(progId) == "TSEPropertyEdgeView" ? new TSEPropertyEdgeView() : new TSEdgeView();

        public TSTool newTool(string name) => new TSTool(name);
        public TSDList newNodeList() => new TSDList();
        public TSDList newPointList() => new TSDList();
        public TSPoint newPoint(double x, double y) => new TSPoint(x, y);
        public TSRect newRect(double left, double top, double right, double bottom) => new TSRect(left, top, right, bottom);
    }

    /// <summary>The factory under the name callers create it by.</summary>
    public class DefaultExtFactory : TSObjectFactory { }
}

namespace TSEDefaultExtFactoryLib
{
    using TomSawyer;

    /// <summary>A node drawn as a picture.</summary>
    public class TSEPictureView : TSNodeView
    {
        internal Image Picture { get; private set; }

        /// <summary>Takes the picture to draw: a System.Drawing.Image (anything else leaves the view without one).</summary>
        public void loadPictureFromDispatch(object picture, int transparentColor, TSObjectFactory factory)
        {
            Picture = picture as Image;
        }
    }

    /// <summary>A node drawn as a filled shape.</summary>
    public class TSEShapeView : TSNodeView
    {
        public TSENodeShape shape { get; set; }
    }

    /// <summary>A node drawn as a box with the given colours and border.</summary>
    public class TSEPropertyNodeView : TSNodeView { }

    /// <summary>An edge with a style, a width and an arrow head.</summary>
    public class TSEPropertyEdgeView : TSEdgeView
    {
        public TSEEdgeStyle style { get; set; }
        public TSEArrowHeadStyle arrowHeadStyle { get; set; }
        public int arrowHeadColor { get; set; }
        internal double ArrowWidth = 8, ArrowLength = 10;

        public void setArrowHeadSize(double width, double length)
        {
            ArrowWidth = width;
            ArrowLength = length;
        }
    }
}
