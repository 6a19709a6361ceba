// Stand-in for the graph editor component's geometry and list types (the component can't be had
// here). Logical coordinates have y growing upwards: a rectangle's top is its larger y.
using System;
using System.Collections;
using System.Collections.Generic;

namespace TomSawyer
{
    public class TSPoint
    {
        public TSPoint() { }
        public TSPoint(double x, double y) { this.x = x; this.y = y; }
        public double x { get; set; }
        public double y { get; set; }
    }

    /// <summary>A rectangle from left to right and bottom to top; x, y are its centre.</summary>
    public class TSRect
    {
        public TSRect() { }

        public TSRect(double left, double top, double right, double bottom)
        {
            this.left = Math.Min(left, right);
            this.right = Math.Max(left, right);
            this.top = Math.Max(top, bottom);
            this.bottom = Math.Min(top, bottom);
        }

        public double left { get; set; }
        public double right { get; set; }
        public double top { get; set; }
        public double bottom { get; set; }
        public double width => right - left;
        public double height => top - bottom;
        public double x => (left + right) / 2;
        public double y => (top + bottom) / 2;

        /// <summary>Grows this rectangle to hold the other one too.</summary>
        public void createUnion(TSRect other)
        {
            if (other == null) return;
            left = Math.Min(left, other.left);
            right = Math.Max(right, other.right);
            top = Math.Max(top, other.top);
            bottom = Math.Min(bottom, other.bottom);
        }

        public bool intersects(TSRect other) =>
            other != null && left <= other.right && other.left <= right && bottom <= other.top && other.bottom <= top;

        /// <summary>True when this rectangle holds the other one whole.</summary>
        public bool encloses(TSRect other) =>
            other != null && left <= other.left && right >= other.right && bottom <= other.bottom && top >= other.top;

        /// <summary>True when this rectangle lies whole inside the other one.</summary>
        public bool within(TSRect other) => other != null && other.encloses(this);

        /// <summary>True when the point lies inside this rectangle.</summary>
        public bool within(double px, double py) => contains(px, py);

        public bool contains(double px, double py) => px >= left && px <= right && py >= bottom && py <= top;

        internal TSRect Copy() => new TSRect(left, top, right, bottom);
    }

    /// <summary>An ordered list of graph objects (nodes, edges, labels or points).</summary>
    public class TSDList : IEnumerable
    {
        private readonly List<object> _items = new List<object>();

        public TSDList() { }
        internal TSDList(IEnumerable items) { foreach (var o in items) _items.Add(o); }

        public int length => _items.Count;

        public void append(object item, bool unique)
        {
            if (unique && _items.Contains(item)) return;
            _items.Add(item);
        }

        public void append(object item) => append(item, false);
        public object item(int index) => _items[index];
        public bool contains(object item) => _items.Contains(item);
        public void remove(object item) => _items.Remove(item);
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
        internal List<object> Items => _items;
    }

    /// <summary>The visible page of the editor in logical coordinates.</summary>
    public class TSRangeModel
    {
        private readonly TSTransform _t;
        internal TSRangeModel(TSTransform t) { _t = t; }
        public double xPageMin => _t.CenterX - _t.DeviceWidth / (2 * _t.Zoom);
        public double xPageMax => _t.CenterX + _t.DeviceWidth / (2 * _t.Zoom);
        public double yPageMin => _t.CenterY - _t.DeviceHeight / (2 * _t.Zoom);
        public double yPageMax => _t.CenterY + _t.DeviceHeight / (2 * _t.Zoom);
    }

    /// <summary>Maps logical coordinates (y up) to device pixels (y down): a zoom level (pixels per unit) and a page centre.</summary>
    public class TSTransform
    {
        internal double Zoom = 1.0;
        internal double CenterX, CenterY;
        internal int DeviceWidth = 1, DeviceHeight = 1;

        /// <summary>Logical width and height of the visible page.</summary>
        public double sourceExtentX => DeviceWidth / Zoom;
        public double sourceExtentY => DeviceHeight / Zoom;

        public int transformX(double x) => (int)Math.Round((x - CenterX) * Zoom + DeviceWidth / 2.0);
        public int transformY(double y) => (int)Math.Round((CenterY - y) * Zoom + DeviceHeight / 2.0);

        /// <summary>A device coordinate (x when isX, else y) as a logical one.</summary>
        public double inverseTransformPosition(int position, bool isX) =>
            isX ? CenterX + (position - DeviceWidth / 2.0) / Zoom : CenterY - (position - DeviceHeight / 2.0) / Zoom;

        public double inverseTransformPosition(double position, bool isX) => inverseTransformPosition((int)Math.Round(position), isX);
    }
}
