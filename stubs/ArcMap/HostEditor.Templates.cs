// Stand-in for the ArcMap host program: the editor's feature templates. Templates added through the editor go into
// their layer's template manager (a layer extension) and are announced (IEditEvents5); removing, changing and
// picking one in the Create Features window are announced too. Also the editor's selection (the selected features
// of the edit map's feature layers) and its search shape (the point's surroundings within 3 map units).
using System.Collections.Generic;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

namespace ArcMap
{
    internal sealed partial class HostEditor : IEditEvents5_Event
    {
        public event IEditEvents5_OnTemplatesAddedEventHandler OnTemplatesAdded;
        public event IEditEvents5_OnTemplatesRemovedEventHandler OnTemplatesRemoved;
        public event IEditEvents5_OnTemplateModifiedEventHandler OnTemplateModified;
        public event IEditEvents5_OnCurrentTemplateChangedEventHandler OnCurrentTemplateChanged;

        public void AddTemplates(IArray templates)
        {
            for (int i = 0; i < templates.Count; i++)
            {
                IEditTemplate t = (IEditTemplate)templates.get_Element(i);
                EditTemplateManagerClass.Of(t.Layer, true).Add(t);
            }
            if (OnTemplatesAdded != null) OnTemplatesAdded(templates);
        }

        public void RemoveTemplate(IEditTemplate template)
        {
            IEditTemplateManager mgr = EditTemplateManagerClass.Of(template.Layer, false);
            if (mgr != null) mgr.Remove(template);
            if (CurrentTemplate == template) CurrentTemplate = null;
            IArray removed = new ArrayClass();
            removed.Add(template);
            if (OnTemplatesRemoved != null) OnTemplatesRemoved(removed);
        }

        public void TemplateModified(IEditTemplate template)
        {
            if (OnTemplateModified != null) OnTemplateModified(template);
        }

        /// <summary>The user picks a template in the Create Features window.</summary>
        internal void ChooseTemplate(IEditTemplate template)
        {
            CurrentTemplate = template;
            SetCurrentLayer(template == null ? null : template.Layer as IFeatureLayer, 0);
            if (OnCurrentTemplateChanged != null) OnCurrentTemplateChanged(template);
        }

        public IEnumFeature EditSelection
        {
            get
            {
                List<IFeature> features = new List<IFeature>();
                if (_workspace != null)
                    foreach (ILayer layer in MapSupport.Layers(Map))
                    {
                        IFeatureSelection sel = layer as IFeatureSelection;
                        if (sel == null || sel.SelectionSet == null) continue;
                        ICursor cursor;
                        sel.SelectionSet.Search(null, false, out cursor);
                        for (IRow row = cursor.NextRow(); row != null; row = cursor.NextRow()) features.Add((IFeature)row);
                    }
                return new FeatureList(features);
            }
        }

        public IGeometry CreateSearchShape(IPoint point)
        {
            return ((ITopologicalOperator)point).Buffer(3);
        }

        private sealed class FeatureList : IEnumFeature
        {
            private readonly List<IFeature> _features;
            private int _next;
            public FeatureList(List<IFeature> features) { _features = features; }
            public IFeature Next() { return _next < _features.Count ? _features[_next++] : null; }
            public void Reset() { _next = 0; }
        }
    }
}
