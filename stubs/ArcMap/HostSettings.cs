// Stand-in for the ArcMap host program: the registry entries an ArcMap install holds and the host reads.
// HKLM\SOFTWARE[\Wow6432Node]\ESRI\Desktop10.8: InstallDir (the folder whose bin\ holds ArcMap.exe; the launcher
// 030 Start360 starts <InstallDir>\bin\ArcMap.exe), ArcMap\Settings: StartupProgID, ShowStartup (read at start);
// HKCU\SOFTWARE\ESRI\Desktop10.8\ArcMap\Settings\GettingStarted (AddDataOnStartup, kept for the launcher);
// HKCU\Software\ESRI\ArcMap\Settings\PremierToolbars\{CLSID} (toolbars shown at start);
// HKCU\Software\ESRI\ArcMap\Extensions: the saved State of each extension, by ProgID.
using System;
using System.IO;
using Microsoft.Win32;

namespace ArcMap
{
    internal static class HostSettings
    {
        public const string Release = "10.8";

        /// <summary>The product key as a 32-bit program sees it (a 64-bit process reads it under Wow6432Node).</summary>
        public static string DesktopKey
        {
            get { return (IntPtr.Size == 8 ? @"SOFTWARE\Wow6432Node\ESRI\Desktop" : @"SOFTWARE\ESRI\Desktop") + Release; }
        }

        public static string SettingsKey { get { return DesktopKey + @"\ArcMap\Settings"; } }
        public const string UserSettingsKey = @"Software\ESRI\ArcMap\Settings";
        public const string PremierToolbarsKey = @"Software\ESRI\ArcMap\Settings\PremierToolbars";
        public const string ExtensionsKey = @"Software\ESRI\ArcMap\Extensions";

        /// <summary>Writes what the installer and the first start leave: InstallDir and the settings keys.</summary>
        public static void Install()
        {
            string exeDir = Path.GetDirectoryName(typeof(HostSettings).Assembly.Location);
            string installDir = string.Equals(Path.GetFileName(exeDir), "bin", StringComparison.OrdinalIgnoreCase)
                ? Path.GetDirectoryName(exeDir) : exeDir;
            try
            {
                using (RegistryKey k = Registry.LocalMachine.CreateSubKey(DesktopKey)) k.SetValue("InstallDir", installDir + Path.DirectorySeparatorChar);
                using (RegistryKey k = Registry.LocalMachine.CreateSubKey(SettingsKey)) { }
            }
            catch (Exception ex) { Console.Error.WriteLine("ArcMap: cannot write the install entries: " + ex.Message); }
            using (RegistryKey k = Registry.CurrentUser.CreateSubKey(@"SOFTWARE\ESRI\Desktop" + Release + @"\ArcMap\Settings\GettingStarted")) { }
            using (RegistryKey k = Registry.CurrentUser.CreateSubKey(UserSettingsKey)) { }
        }

        /// <summary>The startup dialog's ProgID when ShowStartup is 1, else null.</summary>
        public static string StartupDialogProgID()
        {
            // Mono's registry puts another process's writes on disk up to 3 s later, and the launcher (030 Start360)
            // writes these values just before it starts ArcMap: read them no sooner than that after the start.
            double sinceStart = (DateTime.Now - System.Diagnostics.Process.GetCurrentProcess().StartTime).TotalMilliseconds;
            if (sinceStart < 3500) System.Threading.Thread.Sleep(3500 - (int)sinceStart);
            using (RegistryKey k = Registry.LocalMachine.OpenSubKey(SettingsKey))
            {
                if (k == null) return null;
                if (Convert.ToInt32(k.GetValue("ShowStartup", 0)) != 1) return null;
                string progId = Convert.ToString(k.GetValue("StartupProgID"));
                return string.IsNullOrEmpty(progId) ? null : progId;
            }
        }

        public static bool IsPremierToolbar(Guid clsid)
        {
            using (RegistryKey k = Registry.CurrentUser.OpenSubKey(PremierToolbarsKey + @"\{" + clsid.ToString().ToUpperInvariant() + "}"))
            using (RegistryKey k2 = Registry.CurrentUser.OpenSubKey(PremierToolbarsKey + @"\{" + clsid + "}"))
                return k != null || k2 != null;
        }

        public static int? SavedExtensionState(string progId)
        {
            using (RegistryKey k = Registry.CurrentUser.OpenSubKey(ExtensionsKey))
            {
                object v = k == null ? null : k.GetValue(progId);
                return v == null ? (int?)null : Convert.ToInt32(v);
            }
        }

        public static void SaveExtensionState(string progId, int state)
        {
            using (RegistryKey k = Registry.CurrentUser.CreateSubKey(ExtensionsKey)) k.SetValue(progId, state);
        }
    }
}
