using System;
using System.IO;
using System.Linq;
using Microsoft.Win32;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.esriSystem;
using RenmeLix.Analysis;
using RenmeLix.MxExtension.Tests;
using Xunit;

namespace RenmeLix.Scene.Tests
{
	/// <summary>
	/// ArcMap with an analysis of two scenarios (Base and Plan) over parcels (a shapefile) and ArcScene
	/// started in the same process as the host starts it with --scene, with the scene extension as
	/// ArcScene loads it.
	/// </summary>
	internal sealed class ScenePlan : IDisposable
	{
		public readonly HostSession Map = new HostSession();
		public readonly ICVAnalysis Analysis;
		public readonly HostSession Scene;
		public readonly SceneExtension Extension;

		public ScenePlan()
		{
			Analysis = Map.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, Path.Combine(Map.Folder, "Town"), "Town", "", "Base", "", true, null, "", ecv_SaveAnalysis.NoAction);
			Analysis.Layers.AddLayer("parcels", (IDataset)DynamicLayerTests.ParcelsShapefile(Map.Folder));
			Analysis.Scenarios.NewScenario("Plan", false, Analysis.Scenarios["Base"]);
			Analysis.Save(true);
			ArcMap.PartRegistration.Register(typeof(SceneExtension).Assembly);
			Scene = new HostSession(true);
			UIDClass uid = new UIDClass();
			uid.Value = SceneExtension.ProgId;
			Extension = (SceneExtension)Scene.App.FindExtensionByCLSID(uid);
		}

		/// <summary>The analysis opened in the scene as ArcMap's hand-off opens it.</summary>
		public ICVAnalysis Open()
		{
			return Extension.OpenAnalysis(Analysis.Path, true);
		}

		public void Dispose()
		{
			Scene.Dispose();
			Map.Dispose();
		}
	}

	public class SceneTests
	{
		[Fact]
		public void Scene_opens_the_analysis_ArcMap_handed_on_through_the_registry()
		{
			using (ScenePlan plan = new ScenePlan())
			{
				using (RegistryKey key = Registry.CurrentUser.CreateSubKey(@"Software\RenmeLix\Scenario 360"))
					key.SetValue("OpenArcSceneAnalysis", plan.Analysis.Path);
				plan.Scene.Command<CVOpenRegistryAnalysisCmd>().OnClick();

				Assert.NotNull(plan.Extension.ActiveAnalysis);
				Assert.Equal(plan.Analysis.ID, plan.Extension.ActiveAnalysis.ID);
				// the analysis's layers are copied into the scene from ArcMap
				IMap scene = plan.Scene.App.HostDoc.FocusMap;
				Assert.Equal(new[] { "Alert Graphics", "parcels" }, Enumerable.Range(0, scene.LayerCount).Select(i => scene.get_Layer(i).Name).OrderBy(n => n).ToArray());
				using (RegistryKey key = Registry.CurrentUser.OpenSubKey(@"Software\RenmeLix\Scenario 360"))
					Assert.Equal("", key.GetValue("OpenArcSceneAnalysis"));
			}
		}
	}
}
