// Stand-in for the graph editor component's graph model (the component can't be had here): graphs
// of nodes, edges and labels, folding a set of nodes into one node, and three plain layouts.
using System;
using System.Collections.Generic;
using System.Linq;

namespace TomSawyer
{
    /// <summary>Anything in a graph: a node, an edge, a label or a graph.</summary>
    public abstract class TSGraphObject
    {
        public object userObject { get; set; }
        public string toolTipText { get; set; } = "";
        public virtual bool isNode => false;
        public virtual bool isEdge => false;
        public virtual bool isLabel => false;
        public virtual bool isNodeLabel => false;
        public virtual bool isGraph => false;
    }

    public class TSConnector : TSGraphObject { }

    /// <summary>A box in the graph, placed by its centre; a fold node holds the nodes folded into it in foldGraph.</summary>
    public class TSNode : TSGraphObject
    {
        private TSNodeView _view;

        internal TSNode(TSDGraph owner)
        {
            Owner = owner;
            _view = new TSNodeView();
        }

        internal TSDGraph Owner { get; set; }
        public override bool isNode => true;
        public double x { get; set; }
        public double y { get; set; }
        public double width { get; set; } = 40;
        public double height { get; set; } = 40;
        public bool visible { get; set; } = true;
        public TSNodeView view => _view;
        public TSDList labelList { get; } = new TSDList();
        public TSDList outEdgeList => Owner == null ? new TSDList() : new TSDList(Owner.Root.AllEdges().Where(e => e.sourceNode == this));
        public TSDList inEdgeList => Owner == null ? new TSDList() : new TSDList(Owner.Root.AllEdges().Where(e => e.targetNode == this));

        /// <summary>The graph of the nodes folded into this node (null for a plain node).</summary>
        public TSGraph foldGraph { get; internal set; }
        /// <summary>A fold node shows its nodes inside it when expanded, else it is drawn as one node.</summary>
        public bool expanded { get; internal set; }

        public void attachView(TSNodeView view, bool keepSize = true)
        {
            _view = view ?? new TSNodeView();
        }

        public void moveTo(double x, double y, bool redraw = false)
        {
            double dx = x - this.x, dy = y - this.y;
            this.x = x;
            this.y = y;
            foreach (TSNodeLabel l in labelList) { l.x += dx; l.y += dy; }
        }

        public void resize(double width, double height, bool redraw = false)
        {
            this.width = Math.Max(0, width);
            this.height = Math.Max(0, height);
            foreach (TSNodeLabel l in labelList) LayoutLabel(l);
        }

        /// <summary>The node's box; with includeLabels its labels' boxes too.</summary>
        public TSRect getBoundingRect(bool includeLabels = false)
        {
            var r = new TSRect(x - width / 2, y + height / 2, x + width / 2, y - height / 2);
            if (includeLabels) foreach (TSNodeLabel l in labelList) r.createUnion(l.getBoundingRect(false));
            return r;
        }

        public TSNodeLabel addLabel(string name = "")
        {
            var l = new TSNodeLabel(this) { name = name ?? "" };
            labelList.append(l);
            LayoutLabel(l);
            return l;
        }

        public void removeLabel(TSNodeLabel label) => labelList.remove(label);

        /// <summary>Places the label by its region: above, below, beside or on the node.</summary>
        public void layoutLabel(TSNodeLabel label, TSLabelLayoutQuality quality, int maxIterations) => LayoutLabel(label);

        public void layoutLabelsInList(TSDList labels, TSLabelLayoutQuality quality, int maxIterations)
        {
            foreach (var o in labels) if (o is TSNodeLabel l) LayoutLabel(l);
        }

        internal void LayoutLabel(TSNodeLabel l)
        {
            int i = labelList.Items.IndexOf(l);
            double stack = Math.Max(0, i) * l.height;
            switch (l.region)
            {
                case TSLabelRegion.lrNorth: l.x = x; l.y = y + height / 2 + l.height / 2 + stack; break;
                case TSLabelRegion.lrSouth: l.x = x; l.y = y - height / 2 - l.height / 2 - stack; break;
                case TSLabelRegion.lrEast: l.x = x + width / 2 + l.width / 2; l.y = y - stack; break;
                case TSLabelRegion.lrWest: l.x = x - width / 2 - l.width / 2; l.y = y - stack; break;
                default: l.x = x; l.y = y - stack; break;
            }
        }

        /// <summary>Shows a fold node as one node again; false when it is no fold node or already collapsed.</summary>
        public bool collapse()
        {
            if (foldGraph == null || !expanded) return false;
            expanded = false;
            return true;
        }

        /// <summary>Shows the nodes of the fold graph inside this node, which grows to hold them.</summary>
        public bool expand(TSGraph graph)
        {
            if (foldGraph == null || graph != foldGraph) return false;
            expanded = true;
            var r = foldGraph.ContentBounds();
            if (r != null)
            {
                r = new TSRect(r.left - foldGraph.Margin(TSSide.sdLeft), r.top + foldGraph.Margin(TSSide.sdTop),
                               r.right + foldGraph.Margin(TSSide.sdRight), r.bottom - foldGraph.Margin(TSSide.sdBottom));
                x = r.x; y = r.y; width = r.width; height = r.height;
            }
            return true;
        }
    }

    /// <summary>A line from its source node to its target node through its bend points.</summary>
    public class TSEdge : TSGraphObject
    {
        private TSEdgeView _view = new TSEdgeView();

        internal TSEdge(TSDGraph owner, TSNode source, TSNode target)
        {
            Owner = owner;
            sourceNode = source;
            targetNode = target;
        }

        internal TSDGraph Owner { get; set; }
        public override bool isEdge => true;
        public TSNode sourceNode { get; internal set; }
        public TSNode targetNode { get; internal set; }
        public TSEdgeView view => _view;
        internal List<TSPoint> Bends { get; } = new List<TSPoint>();

        public void attachView(TSEdgeView view, bool keep = true) => _view = view ?? new TSEdgeView();

        /// <summary>The route: source centre, bends, target centre.</summary>
        public TSDList buildPointList()
        {
            var l = new TSDList();
            l.append(new TSPoint(sourceNode.x, sourceNode.y));
            foreach (var b in Bends) l.append(new TSPoint(b.x, b.y));
            l.append(new TSPoint(targetNode.x, targetNode.y));
            return l;
        }

        /// <summary>Replaces the bends with the points of the list.</summary>
        public void reroute(TSDList points, bool redraw = false)
        {
            Bends.Clear();
            foreach (var o in points) if (o is TSPoint p) Bends.Add(new TSPoint(p.x, p.y));
        }

        /// <summary>True when a segment of the route passes through the rectangle.</summary>
        public bool intersectsRect(TSRect rect, object drawingLayerInfo = null)
        {
            var pts = buildPointList().Items.Cast<TSPoint>().ToList();
            for (int i = 0; i + 1 < pts.Count; i++)
                if (Geometry.SegmentHitsRect(pts[i].x, pts[i].y, pts[i + 1].x, pts[i + 1].y, rect)) return true;
            return false;
        }
    }

    /// <summary>A text box placed by its centre.</summary>
    public abstract class TSLabel : TSGraphObject
    {
        public override bool isLabel => true;
        public string name { get; set; } = "";
        public double x { get; set; }
        public double y { get; set; }
        private double _width = 100, _height = 20;

        /// <summary>The label's size: set by resize when its view's fit mode is user defined, else fitted to its name and font.</summary>
        public double width
        {
            get => view.fitToNameMode == TSNameFitMode.nfmUserDefined ? _width : (double)view.Font.Size * (0.6 * Math.Max(1, name.Length) + 0.4);
            set => _width = value;
        }

        public double height
        {
            get => view.fitToNameMode == TSNameFitMode.nfmUserDefined ? _height : (double)view.Font.Size * 1.4;
            set => _height = value;
        }

        public TSLabelView view { get; } = new TSLabelView();
        public bool visible { get; set; } = true;

        public TSRect getBoundingRect(bool includeAll = false) => new TSRect(x - width / 2, y + height / 2, x + width / 2, y - height / 2);

        public void moveTo(double x, double y, bool redraw = false) { this.x = x; this.y = y; }
        public void move(double dx, double dy, bool redraw = false) { x += dx; y += dy; }
        public void resize(double width, double height, bool redraw = false) { this.width = width; this.height = height; }
    }

    /// <summary>A label that belongs to a node and moves with it.</summary>
    public class TSNodeLabel : TSLabel
    {
        private TSLabelRegion _region = TSLabelRegion.lrSouth;

        internal TSNodeLabel(TSNode owner)
        {
            ownerNode = owner;
            view.Changed = () => ownerNode.LayoutLabel(this);
        }

        public override bool isNodeLabel => true;
        public TSNode ownerNode { get; }
        public TSLabelOrientation orientation { get; set; }
        public TSLabelRegion region { get => _region; set { _region = value; ownerNode.LayoutLabel(this); } }
    }

    /// <summary>A free label in a graph.</summary>
    public class TSGraphLabel : TSLabel
    {
        internal TSGraphLabel(TSDGraph owner) { Owner = owner; }
        internal TSDGraph Owner { get; set; }
    }

    public class TSTailor
    {
        public short allowedLabelOverlapPerMil { get; set; }
    }

    /// <summary>A graph: its nodes, edges and free labels.</summary>
    public class TSDGraph : TSGraphObject
    {
        internal readonly List<TSNode> Nodes = new List<TSNode>();
        internal readonly List<TSEdge> Edges = new List<TSEdge>();
        internal readonly List<TSGraphLabel> Labels = new List<TSGraphLabel>();
        private readonly Dictionary<TSSide, double> _margins = new Dictionary<TSSide, double>();

        public override bool isGraph => true;
        public string name { get; set; } = "";
        public TSLayoutStyle layoutStyle { get; set; }
        public TSTailor tailor { get; } = new TSTailor();

        /// <summary>The fold node that holds this graph, if it is a fold graph.</summary>
        internal TSNode FoldNode { get; set; }
        internal TSDGraph Root => FoldNode == null ? this : FoldNode.Owner.Root;

        public TSNode addNode()
        {
            var n = new TSNode(this);
            Nodes.Add(n);
            return n;
        }

        public TSEdge addEdge(TSNode source, TSNode target)
        {
            var e = new TSEdge(this, source, target);
            Edges.Add(e);
            return e;
        }

        public TSGraphLabel addLabel(string name = "")
        {
            var l = new TSGraphLabel(this) { name = name ?? "" };
            Labels.Add(l);
            return l;
        }

        public void removeNode(TSNode node)
        {
            if (node == null || node.Owner == null) return;
            var g = node.Owner;
            g.Nodes.Remove(node);
            foreach (var e in Root.AllEdges().Where(e => e.sourceNode == node || e.targetNode == node).ToList()) e.Owner.Edges.Remove(e);
            if (node.foldGraph != null)
                foreach (var n in node.foldGraph.Nodes.ToList()) node.foldGraph.removeNode(n);
            node.Owner = null;
        }

        public void removeEdge(TSEdge edge) => edge?.Owner?.Edges.Remove(edge);
        public void removeLabel(TSGraphLabel label) => label?.Owner?.Labels.Remove(label);

        public void emptyTopology()
        {
            Nodes.Clear();
            Edges.Clear();
            Labels.Clear();
        }

        public void setMarginSpacing(TSSide side, bool constant, double spacing) { if (constant) _margins[side] = spacing; }
        public void setNestedViewSpacing(TSSide side, bool constant, double spacing) { if (constant) _margins[side] = Margin(side) + spacing; }
        internal double Margin(TSSide side) => _margins.TryGetValue(side, out var v) ? v : 0;

        /// <summary>Every edge of this graph and of the fold graphs within it.</summary>
        internal IEnumerable<TSEdge> AllEdges()
        {
            foreach (var e in Edges) yield return e;
            foreach (var n in Nodes)
                if (n.foldGraph != null)
                    foreach (var e in n.foldGraph.AllEdges()) yield return e;
        }

        /// <summary>The box around the visible nodes and labels, or null when there are none.</summary>
        internal TSRect ContentBounds()
        {
            TSRect r = null;
            foreach (var n in Nodes.Where(n => n.visible))
            {
                var b = n.getBoundingRect(true);
                if (r == null) r = b; else r.createUnion(b);
            }
            foreach (var l in Labels.Where(l => l.visible))
            {
                var b = l.getBoundingRect(false);
                if (r == null) r = b; else r.createUnion(b);
            }
            return r;
        }
    }

    public class TSGraph : TSDGraph
    {
        /// <summary>Moves the listed nodes into the fold graph of a new node placed at their centre.</summary>
        public TSNode fold(TSDList nodes, bool redraw, object nodeView, object edgeView, bool keepEdges)
        {
            var fold = addNode();
            fold.foldGraph = new TSGraph { FoldNode = fold };
            TSRect r = null;
            foreach (var o in nodes)
            {
                if (!(o is TSNode n) || n.Owner == null) continue;
                var b = n.getBoundingRect(false);
                if (r == null) r = b; else r.createUnion(b);
                n.Owner.Nodes.Remove(n);
                n.Owner = fold.foldGraph;
                fold.foldGraph.Nodes.Add(n);
            }
            if (r != null) { fold.x = r.x; fold.y = r.y; }
            return fold;
        }

        /// <summary>Moves the nodes of a fold node back into this graph and removes the fold node.</summary>
        public void unfold(TSNode foldNode, object nodeView, object edgeView, bool redraw)
        {
            if (foldNode?.foldGraph == null) return;
            foreach (var n in foldNode.foldGraph.Nodes.ToList())
            {
                n.Owner = this;
                Nodes.Add(n);
            }
            foreach (var e in foldNode.foldGraph.Edges) { e.Owner = this; Edges.Add(e); }
            foreach (var l in foldNode.foldGraph.Labels) { l.Owner = this; Labels.Add(l); }
            foldNode.foldGraph.Nodes.Clear();
            foldNode.foldGraph.Edges.Clear();
            foldNode.foldGraph.Labels.Clear();
            foldNode.foldGraph = null;
            removeNode(foldNode);
        }

        /// <summary>Lays out the visible nodes: on a circle, on a grid, or in layers from sources down (flowchart).</summary>
        public void layout(TSLayoutStyle style, bool incremental = false)
        {
            layoutStyle = style;
            var nodes = Nodes.Where(n => n.visible).ToList();
            if (nodes.Count == 0 || style == TSLayoutStyle.slsUserDefined) return;
            double size = nodes.Max(n => Math.Max(n.getBoundingRect(true).width, n.getBoundingRect(true).height));
            double gap = size * 1.5;
            switch (style)
            {
                case TSLayoutStyle.slsCircular:
                    double radius = nodes.Count == 1 ? 0 : gap * nodes.Count / (2 * Math.PI);
                    for (int i = 0; i < nodes.Count; i++)
                    {
                        double a = 2 * Math.PI * i / nodes.Count;
                        nodes[i].moveTo(radius * Math.Cos(a), radius * Math.Sin(a));
                    }
                    break;
                case TSLayoutStyle.tslOrthogonal:
                    int cols = (int)Math.Ceiling(Math.Sqrt(nodes.Count));
                    for (int i = 0; i < nodes.Count; i++) nodes[i].moveTo((i % cols) * gap, -(i / cols) * gap);
                    break;
                case TSLayoutStyle.GS_FLOWCHART:
                    var level = nodes.ToDictionary(n => n, n => 0);
                    var edges = Edges.Where(e => level.ContainsKey(e.sourceNode) && level.ContainsKey(e.targetNode) && e.sourceNode != e.targetNode).ToList();
                    for (int pass = 0; pass < nodes.Count; pass++)
                    {
                        bool changed = false;
                        foreach (var e in edges)
                            if (level[e.targetNode] < level[e.sourceNode] + 1 && level[e.sourceNode] + 1 < nodes.Count)
                            { level[e.targetNode] = level[e.sourceNode] + 1; changed = true; }
                        if (!changed) break;
                    }
                    foreach (var grp in nodes.GroupBy(n => level[n]))
                    {
                        int i = 0;
                        foreach (var n in grp) n.moveTo(i++ * gap, -grp.Key * gap);
                    }
                    break;
            }
            foreach (var e in Edges) e.Bends.Clear();
        }
    }

    /// <summary>Holds the graphs of an editor; the first one added is the main display graph.</summary>
    public class TSGraphManager
    {
        private readonly List<TSGraph> _graphs = new List<TSGraph>();

        public TSGraph mainDisplayGraph { get; set; }
        public TSGraph selectedGraph { get; set; }
        public TSPrintHelper printHelper { get; } = new TSPrintHelper();

        public TSGraph addGraph(TSLayoutStyle style, bool redraw)
        {
            var g = new TSGraph { layoutStyle = style };
            _graphs.Add(g);
            if (mainDisplayGraph == null) mainDisplayGraph = g;
            if (selectedGraph == null) selectedGraph = g;
            return g;
        }
    }

    /// <summary>Print settings of a graph manager.</summary>
    public class TSPrintHelper
    {
        public string caption { get; set; } = "";
        public bool printCurrentWindow { get; set; }
        public bool printBorder { get; set; } = true;
        public double borderWidth { get; set; } = 1;
        public int borderColor { get; set; }
        public bool printCropMarks { get; set; } = true;
    }

    internal static class Geometry
    {
        /// <summary>True when the segment from (x1,y1) to (x2,y2) touches the rectangle.</summary>
        internal static bool SegmentHitsRect(double x1, double y1, double x2, double y2, TSRect r)
        {
            if (r.contains(x1, y1) || r.contains(x2, y2)) return true;
            int steps = 32;
            for (int i = 1; i < steps; i++)
            {
                double t = (double)i / steps;
                if (r.contains(x1 + (x2 - x1) * t, y1 + (y2 - y1) * t)) return true;
            }
            return false;
        }
    }
}
