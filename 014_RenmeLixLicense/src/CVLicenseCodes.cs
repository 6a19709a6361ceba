using System;
using System.Text;
using RenmeLix.Analysis;

namespace RenmeLix.License
{
	/// <summary>
	/// Plain text for the license library's result codes (ecv_LicenseResult).
	/// </summary>
	public class CVLicenseCodes
	{
		/// <summary>
		/// The text of a known code, e.g. ERR_CANNOT_OPEN_FILE gives "Cannot open file.";
		/// any other code gives "Unknown license error N."
		/// </summary>
		public static string GetFriendlyMessage(int code)
		{
			if (!Enum.IsDefined(typeof(ecv_LicenseResult), code))
				return "Unknown license error " + code + ".";

			string sName = ((ecv_LicenseResult)code).ToString();
			if (sName.StartsWith("ERR_"))
				sName = sName.Substring(4);
			else if (sName.StartsWith("PP_"))
				sName = sName.Substring(3);

			StringBuilder text = new StringBuilder(sName.Replace('_', ' ').ToLower());
			text[0] = Char.ToUpper(text[0]);
			text.Append('.');
			return text.ToString();
		}
	}
}
