/*
 * Static helpers that read strings, colours, bitmaps and icons embedded in the executing assembly
 * under the RenmeLix.Scene namespace. Strings come from two lazily created resource managers, one
 * for general strings and one for error texts, with "<newline>" markers expanded. The Create
 * methods also fill numbered "<n>" placeholders. Image loaders fall back to a "redx" resource when
 * a name is missing and return null only if that is missing too.
 */
using System;
using System.Reflection;
using System.Drawing;
using System.Resources;

namespace RenmeLix.Scene
{
    public class Resources
    {
        static private ResourceManager _ResourceManager;
        static private ResourceManager _ErrResMan;

        /// <summary>
        /// Reads the "color_" string for the given name; any value not starting with "&amp;H"
        /// yields Pink. The Visual Basic Val conversion parses the hex literal. An eight-character
        /// value, meaning the prefix plus six digits, is adjusted by a constant before FromArgb,
        /// while other lengths pass straight through.
        /// </summary>
        static public Color GetColor(string sName)
        {
            string sTemp;
            int iColor;

            sTemp = LoadString("color_" + sName);
            if (!sTemp.StartsWith("&H"))
            {
                return Color.Pink;
            }

            iColor = System.Convert.ToInt32(Microsoft.VisualBasic.Conversion.Val(sTemp));

            if (sTemp.Length == 8)
                iColor += -16777216;

            return Color.FromArgb(iColor);
        }

        static public Bitmap LoadBitmap(string sName)
        {
            System.IO.Stream s;

            // Only the requested name gets the "Resources." prefix; the fallback below is looked
            // up without it.
            sName = "Resources." + sName;

            s = GetStream(sName);
            if (s == null)
            {
                s = GetStream("redx.bmp");
                if (s == null)
                    return null;
            }
            return new Bitmap(s);
        }

        static public Bitmap LoadBitmap(string sName, Point TransparentPixel)
        {
            Bitmap bmp;

            bmp = LoadBitmap(sName);
            if (bmp == null)
                return null;
            // The colour at the given pixel becomes transparent everywhere in the bitmap.
            bmp.MakeTransparent(bmp.GetPixel(TransparentPixel.X,
                TransparentPixel.Y));
            return bmp;
        }

        static public Icon LoadIcon(string sName)
        {
            System.IO.Stream s;

            s = GetStream(sName);
            if (s == null)
            {
                s = GetStream("redx.ico");
                if (s == null)
                    return null;
            }
            return new Icon(s);
        }

        /// <summary>
        /// For a missing name, GetString returns null, so the Replace throws and the caller gets
        /// "ERROR: " plus the name instead of null.
        /// </summary>
        static public string LoadString(string sName)
        {
            string sVal = null;

            if (_ResourceManager == null)
            {
                _ResourceManager = new ResourceManager("RenmeLix.Scene.strings", Assembly.GetExecutingAssembly());
            }

            try
            {
                sVal = _ResourceManager.GetString(sName);
                sVal = sVal.Replace("<newline>", Environment.NewLine);
            }
            catch (Exception)
            {
                return "ERROR: " + sName;
            }
            return sVal;
        }

        /// <summary>
        /// Only the first character changes case; "open file" becomes "Open file" when
        /// capitalizing.
        /// </summary>
        static public string LoadString(string sName, bool bCapitalize)
        {
            string sTemp;

            sTemp = LoadString(sName);
            if (bCapitalize)
                sTemp = sTemp.Substring(0, 1).ToUpper() +
                    sTemp.Substring(1);
            else
                sTemp = sTemp.Substring(0, 1).ToLower() +
                    sTemp.Substring(1);
            return sTemp;
        }

        static public string LoadErrorString(string sName)
        {
            string sVal = null;

            if (_ErrResMan == null)
            {
                _ErrResMan = new ResourceManager("RenmeLix.Scene.errors", Assembly.GetExecutingAssembly());
            }
            try
            {
                sVal = _ErrResMan.GetString(sName);
                sVal = sVal.Replace("<newline>", Environment.NewLine);
            }
            catch (Exception)
            {
                return "ERROR: " + sName;
            }
            return sVal;
        }

        /// <summary>
        /// Replaces "&lt;1&gt;" with the first argument, "&lt;2&gt;" with the second, and so on;
        /// "&lt;1&gt; of &lt;2&gt;" with "a" and "b" gives "a of b". Placeholders without a
        /// matching argument stay in the text.
        /// </summary>
        static public string CreateString(string sName, params string[] sParams)
        {
            string sTemp;
            string sParam;
            int iParamNum;

            sTemp = LoadString(sName);
            iParamNum = 1;
            foreach (string s in sParams)
            {
                sParam = "<" + iParamNum.ToString() + ">";
                sTemp = sTemp.Replace(sParam, s);
                iParamNum++;
            }

            return sTemp;
        }

        /// <summary>
        /// Works like CreateString but fills placeholders in text from the error resource set.
        /// </summary>
        static public string CreateErrorString(string sName, params string[] sParams)
        {
            string sTemp;
            string sParam;
            int iParamNum;

            sTemp = LoadErrorString(sName);
            iParamNum = 1;
            foreach (string s in sParams)
            {
                sParam = "<" + iParamNum.ToString() + ">";
                sTemp = sTemp.Replace(sParam, s);
                iParamNum++;
            }

            return sTemp;
        }

        static public System.IO.Stream GetStream(string sName)
        {
            try
            {
                // Names are relative to the RenmeLix.Scene namespace, and a missing resource
                // yields null.
                return Assembly.GetExecutingAssembly().GetManifestResourceStream("RenmeLix.Scene." + sName);
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// Copies an embedded resource to a file, creating or overwriting it. Any failure,
        /// including a missing resource, is reported as false.
        /// </summary>
        static public bool SaveResource(string sName,
            string sFileName)
        {
            System.IO.Stream myStream;
            System.IO.FileStream myFile;
            byte[] b;

            try
            {
                myStream = Assembly.GetExecutingAssembly().GetManifestResourceStream("RenmeLix.Scene." + sName);
                b = new byte[System.Convert.ToInt32(myStream.Length)];
                myStream.Read(b, 0, b.Length);
                using (myFile = new System.IO.FileStream(sFileName,
                    System.IO.FileMode.Create))
                    myFile.Write(b, 0, b.Length);

                myStream.Close();
            }
            catch (Exception)
            {
                return false;
            }
            return true;
        }

        private void Dispose()
        {
            _ResourceManager = null;
            _ErrResMan = null;
        }

        /// <summary>
        /// Finalizing any instance clears the shared static managers, so the next string lookup
        /// creates them again.
        /// </summary>
        ~Resources()
        {
            Dispose();
        }
    }
}
