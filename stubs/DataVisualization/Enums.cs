// Stand-in for the WinForms chart control (System.Windows.Forms.DataVisualization.Charting): the enumerations the
// parts use. Enumerations the parts list or store as numbers carry all their members, with the framework's values.
using System;

namespace System.Windows.Forms.DataVisualization.Charting
{
    public enum ChartDashStyle { NotSet = 0, Dash = 1, DashDot = 2, DashDotDot = 3, Dot = 4, Solid = 5 }

    public enum ChartElementType { Nothing = 0, PlottingArea = 2, StripLines = 6, DataPoint = 16, Annotation = 22 }

    public enum ChartHatchStyle
    {
        None = 0, BackwardDiagonal = 1, Cross = 2, DarkDownwardDiagonal = 3, DarkHorizontal = 4, DarkUpwardDiagonal = 5,
        DarkVertical = 6, DashedDownwardDiagonal = 7, DashedHorizontal = 8, DashedUpwardDiagonal = 9, DashedVertical = 10,
        DiagonalBrick = 11, DiagonalCross = 12, Divot = 13, DottedDiamond = 14, DottedGrid = 15, ForwardDiagonal = 16,
        Horizontal = 17, HorizontalBrick = 18, LargeCheckerBoard = 19, LargeConfetti = 20, LargeGrid = 21,
        LightDownwardDiagonal = 22, LightHorizontal = 23, LightUpwardDiagonal = 24, LightVertical = 25, NarrowHorizontal = 26,
        NarrowVertical = 27, OutlinedDiamond = 28, Percent05 = 29, Percent10 = 30, Percent20 = 31, Percent25 = 32,
        Percent30 = 33, Percent40 = 34, Percent50 = 35, Percent60 = 36, Percent70 = 37, Percent75 = 38, Percent80 = 39,
        Percent90 = 40, Plaid = 41, Shingle = 42, SmallCheckerBoard = 43, SmallConfetti = 44, SmallGrid = 45,
        SolidDiamond = 46, Sphere = 47, Trellis = 48, Vertical = 49, Wave = 50, Weave = 51, WideDownwardDiagonal = 52,
        WideUpwardDiagonal = 53, ZigZag = 54
    }

    /// <summary>
    /// The library's enumeration also has Tiff, Gif and EMF formats after Bmp, which this stub does
    /// not define.
    /// </summary>
    public enum ChartImageFormat { Jpeg = 0, Png = 1, Bmp = 2 }

    public enum Docking { Top = 0, Right = 1, Bottom = 2, Left = 3 }

    public enum GradientStyle
    {
        None = 0, LeftRight = 1, TopBottom = 2, Center = 3, DiagonalLeft = 4, DiagonalRight = 5, HorizontalCenter = 6,
        VerticalCenter = 7
    }

    public enum IntervalAutoMode { FixedCount = 0, VariableCount = 1 }

    [Flags]
    public enum LabelAlignmentStyles { Top = 1, Bottom = 2, Center = 256 }

    [Flags]
    public enum LabelAutoFitStyles { None = 0, IncreaseFont = 1, DecreaseFont = 2, StaggeredLabels = 4, LabelsAngleStep30 = 8, WordWrap = 64 }

    public enum LabelCalloutStyle { None = 0 }

    public enum LabelMarkStyle { None = 0 }

    public enum LabelOutsidePlotAreaStyle { Partial = 2 }

    public enum LegendImageStyle { Rectangle = 0, Marker = 2 }

    public enum LineAnchorCapStyle { Arrow = 1 }

    public enum MarkerStyle { None = 0, Square = 1, Circle = 2, Diamond = 3, Triangle = 4, Cross = 5, Star4 = 6, Star5 = 7, Star6 = 8, Star10 = 9 }

    /// <summary>
    /// The library's SeriesChartType also has many chart types in the gaps between these values,
    /// such as bar, area, spline and stock charts; only these seven are defined here.
    /// </summary>
    public enum SeriesChartType { Point = 0, Line = 3, Column = 10, StackedColumn = 11, Pie = 17, Doughnut = 18, RangeColumn = 24 }

    public enum TickMarkStyle { None = 0, OutsideArea = 1 }
}
