namespace RenmeLix.License
{
	/// <summary>
	/// License type as stored in the registry license settings. The values follow
	/// RenmeLix.Analysis.ecv_LicenseType, so the stored number casts to the provider's type.
	/// </summary>
	public enum ecv_LicType
	{
		Fixed = 0,
		Network = 1,
		Floating = 2,
		Server = 3,
		Volume = 4,
		Trial = 5,
		Unknown = 6
	}

	/// <summary>
	/// How long a license lasts.
	/// </summary>
	public enum ecv_LicenseDuration
	{
		Unknown,
		FullNonExpiring,
		TimeLimited,
		Subscription
	}

	/// <summary>
	/// Result codes a license status is built from (see ValidationStatus).
	/// </summary>
	public class ecv_LicenseStatusCode
	{
		public const int invalid = -1;
		public const int missingextension = 0;
		public const int valid = 1;
		public const int missinglicense = 112;
	}
}
