// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto): feature (edit) templates. A template names a layer and the
// default values of the features made with it; a layer keeps its templates in a template manager held as one of
// its layer extensions; EditTemplateFactory makes a new template of a layer (the editor adds it to the layer).
// A plain working replacement written from the callers, not the real library.
using System;
using System.Collections.Generic;
using ESRI.ArcGIS.Geodatabase;

namespace ESRI.ArcGIS.Carto
{
    public partial interface IEditTemplate
    {
        string Name { get; set; }
        /// <summary>The template's default value of the field (null when it has none).</summary>
        object get_DefaultValue(string fieldName);
        /// <summary>The CLSID of the construction tool the template starts.</summary>
        Guid Tool { get; set; }
    }

    /// <summary>A layer's feature templates, in their order.</summary>
    public partial interface IEditTemplateManager
    {
        int Count { get; }
        IEditTemplate get_EditTemplate(int index);
        void Add(IEditTemplate template);
        void Remove(IEditTemplate template);
    }

    public partial interface IEditTemplateFactory
    {
        IEditTemplate Create(string name, ILayer layer);
    }

    public partial class EditTemplateFactoryClass : IEditTemplateFactory
    {
        public IEditTemplate Create(string name, ILayer layer) { return new EditTemplateClass { Name = name, Layer = layer }; }
    }

    public partial class EditTemplateFactory : EditTemplateFactoryClass { }

    /// <summary>A template: its name, layer, tool and default values by field name.</summary>
    public partial class EditTemplateClass : IEditTemplate
    {
        private readonly Dictionary<string, object> _defaults = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        public string Name { get; set; }
        public ILayer Layer { get; set; }
        public Guid Tool { get; set; }
        public object get_DefaultValue(string fieldName)
        {
            object value;
            return _defaults.TryGetValue(fieldName, out value) ? value : null;
        }
        public void SetDefaultValue(string fieldName, object value, bool stored) { _defaults[fieldName] = value; }

        public void SetDefaultValues(object feature)
        {
            IRow row = (IRow)feature;
            foreach (KeyValuePair<string, object> kv in _defaults)
            {
                int i = row.Fields.FindField(kv.Key);
                if (i >= 0 && kv.Value != null) row.set_Value(i, kv.Value);
            }
        }
    }

    /// <summary>The layer extension holding a layer's templates.</summary>
    public partial class EditTemplateManagerClass : IEditTemplateManager
    {
        private readonly List<IEditTemplate> _templates = new List<IEditTemplate>();

        public int Count { get { return _templates.Count; } }
        public IEditTemplate get_EditTemplate(int index) { return _templates[index]; }
        public void Add(IEditTemplate template) { if (!_templates.Contains(template)) _templates.Add(template); }
        public void Remove(IEditTemplate template) { _templates.Remove(template); }

        /// <summary>The template manager of the layer, made and added to its extensions when asked to.</summary>
        public static IEditTemplateManager Of(ILayer layer, bool create)
        {
            ILayerExtensions ext = layer as ILayerExtensions;
            if (ext == null) return null;
            for (int i = 0; i < ext.ExtensionCount; i++)
                if (ext.get_Extension(i) is IEditTemplateManager) return (IEditTemplateManager)ext.get_Extension(i);
            if (!create) return null;
            EditTemplateManagerClass mgr = new EditTemplateManagerClass();
            ext.AddExtension(mgr);
            return mgr;
        }
    }
}
