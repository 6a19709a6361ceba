using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using RenmeLix.Analysis;
using ESRI.ArcGIS.Framework;

namespace RenmeLix.KmlExport
{
	/// <summary>
	/// Present menu/toolbar command that opens the KML export settings of the active analysis,
	/// keeps them with the analysis, and exports at once on "Export Now".
	/// </summary>
	[Guid("8425F7AE-148F-42C3-B5B4-A265A5C51B6C")]
	[ProgId("RenmeLix.KmlExport.KmlSetupCmd")]
	[ComVisible(true)]
	public class KmlSetupCmd : BaseCommand
	{
		public const string ClassId = "8425F7AE-148F-42C3-B5B4-A265A5C51B6C";
		public const string ProgId = "RenmeLix.KmlExport.KmlSetupCmd";

		public KmlSetupCmd()
			: base("KmlSetupCmd", "Google Earth Export Settings...")
		{
			_sDefaultMessage = "Choose what the Google Earth export writes.";
			_sMessage = _sDefaultMessage;
			_sToolTip = "Google Earth Export Settings";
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

		/// <summary>Saved settings are shown again; new ones are kept only when the dialog is OK'd.</summary>
		public override void OnClick()
		{
			ICVAnalysis analysis = Extension.ActiveAnalysis;
			KmlExportSettings settings = KmlExportCmd.LoadSettings(analysis);
			ExportSettingsDlg dlg = new ExportSettingsDlg(analysis);
			if (!String.IsNullOrEmpty(settings.FileName))
				dlg.Settings = settings;
			if (dlg.ShowDialog(AppWindow) == DialogResult.OK)
			{
				KmlExportCmd.SaveSettings(dlg.Settings);
				if (dlg.ExportNow)
					KmlExportCmd.Export(dlg.Settings);
			}
			dlg.Dispose();
		}

		public override void OnCreate(object hook)
		{
			base.Application = (IApplication)hook;
		}

		private ICVApplication Extension
		{
			get { return (ICVApplication)base.FindMxExtension("RenmeLix.MxExtension.MxExtension"); }
		}
	}
}
