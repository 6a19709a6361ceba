// Stand-in for the ArcObjects API (ESRI.ArcGIS.Framework): the property page a part adds to an element's properties
// sheet, and the sheet it sits on. Written from the callers, not the real library.
using ESRI.ArcGIS.esriSystem;

namespace ESRI.ArcGIS.Framework
{
    public partial interface IComPropertyPage
    {
        int Activate();
        bool Applies(ISet objects);
        void Apply();
        void Cancel();
        void Deactivate();
        int Height { get; }
        [System.Runtime.CompilerServices.IndexerName("HelpContextID")]
        int this[int controlID] { get; }
        string HelpFile { get; }
        void Hide();
        bool IsPageDirty { get; }
        IComPropertyPageSite PageSite { set; }
        int Priority { get; set; }
        void SetObjects(ISet objects);
        void Show();
        string Title { get; set; }
        int Width { get; }
    }

    public partial interface IComPropertyPageSite
    {
        void PageChanged();
    }
}

namespace ESRI.ArcGIS.Framework
{
    /// <summary>The properties sheet a page sits on: a page may bring another page to the front.</summary>
    public partial interface IComPropertySheet2
    {
        ESRI.ArcGIS.esriSystem.UID ActivePageUID { get; set; }
    }
}
