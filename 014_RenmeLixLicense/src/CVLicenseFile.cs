using System;
using RenmeLix.Analysis;
using RenmeLix.License;

namespace RenmeLix.Ann
{
	/// <summary>
	/// A license file read and written through the KeyLib32 library (PPP_Definitions). A call
	/// that fails, or a library that cannot be loaded, is kept as LastError.
	/// </summary>
	public class CVLicenseFile
	{
		/// <summary>
		/// Number variables of the file holding the license ID and the license type, and the
		/// text variable holding the latest licensed version.
		/// </summary>
		private const int VAR_LICENSE_ID = PPP_Definitions.VAR_USER_DEF_1;
		private const int VAR_LICENSE_TYPE = PPP_Definitions.VAR_USER_DEF_2;
		private const int VAR_VERSION = PPP_Definitions.VAR_USER_DEF_3;

		/// <summary>
		/// The password of the license files is not in the present code.
		/// </summary>
		private const string PASSWORD = "";

		private const int PP_FAILURE = (int)ecv_LicenseResult.PP_FAILURE;
		private const int PP_SUCCESS = (int)ecv_LicenseResult.PP_SUCCESS;

		public class LicenseFileError
		{
			public int ErrorNumber;
			public string ErrorString = "";
		}

		private string _FileName = "";
		private int _Handle = 0;
		private LicenseFileError _LastError = new LicenseFileError();

		public string LicenseFileName
		{
			get { return _FileName; }
			set { _FileName = value; }
		}

		public LicenseFileError LastError
		{
			get { return _LastError; }
		}

		/// <summary>
		/// The license type this kind of file holds.
		/// </summary>
		public virtual ecv_LicType FileType
		{
			get { return ecv_LicType.Fixed; }
		}

		/// <summary>
		/// Opens the license file.
		/// </summary>
		public bool LoadFile(string sFileName)
		{
			_FileName = sFileName;
			Close();
			return Call(delegate { return PPP_Definitions.pp_lfopen(sFileName, 0, PPP_Definitions.LF_FILE, PASSWORD, ref _Handle); }) == PP_SUCCESS;
		}

		/// <summary>
		/// Creates a new evaluation (trial) license file for this machine.
		/// </summary>
		public bool CreateFreshEvaluation()
		{
			int nError = 0;
			int nHandle = 0;
			bool bSuccess = Call(delegate { return PPP_Definitions.pp_eztrial1(_FileName, PASSWORD, ref nError, ref nHandle); }) == PP_SUCCESS;
			if (nHandle != 0)
				Call(delegate { return PPP_Definitions.pp_lfclose(nHandle); });
			return bSuccess;
		}

		/// <summary>
		/// The file is valid when its dates hold, it has not expired, and it belongs to this
		/// computer.
		/// </summary>
		public bool Validate()
		{
			if (Call(delegate { return PPP_Definitions.pp_valdate(_Handle); }) != PP_SUCCESS)
				return false;

			if (Call(delegate { return PPP_Definitions.pp_expired(_Handle); }, false) != PP_FAILURE)
			{
				SetError((int)ecv_LicenseResult.ERR_DEMO_HAS_EXPIRED, null);
				return false;
			}

			int nComputer = Call(delegate { return PPP_Definitions.pp_compno(PPP_Definitions.COMPNO_BIOS | PPP_Definitions.COMPNO_HDSERIAL, "", ""); }, false);
			return Call(delegate { return PPP_Definitions.pp_copycheck(_Handle, PPP_Definitions.ACTION_MANUAL, nComputer); }) == PP_SUCCESS;
		}

		public bool ValidateLicenseType(ecv_LicType type)
		{
			int nType = 0;
			if (Call(delegate { return PPP_Definitions.pp_getvarnum(_Handle, VAR_LICENSE_TYPE, ref nType); }) != PP_SUCCESS)
				return false;

			if (nType != (int)type)
			{
				SetError(118, null);
				return false;
			}
			return true;
		}

		public int GetDaysRemaining(ref bool bLapsed)
		{
			int nDays = 0;
			Call(delegate { return PPP_Definitions.pp_daysleft(_Handle, ref nDays); });
			bLapsed = nDays < 0;
			return nDays;
		}

		public int LicenseID
		{
			get
			{
				int nID = 0;
				Call(delegate { return PPP_Definitions.pp_getvarnum(_Handle, VAR_LICENSE_ID, ref nID); });
				return nID;
			}
		}

		public string LatestCVVersion
		{
			get
			{
				string sVersion = new string(' ', 80);
				Call(delegate { return PPP_Definitions.pp_getvarchar(_Handle, VAR_VERSION, sVersion); });
				return sVersion.Trim();
			}
		}

		/// <summary>
		/// Applies the trigger code of an activation to the file (PPP_Definitions.pp_eztrig1ex).
		/// </summary>
		/// <returns>The library's result</returns>
		public int Activate(int regKey1, int regKey2, int sessionCode, ref int triggerCode, ref int data)
		{
			int nFlags = 0;
			int nTrigger = 0;
			int nData = 0;
			int nResult = Call(delegate { return PPP_Definitions.pp_eztrig1ex(_Handle, regKey1, regKey2, ref nFlags, 0, 0, sessionCode, 0, ref nTrigger, ref nData); });
			triggerCode = nTrigger;
			data = nData;
			return nResult;
		}

		public void Close()
		{
			if (_Handle != 0)
			{
				int nHandle = _Handle;
				_Handle = 0;
				Call(delegate { return PPP_Definitions.pp_lfclose(nHandle); });
			}
		}

		private int Call(Func<int> call)
		{
			return Call(call, true);
		}

		/// <summary>
		/// Runs one library call; a result other than success (when bCheck) or an exception is
		/// kept as the last error.
		/// </summary>
		private int Call(Func<int> call, bool bCheck)
		{
			try
			{
				int nResult = call();
				if (bCheck && nResult != PP_SUCCESS)
					SetError(nResult, null);
				return nResult;
			}
			catch (Exception ex)
			{
				SetError(PP_FAILURE, ex.Message);
				return PP_FAILURE;
			}
		}

		private void SetError(int nError, string sMessage)
		{
			_LastError = new LicenseFileError();
			_LastError.ErrorNumber = nError;
			if (sMessage == null)
			{
				try
				{
					sMessage = new string(' ', 80);
					PPP_Definitions.pp_errorstr(nError, sMessage);
				}
				catch (Exception ex)
				{
					sMessage = ex.Message;
				}
			}
			_LastError.ErrorString = sMessage.Trim();
		}
	}

	/// <summary>
	/// A license file holding a volume license.
	/// </summary>
	public class CVVolumeLicenseFile : CVLicenseFile
	{
		public override ecv_LicType FileType
		{
			get { return ecv_LicType.Volume; }
		}
	}
}
