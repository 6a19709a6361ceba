using System;
using Microsoft.Win32;

namespace RenmeLix.License
{
	/// <summary>
	/// License settings as kept in the registry: the license type, the license server and port,
	/// the license file, and the ID and password of a floating license.
	/// </summary>
	public class LicenseRegistrySettings
	{
		private ecv_LicType _Type = ecv_LicType.Unknown;
		private string _ServerName = "";
		private int _ServerPort = 0;
		private string _File = "";
		private int _LicenseID = 0;
		private string _Password = "";

		public ecv_LicType Type
		{
			get { return _Type; }
			set { _Type = value; }
		}

		public string ServerName
		{
			get { return _ServerName; }
			set { _ServerName = value; }
		}

		public int ServerPort
		{
			get { return _ServerPort; }
			set { _ServerPort = value; }
		}

		public string File
		{
			get { return _File; }
			set { _File = value; }
		}

		public int LicenseID
		{
			get { return _LicenseID; }
			set { _LicenseID = value; }
		}

		public string Password
		{
			get { return _Password; }
			set { _Password = value; }
		}

		/// <summary>
		/// Settings are equal when every stored value is equal.
		/// </summary>
		public override bool Equals(object obj)
		{
			LicenseRegistrySettings other = obj as LicenseRegistrySettings;

			if (other == null)
				return false;

			return _Type == other._Type && _ServerName == other._ServerName && _ServerPort == other._ServerPort
				&& _File == other._File && _LicenseID == other._LicenseID && _Password == other._Password;
		}
	}

	/// <summary>
	/// Reads and writes the license settings under the local machine's license key.
	/// </summary>
	public class LicenseRegistry
	{
		private const string TYPE = "LicenseType";
		private const string SERVER = "ServerName";
		private const string PORT = "ServerPort";
		private const string FILE = "LicenseFile";
		private const string ID = "LicenseID";
		private const string PASSWORD = "Password";

		public static string LicenseKey
		{
			get { return LicenseUtilities.LoadString("str_lic_regkey_license_info"); }
		}

		/// <summary>
		/// Reads the license settings.
		/// </summary>
		/// <returns>The settings, or null when the license key does not exist</returns>
		public static LicenseRegistrySettings ReadLicenseSetting()
		{
			using (RegistryKey key = Registry.LocalMachine.OpenSubKey(LicenseKey))
			{
				if (key == null)
					return null;

				LicenseRegistrySettings settings = new LicenseRegistrySettings();
				settings.Type = (ecv_LicType)Convert.ToInt32(key.GetValue(TYPE, (int)ecv_LicType.Unknown));
				settings.ServerName = Convert.ToString(key.GetValue(SERVER, ""));
				settings.ServerPort = Convert.ToInt32(key.GetValue(PORT, 0));
				settings.File = Convert.ToString(key.GetValue(FILE, ""));
				settings.LicenseID = Convert.ToInt32(key.GetValue(ID, 0));
				settings.Password = Convert.ToString(key.GetValue(PASSWORD, ""));
				return settings;
			}
		}

		/// <summary>
		/// Writes the license settings.
		/// </summary>
		public static void SaveLicenseSetting(LicenseRegistrySettings settings)
		{
			using (RegistryKey key = Registry.LocalMachine.CreateSubKey(LicenseKey))
			{
				key.SetValue(TYPE, (int)settings.Type);
				key.SetValue(SERVER, settings.ServerName ?? "");
				key.SetValue(PORT, settings.ServerPort);
				key.SetValue(FILE, settings.File ?? "");
				key.SetValue(ID, settings.LicenseID);
				key.SetValue(PASSWORD, settings.Password ?? "");
			}
		}

		/// <summary>
		/// Records a license file and its type, keeping the other settings.
		/// </summary>
		public static void SaveLicenseInfo(string sLicenseFile, ecv_LicType type)
		{
			LicenseRegistrySettings settings = ReadLicenseSetting();
			if (settings == null)
				settings = new LicenseRegistrySettings();

			settings.File = sLicenseFile;
			settings.Type = type;
			SaveLicenseSetting(settings);
		}
	}
}
