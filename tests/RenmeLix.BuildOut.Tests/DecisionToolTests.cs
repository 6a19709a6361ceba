/*
 * Checks that the Build-Out tool is found by the analysis under its class id once its DLL is
 * copied into the decision-tool folder before a host session starts. The tool must then start
 * enabled and register its own report type, and the copied DLL is deleted in the finally.
 */
using System;
using System.IO;
using System.Runtime.CompilerServices;
using RenmeLix.Analysis;
using RenmeLix.MxExtension.Tests;
using RenmeLix.Utility;
using Xunit;

namespace RenmeLix.BuildOut.Tests
{
	public class DecisionToolTests
	{
		[Fact]
		public void The_tool_in_the_tool_folder_starts_with_the_analysis_and_adds_its_report_type()
		{
			// the tool DLL is put where setup installs it, before the host starts
			RuntimeHelpers.RunClassConstructor(typeof(HostSession).TypeHandle);
			// File.Copy overwrites any copy left by an earlier run, so the test can be repeated.
			string sTool = Path.Combine(CVInfo.DecisionToolFolder, "RenmeLix.BuildOut.dll");
			File.Copy(typeof(BuildOutDecisionTool).Assembly.Location, sTool, true);
			try
			{
				using (HostSession host = new HostSession())
				{
					ICVAnalysis analysis = host.Extension.NewAnalysis(ecv_NewAnalysisMethod.UseCurrentMap, Path.Combine(host.Folder, "Plan"), "Plan", "", "Base", "", true, null, "", ecv_SaveAnalysis.NoAction);
					// The analysis keys its tools by the GUID of the tool's class id.
					ICVDecisionTool tool = analysis.Tools[new Guid(BuildOutDecisionTool.ClassId)];
					Assert.NotNull(tool);
					Assert.True(tool.Start(analysis, true));
					Assert.Equal(ecv_DecisionToolStatus.Enabled, tool.Status);
					Assert.IsType<BuildOutReport>(((ICVReportCollection)analysis.Reports).GetReportByType(ecv_ReportType.BuildOutResults));
				}
			}
			finally
			{
				File.Delete(sTool);
			}
		}
	}
}
