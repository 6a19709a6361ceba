// Stand-in for the ArcMap host program: the editor's Create Features window and sketch. The user picks a feature
// template (a layer of the edit session) and, if wanted, an edit task; finishing a sketch hands it to the task, or
// else creates a feature of the template's layer with the sketch's shape and the template's default values in one
// edit operation, the editor's OnCreateFeature raised for it as it is stored.
using System.Collections.Generic;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

namespace ArcMap
{
    internal sealed partial class HostEditor
    {
        /// <summary>The user picks the layer's feature template in the Create Features window.</summary>
        internal void ChooseTemplate(IFeatureLayer layer)
        {
            CurrentTemplate = new HostEditTemplate(layer);
            SetCurrentLayer(layer, 0);
        }

        /// <summary>The user picks an edit task; the task may refuse by putting the previous one back.</summary>
        internal void ChooseTask(IEditTask task)
        {
            IEditTask old = CurrentTask;
            CurrentTask = task;
            if (old != null && old != task) old.Deactivate();
            if (task != null) task.Activate(this, old);
        }

        /// <summary>The user finishes a sketch of the geometry.</summary>
        internal void FinishSketch(IGeometry geometry)
        {
            Geometry = geometry;
            if (CurrentTask != null) { CurrentTask.OnFinishSketch(); return; }
            if (CurrentTemplate == null) return;
            IFeatureClass fc = ((IFeatureLayer)CurrentTemplate.Layer).FeatureClass;
            StartOperation();
            try
            {
                IFeature feature = fc.CreateFeature();
                feature.Shape = geometry;
                CurrentTemplate.SetDefaultValues(feature);
                feature.Store();
                StopOperation("Create");
            }
            catch
            {
                AbortOperation();
                throw;
            }
        }

        /// <summary>A feature template: the layer and the default values of its new features.</summary>
        private sealed class HostEditTemplate : IEditTemplate
        {
            private readonly Dictionary<string, object> _defaults = new Dictionary<string, object>();

            public HostEditTemplate(ILayer layer) { Layer = layer; }
            public ILayer Layer { get; set; }
            public void SetDefaultValue(string fieldName, object value, bool stored) { _defaults[fieldName] = value; }

            public void SetDefaultValues(object feature)
            {
                IRow row = (IRow)feature;
                foreach (KeyValuePair<string, object> kv in _defaults)
                {
                    int i = row.Fields.FindField(kv.Key);
                    if (i >= 0) row.set_Value(i, kv.Value);
                }
            }

            public string Name { get; set; }
            public System.Guid Tool { get; set; }
            public object get_DefaultValue(string fieldName)
            {
                object value;
                return _defaults.TryGetValue(fieldName, out value) ? value : null;
            }
        }
    }
}
