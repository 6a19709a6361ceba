using System;
using System.IO;

namespace RenmeLix.Utility
{
	/// <summary>
	/// Appends time-stamped lines to RenmeLix.log in the user's RenmeLix application data folder.
	/// Logging never throws: a line that cannot be written is dropped.
	/// </summary>
	public class LogFile
	{
		public const string LogFileName = "RenmeLix.log";
		private static readonly object _Lock = new object();

		public static string LogPath
		{
			get
			{
				return Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "RenmeLix"), LogFileName);
			}
		}

		public static void Log(string sMessage)
		{
			Write("", sMessage);
		}

		public static void LogError(string sMessage)
		{
			Write("ERROR ", sMessage);
		}

		public static void LogError(Exception ex)
		{
			if (ex is CVException)
				Write("ERROR (" + ((CVException)ex).ErrorLevel + ") ", ex.ToString());
			else
				Write("ERROR ", Convert.ToString(ex));
		}

		private static void Write(string sPrefix, string sMessage)
		{
			try
			{
				lock (_Lock)
				{
					Directory.CreateDirectory(Path.GetDirectoryName(LogPath));
					File.AppendAllText(LogPath, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " " + sPrefix + sMessage + Environment.NewLine);
				}
			}
			catch (Exception)
			{
			}
		}
	}
}
