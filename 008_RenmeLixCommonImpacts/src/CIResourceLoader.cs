/*
 * Loads strings, colors, bitmaps and icons embedded in the executing assembly under the
 * RenmeLix.CommonImpacts namespace. String lookups go through one lazily created ResourceManager
 * over the ".strings" resource, which GetColor, the capitalizing overload and CreateString all
 * build on. Images come from manifest resource streams via GetStream and fall back to a "redx"
 * resource when the named one is absent. SaveResource copies a manifest resource to a file on
 * disk.
 */
using System;
using System.Drawing;
using System.Reflection;
using System.Resources;

namespace RenmeLix.CommonImpacts
{
    public class CIResourceLoader
    {
        /// <summary>
        /// Shared by every caller; created on the first LoadString and set back to null by the
        /// finalizer, after which the next LoadString creates it again.
        /// </summary>
        private static System.Resources.ResourceManager _ResourceManager;
        private const string _NameSpace = "RenmeLix.CommonImpacts";

        public static System.Drawing.Color GetColor(string sName)
        {
            string sColorValue = null;
            sColorValue = CIResourceLoader.LoadString("color_" + sName);
            // Only "&H" hex values are accepted; anything else, including the "ERROR: " text
            // LoadString returns on failure, yields Pink.
            if (!sColorValue.StartsWith("&H"))
            {
                return Color.Pink;
            }
            int iColorValue = Convert.ToInt32(Microsoft.VisualBasic.Conversion.Val(sColorValue));
            if (sColorValue.Length == 8)
            {
                // An 8-character value has six hex digits, so subtracting 0x1000000 sets the alpha
                // byte to FF: "&HFF0000" is 16711680, minus 16777216 gives -65536, which FromArgb
                // reads as opaque red.
                iColorValue -= 16777216;
            }
            return Color.FromArgb(iColorValue);
        }
        public static Bitmap LoadBitmap(string sName)
        {
            System.IO.Stream st;
            st = GetStream("images." + sName);
            // A missing named image falls back to the "redx.bmp" resource, and null is returned
            // only if that is missing too.
            if (st == null)
            {
                st = GetStream("redx.bmp");
                if (st == null)
                {
                    return null;
                }
            }
            return new Bitmap(st);
        }
        public static Bitmap LoadBitmap(string sName, Point TransparentPixel)
        {
            Bitmap b;
            b = LoadBitmap(sName);
            if (b == null)
            {
                return null;
            }
            // The given point must lie inside the bitmap, or GetPixel throws.
            b.MakeTransparent(b.GetPixel(TransparentPixel.X, TransparentPixel.Y));
            return b;
        }
        public static Icon LoadIcon(string sName)
        {
            System.IO.Stream st;
            st = GetStream("images." + sName);
            if (st == null)
            {
                st = GetStream("redx.ico");
                if (st == null)
                {
                    return null;
                }
            }
            return new Icon(st);
        }
        public static string LoadString(string sName)
        {
            string s;
            if (_ResourceManager == null)
            {
                _ResourceManager = new ResourceManager(CIResourceLoader._NameSpace + ".strings", Assembly.GetExecutingAssembly());
            }
            try
            {
                s = _ResourceManager.GetString(sName);
                // GetString returns null for an unknown name, so Replace throws and the catch
                // returns "ERROR: " plus the name instead.
                s = s.Replace("<newline>", System.Environment.NewLine);
            }
            catch (Exception)
            {
                return "ERROR: " + sName;
            }
            return s;
        }
        public static string LoadString(string sName, bool bCapitalize)
        {
            string s;
            s = LoadString(sName);
            if (bCapitalize)
            {
                // Only the first character changes case; an empty string makes Substring(0, 1)
                // throw here.
                s = s.Substring(0, 1).ToUpper() + s.Substring(1);
            }
            else
            {
                s = s.Substring(0, 1).ToLower() + s.Substring(1);
            }
            return s;
        }
        public static string CreateString(string sName, params string[] sParams)
        {
            string s;
            int i;
            s = LoadString(sName);
            string sLookFor = null;
            i = 0;
            // Placeholders are numbered from 1, so "Hit <1> for <2>" with ("A", "B") becomes "Hit
            // A for B".
            i = 1;
            foreach (string sp in sParams)
            {
                sLookFor = "<" + (i).ToString() + ">";
                s = s.Replace(sLookFor, sp);
                i++;
            }
            return s;
        }
        public static System.IO.Stream GetStream(string sName)
        {
            try
            {
                // GetManifestResourceStream returns null when no resource has this name; the catch
                // turns other failures into null as well.
                return Assembly.GetExecutingAssembly().GetManifestResourceStream(CIResourceLoader._NameSpace + "." + sName);
            }
            catch (Exception)
            {
                return null;
            }
        }
        public static bool SaveResource(string sName, string sFileName)
        {
            System.IO.FileStream sw = null;
            try
            {
                System.IO.Stream st;
                byte[] b;
                st = Assembly.GetExecutingAssembly().GetManifestResourceStream(CIResourceLoader._NameSpace + "." + sName);
                // The buffer is one byte longer than the resource, and only the iRead bytes from
                // the single Read call are written.
                b = new byte[System.Convert.ToInt32(st.Length) + 1];
                int iRead = st.Read(b, 0, b.Length);
                sw = new System.IO.FileStream(sFileName, System.IO.FileMode.Create);
                sw.Write(b, 0, iRead);
                st.Close();
                sw.Close();
            }
            catch (Exception)
            {
                // A file that was already opened is closed and deleted, so a failed copy leaves no
                // partial file behind.
                if (sw != null)
                {
                    sw.Close();
                    System.IO.File.Delete(sFileName);
                }
                return false;
            }
            return true;
        }
        private void Dispose()
        {
            _ResourceManager = null;
        }
        /// <summary>
        /// Although it runs per instance, the finalizer clears the static manager that all callers
        /// share.
        /// </summary>
        ~CIResourceLoader()
        {
            Dispose();
        }
    }
}
