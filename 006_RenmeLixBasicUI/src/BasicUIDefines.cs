using System;
using System.Collections;
using System.IO;
using System.Runtime.InteropServices;

namespace RenmeLix.BasicUI
{
	/// <summary>
	/// Which folders FolderBrowser lets the user pick.
	/// </summary>
	public enum ecv_FolderBrowserMode
	{
		AllFolders,
		WritableFolders,
		WritableNonAnalysisFolders,
		Analyses,
		ReportDirectories
	}

	/// <summary>
	/// NewScenario asks for a new scenario copied from an existing one, or names the base scenario
	/// of a map document with one or several data frames.
	/// </summary>
	public enum ecv_NewScenarioMode
	{
		NewScenario,
		BaseScenarioMultiFrames,
		BaseScenarioSingleFrame
	}

	/// <summary>
	/// The user's choice in ImportFindFile. Found is 0, the default for an uninitialized result.
	/// </summary>
	public enum ecv_ImportFindFileResult
	{
		Found,
		SkipFile,
		SkipAll,
		Cancel
	}

	/// <summary>
	/// The kind of file ImportFindFile browses for.
	/// </summary>
	public enum ecv_ImportFindFileFilter
	{
		AllFiles
	}

	/// <summary>
	/// Where MessageBox.AddControl places a control around the message.
	/// </summary>
	public enum ecv_ControlPosition
	{
		Top = 0,
		Bottom = 1,
		Left = 2,
		Right = 3
	}

	public enum ecv_CenterButtonsMode
	{
		CenterInForm = 1,
		CenterWithText = 2
	}

	/// <summary>
	/// Buttons of the BasicUI MessageBox; the values are those of System.Windows.Forms.MessageBoxButtons.
	/// </summary>
	public enum MessageBoxButtons
	{
		OK = 0,
		OKCancel = 1,
		AbortRetryIgnore = 2,
		YesNoCancel = 3,
		YesNo = 4,
		RetryCancel = 5
	}

	/// <summary>
	/// Icons of the BasicUI MessageBox; the values are those of System.Windows.Forms.MessageBoxIcon.
	/// </summary>
	public enum MessageBoxIcon
	{
		None = 0,
		Hand = 16,
		Stop = 16,
		Error = 16,
		Question = 32,
		Exclamation = 48,
		Warning = 48,
		Asterisk = 64,
		Information = 64
	}

	/// <summary>
	/// Button results of the BasicUI MessageBox; the values are those of System.Windows.Forms.DialogResult.
	/// </summary>
	public enum MessageBoxResult
	{
		None = 0,
		OK = 1,
		Cancel = 2,
		Abort = 3,
		Retry = 4,
		Ignore = 5,
		Yes = 6,
		No = 7
	}

	public enum ScrollBarChoice
	{
		SB_HORZ = 0,
		SB_VERT = 1,
		SB_CTL = 2,
		SB_BOTH = 3
	}

	[StructLayout(LayoutKind.Sequential)]
	public struct NMHDR
	{
		public IntPtr hwndFrom;
		public IntPtr idFrom;
		[MarshalAs(UnmanagedType.U4)] public int code;
	}

	[StructLayout(LayoutKind.Sequential)]
	public struct NMHEADER
	{
		public NMHDR hdr;
		[MarshalAs(UnmanagedType.I4)] public int iItem;
		[MarshalAs(UnmanagedType.I4)] public int iButton;
		public IntPtr pitem;
	}

	/// <summary>
	/// One region of a RangeControl: its first value and how many values it covers.
	/// </summary>
	public class RangeControlRegion
	{
		public int Start;
		public int Length;

		public RangeControlRegion(int start, int length)
		{
			Start = start;
			Length = length;
		}
	}

	/// <summary>
	/// Sorts folders by name, ignoring case.
	/// </summary>
	public class CVFolderComparer : IComparer
	{
		public int Compare(object x, object y)
		{
			return string.Compare(((DirectoryInfo)x).Name, ((DirectoryInfo)y).Name, StringComparison.CurrentCultureIgnoreCase);
		}
	}
}

namespace RenmeLix.ESRIUtil
{
}
