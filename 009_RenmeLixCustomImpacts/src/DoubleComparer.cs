using System;
using System.Collections;

namespace RenmeLix.CustomImpacts
{
	/// <summary>
	/// Orders the distinct values of a numeric attribute by their number.
	/// </summary>
	public class DoubleComparer : IComparer
	{
		public int Compare(object x, object y)
		{
			return Convert.ToDouble(x).CompareTo(Convert.ToDouble(y));
		}
	}
}
