using System;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.MxExtension;
using RenmeLix.MxExtension.Tests;
using RenmeLix.Utility;
using Xunit;

// One ArcMap at a time: the tests share the process's install folder, registry and window system.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace RenmeLix.Indicators360.Tests
{
    /// <summary>
    /// The tool in the product's DecisionTools folder: ArcMap places its wizard command on the Tools menu, and each
    /// analysis starts it through the licence check (module 1), which refuses without a licence.
    /// </summary>
    public class LicenceTests
    {
        [Fact]
        public void The_tool_is_placed_and_refused_without_a_licence_and_starts_behind_the_check()
        {
            // The tool stays installed for the other tests of this process (the install folder is the process's own).
            RuntimeHelpers.RunClassConstructor(typeof(HostSession).TypeHandle);
            string sTool = Path.Combine(CVInfo.DecisionToolFolder, "RenmeLix.Indicators360.dll");
            File.Copy(typeof(Indicators360DecisionTool).Assembly.Location, sTool, true);
            // setup registers the installed tool's COM classes (regasm), as the host does for the parts it finds
            ArcMap.PartRegistration.Register(typeof(Indicators360DecisionTool).Assembly);
            License.LicenseRegistrySettings saved = License.LicenseRegistry.ReadLicenseSetting();
            LicenseServer.RefusingLicenseServer server = new LicenseServer.RefusingLicenseServer();
            server.StartLisen(0);
            try
            {
                License.LicenseRegistry.SaveLicenseSetting(new License.LicenseRegistrySettings
                {
                    Type = License.ecv_LicType.Network, ServerName = "localhost", ServerPort = server.Port, File = ""
                });
                using (HostSession host = new HostSession())
                {
                    ArcMap.BarItem bar = (ArcMap.BarItem)host.App.Bars.Find(CVToolsMenu.ProgId, false, false);
                    ToolStrip strip = new ToolStrip();
                    host.App.Bars.AddItems(bar.Definition, strip.Items, false, 0);
                    Assert.Contains(new Indicators360WizardCmd().Caption, strip.Items.Cast<ToolStripItem>().Select(i => i.Text));

                    ICVAnalysis analysis = host.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, Path.Combine(host.Folder, "Plan"), "Plan", "", "Base", "", true, null, "", ecv_SaveAnalysis.NoAction);
                    Assert.NotNull(analysis);
                    ICVDecisionTool tool = analysis.Tools[new Guid(Indicators360DecisionTool.ClassId)];
                    Assert.NotNull(tool);
                    Assert.Equal(ecv_DecisionToolStatus.InvalidLicense, tool.Status);
                    Indicators360WizardCmd cmd = host.Command<Indicators360WizardCmd>();
                    Assert.False(cmd.Enabled);
                    Assert.Contains("Disabled", cmd.Message);
                    Assert.Equal(Indicators360WizardCmd.ProgId, tool.CommandID);

                    Assert.True(tool.Start(analysis, true));
                    Assert.Equal(ecv_DecisionToolStatus.Enabled, tool.Status);
                }
            }
            finally
            {
                server.Shutdown();
                if (saved == null)
                    Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(License.LicenseRegistry.LicenseKey, false);
                else
                    License.LicenseRegistry.SaveLicenseSetting(saved);
            }
        }
    }
}
