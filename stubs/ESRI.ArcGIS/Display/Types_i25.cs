// Stand-in for the ArcObjects API (ESRI.ArcGIS.Display): the random colour ramp and its colour enumeration that
// part 013 (the Land-Use Designer) symbolizes its layers with. Colours are drawn from the hue, saturation and value
// ranges with System.Random (seeded when UseSeed is set). A plain working replacement, not the real library.
using System;
using System.Collections.Generic;

namespace ESRI.ArcGIS.Display
{
    public interface IEnumColors
    {
        IColor Next();
        void Reset();
    }

    public interface IRandomColorRamp
    {
        int MinSaturation { get; set; }
        int MaxSaturation { get; set; }
        int MinValue { get; set; }
        int MaxValue { get; set; }
        int StartHue { get; set; }
        int EndHue { get; set; }
        bool UseSeed { get; set; }
        int Seed { get; set; }
        int Size { get; set; }
        void CreateRamp(out bool ok);
        IEnumColors Colors { get; }
    }

    public class RandomColorRampClass : IRandomColorRamp
    {
        private readonly List<IColor> _colors = new List<IColor>();
        public int MinSaturation { get; set; }
        public int MaxSaturation { get; set; } = 100;
        public int MinValue { get; set; }
        public int MaxValue { get; set; } = 100;
        public int StartHue { get; set; }
        public int EndHue { get; set; } = 360;
        public bool UseSeed { get; set; }
        public int Seed { get; set; }
        public int Size { get; set; }

        public void CreateRamp(out bool ok)
        {
            _colors.Clear();
            Random random = UseSeed ? new Random(Seed) : new Random();
            for (int i = 0; i < Size; i++)
            {
                double h = StartHue + random.NextDouble() * (EndHue - StartHue);
                double s = (MinSaturation + random.NextDouble() * (MaxSaturation - MinSaturation)) / 100.0;
                double v = (MinValue + random.NextDouble() * (MaxValue - MinValue)) / 100.0;
                double c = v * s, x = c * (1 - Math.Abs((h / 60.0) % 2 - 1)), m = v - c;
                double r = 0, g = 0, b = 0;
                switch (((int)(h / 60.0)) % 6)
                {
                    case 0: r = c; g = x; break;
                    case 1: r = x; g = c; break;
                    case 2: g = c; b = x; break;
                    case 3: g = x; b = c; break;
                    case 4: r = x; b = c; break;
                    default: r = c; b = x; break;
                }
                _colors.Add(new RgbColorClass { Red = (int)((r + m) * 255), Green = (int)((g + m) * 255), Blue = (int)((b + m) * 255) });
            }
            ok = Size > 0;
        }

        public IEnumColors Colors { get { return new EnumColors(_colors); } }

        private class EnumColors : IEnumColors
        {
            private readonly List<IColor> _list;
            private int _next;
            public EnumColors(List<IColor> list) { _list = list; }
            public IColor Next() { return _next < _list.Count ? _list[_next++] : null; }
            public void Reset() { _next = 0; }
        }
    }
    public class RandomColorRamp : RandomColorRampClass { }
}
