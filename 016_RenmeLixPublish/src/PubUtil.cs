using System;
using System.Text.RegularExpressions;

namespace RenmeLix.Publish
{
	/// <summary>
	/// Small helpers of the publisher.
	/// </summary>
	internal static class PubUtil
	{
		/// <summary>
		/// The name with its trailing number raised by one, or with 1 appended when it has none:
		/// "publish" gives "publish1", "publish1" gives "publish2".
		/// </summary>
		public static string AppendNumber(string name)
		{
			Match m = Regex.Match(name, @"^(.*?)(\d+)$");
			if (!m.Success)
			{
				return name + "1";
			}
			return m.Groups[1].Value + (long.Parse(m.Groups[2].Value) + 1);
		}
	}
}
