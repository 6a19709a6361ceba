/*
 * Loads strings, colors, bitmaps, icons and raw streams embedded in the executing assembly under
 * the RenmeLix.Suitability prefix. LoadString is the base for the color, capitalized and templated
 * string helpers, and GetStream is the base for images. A single static ResourceManager is shared
 * by all callers and is created on first use.
 */
using System.Drawing;
using System;
using System.IO;
using System.Resources;
using System.Reflection;

namespace RenmeLix.Suitability
{
	public class SResourceLoader
	{
		/// <summary>
		/// Created lazily by LoadString and cleared by Dispose, so the next LoadString builds a new
		/// one.
		/// </summary>
		private static ResourceManager _ResourceManager;
		private const string _NameSpace = "RenmeLix.Suitability";

		public static Color GetColor(string sName)
		{
			string sBuffer = null;

			sBuffer = LoadString("color_" + sName);
			// Values are expected in Visual Basic hex form; anything else yields pink.
			if (!sBuffer.StartsWith("&H")) {
				return Color.Pink;
			}
			int iValue = Convert.ToInt32(Microsoft.VisualBasic.Conversion.Val(sBuffer));
			// "&H" plus six digits has no alpha byte, so adding -16777216 (0xFF000000) makes the
			// color opaque. For example, "&HFF0000" gives 16711680, which becomes -65536, or
			// opaque red.
			if (sBuffer.Length == 8) {
				iValue += -16777216;
			}
			return Color.FromArgb(iValue);
		}

		public static Bitmap LoadBitmap(string sName)
		{
			System.IO.Stream oStr = GetStream("images." + sName);

			if (oStr == null) {
				// A missing image falls back to the embedded placeholder, and null is returned
				// only if that is also absent.
				oStr = GetStream("redx.bmp");
				if (oStr == null) {
					return null;
				}
			}
			return new Bitmap(oStr);
		}

		public static Bitmap LoadBitmap(string sName, Point TransparentPixel)
		{
			Bitmap bm = LoadBitmap(sName);

			if (bm == null) {
				return null;
			}
			// The color at the given pixel becomes transparent everywhere in the bitmap.
			bm.MakeTransparent(bm.GetPixel(TransparentPixel.X, TransparentPixel.Y));
			return bm;
		}

		public static Icon LoadIcon(string sName)
		{
			System.IO.Stream oStr = GetStream("images." + sName);

			if (oStr == null) {
				oStr = GetStream("redx.ico");
				if (oStr == null) {
					return null;
				}
			}
			return new Icon(oStr);
		}

		public static String LoadString(string sName)
		{
			string sBuffer = null;

			if (_ResourceManager == null) {
				_ResourceManager = new ResourceManager("RenmeLix.Suitability.strings", Assembly.GetExecutingAssembly());
			}

			try {
				sBuffer = _ResourceManager.GetString(sName);
				if (sBuffer != null) {
					// Resource text marks line breaks with the "<newline>" token.
					sBuffer = sBuffer.Replace("<newline>", Environment.NewLine);
				}
			} catch (Exception exc) {
				// Lookup failures return a visible marker, while a missing key returns null.
				return "ERROR: " + sName;
			}
			return sBuffer;
		}

		public static String LoadString(string sName, bool bCapitalize)
		{
			string sString = LoadString(sName);

			if (bCapitalize) {
				sString = sString.Substring(0, 1).ToUpper() + sString.Substring(1);
			} else {
				sString = sString.Substring(0, 1).ToLower() + sString.Substring(1);
			}
			return sString;
		}

		public static String CreateString(string sName, params string[] sParams)
		{
			string tempString = LoadString(sName);
			string sMarker = null;
			int index = 0;
			index = 1;

			foreach (string tempParam in sParams) {
				// Markers are 1-based: CreateString("x", "a", "b") replaces <1> with a and <2>
				// with b.
				sMarker = "<" + index.ToString() + ">";
				tempString = tempString.Replace(sMarker, tempParam);
				index = index + 1;
			}
			return tempString;
		}

		public static Stream GetStream(string sName)
		{
			try {
				return Assembly.GetExecutingAssembly().GetManifestResourceStream("RenmeLix.Suitability." + sName);
			} catch (Exception exc) {
				return null;
			}
		}

		public static bool SaveResource(string sName, string sFileName)
		{
			System.IO.FileStream oFileStream = null;
			try {
				System.IO.Stream oStr = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("RenmeLix.Suitability." + sName);

				//Read the whole resource and save it to the file
				Byte[] b = new byte[Convert.ToInt32(oStr.Length)];
				// The whole resource is buffered before the file is created.
				oStr.Read(b, 0, b.Length);
				oFileStream = new System.IO.FileStream(sFileName, FileMode.Create);
				oFileStream.Write(b, 0, b.Length);
				//Close the files
				oStr.Close();
				oFileStream.Close();
			} catch (Exception exc) {
				if (oFileStream != null) {
					oFileStream.Close();
					// Removes the partly written file so a failure leaves no output.
					File.Delete(sFileName);
				}
				return false;
			}
			return true;
		}

		~SResourceLoader()
		{
			Dispose();
		}

		private void Dispose()
		{
			_ResourceManager = null;
		}
	}
}
