// Part of the stand-in for Hazus-MH (not part of this project): what its setup leaves in the registry (the uninstall
// entry, and the General settings: data and regions folders, the SQL Server instance, its login, the system catalog)
// and the folders it makes; Uninstall takes them out again.
using System.IO;
using Microsoft.Win32;

namespace Hazus
{
	public static class HazusSetup
	{
		public const string UninstallKey = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\HAZUS-MH";
		public const string GeneralKey = @"SOFTWARE\FEMA\HAZUS-MH\General";
		public const string SystemCatalog = "syHazus";

		/// <summary>Registers an install whose data is in dataFolder, its regions in dataFolder\Regions,
		/// its SQL Server at serverName (e.g. "127.0.0.1,port") with the login uid/pwd.</summary>
		public static void Install(string dataFolder, string serverName, string uid, string pwd)
		{
			Directory.CreateDirectory(Path.Combine(dataFolder, "Regions"));
			using (RegistryKey key = Registry.LocalMachine.CreateSubKey(UninstallKey))
				key.SetValue("DisplayName", "HAZUS-MH MR5");
			using (RegistryKey key = Registry.LocalMachine.CreateSubKey(GeneralKey))
			{
				key.SetValue("DataPath1", dataFolder);
				key.SetValue("RegionsPath", Path.Combine(dataFolder, "Regions"));
				key.SetValue("ServerName", serverName);
				key.SetValue("uid", uid);
				key.SetValue("pwd", pwd);
				key.SetValue("SystemCatalog", SystemCatalog);
			}
		}

		public static void Uninstall()
		{
			Registry.LocalMachine.DeleteSubKeyTree(UninstallKey, false);
			Registry.LocalMachine.DeleteSubKeyTree(@"SOFTWARE\FEMA\HAZUS-MH", false);
		}
	}
}
