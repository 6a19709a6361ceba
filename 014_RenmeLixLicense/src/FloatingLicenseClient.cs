/*
 * Checks a floating license with the license service, using the license ID and password held from
 * construction. On success, GetLicense replaces the cached status with a valid one. On an error
 * code or an exception, it stores an error status and hands the error text to Disconnected
 * subscribers. The tool overloads run the same check for the tool's LicenseModule and report the
 * result under the tool's CLSID. Releasing and disposing hold nothing.
 */
using System;
using RenmeLix.Analysis;

namespace RenmeLix.License
{
	/// <summary>
	/// CVFloatingLicense checks a floating license (license ID and password) with the license
	/// service through the SKCA32 library. A failed check raises Disconnected.
	/// </summary>
	public class FloatingLicenseClient : ICVLicenseClient
	{
		public delegate void FloatingLicenseEventHandler(object sender, string errorMsg);

		public event FloatingLicenseEventHandler Disconnected;

		private int _LicenseID;
		private string _Password;
		private ValidationStatus _status;

		public FloatingLicenseClient(int LicenseID, string Password)
		{
			_LicenseID = LicenseID;
			_Password = Password;
			// LicenseStatus reports invalid until GetLicense first runs.
			_status = new ValidationStatus(ecv_LicenseStatusCode.invalid);
		}

		protected virtual void OnDisconnected(string errorMsg)
		{
			if (null != Disconnected)
				Disconnected(this, errorMsg);
		}

		#region ICVLicenseClient Members

		public ICVLicenseStatus LicenseStatus
		{
			get { return _status; }
		}

		public ecv_LicenseDuration LicenseDuration
		{
			get { return ecv_LicenseDuration.Subscription; }
		}

		public ICVLicenseStatus GetLicense(int ProductCode)
		{
			string sError = null;
			try
			{
				string sStatus = new string(' ', 256);
				string sUpdate = new string(' ', 256);
				int nReplacedBy = 0;

				// The license service is the library's own; none is named here.
				int nResult = SWK_AutoCL_Declares.SK_GetLicenseStatus("", null, "", _LicenseID, _Password, sStatus, ref nReplacedBy, sUpdate);

				if (nResult == SWK_AutoCL_Declares.SWKERR_NONE)
				{
					_status = new ValidationStatus(ProductCode, ecv_LicenseStatusCode.valid);
				}
				else
				{
					// The library writes into this space-padded buffer, so the trailing padding is
					// trimmed afterwards.
					sError = new string(' ', 80);
					SWK_AutoCL_Declares.SK_GetErrorStr(nResult, sError);
					sError = sError.Trim();
				}
			}
			catch (Exception ex)
			{
				sError = ex.Message;
			}

			if (sError != null)
			{
				// Every failure gets this same code, whatever nResult or exception caused it; the
				// specific text reaches only Disconnected handlers.
				_status = new ValidationStatus(ProductCode, (int)ecv_LicenseResult.ERR_LICENSE_SERVER_NOT_FOUND);
				OnDisconnected(sError);
			}

			return _status;
		}

		public ICVLicenseStatus GetLicense(ICVDecisionTool Tool)
		{
			if (GetLicense(Tool.LicenseModule).IsValid)
				return new ValidationStatus(Tool.CLSID, ecv_LicenseStatusCode.valid);

			return new ValidationStatus(Tool.CLSID, ecv_LicenseStatusCode.missinglicense);
		}

		public ICVLicenseStatus ActivateTool(ICVAnalysis Analysis, ICVDecisionTool Tool)
		{
			ICVLicenseStatus status = GetLicense(Tool);
			// The tool is started even without a license; a tool such as LandFragDecisionTool then
			// records InvalidLicense and returns false.
			Tool.Start(Analysis, status.IsValid);
			return status;
		}

		public void ReleaseLicense(int ProductCode)
		{
		}

		public void Dispose()
		{
		}

		#endregion
	}
}
