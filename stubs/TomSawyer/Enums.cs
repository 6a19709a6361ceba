// Stand-in for the graph editor component's enumerations (the component can't be had here). The
// callers come in two versions (005 and 025) that spell some members differently; both spellings
// are kept, with the same value where they name the same thing.
namespace TomSawyer
{
    public enum TSLayoutStyle
    {
        slsUserDefined = 0,
        tslNone = 0,
        slsCircular = 1,
        tslOrthogonal = 2,
        GS_FLOWCHART = 3
    }

    public enum TSLicenseFeature
    {
        ReadWriteGraphs = 8,
        SelfConnections = 10,
        TreeNodes = 13,
        TreeNodeChildrenShown = 15,
        TreeNodeRotateOrientation = 18,
        FlowNodes = 19,
        PolylineShapes = 21,
        ActiveXConnectorPorts = 26,
        MiniMapWithZoom = 27,
        ForceDirectedLayoutScalability1000Nodes = 41
    }

    public enum TSSide
    {
        sdTop = 0, tssTop = 0,
        sdBottom = 1, tssBottom = 1,
        sdLeft = 2, tssLeft = 2,
        sdRight = 3, tssRight = 3
    }

    public enum TSScrollBarType
    {
        tsmSBNone = 0,
        sbtHorizontal = 1,
        sbtVertical = 2,
        sbtBoth = 3, tsmSBBoth = 3
    }

    public enum TSLabelRegion
    {
        lrCenter = 0,
        lrNorth = 1,
        lrSouth = 2,
        lrEast = 3,
        lrWest = 4
    }

    public enum TSLabelOrientation
    {
        tslStraightUp = 0,
        loFollowEdge = 1
    }

    public enum TSLabelLayoutQuality
    {
        lqShowAll = 0,
        tslEvenPlacement = 0,
        lqBestQuality = 1,
        tslTopPriority = 1
    }

    public enum TSHorizontalJustification
    {
        hjLeft = 0, tshjLeft = 0,
        hjCenter = 1,
        hjRight = 2
    }

    public enum TSNameFitMode
    {
        nfmFitToName = 0,
        nfmUserDefined = 1
    }

    public enum TSPrintArea { tspaEntireGraph = 0, tspaCurrentWindow = 1 }
    public enum TSPrintScaleBy { tspsFitWholeGraphOnOnePage = 0, tspsPageColumnsAndRows = 1 }
    public enum TSPrintCaptionPosition { tspcInNorthMargin = 0, tspcInSouthMargin = 1 }

    public enum TSSaveImageErrorCode
    {
        tssiNoError = 0,
        tssiEmptyGraph = 1,
        tssiFileError = 2,
        tssiInvalidSize = 3
    }

    public enum TSInputDialogType { tsidString = 0, tsidInteger = 1, tsidDouble = 2 }
    public enum TSQuickKeyAction { tsqkDelete = 0, tsqkSelectAll = 1, tsqkFitInWindow = 2 }

    [System.Flags]
    public enum TSModKey { tsmkNone = 0, tsmkShift = 1, tsmkControl = 2, tsmkAlt = 4 }

    [System.Flags]
    public enum TSMouseButton { tsmbNone = 0, tsmbLeft = 1, tsmbRight = 2, tsmbMiddle = 4 }

    public enum TSMouseEventType { tsmeLeftDown = 0, tsmeLeftUp = 1, tsmeRightDown = 2, tsmeRightUp = 3, tsmeDoubleClick = 4 }

    [System.Flags]
    public enum TSDragDropEffect { tsddeNone = 0, tsddeCopy = 1, tsddeMove = 2 }

    public enum TSSelectionType { tsstSelect = 0, tsstDeselect = 1 }
    public enum TSDialogType { tsdtNode = 0, tsdtEdge = 1, tsdtLabel = 2, tsdtGraph = 3 }
    public enum TSInspectorCurrentPage { tsicpGeneral = 0 }
    public enum TSInspectorShowPages { tsispAll = 0 }
}

namespace TSEDefaultExtFactoryLib
{
    /// <summary>How an edge is drawn: straight, through its bends, curved, or by dash pattern.</summary>
    public enum TSEEdgeStyle
    {
        esLine = 0, teiESSolid = 0,
        esPolyLine = 1,
        esPolyBezier = 2,
        teiESDashed = 3,
        teiESDotted = 4
    }

    public enum TSEArrowHeadStyle
    {
        teiASNone = 0,
        ahsSolidArrowHead = 1, teiASNormal = 1,
        ahsSmallSolidArrowHead90 = 2,
        teiASSimpleArrow = 3
    }

    public enum TSENodeShape
    {
        nsRectangle = 0,
        nsRoundRectangle = 1,
        teiNSEllipse = 2
    }
}
