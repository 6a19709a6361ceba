using System;
using System.IO;

namespace RenmeLix.Utility.Tests
{
	/// <summary>
	/// A fresh folder under the temp path, deleted on Dispose.
	/// </summary>
	internal sealed class TempFolder : IDisposable
	{
		public readonly string Path = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "UtilityTests_" + Guid.NewGuid().ToString("N"));

		public TempFolder()
		{
			Directory.CreateDirectory(Path);
		}

		public string File(string name, string text)
		{
			string file = System.IO.Path.Combine(Path, name);
			System.IO.File.WriteAllText(file, text);
			return file;
		}

		public void Dispose()
		{
			Directory.Delete(Path, true);
		}
	}
}
