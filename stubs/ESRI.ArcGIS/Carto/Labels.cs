// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto): feature layers' label (annotation) properties, selectability
// and selection-changed event, selection layers by IFeatureLayerDefinition, row selection and the map's area of
// interest, with the members part 026 (Hazus risk assessment) calls for its area-of-interest map. Written from the
// callers, not the real library. Labels are kept as settings; the stand-in's map drawing does not place them.
using System;
using System.Collections.Generic;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Carto
{
    public enum esriBasicOverposterWeight { esriNoWeight = 0, esriLowWeight = 1, esriMediumWeight = 2, esriHighWeight = 3 }

    public partial interface IAnnotateLayerProperties
    {
        IFeatureLayer FeatureLayer { get; set; }
    }

    public partial interface IBasicOverposterLayerProperties
    {
        esriBasicOverposterWeight FeatureWeight { get; set; }
    }

    public partial interface IOverposterLayerProperties2
    {
        bool PlaceLabels { get; set; }
        bool IsBarrier { get; set; }
    }

    public partial interface ILabelEngineLayerProperties2
    {
        string Expression { get; set; }
        ITextSymbol Symbol { get; set; }
        IBasicOverposterLayerProperties BasicOverposterLayerProperties { get; set; }
        object OverposterLayerProperties { get; set; }
    }

    public partial class LabelEngineLayerPropertiesClass : IAnnotateLayerProperties, ILabelEngineLayerProperties2, IBasicOverposterLayerProperties, IOverposterLayerProperties2
    {
        public LabelEngineLayerPropertiesClass()
        {
            Expression = "";
            Symbol = new TextSymbolClass();
            // Both overposter property sets point at this same object, so FeatureWeight,
            // PlaceLabels and IsBarrier set through either one are read back from it. ArcObjects
            // keeps these settings on separate overposter property objects.
            BasicOverposterLayerProperties = this;
            OverposterLayerProperties = this;
            PlaceLabels = true;
        }

        public IFeatureLayer FeatureLayer { get; set; }
        public string Expression { get; set; }
        public ITextSymbol Symbol { get; set; }
        public IBasicOverposterLayerProperties BasicOverposterLayerProperties { get; set; }
        public object OverposterLayerProperties { get; set; }
        public esriBasicOverposterWeight FeatureWeight { get; set; }
        public bool PlaceLabels { get; set; }
        public bool IsBarrier { get; set; }
    }

    public partial interface IAnnotateLayerPropertiesCollection
    {
        int Count { get; }
        void Add(IAnnotateLayerProperties item);
        void Clear();
        void QueryItem(int index, out IAnnotateLayerProperties item, out IElementCollection placedElements, out IElementCollection unplacedElements);
    }

    public partial class AnnotateLayerPropertiesCollectionClass : IAnnotateLayerPropertiesCollection
    {
        private readonly List<IAnnotateLayerProperties> _items = new List<IAnnotateLayerProperties>();
        public int Count { get { return _items.Count; } }
        public void Add(IAnnotateLayerProperties item) { _items.Add(item); }
        public void Clear() { _items.Clear(); }

        /// <summary>The label class at index; no labels are placed by the stand-in, so both element collections are null.</summary>
        public void QueryItem(int index, out IAnnotateLayerProperties item, out IElementCollection placedElements, out IElementCollection unplacedElements)
        {
            item = _items[index];
            placedElements = null;
            unplacedElements = null;
        }
    }

    public partial interface IGeoFeatureLayer
    {
        IAnnotateLayerPropertiesCollection AnnotationProperties { get; }
        bool DisplayAnnotation { get; set; }
    }

    public partial interface IFeatureLayer
    {
        bool Selectable { get; set; }
    }

    public partial interface IFeatureLayerDefinition
    {
        IFeatureLayer CreateSelectionLayer(string layerName, bool useCurrentSelection, string joinTableNames, string expression);
    }

    public delegate void IFeatureLayerSelectionEvents_FeatureLayerSelectionChangedEventHandler();

    public partial interface IFeatureLayerSelectionEvents_Event
    {
        event IFeatureLayerSelectionEvents_FeatureLayerSelectionChangedEventHandler FeatureLayerSelectionChanged;
    }

    public partial interface ITableSelection
    {
        void SelectRows(IQueryFilter filter, esriSelectionResultEnum method, bool justOne);
    }

    public partial class FeatureLayerClass : IFeatureLayerDefinition, IFeatureLayerSelectionEvents_Event
    {
        private IAnnotateLayerPropertiesCollection _annotation;
        private bool _selectable = true;

        /// <summary>One default label class, as a new layer has.</summary>
        public IAnnotateLayerPropertiesCollection AnnotationProperties
        {
            get
            {
                if (_annotation == null)
                {
                    _annotation = new AnnotateLayerPropertiesCollectionClass();
                    _annotation.Add(new LabelEngineLayerPropertiesClass { FeatureLayer = this });
                }
                return _annotation;
            }
        }

        public bool DisplayAnnotation { get; set; }
        public bool Selectable { get { return _selectable; } set { _selectable = value; } }

        public event IFeatureLayerSelectionEvents_FeatureLayerSelectionChangedEventHandler FeatureLayerSelectionChanged;

        /// <summary>Selects the rows as SelectFeatures does (which tells the listeners, as a new selection set does).</summary>
        public void SelectRows(IQueryFilter filter, esriSelectionResultEnum method, bool justOne)
        {
            SelectFeatures(filter, method, justOne);
        }
    }

    public partial class StandaloneTableClass
    {
        /// <summary>Selects the table's rows that the filter finds (a new selection, or combined as SelectFeatures does).</summary>
        public void SelectRows(IQueryFilter filter, esriSelectionResultEnum method, bool justOne)
        {
            ISelectionSet found = Table.Select(filter, esriSelectionType.esriSelectionTypeIDSet,
                justOne ? esriSelectionOption.esriSelectionOptionOnlyOne : esriSelectionOption.esriSelectionOptionNormal, null);
            if (method == esriSelectionResultEnum.esriSelectionResultNew || SelectionSet == null) { SelectionSet = found; return; }
            ISelectionSet result;
            ((ISelectionSet2)SelectionSet).Combine(found, method == esriSelectionResultEnum.esriSelectionResultAdd ? esriSetOperation.esriSetUnion
                : method == esriSelectionResultEnum.esriSelectionResultSubtract ? esriSetOperation.esriSetDifference
                : method == esriSelectionResultEnum.esriSelectionResultAnd ? esriSetOperation.esriSetIntersection : esriSetOperation.esriSetSymDifference, out result);
            SelectionSet = result;
        }
    }

    public partial interface IMap
    {
        IEnvelope AreaOfInterest { get; set; }
    }

    public partial class MapClass
    {
        private IEnvelope _areaOfInterest;

        /// <summary>The extent the map is drawn at in full; the layers' extent until set.</summary>
        public IEnvelope AreaOfInterest
        {
            get
            {
                if (_areaOfInterest != null) return _areaOfInterest;
                EnvelopeClass e = new EnvelopeClass();
                foreach (ILayer l in _layers) if (l.AreaOfInterest != null && !l.AreaOfInterest.IsEmpty) e.Union(l.AreaOfInterest);
                return e;
            }
            set { _areaOfInterest = value; }
        }
    }
}
