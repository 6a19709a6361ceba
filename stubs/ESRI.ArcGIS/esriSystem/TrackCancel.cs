// Stand-in for the ArcObjects API (ESRI.ArcGIS.esriSystem): progress and cancel-tracking interfaces,
// written from the callers; a plain working replacement, not the real library.
namespace ESRI.ArcGIS.esriSystem
{
    public partial interface IProgressor
    {
        string Message { get; set; }
        void Show();
        void Hide();
        void Step();
    }

    public partial interface IStepProgressor : IProgressor
    {
        int MinRange { get; set; }
        int MaxRange { get; set; }
        int Position { get; set; }
        int StepValue { get; set; }
        int OffsetPosition(int offsetValue);
    }

    public partial interface ITrackCancel
    {
        bool CancelOnClick { get; set; }
        bool CancelOnKeyPress { get; set; }
        int CheckTime { get; set; }
        IProgressor Progressor { get; set; }
        void Cancel();
        bool Continue();
        void Reset();
    }
}
