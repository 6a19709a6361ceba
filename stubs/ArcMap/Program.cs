// Stand-in for the ArcMap host program (ArcMap.exe / ArcScene.exe): not the real product. It does ArcMap's part for
// the project and no more: registers the parts' COM classes, starts their extensions, builds their menus, toolbars and
// dockable windows, shows the configured startup dialog, draws the focus map plainly and opens/saves .mxd documents.
// Command line: ArcMap.exe [document.mxd] [--run ProgID]... [--scene] [--parts folder]...
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using ESRI.ArcGIS.Framework;

namespace ArcMap
{
    internal static class Program
    {
        [STAThread]
        private static int Main(string[] args)
        {
            string document = null;
            bool scene = false;
            List<string> runs = new List<string>();
            List<string> partFolders = new List<string>();
            for (int i = 0; i < args.Length; i++)
            {
                string a = args[i];
                if (a == "--scene") scene = true;
                else if (a == "--run" && i + 1 < args.Length) runs.Add(args[++i]);
                else if (a == "--parts" && i + 1 < args.Length) partFolders.Add(args[++i]);
                else if (!a.StartsWith("--")) document = a;
                else
                {
                    Console.Error.WriteLine("usage: ArcMap.exe [document.mxd] [--run ProgID]... [--scene] [--parts folder]...");
                    return 2;
                }
            }

            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            HostSettings.Install();
            ProductSetup.Install();
            PartRegistration.LoadAndRegister(partFolders);

            AppROTClass.Launcher = HostApplication.Launch;

            HostApplication app = HostApplication.Create(scene);
            app.Shown += (s, e) => app.StartUp(document, runs, true);
            Application.Run(new HostContext { MainForm = app });
            return 0;
        }

        /// <summary>The program runs while one of its windows is open: an ArcScene started from ArcMap outlives it.</summary>
        private sealed class HostContext : ApplicationContext
        {
            protected override void OnMainFormClosed(object sender, EventArgs e)
            {
                Form next = AppROTClass.Running.OfType<HostApplication>().FirstOrDefault(a => a != sender && !a.IsDisposed);
                if (next != null) MainForm = next;
                else base.OnMainFormClosed(sender, e);
            }
        }
    }
}
