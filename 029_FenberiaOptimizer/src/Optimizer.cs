/*
 * The command opens the Linear Optimizer wizard, but only when the active analysis has an
 * optimizer decision tool with a usable status. That tool is found in analysis.Tools by the
 * decision tool's ClassId. The decision tool gets its status from Start and Shutdown, and the
 * command's Enabled reads that status. Start adds a CVOpSimplex function to the analysis's formula
 * engine and keeps the analysis. Shutdown later removes that function by name and drops the
 * analysis. After the modal wizard closes, OnClick reports the tool as finished by its ToolName.
 */
using System;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.Framework;
using RenmeLix.Analysis;
using RenmeLix.Utility;

/* Optimizer.cs
 *
 * Description:
 *   The command that opens the Linear Optimizer wizard, and the decision tool that places it and
 *   registers the "Simplex" formula function (written for this build after 002's Allocator).
 */

namespace Fenberia.Optimizer
{
	[Guid("8A08A123-4C8C-44E8-90F9-5F15F3C4D574")]
	[ProgId("Fenberia.Optimizer.WizardCmd")]
	[ComVisible(true)]
	public class OptimizerWizardCmd : BaseCommand
	{
		public const string ClassId = "8A08A123-4C8C-44E8-90F9-5F15F3C4D574";
		/// <summary>
		/// The decision tool's CommandID returns this string, which is how the tool names this
		/// command, so it has to stay equal to the ProgId attribute.
		/// </summary>
		public const string ProgId = "Fenberia.Optimizer.WizardCmd";

		[ComRegisterFunction]
		[ComVisible(false)]
		public static void OnRegister(string regKey)
		{
			// Registers the class in the ArcMap commands component category under the registry key
			// that COM registration passes in.
			MxCommands.Register(regKey);
		}

		[ComUnregisterFunction]
		[ComVisible(false)]
		public static void OnUnRegister(string regKey)
		{
			MxCommands.Unregister(regKey);
		}

		public OptimizerWizardCmd()
			: base("OptimizerWizardCmd", "Linear Optimizer Wizard", CVResourceLoader.LoadBitmap("OptimizerWizard_16.bmp"))
		{
			_sDefaultMessage = "Find the best set of features, subject to constraints.";
			_sMessage = _sDefaultMessage;
			_sToolTip = "Open the Linear Optimizer wizard";
			_iHelpContextId = CVWinHelper.Tools_Optimizer_Wizard;
			_sCategory = "Scenario360";
		}

		/// <summary>
		/// The first failed check sets the status-bar message, as the Allocator's command does.
		/// </summary>
		public override bool Enabled
		{
			get
			{
				ICVAnalysis analysis = Extension.ActiveAnalysis;
				// The tool is looked up by the decision tool's class GUID, and a null analysis
				// short-circuits to a null tool, so the checks below never dereference it.
				ICVDecisionTool tool = analysis == null ? null : analysis.Tools[new Guid(OptimizerDecisionTool.ClassId)];

				// The checks run in this order, so a licensed tool in an analysis that is being
				// edited and also has no dynamic layers reports the editing message, not the layer
				// message.
				if (analysis == null)
					_sMessage = "There is no active analysis.";
				else if (tool == null || tool.Status == ecv_DecisionToolStatus.Disabled)
					_sMessage = "Optimizer tool is unavailable.";
				else if (tool.Status == ecv_DecisionToolStatus.InvalidLicense)
					_sMessage = "Optimizer tool is unavailable - license required.";
				else if (analysis.EditingAnalysisWorkspace)
					_sMessage = "Optimizer tool is unavailable - please end your editing session before using the Optimizer Wizard.";
				else if (!analysis.Layers.HasDynamicLayers)
					_sMessage = "You must have at least one dynamic layer in your analysis.";
				else
				{
					// Putting the default back stops an earlier failure message from staying on
					// the status bar once every check passes.
					_sMessage = _sDefaultMessage;
					return true;
				}
				return false;
			}
		}

		public override void OnClick()
		{
			Wizard wizard = new Wizard(this.Extension.FormsManager);

			// ShowDialog blocks, so DecisionToolFinish below runs only after the wizard is closed,
			// whatever way it was closed.
			wizard.ShowDialog();

			this.Extension.ActiveAnalysis.DecisionToolFinish(OptimizerDecisionTool.ToolName, false);
		}

		public override void OnCreate(object hook)
		{
			// The hook is cast directly, so a hook that is not an IApplication throws
			// InvalidCastException.
			base.Application = (IApplication)hook;
		}

		private ICVApplication Extension
		{
			get { return (ICVApplication)base.FindMxExtension("RenmeLix.MxExtension.MxExtension"); }
		}
	}

	[Guid("B1EBC79B-27B8-4DCA-9713-AB8A84B81E89")]
	[ProgId("Fenberia.Optimizer.DecisionTool")]
	[ComVisible(true)]
	public class OptimizerDecisionTool : ICVDecisionTool
	{
		/// <summary>
		/// CLSID and the command's tool lookup both build their Guid from this string, so it has to
		/// match the Guid attribute.
		/// </summary>
		public const string ClassId = "B1EBC79B-27B8-4DCA-9713-AB8A84B81E89";
		public const string ProgId = "Fenberia.Optimizer.DecisionTool";

		[ComRegisterFunction]
		[ComVisible(false)]
		public static void OnRegister(string regKey)
		{
			try
			{
				// Any exception is swallowed, so a failure here does not abort COM registration of
				// the assembly.
				CVDecisionTool.Register(regKey);
			}
			catch (Exception)
			{
			}
		}

		[ComUnregisterFunction]
		[ComVisible(false)]
		public static void OnUnregister(string regKey)
		{
			try
			{
				CVDecisionTool.Unregister(regKey);
			}
			catch (Exception)
			{
			}
		}

		/// <summary>
		/// Written by Start and Shutdown and read through Status by the command's Enabled check.
		/// </summary>
		private ecv_DecisionToolStatus _Status;
		/// <summary>
		/// Kept only so that Shutdown can reach the formula engine the function was added to.
		/// </summary>
		private ICVAnalysis _Analysis;

		public static string ToolName
		{
			get { return "Optimizer"; }
		}

		public string Name
		{
			get { return ToolName; }
		}

		public Guid CLSID
		{
			get { return new Guid(ClassId); }
		}

		public string CommandID
		{
			get { return OptimizerWizardCmd.ProgId; }
		}

		public string CommandCategory
		{
			get { return "CVPrediction"; }
		}

		public bool RequiresLicense
		{
			get { return true; }
		}

		public int LicenseModule
		{
			get { return 1; }
		}

		public ecv_DecisionToolStatus Status
		{
			get { return _Status; }
		}

		public bool Load(System.Collections.IDictionary settings)
		{
			return false;
		}

		public void Save(System.Collections.IDictionary settings)
		{
		}

		public bool LoadFromTemplate(ICVAnalysis templateAnalysis)
		{
			return false;
		}

		public bool Start(ICVAnalysis analysis, long SecretNumber)
		{
			// The status is set to Enabled before the function is added, and Start always returns
			// true.
			_Status = ecv_DecisionToolStatus.Enabled;
			_Analysis = analysis;
			_Analysis.FormulaEngine.AddFunction(new CVOpSimplex(analysis));
			return true;
		}

		/// <summary>
		/// Without the module the function is not added and the status tells the command why.
		/// </summary>
		public bool Start(ICVAnalysis analysis, bool moduleEnabled)
		{
			// With the module, this delegates to the other overload with 0 as the number.
			if (moduleEnabled)
				return Start(analysis, 0L);

			// InvalidLicense makes the command report "license required", and the formula function
			// is never added.
			_Status = ecv_DecisionToolStatus.InvalidLicense;
			return false;
		}

		public void Shutdown()
		{
			_Status = ecv_DecisionToolStatus.Disabled;
			if (_Analysis != null)
			{
				// The function is removed by the name "Simplex", not by the object Start added.
				_Analysis.FormulaEngine.RemoveFunction("Simplex");
				// Clearing the analysis makes a second Shutdown only set the status again.
				_Analysis = null;
			}
		}

		public bool VerifySecretNumber(long iSecret)
		{
			return ((iSecret - 8982034 - 9283498230493 - 78574895 == 0));
		}
	}
}
