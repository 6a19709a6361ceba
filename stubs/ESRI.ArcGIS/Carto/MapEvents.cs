// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto): what part 015's data, alert and sketch jobs use beyond the
// others (the feature layer and standalone table as datasets are in LayersAsDatasets.cs); a plain working replacement
// written from the callers, not the real library.
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;

namespace ESRI.ArcGIS.Carto
{
    public delegate void IMapEvents_FeatureClassChangedEventHandler(IFeatureClass oldClass, IFeatureClass newClass);

    /// <summary>The map's events: a feature class of its layers was replaced (IMapAdmin2.FireChangeFeatureClass).</summary>
    public partial interface IMapEvents_Event
    {
        event IMapEvents_FeatureClassChangedEventHandler FeatureClassChanged;
    }

    public partial class MapClass : IMapEvents_Event
    {
        public event IMapEvents_FeatureClassChangedEventHandler FeatureClassChanged;
        private void RaiseFeatureClassChanged(IFeatureClass oldClass, IFeatureClass newClass)
        {
            if (FeatureClassChanged != null) FeatureClassChanged(oldClass, newClass);
        }
    }
}
