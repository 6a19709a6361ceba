// Table conventions for CVResourceLoader (every part adds its keys to its own table,
// Resources/Strings_NNN.resx of this folder; all tables are searched, in name order):
//   strings        <key>                      plain text; "<newline>" becomes a line break and
//                                             "<1>", "<2>"... are filled by CreateString/CreateErrorString.
//   error strings  err_<...>                  read with LoadErrorString/CreateErrorString (same tables).
//   colours        color_<name>               VB hex literal "&HRRGGBB" (opaque) or "&HAARRGGBB",
//                                             read with GetColor("<name>"); a missing key gives Pink.
//   functions      func_insert_<op>           (op lower case) insert template, e.g. "({attribute}, {value})"
//                  func_desc_<op>             description
//                  func_keywords_<op>         comma-separated keywords
//                  func_categories_<op>       comma-separated categories
//                  func_helpid_<op>           help topic number or help page name
//   streams        files in Resources/Files/ named by their resource name (e.g. images.Help-16.gif,
//                  ReportStyle.css), embedded as "RenmeLix.Utility.<name>"; LoadBitmap and LoadIcon
//                  look under "images." too.
// Images that are not shipped come back as blank placeholders: the size is taken from the name
// ("45x45.gif" is 45 by 45, "Help-16.gif" is 16 by 16), else 16 by 16.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Resources;
using System.Text.RegularExpressions;

namespace RenmeLix.Utility
{
	/// <summary>
	/// Loads RenmeLix strings, colours, images and streams shipped with RenmeLix.Utility.
	/// </summary>
	public class CVResourceLoader
	{
		private const string _NameSpace = "RenmeLix.Utility";
		private static List<ResourceManager> _ResourceManagers;

		private static List<ResourceManager> ResourceManagers
		{
			get
			{
				if (_ResourceManagers == null)
				{
					// One manager for each embedded string table, found by its name.
					List<ResourceManager> managers = new List<ResourceManager>();
					Assembly asm = typeof(CVResourceLoader).Assembly;
					List<string> names = new List<string>(asm.GetManifestResourceNames());
					names.Sort(StringComparer.Ordinal);
					foreach (string sName in names)
					{
						if (sName.StartsWith(_NameSpace + ".Resources.Strings_") && sName.EndsWith(".resources"))
							managers.Add(new ResourceManager(sName.Substring(0, sName.Length - ".resources".Length), asm));
					}
					_ResourceManagers = managers;
				}
				return _ResourceManagers;
			}
		}

		// Returns null when no table holds the key.
		private static string FindString(string sName)
		{
			foreach (ResourceManager rm in ResourceManagers)
			{
				string s = rm.GetString(sName);
				if (s != null) return s;
			}
			return null;
		}

		/// <summary>
		/// Loads a RenmeLix string. A missing key gives "ERROR: name"; this never returns null.
		/// </summary>
		public static string LoadString(string sName)
		{
			string sReturn = FindString(sName);
			if (sReturn == null)
				return "ERROR: " + sName;
			return sReturn.Replace("<newline>", Environment.NewLine);
		}

		/// <summary>
		/// Loads a string and shifts its first letter to upper or lower case, leaving the others.
		/// </summary>
		public static string LoadString(string sName, bool bCapitalize)
		{
			string sTemp = LoadString(sName);
			if (sTemp.Length == 0) return sTemp;
			if (bCapitalize)
				return sTemp.Substring(0, 1).ToUpper() + sTemp.Substring(1);
			return sTemp.Substring(0, 1).ToLower() + sTemp.Substring(1);
		}

		/// <summary>
		/// Loads a string and puts the first param over &lt;1&gt;, the second over &lt;2&gt;, etc.
		/// </summary>
		public static string CreateString(string sName, params string[] sParams)
		{
			return FillParams(LoadString(sName), sParams);
		}

		public static string LoadErrorString(string sName)
		{
			return LoadString(sName);
		}

		public static string CreateErrorString(string sName, params string[] sParams)
		{
			return FillParams(LoadErrorString(sName), sParams);
		}

		private static string FillParams(string sFinal, string[] sParams)
		{
			int iCount = 1;
			if (sParams == null) return sFinal;
			foreach (string sParam in sParams)
			{
				sFinal = sFinal.Replace("<" + iCount.ToString() + ">", sParam);
				iCount += 1;
			}
			return sFinal;
		}

		/// <summary>
		/// Colour strings are VB hex literals; a missing or malformed value gives Pink.
		/// </summary>
		public static Color GetColor(string sName)
		{
			string sValue = LoadString("color_" + sName);
			if (!sValue.StartsWith("&H")) return Color.Pink;
			int color = Convert.ToInt32(Microsoft.VisualBasic.Conversion.Val(sValue));
			// "&H" plus six digits has no alpha, so the colour is made opaque.
			if (sValue.Length == 8)
				color += unchecked((int)0xFF000000);
			return Color.FromArgb(color);
		}

		/// <summary>
		/// Loads an embedded image, looked up as given and under "images.". An image that is not
		/// shipped gives a blank placeholder bitmap.
		/// </summary>
		public static Bitmap LoadBitmap(string sName)
		{
			Stream sStream = GetStream(sName) ?? GetStream("images." + sName);
			if (sStream != null)
				return new Bitmap(sStream);
			Size size = PlaceholderSize(sName);
			return new Bitmap(size.Width, size.Height);
		}

		/// <summary>
		/// Loads a bitmap and makes the colour at TransparentPixel transparent.
		/// </summary>
		public static Bitmap LoadBitmap(string sName, Point TransparentPixel)
		{
			Bitmap bm = LoadBitmap(sName);
			bm.MakeTransparent(bm.GetPixel(TransparentPixel.X, TransparentPixel.Y));
			return bm;
		}

		/// <summary>
		/// Loads an embedded icon from "images."; one that is not shipped gives a blank icon.
		/// </summary>
		public static Icon LoadIcon(string sName)
		{
			Stream sStream = GetStream("images." + sName) ?? GetStream(sName);
			if (sStream != null)
				return new Icon(sStream);
			Size size = PlaceholderSize(sName);
			using (Bitmap bm = new Bitmap(size.Width, size.Height))
				return Icon.FromHandle(bm.GetHicon());
		}

		private static Size PlaceholderSize(string sName)
		{
			Match m = Regex.Match(sName ?? "", @"(\d+)x(\d+)\.\w+$");
			if (m.Success)
				return new Size(int.Parse(m.Groups[1].Value), int.Parse(m.Groups[2].Value));
			m = Regex.Match(sName ?? "", @"[-_](\d+)\.\w+$");
			if (m.Success)
				return new Size(int.Parse(m.Groups[1].Value), int.Parse(m.Groups[1].Value));
			return new Size(16, 16);
		}

		/// <summary>
		/// Returns the embedded stream "RenmeLix.Utility.name", or null when it is not shipped.
		/// </summary>
		public static Stream GetStream(string sName)
		{
			try
			{
				return typeof(CVResourceLoader).Assembly.GetManifestResourceStream(_NameSpace + "." + sName);
			}
			catch (Exception)
			{
				return null;
			}
		}

		/// <summary>
		/// Writes an embedded stream to a file; any failure, a missing resource too, gives false.
		/// </summary>
		public static bool SaveResource(string sName, string sFileName)
		{
			try
			{
				using (Stream sStream = GetStream(sName))
				{
					if (sStream == null) return false;
					using (FileStream F = new FileStream(sFileName, FileMode.Create))
						sStream.CopyTo(F);
				}
			}
			catch (Exception)
			{
				return false;
			}
			return true;
		}

		public static string GetFunctionInsertInfo(string sName)
		{
			return FindString("func_insert_" + sName) ?? "";
		}

		public static string GetFunctionDescription(string sName)
		{
			return (FindString("func_desc_" + sName) ?? "").Replace("<newline>", Environment.NewLine);
		}

		public static string[] GetFunctionKeywords(string sName)
		{
			return SplitList(FindString("func_keywords_" + sName.ToLower()));
		}

		public static string[] GetFunctionCategories(string sName)
		{
			return SplitList(FindString("func_categories_" + sName.ToLower()));
		}

		/// <summary>
		/// A help topic number (Int32) or a help page name (string).
		/// </summary>
		public static object GetFunctionHelpId(string sName)
		{
			string s = FindString("func_helpid_" + sName.ToLower()) ?? "";
			int iTopic;
			if (int.TryParse(s, out iTopic))
				return iTopic;
			return s;
		}

		private static string[] SplitList(string s)
		{
			if (string.IsNullOrEmpty(s)) return new string[0];
			List<string> items = new List<string>();
			foreach (string item in s.Split(','))
				if (item.Trim().Length > 0) items.Add(item.Trim());
			return items.ToArray();
		}
	}
}
