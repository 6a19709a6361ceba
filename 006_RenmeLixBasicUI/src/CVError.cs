using System;
using System.Windows.Forms;
using RenmeLix.Utility;

namespace RenmeLix.BasicUI
{
	/// <summary>
	/// Logs errors and shows them in a message dialog.
	/// </summary>
	public class CVError
	{
		public CVError()
		{
		}

		/// <summary>
		/// to show simple error message
		/// </summary>
		/// <param name="sShortMsg">the message to display</param>
		/// <param name="sLongMsg">extra msg to keep technical mumbo-jumbo</param>
		public static DialogResult ShowError(IWin32Window owner, string sShortMsg, string sLongMsg)
		{
			return ShowError(owner, sShortMsg, sLongMsg, MessageBoxIcon.Error);
		}

		/// <summary>
		/// Both messages are logged before the dialog opens, so the log is written even if the
		/// dialog fails. Only the Information icon gets the information caption.
		/// </summary>
		public static DialogResult ShowError(IWin32Window owner, string sShortMsg, string sLongMsg, MessageBoxIcon icon)
		{
			string sCaption=null;

			LogFile.LogError(sShortMsg);
			LogFile.LogError(sLongMsg);
			if( icon == MessageBoxIcon.Information )
				sCaption = "Scenario 360 Information";
			else
				sCaption = "Scenario 360 Error";

			// The last argument is passed as the help file path of this MessageBox.Show overload.
			return MessageBox.Show(owner, // owner window
				sShortMsg, // text to indicate where/what the error is...
				sCaption,  // title of the message box
				MessageBoxButtons.OK, // only one button for user input...
				icon, // icon to display on the message box
				MessageBoxDefaultButton.Button1, // default button
				sLongMsg ); // big giant message that can be expanded...
		}

		/// <summary>
		/// to show error message that is of our defined type
		/// </summary>
		/// <param name="err"></param>
		/// <returns></returns>
		public static DialogResult ShowError(IWin32Window owner, CVException err)
		{
			string sCaption=null;
			MessageBoxIcon icon = MessageBoxIcon.None;

			// Any level not listed leaves the icon as None.
			if( err.ErrorLevel == ecv_ErrorLevel.Debug ||
				err.ErrorLevel == ecv_ErrorLevel.Information ||
				err.ErrorLevel == ecv_ErrorLevel.Warning )
				icon = MessageBoxIcon.Information;
			else if( err.ErrorLevel == ecv_ErrorLevel.Critical ||
				err.ErrorLevel == ecv_ErrorLevel.Fatal )
				icon = MessageBoxIcon.Error;


			// The caption is always the error caption, even when the icon is Information.
			sCaption = "Scenario 360 Error";

			LogFile.LogError(err);

			return MessageBox.Show(owner, // owner window
				err.Message, // text to indicate where/what the error is...
				sCaption,  // title of the message box
				MessageBoxButtons.OK, // only one button for user input...
				icon, // icon to display on the message box
				MessageBoxDefaultButton.Button1, // default button
				err.ToString() ); // big giant message that can be expanded...
		}

		public static DialogResult ShowError(IWin32Window owner, String sMsg, Exception err)
		{
			return ShowError(owner, sMsg, err, ecv_ErrorLevel.Critical);
		}
		/// <summary>
		/// Same icon mapping as the CVException overload; the exception text is passed as the last
		/// MessageBox argument.
		/// </summary>
		public static DialogResult ShowError(IWin32Window owner, String sMsg, Exception err, ecv_ErrorLevel eErrorLevel)
		{
			string sCaption=null;
			MessageBoxIcon icon = MessageBoxIcon.None;

			if( eErrorLevel == ecv_ErrorLevel.Debug ||
				eErrorLevel == ecv_ErrorLevel.Information ||
				eErrorLevel == ecv_ErrorLevel.Warning )
				icon = MessageBoxIcon.Information;
			else if( eErrorLevel == ecv_ErrorLevel.Critical ||
				eErrorLevel == ecv_ErrorLevel.Fatal )
				icon = MessageBoxIcon.Error;

			sCaption = "Scenario 360 Error";

			LogFile.LogError(err);

			return MessageBox.Show(owner, // owner window
				sMsg, // text to indicate where/what the error is...
				sCaption,  // title of the message box
				MessageBoxButtons.OK, // only one button for user input...
				icon, // icon to display on the message box
				MessageBoxDefaultButton.Button1, // default button
				err.ToString() ); // big giant message that can be expanded...
		}
	}
}
