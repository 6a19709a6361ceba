using System;
using System.Collections;
using System.IO;
using System.IO.Compression;
using ESRI.ArcGIS.Display;
using RenmeLix.Analysis;

namespace RenmeLix.KmlExport
{
	/// <summary>
	/// Helpers of the Google Earth export: the TimeScope tool's settings reached by reflection (the
	/// TimeScope part is not referenced), the symbols a KML style can show, and the 3D models in a
	/// .kmz file.
	/// </summary>
	public class GEUtil
	{
		/// <summary>
		/// Separates a .kmz file from the model entry inside it in a model file name, e.g.
		/// "C:\models\house.kmz|models/house.dae".
		/// </summary>
		public const char ZIP_ENTRY_SEPARATOR = '|';

		/// <summary>
		/// The TimeScope settings of the analysis (its "TimeScope" decision tool's Settings), or null
		/// when the tool isn't installed or hasn't started.
		/// </summary>
		public static object GetTSAnalysis(ICVAnalysis analysis)
		{
			try
			{
				ICVDecisionTool tool = analysis.Tools["TimeScope"];
				return tool == null ? null : GetProperty(tool, "Settings");
			}
			catch
			{
				return null;
			}
		}

		public static object GetProperty(object obj, string name)
		{
			return obj.GetType().GetProperty(name).GetValue(obj, null);
		}

		public static object InvokeMethod(object obj, string name, Type[] types, object[] args)
		{
			return obj.GetType().GetMethod(name, types).Invoke(obj, args);
		}

		/// <summary>
		/// The symbol itself when KML can draw it (a fill, line or marker symbol with a colour),
		/// else null.
		/// </summary>
		public static ISymbol GetExportableSymbol(ISymbol sym)
		{
			if (GetSymbolColor(sym) == null)
				return null;
			return sym;
		}

		/// <summary>The colour of a fill, line or marker symbol; null for any other symbol.</summary>
		public static IColor GetSymbolColor(ISymbol sym)
		{
			if (sym is IFillSymbol)
				return ((IFillSymbol)sym).Color;
			if (sym is ILineSymbol)
				return ((ILineSymbol)sym).Color;
			if (sym is IMarkerSymbol)
				return ((IMarkerSymbol)sym).Color;
			return null;
		}

		/// <summary>
		/// The Collada models (.dae) inside a .kmz file, each named as the file and its entry joined
		/// by ZIP_ENTRY_SEPARATOR.
		/// </summary>
		public static string[] GetModelFilesInZip(string filename)
		{
			ArrayList files = new ArrayList();
			using (ZipArchive zip = ZipFile.OpenRead(filename))
			{
				foreach (ZipArchiveEntry entry in zip.Entries)
				{
					if (entry.FullName.EndsWith(".dae", StringComparison.OrdinalIgnoreCase))
						files.Add(filename + ZIP_ENTRY_SEPARATOR + entry.FullName);
				}
			}
			return (string[])files.ToArray(typeof(string));
		}

		/// <summary>The bytes of a model file: a .dae on disk, or an entry of a .kmz.</summary>
		public static byte[] ReadModelFile(string modelFile)
		{
			int sep = modelFile.IndexOf(ZIP_ENTRY_SEPARATOR);
			if (sep < 0)
				return File.ReadAllBytes(modelFile);
			using (ZipArchive zip = ZipFile.OpenRead(modelFile.Substring(0, sep)))
			using (MemoryStream mem = new MemoryStream())
			{
				zip.GetEntry(modelFile.Substring(sep + 1)).Open().CopyTo(mem);
				return mem.ToArray();
			}
		}
	}
}
