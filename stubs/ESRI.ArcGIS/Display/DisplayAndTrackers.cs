// Stand-in for the ArcObjects API (ESRI.ArcGIS.Display): the display a map is drawn on (the screen display is one)
// and the style gallery interface, with the members 015's scenario comparison uses. Written from the callers, not
// the real library.
namespace ESRI.ArcGIS.Display
{
    public partial interface IDisplay
    {
        IDisplayTransformation DisplayTransformation { get; set; }
    }

    public partial interface IScreenDisplay : IDisplay
    {
    }

    public partial interface IStyleGallery
    {
    }
}

namespace ESRI.ArcGIS.Display
{
    using ESRI.ArcGIS.esriSystem;
    using ESRI.ArcGIS.Geometry;

    public enum esriDisplayTransformationEnum
    {
        esriTransformPosition = 1,
        esriTransformSize = 2,
        esriTransformToDevice = 4,
        esriTransformToMap = 8
    }

    public partial interface IDisplay
    {
        /// <summary>The device context drawn on: 0 here, there is no Windows device context.</summary>
        int hDC { get; }
    }

    public partial interface IDisplayTransformation
    {
        void TransformRect(IEnvelope mapRect, ref tagRECT deviceRect, int options);
    }

    public partial class DisplayTransformationClass
    {
        /// <summary>A map rectangle to device pixels (esriTransformToDevice), or back (esriTransformToMap).</summary>
        public void TransformRect(IEnvelope mapRect, ref tagRECT deviceRect, int options)
        {
            if ((options & (int)esriDisplayTransformationEnum.esriTransformToMap) != 0)
            {
                IPoint a = ToMapPoint(deviceRect.left, deviceRect.bottom), b = ToMapPoint(deviceRect.right, deviceRect.top);
                mapRect.PutCoords(a.X, a.Y, b.X, b.Y);
                return;
            }
            int x1, y1, x2, y2;
            FromMapPoint(new PointClass { X = mapRect.XMin, Y = mapRect.YMax }, out x1, out y1);
            FromMapPoint(new PointClass { X = mapRect.XMax, Y = mapRect.YMin }, out x2, out y2);
            deviceRect.left = x1; deviceRect.top = y1; deviceRect.right = x2; deviceRect.bottom = y2;
        }
    }

    /// <summary>The outline and handles drawn round a selected element.</summary>
    public partial interface ISelectionTracker
    {
        IDisplay Display { get; set; }
        IGeometry Geometry { get; set; }
        bool Locked { get; set; }
        bool ShowHandles { get; set; }
    }

    public partial class PolygonTrackerClass : ISelectionTracker
    {
        public IDisplay Display { get; set; }
        public IGeometry Geometry { get; set; }
        public bool Locked { get; set; }
        public bool ShowHandles { get; set; }
    }

    public partial class PolygonTracker : PolygonTrackerClass { }

    /// <summary>The rubber band of a new rectangle: started at a point, moved, stopped to give the envelope.</summary>
    public partial interface INewEnvelopeFeedback
    {
        IDisplay Display { get; set; }
        void Start(IPoint point);
        void MoveTo(IPoint point);
        IEnvelope Stop();
    }

    public partial class NewEnvelopeFeedbackClass : INewEnvelopeFeedback
    {
        private IPoint _start, _end;
        public IDisplay Display { get; set; }
        public void Start(IPoint point) { _start = point; _end = point; }
        public void MoveTo(IPoint point) { _end = point; }

        public IEnvelope Stop()
        {
            EnvelopeClass e = new EnvelopeClass();
            if (_start != null) e.PutCoords(System.Math.Min(_start.X, _end.X), System.Math.Min(_start.Y, _end.Y), System.Math.Max(_start.X, _end.X), System.Math.Max(_start.Y, _end.Y));
            return e;
        }
    }

    public partial class NewEnvelopeFeedback : NewEnvelopeFeedbackClass { }
}
