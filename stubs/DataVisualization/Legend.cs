// Stand-in for the WinForms chart control (System.Windows.Forms.DataVisualization.Charting): legends, legend
// items, titles, element positions and named images.
using System;
using System.Drawing;

namespace System.Windows.Forms.DataVisualization.Charting
{
    /// <summary>A legend: an entry for each series (or each point of a pie) shown in the legend, followed by
    /// the custom items.</summary>
    public class Legend : ChartNamedElement
    {
        public Legend() : this(null) { }

        public Legend(string name)
        {
            Name = name;
            Enabled = true;
            Docking = Docking.Right;
            Alignment = StringAlignment.Near;
            IsTextAutoFit = true;
            CustomItems = new LegendItemsCollection();
        }

        public StringAlignment Alignment { get; set; }
        public LegendItemsCollection CustomItems { get; private set; }
        public Docking Docking { get; set; }
        public bool Enabled { get; set; }
        public bool IsTextAutoFit { get; set; }
    }

    /// <summary>A legend entry: a colour swatch (or marker) and the item's name as its text.</summary>
    public class LegendItem : ChartNamedElement
    {
        public LegendItem()
        {
            Color = Color.Empty;
            BorderColor = Color.Black;
            BackSecondaryColor = Color.Empty;
            MarkerSize = 5;
            MarkerStyle = MarkerStyle.None;
            ImageStyle = LegendImageStyle.Rectangle;
        }

        public GradientStyle BackGradientStyle { get; set; }
        public ChartHatchStyle BackHatchStyle { get; set; }
        public Color BackSecondaryColor { get; set; }
        public Color BorderColor { get; set; }
        public Color Color { get; set; }
        public LegendImageStyle ImageStyle { get; set; }
        public int MarkerSize { get; set; }
        public MarkerStyle MarkerStyle { get; set; }
    }

    /// <summary>A title, docked at an edge of the chart, or of the chart area named in DockedToChartArea.</summary>
    public class Title : ChartNamedElement
    {
        public Title()
        {
            Text = "";
            Font = new Font(FontFamily.GenericSansSerif, 8f);
            Alignment = ContentAlignment.MiddleCenter;
            Docking = Docking.Top;
            DockedToChartArea = "";
            IsDockedInsideChartArea = true;
            Position = new ElementPosition();
        }

        public ContentAlignment Alignment { get; set; }
        public string DockedToChartArea { get; set; }
        public Docking Docking { get; set; }
        public Font Font { get; set; }
        public bool IsDockedInsideChartArea { get; set; }
        public ElementPosition Position { get; set; }
        public string Text { get; set; }
    }

    /// <summary>Where an element stands; the stand-in lays out every element automatically.</summary>
    public class ElementPosition
    {
        public ElementPosition() { Auto = true; }

        public bool Auto { get; set; }
    }

    /// <summary>An image registered with the chart under a name, for image annotations.</summary>
    public class NamedImage : ChartNamedElement
    {
        public NamedImage(string name, Image image)
        {
            Name = name;
            Image = image;
        }

        public Image Image { get; set; }
    }
}
