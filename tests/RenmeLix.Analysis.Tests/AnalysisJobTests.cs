/*
 * Runs the analysis model end to end with no host window: each test gets a fresh analysis in its
 * own temporary folder with two scenarios, a Rate assumption and a Doubled indicator. Because
 * computations are suspended, tests call Update to run one element across every scenario before
 * reading values. From there they check indicator values, the CVAnalysisInfo.xml round trip,
 * settings serialization, chart cloning, the event log archive, delimited export, alerts and HTML
 * reports. Dispose releases the analysis and removes the folder.
 */
using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Threading.Tasks;
using System.Xml;
using System.Xml.Serialization;
using RenmeLix.Analysis;
using Xunit;

namespace RenmeLix.Analysis.Tests
{
	/// <summary>
	/// The jobs of the analysis model without a map document: computing indicators per
	/// scenario, saving and reading CVAnalysisInfo.xml, delimited export, alerts and the scenario
	/// report.
	/// </summary>
	[Collection("Install")]
	public class AnalysisJobTests : IDisposable
	{
		/// <summary>
		/// Unique per test instance, since xUnit builds a new class instance, and so runs this
		/// constructor, for each test.
		/// </summary>
		private readonly string _folder;
		private readonly CVAnalysis _analysis;
		private readonly ICVScenario _base;
		private readonly ICVScenario _growth;
		private readonly ICVAssumption _rate;
		private readonly ICVIndicator _double;

		public AnalysisJobTests()
		{
			_folder = Path.Combine(Path.GetTempPath(), "cvanalysis-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(_folder);
			// a new analysis gets its geodatabase in its folder, as the host creates it
			AnalysisWorkspace.CreateFileGeodatabase(_folder, "CVAnalysis");
			// The folder must already hold its geodatabase before LoadAnalysis is called.
			_analysis = new CVAnalysis(null, null);
			_analysis.LoadAnalysis(null, _folder, "Town", "Planner", "A test analysis");
			// Without a host window the scheduler can't show its progress; updates wait and the
			// tests run each element's own update.
			_analysis.ComputationsSuspended = true;
			_analysis.UsesAccessGDB = false;
			_base = _analysis.Scenarios.NewScenarioWrapper("Base", "Today");
			_growth = _analysis.Scenarios.NewScenarioWrapper("Growth", "More homes");
			_rate = _analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous);
			// Rate is 2 in Base and 5 in Growth, so Doubled works out to 2*2+3 = 7 and 5*2+3 = 13.
			_rate.SetValue(_base, new CVValue(2.0));
			_rate.SetValue(_growth, new CVValue(5.0));
			_double = _analysis.Indicators.NewIndicator("Doubled", "", "", "", "[Assumption:Rate] * 2 + Sum(1, 2)");
		}

		public void Dispose()
		{
			_analysis.Dispose();
			// An IOException on a file that is still held is swallowed so cleanup cannot fail a
			// test that already passed.
			try { Directory.Delete(_folder, true); } catch (IOException) { }
		}

		/// <summary>
		/// What the scheduler does for each scheduled element and scenario.
		/// </summary>
		private void Update(ICVElement element)
		{
			// Forced is set only for this loop and put back to None, so later calls outside Update
			// don't run under it.
			_analysis.CurrentExecutionConditions = ecv_FormulaExecutionCondition.Forced;
			// Enumerates every scenario in the analysis, including any added by the test itself.
			foreach (ICVScenario scenario in _analysis.Scenarios)
				element.Update(scenario);
			_analysis.CurrentExecutionConditions = ecv_FormulaExecutionCondition.None;
		}

		private void UpdateIndicators()
		{
			Update(_double);
		}

		[Fact]
		public void IndicatorFormulaGivesOneValuePerScenario()
		{
			UpdateIndicators();
			Assert.Equal(7.0, _double.GetValue(_base).AsNumber());
			Assert.Equal(13.0, _double.GetValue(_growth).AsNumber());

			// a lookup can name the scenario it reads
			ICVIndicator other = _analysis.Indicators.NewIndicator("GrowthRate", "", "", "", "[Assumption:Rate:Growth]");
			Update(other);
			// The lookup names Growth, so the value computed for Base is Growth's rate of 5, not
			// Base's 2.
			Assert.Equal(5.0, other.GetValue(_base).AsNumber());
		}

		[Fact]
		public void FormulaErrorsAreReportedNotThrown()
		{
			ICVIndicator broken = _analysis.Indicators.NewIndicator("Broken", "", "", "", "Sqrt(\"abc\") + 1");
			// With IgnoreAll, the bad Sqrt argument doesn't throw out of Update, and the Base
			// value is left at 0.
			_analysis.FormulaErrorStatus = ecv_FormulaErrorStatus.IgnoreAll;
			Update(broken);
			Assert.Equal(0.0, broken.GetValue(_base).AsNumber());
		}

		[Fact]
		public void AnalysisIsWrittenAndReadBack()
		{
			UpdateIndicators();
			_analysis.Charts.NewChart("Homes", ecv_ChartType.Column);
			_analysis.SaveAnalysis("");
			string file = Path.Combine(_folder, "CVAnalysisInfo.xml");
			XmlDocument xml = new XmlDocument();
			xml.Load(file);
			// The Version attribute written on the root element must match this exact string.
			Assert.Equal("2.2.0.9", xml.DocumentElement.GetAttribute("Version"));

			CVAnalysis read = new CVAnalysis(null, null);
			try
			{
				// Loading with only the folder reads back the saved file, which must restore the
				// name, scenarios, values and charts.
				read.LoadAnalysis(null, _folder);
				Assert.Equal("Town", read.Name);
				Assert.Equal(2, read.Scenarios.Count);
				Assert.Equal("Growth", read.Scenarios["Growth"].Name);
				Assert.Equal(5.0, read.Assumptions["Rate"].GetValue(read.Scenarios["Growth"]).AsNumber());
				ICVIndicator indicator = (ICVIndicator)read.Indicators["Doubled"];
				Assert.Equal(13.0, indicator.GetValue(read.Scenarios["Growth"]).AsNumber());
				// The formula is stored in a spaced token form, so the text read back differs from
				// the text that was typed.
				Assert.Equal("[ Assumption:Rate ] * 2 + Sum ( 1, 2 )", indicator.FormulaString);
				Assert.Equal(ecv_ChartType.Column, read.Charts["Homes"].Type);
			}
			finally
			{
				read.Dispose();
			}
		}

		/// <summary>
		/// Tool settings as CVConfigurationManager writes and reads them: a property left empty
		/// is read back, and so is the settings entry after it.
		/// </summary>
		[Fact]
		public void ToolSettingsAreWrittenAndReadBack()
		{
			SampleSettings first = new SampleSettings(), second = new SampleSettings();
			first.Properties["Color"] = "red";
			first.Properties["Label"] = "";
			second.HostName = "Second";
			// The extra type list lets XmlSerializer write and read the SampleSettings subclass
			// through the base-typed array.
			XmlSerializer serializer = new XmlSerializer(typeof(CVConfigSettingsList), new[] { typeof(SampleSettings) });
			StringWriter text = new StringWriter();
			serializer.Serialize(text, new CVConfigSettingsList { ConfigurationSettingsArray = new CVConfigurationSettings[] { first, second } });

			CVConfigSettingsList read = null;
			// Deserializing runs on a task with a 10 second wait, so a read that never ends fails
			// the test instead of hanging the run.
			Task reading = Task.Run(() => read = (CVConfigSettingsList)serializer.Deserialize(new StringReader(text.ToString())));
			Assert.True(reading.Wait(10000), "reading the settings does not end");
			Assert.Equal(2, read.ConfigurationSettingsArray.Length);
			Assert.Equal("red", read.ConfigurationSettingsArray[0].GetPropertyValue("Color"));
			// The key of the empty Label property must survive, not only non-empty values like
			// Color.
			Assert.True(read.ConfigurationSettingsArray[0].Properties.ContainsKey("Label"));
			Assert.Equal("Second", read.ConfigurationSettingsArray[1].HostName);
		}

		/// <summary>
		/// Overrides return fixed answers, giving the smallest concrete settings type the
		/// serializer can handle.
		/// </summary>
		public class SampleSettings : CVConfigurationSettings
		{
			public override object[] GetValidValues(string propertyKey) { return null; }
			public override Type GetValidType(string propertyKey) { return typeof(string); }
			public override string GetPropertyLabel(string propertyKey) { return propertyKey; }
			public override string GetDefaultValue(string propertyKey) { return ""; }
		}

		[Fact]
		public void ClonedChartKeepsItsSettingsAndItems()
		{
			ICVChart chart = _analysis.Charts.NewChart("Homes", ecv_ChartType.Bar);
			chart.NewItem(_double, Color.Red, "Doubled");

			// The clone is made into the same analysis the chart came from.
			ICVChart copy = AnalysisCopier.CloneChart(chart, _analysis);

			Assert.Equal("Homes", copy.Title);
			Assert.Equal(ecv_ChartType.Bar, copy.Type);
			Assert.Equal(1, copy.Items.Count);
		}

		[Fact]
		public void ClonedChartKeeps3D()
		{
			ICVChart chart = _analysis.Charts.NewChart("Homes", ecv_ChartType.Column);
			chart.Chart3D = true;

			ICVChart copy = AnalysisCopier.CloneChart(chart, _analysis);

			Assert.True(copy.Chart3D);
			Assert.Equal(ecv_ChartType.Column, copy.Type);
		}

		[Fact]
		public void ArchivedEventsLoadBackOnceAndKeepTheLogSettings()
		{
			ICVAnalysisEventLog log = _analysis.EventLog;
			log.Start();
			log.MaxNumberEvents = 2;
			for (int i = 0; i < 5; i++)
				log.Log("Event " + i, ecv_EventType.Other);
			log.Save();		// the newest two stay in the log file, the older ones go to the archive
			// Counted after Save, so the two LoadArchive calls below must leave the count
			// unchanged.
			int count = log.Count;

			log.LoadArchive();
			log.LoadArchive();

			Assert.Equal(count, log.Count);
			IDictionary settings = _analysis.GetExtendedProperties("AnalysisLogSettings");
			// The log's settings are kept as extended properties of the analysis under
			// AnalysisLogSettings.
			Assert.Equal(true, settings["LoggingOn"]);
			Assert.Equal(2, settings["MaxNumEvents"]);
		}

		[Fact]
		public void DelimitedExportHasAColumnPerScenario()
		{
			UpdateIndicators();
			StringWriter writer = new StringWriter();
			_analysis.ExportDelimited(writer, new ArrayList { _rate, _double }, ";");
			// Empty entries are dropped so a trailing newline doesn't add a blank line to the
			// comparison.
			string[] lines = writer.ToString().Split(new[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
			// Each cell is quoted, the header row lists Name and then the scenarios in creation
			// order, and whole numbers print without decimals.
			Assert.Equal(new[] { "\"Name\";\"Base\";\"Growth\"", "\"Rate\";\"2\";\"5\"", "\"Doubled\";\"7\";\"13\"" }, lines);
		}

		[Fact]
		public void AlertsAreEvaluatedPerScenario()
		{
			UpdateIndicators();
			ICVAlert alert = _analysis.Alerts.NewAlert("Too high", ecv_RangeType.Continuous, _double);
			((ICVContinuousRange)alert.Range).SetRange(0, 10, 1, true, true, true, true);
			alert.AlertInRange = false;		// the alert is on when the value is outside 0..10

			ArrayList active = null;
			// Only the list passed for Growth is kept, so the assertion below proves Growth's
			// evaluation reported the alert.
			_analysis.AlertsActivated += delegate(ArrayList activeAlerts, ArrayList inactiveAlerts, ICVScenario scenario)
			{
				if (scenario == _growth)
					active = activeAlerts;
			};
			_analysis.Alerts.EvaluateAll(_growth, true);

			Assert.False(alert.GetIsActive(_base));
			// 13 lies outside 0..10, so the alert is on in Growth, while 7 lies inside, so it
			// stays off in Base.
			Assert.True(alert.GetIsActive(_growth));
			Assert.NotNull(active);
			Assert.Contains(alert, active.ToArray());
		}

		[Fact]
		public void ScenarioReportIsWrittenAsHtml()
		{
			UpdateIndicators();
			ICVReport report = _analysis.Reports.NewReport("Town report", ecv_ReportType.ScenarioDetail);
			report.SetField("ReportType", "Detail");
			// The count field says how many IndicatorN fields follow; here only Indicator0 is
			// read.
			report.SetField("Indicators", "1");
			report.SetField("Indicator0", "Doubled");
			string reportFolder = Path.Combine(_folder, "Reports");
			Directory.CreateDirectory(reportFolder);

			string file = report.CreateReport(reportFolder);

			string html = File.ReadAllText(file);
			Assert.Contains("Town report", html);
			Assert.Contains("Doubled", html);
			// 13 is Doubled's Growth value, so the report shows per-scenario results.
			Assert.Contains("13", html);
			// No text starting with this marker may remain in the written HTML.
			Assert.DoesNotContain("<!--[", html);
			Assert.DoesNotContain("Alerts</h2>", html);		// sections not asked for are left out
			// CreateReport also writes a stylesheet and a print page next to the report.
			Assert.True(File.Exists(Path.Combine(reportFolder, "ReportStyle.css")));
			Assert.True(File.Exists(Path.Combine(reportFolder, "PrintReport.htm")));
		}

		[Theory]
		[InlineData(ecv_ChartType.Bar)]
		[InlineData(ecv_ChartType.Column)]		// drawn as columns too, as the Charts window draws it
		public void ReportChartsShowEachScenarioValue(ecv_ChartType type)
		{
			UpdateIndicators();
			ICVChart chart = _analysis.Charts.NewChart("Homes", type);
			chart.NewItem(_double, Color.Red, "Doubled");
			// A fixed 0..20 Y axis gives both scenario images the same scale, so their bar heights
			// can be compared.
			chart.AutoYSize = false;
			chart.YMin = 0;
			chart.YMax = 20;
			ICVReport report = _analysis.Reports.NewReport("Chart report", ecv_ReportType.ScenarioDetail);
			report.SetField("ReportType", "Detail");
			report.SetField("Charts", "1");
			report.SetField("Chart0", "Homes");
			string reportFolder = Path.Combine(_folder, "Reports");
			Directory.CreateDirectory(reportFolder);

			string html = File.ReadAllText(report.CreateReport(reportFolder));

			Assert.Contains("Images/Homes_Base.png", html);
			// the bar of each scenario's image stands as high as the indicator's value there (7 and 13)
			double baseBar = BarHeight(Path.Combine(reportFolder, "Images", "Homes_Base.png"));
			// One image is written per scenario, named by chart title and scenario name.
			double growthBar = BarHeight(Path.Combine(reportFolder, "Images", "Homes_Growth.png"));
			Assert.True(baseBar > 20);
			// 13/7 is about 1.857, so the ratio must fall within 1.807 to 1.907; the baseBar > 20
			// check keeps pixel rounding small against that tolerance.
			Assert.InRange(growthBar / baseBar, 13.0 / 7 - 0.05, 13.0 / 7 + 0.05);
		}

		/// <summary>
		/// The longest run of red pixels down one column of the image: the red bar's height.
		/// </summary>
		private static int BarHeight(string file)
		{
			// The maximum over all columns, so the tallest column through the bar gives the
			// height.
			int longest = 0;
			using (Bitmap image = new Bitmap(file))
			{
				for (int x = 0; x < image.Width; x++)
				{
					int run = 0;
					for (int y = 0; y < image.Height; y++)
					{
						Color c = image.GetPixel(x, y);
						// A pixel counts as red when R is above 200 and G and B are below 80; any
						// other pixel resets the run to zero.
						run = (c.R > 200 && c.G < 80 && c.B < 80) ? run + 1 : 0;
						longest = Math.Max(longest, run);
					}
				}
			}
			return longest;
		}
	}
}
