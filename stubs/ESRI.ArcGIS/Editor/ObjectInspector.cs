// Stand-in for the ArcObjects API (ESRI.ArcGIS.Editor): the object inspector types part 015's CVObjectInspector
// implements; a plain working replacement written from the callers, not the real library.
namespace ESRI.ArcGIS.Editor
{
    /// <summary>The rows the editor's attribute window hands an object inspector.</summary>
    public partial interface IEnumRow
    {
        ESRI.ArcGIS.Geodatabase.IRow Next();
        void Reset();
        int Count { get; }
    }

    /// <summary>A class extension's page of the editor's attribute window for the rows of its class.</summary>
    public partial interface IObjectInspector
    {
        int HWND { get; }
        void Inspect(IEnumRow objects, IEditor editor);
        void Clear();
        void Copy(ESRI.ArcGIS.Geodatabase.IRow srcRow);
    }
}
