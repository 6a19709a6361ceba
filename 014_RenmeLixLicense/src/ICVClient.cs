using System;
using RenmeLix.Analysis;

namespace RenmeLix.License
{
	/// <summary>
	/// A license client: holds the last license status and is disposed when the provider
	/// replaces it.
	/// </summary>
	public interface ICVClient : IDisposable
	{
		ICVLicenseStatus LicenseStatus { get; }
	}

	/// <summary>
	/// A client that obtains product and tool licenses (network, fixed, floating, volume).
	/// </summary>
	public interface ICVLicenseClient : ICVClient
	{
		ecv_LicenseDuration LicenseDuration { get; }
		ICVLicenseStatus GetLicense(int ProductCode);
		ICVLicenseStatus GetLicense(ICVDecisionTool Tool);
		ICVLicenseStatus ActivateTool(ICVAnalysis Analysis, ICVDecisionTool Tool);
		void ReleaseLicense(int ProductCode);
	}

	/// <summary>
	/// A client that validates the trial license of this machine.
	/// </summary>
	public interface ICVTrialLicense : ICVClient
	{
		bool ValidateTrial();
	}
}
