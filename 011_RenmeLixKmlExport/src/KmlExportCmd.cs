using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using RenmeLix.Analysis;
using ESRI.ArcGIS.Framework;

namespace RenmeLix.KmlExport
{
	/// <summary>
	/// Present menu/toolbar command that exports the active analysis to the .kmz its saved KML
	/// settings name (see KmlSetupCmd), and opens it in Google Earth when the settings ask.
	/// </summary>
	[Guid("B9FDECC6-0034-4921-BE0B-A3F0B7B76A59")]
	[ProgId("RenmeLix.KmlExport.KmlExportCmd")]
	[ComVisible(true)]
	public class KmlExportCmd : BaseCommand
	{
		public const string ClassId = "B9FDECC6-0034-4921-BE0B-A3F0B7B76A59";
		public const string ProgId = "RenmeLix.KmlExport.KmlExportCmd";
		private const string MESSAGE_CAPTION = "KMZ Export";

		public KmlExportCmd()
			: base("KmlExportCmd", "Export to Google Earth")
		{
			_sDefaultMessage = "Export the analysis to a Google Earth (KMZ) file.";
			_sMessage = _sDefaultMessage;
			_sToolTip = "Export to Google Earth";
			_iHelpContextId = 124;
		}

		public override bool Enabled
		{
			get
			{
				ICVApplication extension = Extension;
				if (extension == null || extension.ActiveAnalysis == null)
				{
					_sMessage = "There is no active analysis.";
					return false;
				}
				_sMessage = _sDefaultMessage;
				return true;
			}
		}

		/// <summary>
		/// Refused, with the settings dialog's own message, while the settings name no file or no
		/// scenario (never set up, or every chosen scenario deleted since).
		/// </summary>
		public override void OnClick()
		{
			KmlExportSettings settings = LoadSettings(Extension.ActiveAnalysis);
			if (String.IsNullOrEmpty(settings.FileName))
			{
				System.Windows.Forms.MessageBox.Show("You must specify a file name.", MESSAGE_CAPTION, MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}
			if (settings.Scenarios.Count == 0)
			{
				System.Windows.Forms.MessageBox.Show("Please select at least one scenario.", MESSAGE_CAPTION, MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}
			Export(settings);
		}

		public override void OnCreate(object hook)
		{
			base.Application = (IApplication)hook;
		}

		private ICVApplication Extension
		{
			get { return (ICVApplication)base.FindMxExtension("RenmeLix.MxExtension.MxExtension"); }
		}

		/// <summary>The KML settings kept in the analysis's tool settings (empty ones when there are none).</summary>
		internal static KmlExportSettings LoadSettings(ICVAnalysis analysis)
		{
			KmlExportSettings settings = new KmlExportSettings(analysis);
			IDictionary dict = analysis.Tools.GetToolSettings(new Guid(ClassId));
			if (dict != null)
				settings.Load(analysis, dict);
			return settings;
		}

		internal static void SaveSettings(KmlExportSettings settings)
		{
			Hashtable dict = new Hashtable();
			settings.Save(dict);
			settings.Analysis.Tools.SetToolSettings(new Guid(ClassId), dict);
		}

		internal static void Export(KmlExportSettings settings)
		{
			try
			{
				new KmlExporter(settings).Export();
			}
			catch (ImageTooLargeException)
			{
				System.Windows.Forms.MessageBox.Show("A layer image is too large to export. Please choose a smaller image size.", MESSAGE_CAPTION, MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}
			if (settings.OpenGEAfterExport)
			{
				// Google Earth opens .kmz files; without it installed nothing opens.
				try
				{
					System.Diagnostics.Process.Start(settings.FileName);
				}
				catch (Exception)
				{
				}
			}
		}
	}
}
