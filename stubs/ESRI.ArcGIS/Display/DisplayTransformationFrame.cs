// Stand-in for ArcObjects (ESRI.ArcGIS.Display): the device frame of a map's display transformation, which
// the host's map view sets when it shows or sizes the map; ArcMap announces the visible bounds then.
using ESRI.ArcGIS.esriSystem;

namespace ESRI.ArcGIS.Display
{
    public partial interface IDisplayTransformation
    {
        tagRECT DeviceFrame { get; set; }
    }

    public partial class DisplayTransformationClass
    {
        /// <summary>Setting the frame (the view shown or sized) raises VisibleBoundsUpdated with sizeChanged set.</summary>
        public tagRECT DeviceFrame
        {
            get { return _frame; }
            set
            {
                _frame = value;
                if (VisibleBoundsUpdated != null) VisibleBoundsUpdated(this, true);
            }
        }
    }
}
