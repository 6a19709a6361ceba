// Stand-in for the ArcObjects API (ESRI.ArcGIS.Display): colour ramps (algorithmic ramps between two colours, their
// colours enumerated) and the style gallery's default style folder, with the members part 026 (Hazus risk
// assessment) calls. Written from the callers, not the real library. The ramp blends the two colours in RGB
// whatever its algorithm.
using System;
using System.Collections.Generic;

namespace ESRI.ArcGIS.Display
{
    public enum esriColorRampAlgorithm { esriHSVAlgorithm = 0, esriCIELabAlgorithm = 1, esriLabLChAlgorithm = 2 }

    public partial interface IColorRamp
    {
        string Name { get; set; }
        int Size { get; set; }
        void CreateRamp(out bool ok);
        IEnumColors Colors { get; }
    }

    public partial interface IAlgorithmicColorRamp : IColorRamp
    {
        esriColorRampAlgorithm Algorithm { get; set; }
        IColor FromColor { get; set; }
        IColor ToColor { get; set; }
    }

    public partial class AlgorithmicColorRampClass : IAlgorithmicColorRamp
    {
        private List<IColor> _colors = new List<IColor>();

        public string Name { get; set; }
        public int Size { get; set; }
        public esriColorRampAlgorithm Algorithm { get; set; }
        public IColor FromColor { get; set; }
        public IColor ToColor { get; set; }

        /// <summary>Size colours from FromColor to ToColor; fails without both colours or a size.</summary>
        public void CreateRamp(out bool ok)
        {
            _colors = new List<IColor>();
            ok = FromColor != null && ToColor != null && Size > 0;
            if (!ok) return;
            int a = FromColor.RGB, b = ToColor.RGB;
            for (int i = 0; i < Size; i++)
            {
                double t = Size == 1 ? 0 : (double)i / (Size - 1);
                RgbColorClass c = new RgbColorClass();
                c.Red = (int)Math.Round((a & 0xFF) + t * ((b & 0xFF) - (a & 0xFF)));
                c.Green = (int)Math.Round(((a >> 8) & 0xFF) + t * (((b >> 8) & 0xFF) - ((a >> 8) & 0xFF)));
                c.Blue = (int)Math.Round(((a >> 16) & 0xFF) + t * (((b >> 16) & 0xFF) - ((a >> 16) & 0xFF)));
                _colors.Add(c);
            }
        }

        public IEnumColors Colors { get { return new EnumColors(_colors); } }
    }

    public partial interface IStyleGalleryStorage
    {
        string DefaultStylePath { get; }
    }
}

namespace ESRI.ArcGIS.Framework
{
    using ESRI.ArcGIS.Display;

    public partial class StyleGalleryClass : IStyleGalleryStorage
    {
        /// <summary>The Styles folder beside the program, ending in a separator as the callers expect.</summary>
        public string DefaultStylePath
        {
            get { return System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Styles") + System.IO.Path.DirectorySeparatorChar; }
        }
    }
}
