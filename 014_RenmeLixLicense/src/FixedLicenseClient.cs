using System;
using System.Text;
using Microsoft.Win32;
using RenmeLix.Analysis;
using RenmeLix.Ann;

namespace RenmeLix.License
{
	/// <summary>
	/// CVFixedLicense validates a single-seat license file of this computer and activates it
	/// over the web or with registration codes.
	/// </summary>
	public class FixedLicenseClient : ICVLicenseClient, ICVLicenseWriter
	{
		protected CVLicenseFile _lfile;
		protected string _FileName;
		protected ValidationStatus _status;
		private int _SessionCode;

		public FixedLicenseClient(string sLicFile)
		{
			_FileName = sLicFile;
			_lfile = new CVLicenseFile();
			_status = new ValidationStatus(ecv_LicenseStatusCode.invalid);
		}

		public int LicenseID
		{
			get { return _lfile.LicenseID; }
		}

		#region ICVLicenseClient Members

		public ICVLicenseStatus LicenseStatus
		{
			get { return _status; }
		}

		public ecv_LicenseDuration LicenseDuration
		{
			get { return ecv_LicenseDuration.FullNonExpiring; }
		}

		/// <summary>
		/// Loads and validates the license file; an invalid file gives the file's last error.
		/// </summary>
		public ICVLicenseStatus GetLicense(int ProductCode)
		{
			_lfile.LicenseFileName = _FileName;

			if (_lfile.LoadFile(_FileName) && _lfile.Validate() && _lfile.ValidateLicenseType(_lfile.FileType))
			{
				bool bLapsed = false;
				int nDaysLeft = _lfile.GetDaysRemaining(ref bLapsed);
				_status = new ValidationStatus(ProductCode, ecv_LicenseStatusCode.valid);
				_status.SetLicenseDetails(LicenseDuration, _lfile.LatestCVVersion, nDaysLeft, 1);
			}
			else
			{
				_status = new ValidationStatus(ProductCode, _lfile.LastError.ErrorNumber, _lfile.LastError.ErrorString);
			}

			return _status;
		}

		/// <summary>
		/// A tool is licensed when the license of its module is valid.
		/// </summary>
		public ICVLicenseStatus GetLicense(ICVDecisionTool Tool)
		{
			if (GetLicense(Tool.LicenseModule).IsValid)
				return new ValidationStatus(Tool.CLSID, ecv_LicenseStatusCode.valid);

			return new ValidationStatus(Tool.CLSID, ecv_LicenseStatusCode.missinglicense);
		}

		/// <summary>
		/// Starts the tool, in reduced mode when it has no license.
		/// </summary>
		public ICVLicenseStatus ActivateTool(ICVAnalysis Analysis, ICVDecisionTool Tool)
		{
			ICVLicenseStatus status = GetLicense(Tool);
			Tool.Start(Analysis, status.IsValid);
			return status;
		}

		public void ReleaseLicense(int ProductCode)
		{
			_lfile.Close();
		}

		public void Dispose()
		{
			_lfile.Close();
		}

		#endregion

		#region ICVLicenseWriter Members

		public void WriteToolLicense(string Key)
		{
			using (RegistryKey key = Registry.LocalMachine.CreateSubKey(LicenseRegistry.LicenseKey + @"\Tools"))
			{
				key.SetValue(Key, "");
			}
		}

		/// <summary>
		/// Asks the activation service for the trigger code of this computer and applies it to
		/// the license file.
		/// </summary>
		public ICVLicenseActivationStatus WebActivate(int LicenseID, string LicensePW)
		{
			int nTrigger = 0;
			int nData = 0;
			StringBuilder sUpdate = new StringBuilder(256);

			// The activation server and URL are the library's own; none is named here.
			int nResult = SWK_AutoCL_Declares.SK_GetTCData("", null, "", LicenseID, LicensePW, PPP_Definitions.pp_cenum(), ComputerID, ref nTrigger, ref nData, sUpdate);

			if (nResult == SWK_AutoCL_Declares.SWKERR_NONE)
			{
				_lfile.LoadFile(_FileName);
				_lfile.Activate(nTrigger, nData, _SessionCode, ref nTrigger, ref nData);
			}

			return new WebActivationStatus(LicenseID, nTrigger, nData, 0, nResult);
		}

		/// <summary>
		/// Applies the registration codes given by support to the license file.
		/// </summary>
		public ICVLicenseActivationStatus ManualActivate(int LicenseID, int RegCode1, int RegCode2, int RegCode3)
		{
			int nTrigger = 0;
			int nData = 0;

			_lfile.LoadFile(_FileName);
			int nResult = _lfile.Activate(RegCode1, RegCode2, RegCode3, ref nTrigger, ref nData);

			return new ManualActivationStatus(LicenseID, nTrigger, nData, 0, nResult);
		}

		public int SessionCode
		{
			get { return _SessionCode; }
			set { _SessionCode = value; }
		}

		public int ComputerID
		{
			get { return PPP_Definitions.pp_compno(PPP_Definitions.COMPNO_BIOS | PPP_Definitions.COMPNO_HDSERIAL, "", ""); }
		}

		#endregion
	}
}
