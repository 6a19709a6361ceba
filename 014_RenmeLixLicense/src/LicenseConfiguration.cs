using System;
using System.IO;
using Microsoft.Win32;

namespace RenmeLix.License
{
	/// <summary>
	/// Where the license files of this machine are kept.
	/// </summary>
	public class LicenseConfiguration
	{
		/// <summary>
		/// The license directory named in the license key, or the common application data
		/// folder of RenmeLix.
		/// </summary>
		public static string LicenseDirectory
		{
			get
			{
				string sDir = null;

				using (RegistryKey key = Registry.LocalMachine.OpenSubKey(LicenseRegistry.LicenseKey))
				{
					if (key != null)
						sDir = key.GetValue(LicenseUtilities.LoadString("str_lic_regkey_license_directory"), "") as string;
				}

				if (String.IsNullOrEmpty(sDir))
					sDir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "RenmeLix");

				return sDir;
			}
		}

		/// <summary>
		/// The license file of this product in the license directory.
		/// </summary>
		public static string LicenseFileFullPath
		{
			get { return Path.Combine(LicenseDirectory, LicenseUtilities.LoadString("str_lic_scenario360_filename")); }
		}

		/// <summary>
		/// A trial is the product's license file holding a trial license.
		/// </summary>
		public static string TrialLicenseFileFullPath
		{
			get { return LicenseFileFullPath; }
		}
	}
}
