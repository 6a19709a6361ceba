namespace RenmeLix.Analysis.COM
{
	/// <summary>
	/// Status values shared with COM clients of the license library.
	/// </summary>
	public class ICVLicenseStatusEx
	{
		/// <summary>
		/// No error: the product code of a status that has not been checked yet.
		/// </summary>
		public const int ERR_NO_ERROR = 0;
	}
}
