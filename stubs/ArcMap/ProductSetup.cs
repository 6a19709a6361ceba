// Stand-in for the product's setup program (not part of this source), run by the host stand-in at its start: it gives
// the product what its setup gives it, the install, data and template folders under the product's registry keys
// (HKLM\SOFTWARE\RenmeLix\ dataDir; HKLM\SOFTWARE\RenmeLix\Scenario 360 installDir, TemplateDir), each a folder of
// its own beside ArcMap.exe (RenmeLix\, with DecisionTools\, Data\ and Templates\ in it). A value already set to a
// folder that exists is left as it is.
using System;
using System.IO;
using Microsoft.Win32;

namespace ArcMap
{
    internal static class ProductSetup
    {
        public static void Install()
        {
            string install = Path.Combine(Path.GetDirectoryName(typeof(ProductSetup).Assembly.Location), "RenmeLix");
            Directory.CreateDirectory(Path.Combine(install, "DecisionTools"));
            try
            {
                using (RegistryKey k = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\RenmeLix\"))
                    Set(k, "dataDir", Path.Combine(install, "Data"));
                using (RegistryKey k = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\RenmeLix\Scenario 360"))
                {
                    Set(k, "installDir", install);
                    Set(k, "TemplateDir", Path.Combine(install, "Templates"));
                }
            }
            catch (Exception ex) { Console.Error.WriteLine("ArcMap: cannot write the product's setup entries: " + ex.Message); }
        }

        private static void Set(RegistryKey key, string name, string folder)
        {
            if (Directory.Exists(Convert.ToString(key.GetValue(name)))) return;
            Directory.CreateDirectory(folder);
            key.SetValue(name, folder);
        }
    }
}
