using System;
using System.IO;
using RenmeLix.Analysis;
using Xunit;

namespace RenmeLix.TemplateUtil.Tests
{
	/// <summary>
	/// Saving a super template (005's template wizard, "Save Entire Analysis"). The analysis here has
	/// no ArcMap document, so its scenarios have no map and the template holds the analysis alone;
	/// loading one needs the extension (ICVApplication.OpenAnalysis) and its document, which 015 brings.
	/// </summary>
	public class SuperTemplateTests : IDisposable
	{
		private readonly InstallFolder _install = new InstallFolder();

		public void Dispose()
		{
			_install.Dispose();
		}

		[Fact]
		public void SaveTemplate_WritesTheAnalysisUnderTheTemplateName_AndLeavesTheSourceAsItWas()
		{
			string folder = _install.Path;
			// a new analysis gets its geodatabase in its folder, as the host creates it
			Directory.CreateDirectory(Path.Combine(folder, "Growth"));
			AnalysisWorkspace.CreateFileGeodatabase(Path.Combine(folder, "Growth"), "CVAnalysis");
			CVAnalysis source = new CVAnalysis(null, null);
			source.Load(null, Path.Combine(folder, "Growth"), "Growth", "planner", "Town growth");
			source.ComputationsSuspended = true;
			source.UsesAccessGDB = false;
			source.Scenarios.NewScenarioWrapper("Base Scenario", "");
			source.Scenarios.NewScenarioWrapper("Infill", "Denser centre", "Base Scenario");
			source.Assumptions.NewAssumption("Growth Rate", ecv_RangeType.Continuous, false, "Economy", "Yearly growth", "%");
			source.Indicators.NewIndicator("Total Jobs", "Economy", "Jobs in town", "jobs", "100 * 2");
			string file = Path.Combine(folder, "town." + SuperTemplate.Extension);

			bool saved = new SuperTemplate(file).SaveTemplate(source, "Town Template", "For new towns");

			Assert.True(saved);
			Assert.Equal("Growth", source.Name);
			Assert.Equal("Town growth", source.Description);

			// The container: object count, data offset, then type and length of each object.
			string analysisFile = Path.Combine(folder, "template.xml");
			using (BinaryReader reader = new BinaryReader(File.OpenRead(file)))
			{
				Assert.Equal(1, reader.ReadInt32());
				Assert.Equal(24L, reader.ReadInt64());
				Assert.Equal(0, reader.ReadInt32());
				int length = (int)reader.ReadInt64();
				File.WriteAllBytes(analysisFile, reader.ReadBytes(length));
				Assert.Equal(reader.BaseStream.Length, reader.BaseStream.Position);
			}
			CVAnalysis template = new CVAnalysis(null, null);
			template.Load(null, analysisFile);
			Assert.Equal("Town Template", template.Name);
			Assert.Equal("For new towns", template.Description);
			Assert.Equal(2, template.Scenarios.Count);
			Assert.Equal("Base Scenario", template.Scenarios.BaseScenario.Name);
			Assert.True(template.Scenarios.Contains("Infill"));
			Assert.Equal("Yearly growth", template.Assumptions["Growth Rate"].Description);
			Assert.Equal("100 * 2", template.Indicators["Total Jobs"].FormulaString);
		}
	}
}
