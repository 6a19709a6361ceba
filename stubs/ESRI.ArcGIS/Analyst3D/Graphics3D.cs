// Stand-in for the ArcObjects API (ESRI.ArcGIS.Analyst3D): the 3D types of ArcScene that 017 uses, kept as data.
// Nothing here is drawn in 3D: the host draws a scene as it draws a map.
using System;
using System.Collections.Generic;
using System.IO;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.esriSystem;

namespace ESRI.ArcGIS.Analyst3D
{
    public enum esriBaseOption { esriBaseOptionNone = 0, esriBaseOptionSurface = 1, esriBaseOptionShape = 2 }

    /// <summary>A layer's 3D properties (one of its extensions): base heights from a surface, extrusion, depth priority.</summary>
    public partial interface I3DProperties
    {
        esriBaseOption BaseOption { get; set; }
        IFunctionalSurface BaseSurface { get; set; }
        string ExtrusionExpressionString { get; set; }
        short DepthPriorityValue { get; set; }
        void Apply3DProperties(object owner);
    }

    public partial class Layer3DPropertiesClass : I3DProperties
    {
        public esriBaseOption BaseOption { get; set; }
        public IFunctionalSurface BaseSurface { get; set; }
        public string ExtrusionExpressionString { get; set; }
        public short DepthPriorityValue { get; set; }
        /// <summary>The properties are kept with the layer; nothing is drawn in 3D.</summary>
        public void Apply3DProperties(object owner) { }
    }

    /// <summary>A scene graphics layer: its elements are kept as data.</summary>
    public partial interface IGraphicsContainer3D
    {
        int ElementCount { get; }
        void AddElement(IElement element);
        void AddElements(IElementCollection elements);
        void DeleteElement(IElement element);
        void DeleteAllElements();
        IElement get_Element(int index);
    }

    public partial class GraphicsLayer3DClass : LayerBase, IGraphicsContainer3D
    {
        private readonly List<IElement> _elements = new List<IElement>();

        public GraphicsLayer3DClass() { AddExtension(new Layer3DPropertiesClass()); }

        public int ElementCount { get { return _elements.Count; } }
        public void AddElement(IElement element) { _elements.Add(element); }
        public void AddElements(IElementCollection elements)
        {
            for (int i = 0; i < elements.Count; i++)
            {
                IElement e;
                int key;
                elements.QueryItem(i, out e, out key);
                _elements.Add(e);
            }
        }
        public void DeleteElement(IElement element) { _elements.Remove(element); }
        public void DeleteAllElements() { _elements.Clear(); }
        public IElement get_Element(int index) { return _elements[index]; }
    }
    public partial class GraphicsLayer3D : GraphicsLayer3DClass { }

    public partial interface ICamera
    {
        IPoint Observer { get; set; }
        IPoint Target { get; set; }
    }

    public partial interface IMarker3DPlacement
    {
        double Size { get; set; }
        double Width { get; set; }
        double Depth { get; set; }
        double ZOffset { get; set; }
        bool MaintainAspectRatio { get; set; }
        esriUnits Units { get; set; }
        IColor Color { get; set; }
    }

    public partial interface ILine3DPlacement
    {
        esriUnits Units { get; set; }
    }

    public partial interface IMarker3DSymbol
    {
        IGeometry Shape { get; set; }
        object Thumbnail { get; set; }
    }

    public partial interface ICharacterMarker3DSymbol
    {
        object Font { get; set; }
        int CharacterIndex { get; set; }
    }

    /// <summary>The placement of a 3D marker, shared by the 3D marker symbols.</summary>
    public abstract partial class Marker3DPlacementBase : IMarker3DPlacement, IMarkerSymbol
    {
        public double Size { get; set; }
        public double Width { get; set; }
        public double Depth { get; set; }
        public double ZOffset { get; set; }
        public bool MaintainAspectRatio { get; set; }
        public esriUnits Units { get; set; }
        public IColor Color { get; set; }
    }

    public partial class Marker3DSymbolClass : Marker3DPlacementBase, IMarker3DSymbol
    {
        public IGeometry Shape { get; set; }
        public object Thumbnail { get; set; }
    }
    public partial class Marker3DSymbol : Marker3DSymbolClass { }

    public partial class CharacterMarker3DSymbolClass : Marker3DPlacementBase, ICharacterMarker3DSymbol
    {
        public object Font { get; set; }
        public int CharacterIndex { get; set; }
    }
    public partial class CharacterMarker3DSymbol : CharacterMarker3DSymbolClass { }

    /// <summary>A 3D model file read as a multipatch: the stand-in keeps the file it came from, it reads no model format.</summary>
    public partial interface IImport3DFile
    {
        void CreateFromFile(string path);
        IGeometry Geometry { get; }
    }

    public partial class Import3DFileClass : IImport3DFile
    {
        public IGeometry Geometry { get; private set; }

        public void CreateFromFile(string path)
        {
            if (!File.Exists(path)) throw new FileNotFoundException("The 3D model file cannot be found.", path);
            Geometry = new MultiPatchClass { SourceFile = path };
        }
    }
    public partial class Import3DFile : Import3DFileClass { }

    /// <summary>A multipatch graphic element, kept as data.</summary>
    public partial interface MultiPatchElement : IElement { }

    public partial class MultiPatchElementClass : GraphicElementBase, MultiPatchElement, IFillShapeElement
    {
        public IFillSymbol Symbol { get; set; }
    }
}
