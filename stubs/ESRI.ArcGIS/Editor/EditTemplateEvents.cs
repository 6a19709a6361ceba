// Stand-in for the ArcObjects API (ESRI.ArcGIS.Editor): the editor's feature templates (added to and removed from
// their layers through the editor, which announces it), its selection and search shape. Plain interfaces with the
// members the parts use; a plain working replacement written from the callers, not the real library.
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Editor
{
    public partial interface IEditor
    {
        /// <summary>The features selected in the editable layers of the edit map.</summary>
        IEnumFeature EditSelection { get; }
        /// <summary>The area around a point within the editor's search tolerance.</summary>
        IGeometry CreateSearchShape(IPoint point);
    }

    public partial interface IEditor3
    {
        /// <summary>Adds the templates (an array of IEditTemplate) to their layers.</summary>
        void AddTemplates(IArray templates);
        void RemoveTemplate(IEditTemplate template);
        /// <summary>Tells the editor a template's name or default values changed.</summary>
        void TemplateModified(IEditTemplate template);
    }

    public delegate void IEditEvents5_OnTemplatesAddedEventHandler(IArray templates);
    public delegate void IEditEvents5_OnTemplatesRemovedEventHandler(IArray templates);
    public delegate void IEditEvents5_OnTemplateModifiedEventHandler(IEditTemplate template);
    public delegate void IEditEvents5_OnCurrentTemplateChangedEventHandler(IEditTemplate template);

    public partial interface IEditEvents5_Event
    {
        event IEditEvents5_OnTemplatesAddedEventHandler OnTemplatesAdded;
        event IEditEvents5_OnTemplatesRemovedEventHandler OnTemplatesRemoved;
        event IEditEvents5_OnTemplateModifiedEventHandler OnTemplateModified;
        event IEditEvents5_OnCurrentTemplateChangedEventHandler OnCurrentTemplateChanged;
    }
}
