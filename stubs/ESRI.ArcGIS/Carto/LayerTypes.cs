// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto): the types part 004 uses, with the members
// its callers use; a plain working replacement written from the callers, not the real library.
using System;
using System.Collections.Generic;

namespace ESRI.ArcGIS.Carto
{
    public partial interface IIndexQuery2
    {
    }

    public partial interface ITableDefinition
    {
    }

    public partial interface IActiveViewEvents_Event
    {
    }

    public partial interface ILayer
    {
    }

    public partial class FeatureLayerClass
    {
    }

    public partial interface IGeoFeatureLayer
    {
    }

    public partial interface IDataLayer
    {
    }

    public partial interface IDataLayer2
    {
    }

    public partial interface ICompositeLayer
    {
    }

    public partial interface IGroupLayer
    {
    }

    public partial interface IEnumLayer
    {
        ILayer Next();
        void Reset();
    }

    public partial interface IStandaloneTable
    {
    }

    public partial class StandaloneTableClass
    {
    }

    public partial interface IStandaloneTableCollection
    {
    }

    public partial interface ITableCollection
    {
    }

    public partial interface ILayerExtensions
    {
    }

    public partial interface ILayerEffects
    {
    }

    public partial interface ILayerEffectDIM
    {
    }

    public partial interface ILayerFields
    {
    }

    public partial interface IFieldInfo
    {
    }

    public partial interface ITableFields
    {
    }

    public partial interface IFeatureSelection
    {
    }

    public partial interface ITableSelection
    {
    }

    public partial interface IFeatureRenderer
    {
    }

    public partial interface IFeatureIndex
    {
    }

    public partial interface IFeatureIndex2
    {
    }

    public partial class FeatureIndexClass
    {
    }

    public partial interface IFeatureLayerDefinition2
    {
    }

    public partial interface IRasterLayer
    {
    }

    public partial class RasterLayerClass
    {
    }

    public partial interface IRasterRenderer
    {
    }

    public partial interface IRasterCatalogLayer
    {
    }

    public partial interface ITinLayer
    {
    }

    public partial class TinLayerClass
    {
    }

    public partial interface ICadLayer
    {
    }

    public partial class CadLayerClass
    {
    }

    public partial interface ICadDrawingLayers
    {
    }

    public partial class CadFeatureLayerFactoryClass
    {
    }

    public partial interface ILayerFactory
    {
    }

    public partial interface ICoverageAnnotationLayer
    {
    }

    public partial interface IFDOGraphicsLayer
    {
    }

    public partial interface IGraphicsLayer
    {
    }

    public partial interface IMapServerLayer
    {
    }

    public partial interface IIMSMapLayer
    {
    }

    public partial interface IWMSMapLayer
    {
    }

    public partial interface IWMSGroupLayer
    {
    }

    public partial interface IWCSLayer
    {
    }

    public partial interface ISecureLayer2
    {
    }

    public partial interface IBasemapSubLayer
    {
    }

    public partial interface ITopologyLayer
    {
    }

    public partial interface IMapAdmin2
    {
    }

    public partial interface IAVObject
    {
    }

    public partial interface IAVObjectConverter
    {
    }

    public partial class AVObjectConverterClass
    {
    }
}
