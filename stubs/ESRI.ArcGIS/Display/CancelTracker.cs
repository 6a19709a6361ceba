// Stand-in for the ArcObjects API (ESRI.ArcGIS.Display.CancelTracker): a cancel flag that a progress
// dialog's Cancel button sets; Continue pumps the window messages so the click can arrive.
using ESRI.ArcGIS.esriSystem;

namespace ESRI.ArcGIS.Display
{
    public partial class CancelTrackerClass : ITrackCancel
    {
        private bool _cancelled;

        public bool CancelOnClick { get; set; }
        public bool CancelOnKeyPress { get; set; }
        public int CheckTime { get; set; }
        public IProgressor Progressor { get; set; }

        public void Cancel() { _cancelled = true; }

        public bool Continue()
        {
            System.Windows.Forms.Application.DoEvents();
            return !_cancelled;
        }

        public void Reset() { _cancelled = false; }
    }

    public partial class CancelTracker : CancelTrackerClass { }
}

namespace ESRI.ArcGIS.esriSystem
{
    public partial interface ITrackCancel2 : ITrackCancel
    {
        void TrackMouseMove(bool track);
    }
}

namespace ESRI.ArcGIS.Display
{
    using ESRI.ArcGIS.esriSystem;

    public partial class CancelTrackerClass : ITrackCancel2
    {
        public void TrackMouseMove(bool track) { }
    }
}
