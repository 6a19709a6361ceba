// Stand-in for the ArcObjects API (ESRI.ArcGIS.ADF.COMSupport): OLE.GetIFontDispFromFont, which part 026 (Hazus
// risk assessment) calls to give a text symbol a .NET font. Written from the callers, not the real library.
using System.Drawing;

namespace ESRI.ArcGIS.ADF.COMSupport
{
    public static class OLE
    {
        /// <summary>A font object with the font's face, size and style.</summary>
        public static object GetIFontDispFromFont(Font font)
        {
            return new ESRI.ArcGIS.Display.FontDisp
            {
                Name = font.Name, Size = (decimal)font.SizeInPoints, Bold = font.Bold, Italic = font.Italic,
                Underline = font.Underline, Strikethrough = font.Strikeout, Weight = (short)(font.Bold ? 700 : 400)
            };
        }
    }
}
