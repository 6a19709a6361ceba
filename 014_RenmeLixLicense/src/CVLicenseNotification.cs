using System;
using Microsoft.Win32;

namespace RenmeLix.License
{
	/// <summary>
	/// The user's choice whether to be warned again of an expiring or expired license.
	/// </summary>
	public class CVLicenseNotification
	{
		private const string EXPIRING = "ShowExpiringWarning";
		private const string EXPIRED = "ShowExpiredWarning";

		public static void SetExpiringWarningFlag(bool showWarning)
		{
			SetFlag(EXPIRING, showWarning);
		}

		public static void SetExpiredWarningFlag(bool showWarning)
		{
			SetFlag(EXPIRED, showWarning);
		}

		/// <summary>
		/// True (show the warning) unless the user turned it off.
		/// </summary>
		public static bool GetExpirationWarningFlag(bool expiring)
		{
			using (RegistryKey key = Registry.CurrentUser.OpenSubKey(LicenseRegistry.LicenseKey))
			{
				if (key == null)
					return true;

				return Convert.ToInt32(key.GetValue(expiring ? EXPIRING : EXPIRED, 1)) != 0;
			}
		}

		private static void SetFlag(string name, bool showWarning)
		{
			using (RegistryKey key = Registry.CurrentUser.CreateSubKey(LicenseRegistry.LicenseKey))
			{
				key.SetValue(name, showWarning ? 1 : 0);
			}
		}
	}
}
