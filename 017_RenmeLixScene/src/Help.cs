using System.Windows.Forms;

using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.ArcScene;

// RenmeLix.Constants stands nowhere, and nothing of it is used here.
using RenmeLix.BasicUI;

namespace RenmeLix.Scene
{
	/// <summary>
	/// Use the Help class to provide common routines for using Common/Components help system
	/// </summary>
	public class Help
	{

		/// <summary>
		/// The topic paths are relative to the help root and use backslashes.
		/// </summary>
		public const string Opening_a_Scenario_360_Analysis_in_ArcScene = @"3D\ArcScene\Opening_a_Scenario_360_Analysis_in_ArcScene.htm";
		public const string Saving_an_ArcScene_document = @"3D\ArcScene\Saving_an_ArcScene_document.htm";
		public const string Setting_up_a_scene_in_ArcScene = @"3D\ArcScene\Setting_up_a_scene_in_ArcScene.htm";
		/// <summary>
		/// These constants are topic locations only. The class has no instance state, so creating
		/// it serves no purpose beyond access to the constants.
		/// </summary>
		public const string The_Scenario_360_ArcScene_toolbar = @"3D\ArcScene\The_Scenario_360_ArcScene_toolbar.htm";
		public const string Using_Scenario_360_with_ArcScene = @"3D\ArcScene\Using_Scenario_360_with_ArcScene.htm";
		public const string Working_with_the_3D_Symbology_Wizard_in_ArcScene = @"3D\ArcScene\Working_with_the_3D_Symbology_Wizard_in_ArcScene.htm";

		/// <summary>
		/// Initializes a new instance of the <see cref="Help"/> class.
		/// </summary>
		public Help()
		{

		}

	}
}
