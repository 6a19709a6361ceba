/*
 * Implements a decision tool that an analysis host registers through COM, starts, and asks for the
 * commands it offers. The tool holds publishing options: whether to export reports, whether to
 * export all of them, and named lists of reports and webshots. Load and Save move these options to
 * and from a settings dictionary. Status starts Disabled, becomes Enabled on Start, InvalidLicense
 * when the module is off, and Disabled again on Shutdown.
 */
using System;
using System.Drawing.Design;
using System.Windows.Forms;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Display;
using RenmeLix.Analysis;
using System.Collections;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Publisher;
using System.Collections.Generic;

namespace RenmeLix.Publish 
{
	[ComVisible(true)]
	[Guid("CF4CDDFD-7A0B-4C04-91B5-1070289B02C2")]
	[ProgId("RenmeLix.Publish.PublishTool")]
	public class PublishTool : ICVDecisionTool, ICVDecisionToolCommands
	{
		#region Member Variables
		public const string ClassId = "CF4CDDFD-7A0B-4C04-91B5-1070289B02C2";
		public const string ProgId = "RenmeLix.Publish.PublishTool";
		/// <summary>
		/// Never changed after construction; reported through LicenseModule.
		/// </summary>
		private int _licModule = 1;
		private bool _exportAllReports;
		private bool _exportReports;
		private ecv_DecisionToolStatus _status;
		private RenmeLix.Analysis.ICVAnalysis _analysis;
		private List< string > _exportedReports, _exportedWebshots;
		#endregion

		#region Tool Loader Support Functions
		[ComRegisterFunction()]
		static void ComRegister(String regKey)
		{
			// Registration is handed to the shared helper with the registry key that COM supplies.
			RenmeLix.Analysis.CVDecisionTool.Register(regKey);
		}

		[ComUnregisterFunction()]
		static void ComUnregister(String regKey)
		{
			RenmeLix.Analysis.CVDecisionTool.Unregister(regKey);
		}

		public static PublishTool GetPublishTool( RenmeLix.Analysis.ICVAnalysis analysis )
		{
			// Finds this tool's instance in the analysis by its class GUID; the cast throws if
			// that entry is not a PublishTool.
			return (PublishTool)analysis.Tools[ new Guid(ClassId) ];
		}
		#endregion

		public PublishTool()
		{
			_exportedReports = new List< string >();
			_exportedWebshots = new List< string >();
			_exportAllReports = true;
			_exportReports = true;
			// New tools export all reports by default and stay Disabled until Start is called.
			_status = ecv_DecisionToolStatus.Disabled;
		}

		#region Public Properties
		public RenmeLix.Analysis.ICVAnalysis Analysis
		{
			get { return _analysis; }
		}

		public List< string > ExportedReports
		{
			get { return _exportedReports; }
			// Dirty is flagged only when the whole list is assigned; adding items to the list
			// returned by the getter does not mark the analysis dirty.
			set { _exportedReports = value; if ( _analysis != null ) _analysis.Dirty = true; }
		}

		public List< string > ExportedWebshots
		{
			get { return _exportedWebshots; }
			set { _exportedWebshots = value; if ( _analysis != null ) _analysis.Dirty = true; }
		}

		public bool ExportAllReports
		{
			get { return _exportAllReports; }
			set { _exportAllReports = value; if ( _analysis != null ) _analysis.Dirty = true; }
		}

		public bool ExportReports
		{
			get { return _exportReports; }
			set { _exportReports = value; if ( _analysis != null ) _analysis.Dirty = true; }
		}
		#endregion

		#region ICVDecisionTool members
		/// <summary>
		/// Attaches the analysis, which lets the property setters mark it dirty, and always reports
		/// success.
		/// </summary>
		public bool Start(RenmeLix.Analysis.ICVAnalysis analysis, long SecretNumber)
		{
			_analysis = analysis;
			_status = ecv_DecisionToolStatus.Enabled;
			return true;	
		}
		public bool Start(ICVAnalysis analysis, bool moduleEnabled)
		{
			if(moduleEnabled)
			{
				return Start(analysis, 0L);	
			}
			else
			{
				// No analysis is attached on this path, so later setter calls do not flag Dirty.
				_status = ecv_DecisionToolStatus.InvalidLicense;
				return false;
			}
		}

		#endregion

		#region ICVDecisionToolCommands members
		public Guid CLSID
		{
			get
			{
				return new Guid(ClassId); 
			}
		}
		public string CommandID
		{
			get 
			{
				return "RenmeLix.Publish.PublishCmd";
			}
		}
		public bool RequiresLicense
		{
			get{return true;}
		}
		public int LicenseModule
		{
			get
			{
				return _licModule;
			}
		}
		
		public string CommandCategory
		{
			get
			{
				return "Presentation";
			}
		}
		public void Shutdown()
		{
			_status = ecv_DecisionToolStatus.Disabled;
		}

		#endregion

		#region Serialization Support Functions
		public string Name
		{
			get
			{
				return "Analysis Publisher";
			}
		}
		public bool Load(System.Collections.IDictionary settings)
		{
			// A missing key keeps the current flag, but a stored value that is not a bool makes
			// the cast throw.
			if ( settings.Contains("ExportReports") )
				_exportReports = (bool)settings["ExportReports"];
			if ( settings.Contains("AllReports") )
				_exportAllReports = (bool)settings["AllReports"];
			// Both lists are rebuilt on every load, so a missing or non-ArrayList entry leaves an
			// empty list rather than the previous contents.
			_exportedReports = new List< string >();
			ArrayList reportNames = settings["Reports"] as ArrayList;
			if ( reportNames != null )
				foreach ( string reportName in reportNames )
					_exportedReports.Add( reportName );
			_exportedWebshots = new List< string >();
			reportNames = settings["Webshots"] as ArrayList;
			if ( reportNames != null )
				foreach ( string reportName in reportNames )
					_exportedWebshots.Add( reportName );
			return true;
		}

		public void Save(System.Collections.IDictionary settings)
		{
			// Values are copied into ArrayLists because Load reads them back with an ArrayList
			// cast.
			ArrayList names = new ArrayList();
			settings["AllReports"] = _exportAllReports;
			settings["ExportReports"] = _exportReports;
			foreach ( string reportName in _exportedReports )
				names.Add( reportName );
			settings["Reports"] = names;
			ArrayList ws = new ArrayList();
			foreach ( string reportName in _exportedWebshots )
				ws.Add( reportName );
			settings["Webshots"] = ws;
		}

		public bool VerifySecretNumber(long iSecret)
		{
			// Returns true only when the argument equals the sum of the two fixed constants.
			return ( iSecret - 9834782734 - 9273751004686 == 0 );
		}

		public ecv_DecisionToolStatus Status
		{
			get
			{
				return _status;
			}
		}
		public bool LoadFromTemplate(ICVAnalysis templateAnalysis)
		{
			// Creating settings from a template is not supported, so this always returns false.
			return false;
		}
		#endregion

		public int CommandCount
		{
			get
			{
				return 2; //Run and Settings commands
			}
		}
		public string GetCommandCategory(int index)
		{
			return "Presentation";
		}

		public string GetCommandID(int index)
		{
			// Indexes match CommandCount: 0 is the run command, 1 is the settings command, and any
			// other index gets an empty string.
			switch (index)
			{
				case 0:
					return "RenmeLix.Publish.PublishCmd";
				case 1:
					return "RenmeLix.Publish.PublishSettingsCmd";
				default:
					return "";
			}
		}
	}
}
