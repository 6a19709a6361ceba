using System;
using RenmeLix.Utility;

namespace RenmeLix.License
{
	/// <summary>
	/// Error raised while reading license settings or building a license client.
	/// </summary>
	public class LicenseException : CVException
	{
		public LicenseException(string message, Exception ex, ecv_ErrorLevel level) : base(message, ex, level) { }
		public LicenseException(string message, ecv_ErrorLevel level) : base(message, level) { }
	}
}
