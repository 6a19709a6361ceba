using System;
using System.IO;
using System.Drawing;
using System.Resources;
using System.Reflection;

namespace RenmeLix.WebShots
{
	/// <summary>
	/// Loads RenmeLix Resources.
	/// </summary>
	public class WSResourceLoader
	{
		private const string _NameSpace = "RenmeLix.WebShots";
		private static ResourceManager _ResourceManager;

        public static System.Drawing.Color GetColor(string sName)
        {
            string sValue = null;
            sValue = LoadString("color_"+sName);
            // Colour strings are VB hex literals. A missing key yields "ERROR: ...", which falls
            // back to Pink.
            if (!sValue.StartsWith("&H")) return System.Drawing.Color.Pink;
            int color = Convert.ToInt32(Microsoft.VisualBasic.Conversion.Val(sValue));
            // Eight characters means "&H" plus six hex digits with no alpha, so the colour is made
            // opaque. For example "&HFF0000" parses to 16711680, which becomes 0xFFFF0000, opaque
            // red.
            if (sValue.Length == 8)
                color += unchecked((int)0xFF000000);
            return System.Drawing.Color.FromArgb(color);
        }

		/// <summary>
		/// Loads a stream from resources, converts it to a Bitmap.
		/// </summary>
		/// <param name="sName"></param>
		/// <returns></returns>
		public static Bitmap LoadBitmap(string sName)
		{
			// A missing resource falls back to redx.bmp. The result is null only when that is
			// missing too.
			Stream sStream = GetStream(sName);
			if (sStream == null)
			{
				sStream = GetStream("redx.bmp");
				if (sStream == null) return null;
			}
			return new Bitmap(sStream);
		}

		/// <summary>
		/// Loads a bitmap image from resources, converts it to a Bitmap,
		/// then makes the TransparentPixel coordinate transparent in the image.
		/// </summary>
		/// <param name="sName"></param>
		/// <param name="TransparentPixel"></param>
		/// <returns></returns>
		public static Bitmap LoadBitmap(string sName, Point TransparentPixel)
		{
			Bitmap bm = LoadBitmap(sName);
			if (bm == null) return null;
			// The coordinate must lie inside the image, because GetPixel throws otherwise.
			bm.MakeTransparent(bm.GetPixel(TransparentPixel.X, TransparentPixel.Y));
			return bm;
		}

		/// <summary>
		/// Loads a Icon from resources, converts it to a Icon
		/// and returns it.
		/// </summary>
		/// <param name="sName"></param>
		/// <returns></returns>
		public static Icon LoadIcon(string sName)
		{
			// Unlike LoadBitmap, this adds the "images." prefix itself.
			Stream sStream = WSResourceLoader.GetStream("images." + sName);
			if (sStream == null)
			{
				sStream = GetStream("redx.ico");
				if (sStream == null) return null;
			}
			return new Icon(sStream);
		}

		/// <summary>
		/// Loads a WebShots string.
		/// </summary>
		/// <param name="sName"></param>
		/// <returns></returns>
		public static string LoadString(string sName)
		{
			string sReturn = null;

			if (_ResourceManager == null)
			{
				// Created on first use and shared by all callers.
				_ResourceManager = new ResourceManager(_NameSpace + ".strings", 
					Assembly.GetExecutingAssembly());
			}

			try
			{
				sReturn = _ResourceManager.GetString(sName);
				// A missing key makes GetString return null, so Replace throws and the catch
				// returns "ERROR: name". This method never returns null.
				sReturn = sReturn.Replace("<newline>", Environment.NewLine);
			}
			catch(Exception)
			{
				return "ERROR: " + sName;
			}

			return sReturn;
		}

		/// <summary>
		/// Loads a WebShots string, and then shifts the first letter to upper or lower
		/// case, not lowercasing all the other letters.  For instances where a <1> type
		/// argument will be replaced via CreateString.
		/// </summary>
		/// <param name="sName"></param>
		/// <param name="bCapitalize"></param>
		/// <returns></returns>
		public static string LoadString(string sName, bool bCapitalize)
		{
			string sTemp = LoadString(sName);
			if (bCapitalize)
			{
				// Expects a non-empty string, because Substring(0,1) throws on "".
				sTemp = sTemp.Substring(0,1).ToUpper() + sTemp.Substring(1);
			}
			else
			{
				sTemp = sTemp.Substring(0,1).ToLower() + sTemp.Substring(1);
			}
			return sTemp;
		}

		/// <summary>
		/// Creates a string from a set of parameters, and inserts first param over <1>,
		/// second over <2>, etc., all other characters remain unmodified.
		/// </summary>
		/// <param name="sName"></param>
		/// <param name="sParams"></param>
		/// <returns></returns>
		public static string CreateString(string sName, params string[] sParams)
		{
			string sFinal = LoadString(sName);
			string sTarget = null;
			int iCount = 0;

			// Placeholders are numbered from 1. For example params ("a","b") replace <1> and <2>,
			// and any higher placeholders stay as written.
			iCount = 1;
			foreach (string sParam in sParams)
			{
				sTarget = "<" + iCount.ToString() + ">";
				sFinal = sFinal.Replace(sTarget, sParam);
				iCount += 1;
			}
			return sFinal;
		}

		public static Stream GetStream(string sName)
		{
			try
			{
				// Manifest names are the namespace plus "." plus the resource name. A missing
				// resource gives null.
				return Assembly.GetExecutingAssembly().GetManifestResourceStream(_NameSpace + "." + sName);
			}
			catch(Exception)
			{
				return null;
			}
		}

		public static bool SaveResource(string sName, string sFileName)
		{
			FileStream F = null;
			try
			{
				// Any failure, including a missing resource, returns false.
				Stream sStream = Assembly.GetExecutingAssembly().GetManifestResourceStream(_NameSpace + "." + sName);
				byte[] buffer = new byte[Convert.ToInt32(sStream.Length)];
				sStream.Read(buffer, 0, buffer.Length);
				F = new FileStream(sFileName, FileMode.Create);
				F.Write(buffer, 0, buffer.Length);
				sStream.Close();
				F.Close();
			}
			catch(Exception)
			{
				if (F != null)
				{
					F.Close();
					File.Delete(sFileName);
				}
				return false;
			}
			return true;
		}

		/// <summary>
		/// Dispose.
		/// </summary>
		private void Dispose()
		{
			// Clears the shared manager, and LoadString recreates it on next use.
			_ResourceManager = null;
		}

		/// <summary>
		/// Finalizer, calls Dispose()
		/// </summary>
		~WSResourceLoader()
		{
			Dispose();
		}
	}
}
