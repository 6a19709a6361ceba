// Stand-in for Actipro's Drawing.Range (the editor product can't be had here): a span of offsets from Min to Max.
using System;

namespace ActiproSoftware.Drawing
{
    public class Range
    {
        public Range() { }

        public Range(int min, int max)
        {
            Min = min;
            Max = max;
        }

        public int Min { get; set; }
        public int Max { get; set; }
        public int Length => Max - Min;

        /// <summary>The smallest range holding both ranges.</summary>
        public static Range Union(Range a, Range b) => new Range(Math.Min(a.Min, b.Min), Math.Max(a.Max, b.Max));

        /// <summary>Widens this range to hold the other range too.</summary>
        public void Union(Range other)
        {
            Min = Math.Min(Min, other.Min);
            Max = Math.Max(Max, other.Max);
        }
    }
}
