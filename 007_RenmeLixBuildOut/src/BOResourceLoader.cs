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
    }
}
