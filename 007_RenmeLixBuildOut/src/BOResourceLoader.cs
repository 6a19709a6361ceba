using System.Drawing;
using System.IO;
using System.Reflection;

namespace RenmeLix.BuildOut
{
    /// <summary>
    /// The build-out part's embedded resources (RenmeLix.BuildOut.Resources.*): the schema, the report
    /// template and its files.
    /// </summary>
    internal static class BOResourceLoader
    {
        public static Stream GetStream(string sName)
        {
            return Assembly.GetExecutingAssembly().GetManifestResourceStream("RenmeLix.BuildOut.Resources." + sName);
        }

        /// <summary>
        /// Fills the &lt;1&gt;, &lt;2&gt;, ... tokens of a string from the string table.
        /// </summary>
        public static string CreateString(string sText, string[] sParams)
        {
            for (int i = 0; sParams != null && i < sParams.Length; i++)
                sText = sText.Replace("<" + (i + 1).ToString() + ">", sParams[i]);
            return sText;
        }

        /// <summary>An icon of the part, else the shared one (a blank icon when none is shipped).</summary>
        public static Icon LoadIcon(string sName)
        {
            Stream sStream = GetStream(sName);
            return (sStream != null) ? new Icon(sStream) : RenmeLix.Utility.CVResourceLoader.LoadIcon(sName);
        }

        /// <summary>A picture of the part, else the shared one (a blank bitmap when none is shipped).</summary>
        public static Bitmap LoadBitmap(string sName)
        {
            Stream sStream = GetStream(sName);
            return (sStream != null) ? new Bitmap(sStream) : RenmeLix.Utility.CVResourceLoader.LoadBitmap(sName);
        }
    }
}
