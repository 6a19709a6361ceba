using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using RenmeLix.Utility;

namespace RenmeLix.Analysis
{
	/// <summary>
	/// An HTML report made from a template shipped with the resources (TemplateFile). The
	/// template marks the places it fills with keys: "&lt;!--{Key}--&gt;" is where the text,
	/// markup and images added under Key go (in the order they are added), and a section between
	/// "&lt;!--[Key]--&gt;" and "&lt;!--[/Key]--&gt;" is left out by RemoveKey(Key). SaveReport
	/// writes the filled template as ReportPath\ReportName; files the report needs are written
	/// beside it with AddFile.
	/// </summary>
	public class HTMLReport
	{
		private string _ReportPath;
		private string _ReportName;
		private string _TemplateFile;
		private Dictionary<string, StringBuilder> _Content = new Dictionary<string, StringBuilder>(System.StringComparer.OrdinalIgnoreCase);
		private List<string> _RemovedKeys = new List<string>();

		public HTMLReport(string path, string reportName)
		{
			_ReportPath = path;
			_ReportName = reportName;
			if (!Directory.Exists(_ReportPath))
				Directory.CreateDirectory(_ReportPath);
		}

		/// <summary>
		/// The folder of the report.
		/// </summary>
		public string ReportPath
		{
			get { return _ReportPath; }
		}

		public string ReportName
		{
			get { return _ReportName; }
		}

		/// <summary>
		/// The resource name of the template.
		/// </summary>
		public string TemplateFile
		{
			get { return _TemplateFile; }
			set { _TemplateFile = value; }
		}

		/// <summary>
		/// Adds text (already HTML, as ToHTML gives it); line breaks become &lt;br /&gt;.
		/// </summary>
		public void AddText(string text, string key)
		{
			if (text == null)
				text = "";
			AddMarkup(text.Replace("\r\n", "\n").Replace("\n", "<br />" + Environment.NewLine), key);
		}

		public void AddMarkup(string markup, string key)
		{
			StringBuilder sb;
			if (!_Content.TryGetValue(key, out sb))
			{
				sb = new StringBuilder();
				_Content[key] = sb;
			}
			sb.Append(markup);
		}

		public void AddImage(string source, string altText, string key)
		{
			AddMarkup("<img src=\"" + source.Replace('\\', '/') + "\" alt=\"" + (altText == null ? "" : altText.ToHTML()) + "\" />", key);
		}

		/// <summary>
		/// Leaves the template's section of that key out of the report.
		/// </summary>
		public void RemoveKey(string key)
		{
			if (!_RemovedKeys.Contains(key))
				_RemovedKeys.Add(key);
		}

		/// <summary>
		/// Writes a stream into the report folder under a relative name.
		/// </summary>
		public void AddFile(string relativeName, Stream content)
		{
			if (content == null)
				return;
			string sFile = Path.Combine(_ReportPath, relativeName.Replace('\\', Path.DirectorySeparatorChar));
			string sDir = Path.GetDirectoryName(sFile);
			if (!Directory.Exists(sDir))
				Directory.CreateDirectory(sDir);
			using (content)
			using (FileStream fs = new FileStream(sFile, FileMode.Create))
				content.CopyTo(fs);
		}

		/// <summary>
		/// The filled template.
		/// </summary>
		public string GetReportText()
		{
			string sTemplate;
			Stream stream = _Template != null ? _Template : _TemplateFile == null ? null : CVResourceLoader.GetStream(_TemplateFile);
			if (stream == null)
				throw new AnalysisException("The report template " + _TemplateFile + " is missing.", ecv_ErrorLevel.Critical);
			using (StreamReader reader = new StreamReader(stream))
				sTemplate = reader.ReadToEnd();

			foreach (string key in _RemovedKeys)
			{
				sTemplate = Regex.Replace(sTemplate, "<!--\\[" + Regex.Escape(key) + "\\]-->.*?<!--\\[/" + Regex.Escape(key) + "\\]-->",
					"", RegexOptions.Singleline | RegexOptions.IgnoreCase);
			}
			// Each place gets what was added under its key; places and section marks left are
			// dropped.
			sTemplate = Regex.Replace(sTemplate, "<!--\\{([A-Za-z0-9_]+)\\}-->", delegate(Match m)
			{
				StringBuilder sb;
				return _Content.TryGetValue(m.Groups[1].Value, out sb) ? sb.ToString() : "";
			});
			return Regex.Replace(sTemplate, "<!--\\[/?[A-Za-z0-9_]+\\]-->", "");
		}

		/// <summary>
		/// Writes the report; gives its file name.
		/// </summary>
		public string SaveReport()
		{
			string sFile = Path.Combine(_ReportPath, _ReportName);
			File.WriteAllText(sFile, GetReportText(), Encoding.UTF8);
			return sFile;
		}

		private Stream _Template;

		/// <summary>
		/// The template as a stream (a part's own resource); used instead of TemplateFile.
		/// </summary>
		public Stream Template
		{
			get { return _Template; }
			set { _Template = value; }
		}

		/// <summary>Adds markup at the key's place, after what was added there before (rows in call order).</summary>
		public void InsertMarkupBefore(string markup, string key) { AddMarkup(markup, key); }
	}

	/// <summary>
	/// The report of the files an analysis depends on (template FileReport.htm).
	/// </summary>
	public class FileReport : HTMLReport
	{
		public FileReport(string path, string reportName)
			: base(path, reportName)
		{
			TemplateFile = "FileReport.htm";
			AddFile("ReportStyle.css", CVResourceLoader.GetStream("ReportStyle.css"));
		}
	}
}
