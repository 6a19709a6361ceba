// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto): a layer or standalone table copied by ObjectCopy (as the scenario maps' copies are) is one of its own; a map's
// layers asked for by ILayerExtensions' id are all layers (the parts look layers up by ID so); a
// plain working replacement written from the callers, not the real library.
using System;
using System.Reflection;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;

namespace ESRI.ArcGIS.Carto
{
    [Guid("BB6A78CA-9C28-4F75-899F-DFF65174082C")]
    public partial interface ILayerExtensions
    {
    }

    public abstract partial class LayerBase : IClone
    {
        /// <summary>
        /// A new layer with this one's settings (data, name, definition query, renderer, …), copies
        /// of its extensions and, for a group, copies of its layers; no selection.
        /// </summary>
        public IClone Clone()
        {
            LayerBase copy = (LayerBase)Activator.CreateInstance(GetType());
            for (Type t = GetType(); t != typeof(object); t = t.BaseType)
                foreach (FieldInfo f in t.GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly))
                    if (!f.IsInitOnly && !typeof(ISelectionSet).IsAssignableFrom(f.FieldType))
                        f.SetValue(copy, f.GetValue(this));
            IObjectCopy objCopy = new ObjectCopyClass();
            for (int i = 0; i < ExtensionCount; i++)
                copy.AddExtension(objCopy.Copy(get_Extension(i)));
            ICompositeLayer group = this as ICompositeLayer;
            if (group != null && copy is IGroupLayer)
                for (int i = 0; i < group.Count; i++)
                    ((IGroupLayer)copy).Add((ILayer)objCopy.Copy(group.get_Layer(i)));
            return copy;
        }

        public void Assign(IClone src) { throw new NotSupportedException(); }
        public bool IsEqual(IClone other) { return ReferenceEquals(this, other); }
        public bool IsIdentical(IClone other) { return ReferenceEquals(this, other); }
    }

    public partial class StandaloneTableClass : IClone
    {
        /// <summary>A new table entry on the same table, with this one's name, definition query and display field; no selection.</summary>
        public IClone Clone()
        {
            return new StandaloneTableClass { Table = _table, Name = Name, DefinitionExpression = DefinitionExpression, DisplayField = DisplayField };
        }

        public void Assign(IClone src) { throw new NotSupportedException(); }
        public bool IsEqual(IClone other) { return ReferenceEquals(this, other); }
        public bool IsIdentical(IClone other) { return ReferenceEquals(this, other); }
    }
}
