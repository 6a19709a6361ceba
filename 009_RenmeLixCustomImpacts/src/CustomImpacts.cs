using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Runtime.InteropServices;

using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.GeoAnalyst;
using ESRI.ArcGIS.Geoprocessor;

using RenmeLix.Wizard;											// creator wizard
using RenmeLix.Analysis;										// analysis functionalirty
using RenmeLix.UICore;											// UI wrapper classes and style routines
using RenmeLix.Controls;										// Special Controls
using RenmeLix.Exceptions;										// Handle RenmeLix Exceptions

namespace RenmeLix.CustomImpacts
{
	#region "CustomImpact"
	// This is the class that holds the information for each Impact type that is in Custom Impacts.
	public class CustomImpact
	{
		#region Class Variables	
		private string _CustomImpactName;		// Custom Impact Name
		private ecv_CustomImpactType _CustomImpactType; // Custom Impact Type
		private int _iLayerID;					// Layer ID 
		private string _FirstLayer;			// first layer
		private string _SecondLayer;			// second layer
		private bool _OverLapping;		// overlapping with another layer
		private string _TypeOfOverlap;			// type of overlapping with another layer
		private double _MaxDist;				// maximum distance to other layer
		private string _Units;	// units of measurement
		private string _Assumption;
		private RenmeLix.Analysis.ICVAnalysis _Analysis;

		#endregion
		#region Constructors
		/// <summary>
		/// The analysis reference is stored so the impact is tied to the analysis that created it.
		/// </summary>
		public CustomImpact(RenmeLix.Analysis.ICVAnalysis analysis)
		{
			_Analysis = analysis;
		}

		public void Load(System.Collections.IDictionary settings)
		{
			// A missing "CustomImpacts" entry is tolerated; the cast below runs only when the
			// entry exists and throws if it is not a dictionary.
			object Results = settings["CustomImpacts"];
			if (Results != null)
			{
				System.Collections.IDictionary node = (System.Collections.IDictionary)Results;
			}
			object objHideRefLayerSetting = settings["HideRefLayers"];
			return;
		}

		/// <summary>
		/// Writes a new empty Hashtable under "Layers" on every call, replacing whatever that key
		/// held before.
		/// </summary>
		public void Save(System.Collections.IDictionary settings)
		{
			System.Collections.Hashtable ParametersNode = null;
			{
				ParametersNode = new System.Collections.Hashtable();
			}
			settings["Layers"] = ParametersNode;
		}
		#endregion
		#region Properties
		public string CustomImpactName
		{
			get { return (_CustomImpactName); }
			set {_CustomImpactName = value;}
		}

		public ecv_CustomImpactType CustomImpactType
		{
			get { return (_CustomImpactType); }
			set {_CustomImpactType = value;}
		}

		public int ArcLayerID
		{
			get { return (_iLayerID); }
			set {_iLayerID = value;}
		}

		// First layer.
		public string FirstLayer
		{
			get { return (_FirstLayer); }
			set {_FirstLayer = value;}
		}
		
		// Second layer.
		public string SecondLayer
		{
			get { return (_SecondLayer); }
			set {_SecondLayer = value;}
		}

		// Whether the features overlap with another layer.
		public bool OverlappingOtherLayer
		{
			get { return (_OverLapping); }
			set {_OverLapping = value;}
		}

		// Type of overlap.
		public string TypeOfOverlap
		{
			get { return (_TypeOfOverlap); }
			set {_TypeOfOverlap = value;}
		}

		// Maximum distance to features of another layer.
		public double MaximumDist
		{
			get { return (_MaxDist); }
			set {_MaxDist = value;}
		}
		
		// Units of measurement for distance (meters miles yards feet).
		public string UnitsOfMeasurement
		{
			get { return (_Units); }
			set {_Units = value;}
		}

		#endregion
	}
	#endregion

	#region "CustomImpactsHelp"
	/// <summary>
	/// Help topic paths are relative to the compiled help file named by HTML_HELP_FILE.
	/// </summary>
	public class CustomImpact_Help
		{
			public const string HTML_HELP_FILE			= @"Scenario_360_help.chm";
			public const string About_the_Custom_Impacts_Wizard = @"Custom_Impacts_Wizard\About_the_Custom_Impacts_Wizard.htm";
			public const string Add_amounts_per_feature_attribute_like_length_or_area = @"Custom_Impacts_Wizard\Add_amounts_per_feature_attribute_like_length_or_area.htm";
			public const string Classify_and_count_features_by_attribute_value = @"Custom_Impacts_Wizard\Classify_and_count_features_by_attribute_value.htm";
			public const string Classify_and_Count_Features_by_Proximity_to_Other_Features = @"Custom_Impacts_Wizard\Classify_and_Count_Features_by_Proximity_to_Other_Features.htm";
			public const string Count_features_based_on_location = @"Custom_Impacts_Wizard\Count_features_based_on_location.htm";
			public const string Count_items_in_features = @"Custom_Impacts_Wizard\Count_items_in_features.htm";
			public const string Creating_more_than_5_classes = @"Custom_Impacts_Wizard\Creating_more_than_5_classes.htm";
			public const string Custom_Impacts_Outputs = @"Custom_Impacts_Wizard\Custom_Impacts_Outputs.htm";
			public const string Custom_Impacts_Model_Types = @"Custom_Impacts_Wizard\Custom_Impacts_Model_Types.htm";
			public const string Data_Required_to_Use_the_Custom_Impacts_Wizard = @"Custom_Impacts_Wizard\Data_Required_to_Use_the_Custom_Impacts_Wizard.htm";
			/// <summary>
			/// The constant name and the topic file name differ (Custom vs Common); the path is
			/// what gets opened.
			/// </summary>
			public const string Working_with_the_Custom_Impacts_Wizard	= @"Custom_Impacts_Wizard\Working_with_the_Common_Impacts_Wizard.htm";

	}
	#endregion

	#region CustomImpactsDecisionTool
	// This is the main class for the CustomImpacts Decisiontool.
	[ComVisible(true)]
	[Guid(CustomImpactsDecisionTool.ClassId)]
	[ProgId(CustomImpactsDecisionTool.ProgId)]
	public class CustomImpactsDecisionTool : RenmeLix.Analysis.ICVDecisionTool
	{
		#region Class variables and Constants
		private RenmeLix.Analysis.ICVAnalysis _Analysis;							// interface to the Scenario 360 Analysis
		private RenmeLix.Analysis.ecv_DecisionToolStatus _Status;					// the status of the impact tool
		private CustomImpact _CustomImpact	;										// the CustomImpacts object

		private System.Collections.Hashtable _CustomImpactNames;						

		private RenmeLix.Analysis.ICVLayer _Layer_CustomImpacts;					// Parameter storage layer


		// Custom Impact Inputs
		private const string _sCustomImpact = "Custom Impact: Custom Impact";					// Key to the Custom Impact variables
		private const string _sASSUMPTIONS = "Custom Impacts: Assumption Names List";			// Key to the Assumptions variables
		private const string _sCHARTS = "Custom Impacts: Chart Names List";						// Key to the Chart variables
		private const string _sINDICATORS = "Custom Impacts: Indicators List";					// Key to the Indicators variables

		// The Guid strings for registry registration are stored here
		public const string ClassId = "4E237B89-4B38-4f5c-8257-65BA568155ED";
		public const string InterfaceId = "A7C72025-92AA-4b4a-B477-DFF5C92D950A";
		public const string EventsId = "9982E6AF-37EF-4548-A913-FCCF809B7156";

		// The COM (not .NET) class name is stored here
		public const string ProgId = "RenmeLix.CustomImpacts.DecisionTool";

		#endregion
		#region Constructors
		public CustomImpactsDecisionTool()
		{
		}

		public CustomImpact Settings
		{
			get { return(_CustomImpact); }
		}
		#endregion

		#region CVDecionTool Overrides
		/// <summary>
		/// Called when the tool is registered by COM. Registers the
		/// managed user interface commands so they appear in the
		/// Scenario 360 user interface.
		/// </summary>
		[ComRegisterFunction()]
		[ComVisible(false)]
		static public void OnRegister(string regKey)
		{
			try
			{
				RenmeLix.Analysis.CVDecisionTool.Register(regKey);
			}
			catch (System.Exception)
			{
			}
		}

		/// <summary>
		/// Mirrors OnRegister; unregister failures are also swallowed so uninstall can proceed.
		/// </summary>
		[ComUnregisterFunction()]
		[ComVisible(false)]
		static public void OnUnregister(string regKey)
		{
			try
			{
				RenmeLix.Analysis.CVDecisionTool.Unregister(regKey);
			}
			catch (System.Exception)
			{
			}
		}

		/* ----------------------------------------------
		 * IPersist Methods and Properties
		 * ---------------------------------------------- */

		public static string ToolName
		{
			get { return "Custom Impacts"; }
		}

		public System.Guid CLSID
		{
			get {return new System.Guid(ClassId);}
		}

		public string CommandID
		{
			get { return "RenmeLix.CustomImpacts.CustomImpactsCmd"; }
		}

		public string CommandCategory
		{
			get
			{
				// Category string under which the host groups this tool's command; it must match
				// what the host expects.
				return "1cvdecision";
			}
		}

		/* ----------------------------------------------
		 * IScenario360DecisionTool Methods and Properties
		 * ---------------------------------------------- */

		public bool Load(System.Collections.IDictionary settings)
		{
			// Returns false when no CustomImpact has been assigned; this class never creates one,
			// so Load fails until one is set.
			// The model's indicator names are read back under the key Save writes them under.
			CustomImpactNames = (System.Collections.Hashtable)settings[_sCustomImpact];
			if (_CustomImpact == null) return(false);
			_CustomImpact.Load(settings);
			return(true);
		}

		public void Save(System.Collections.IDictionary settings)
		{
			// Stores the names table as is, so a null table is saved as null under this key.
			settings[_sCustomImpact] = CustomImpactNames;

		}

		public string Name
		{
			get {return ToolName;}
		}

		public bool RequiresLicense 
		{
			get {return false;}
		}

		public int LicenseModule 
		{
			get {return 0;}
		}


		public void Shutdown()
		{
		}


		/// <summary>
		/// The secret number is not checked; Start always succeeds and only records the analysis.
		/// </summary>
		public bool Start(RenmeLix.Analysis.ICVAnalysis analysis, long SecretNumber)
		{
			_Analysis = analysis;
			return true;
		}

		public bool Start(RenmeLix.Analysis.ICVAnalysis analysis, bool moduleEnabled)
		{
			// Passes zero as the secret number, which the other overload ignores.
			return (Start(analysis, (long)0));
		}


		public RenmeLix.Analysis.ecv_DecisionToolStatus Status
		{
			// Always reports OK regardless of whether Start has been called.
			get {return ecv_DecisionToolStatus.Enabled;}
		}

	
		#endregion

		public bool VerifySecretNumber(long iSecret)
		{
			// Accepts any value.
			return(true);
		}

		public bool LoadFromTemplate(RenmeLix.Analysis.ICVAnalysis templateAnalysis)
		{
			// Returning false reports that nothing was loaded from the template.
			return(false);
		}

		public RenmeLix.Analysis.ICVLayer CustomImpactsLayer
			{
				get { return _Layer_CustomImpacts;}
				set{_Layer_CustomImpacts = value;}
			}

		public System.Collections.Hashtable CustomImpactNames
		{
			get { return _CustomImpactNames;}
			set {_CustomImpactNames = value;}
		}
}
#endregion
}
