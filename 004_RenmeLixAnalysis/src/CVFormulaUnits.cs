using System;
using System.Collections;
using System.Diagnostics;
using System.Windows.Forms;
using RenmeLix.BasicUI;
using Microsoft.VisualBasic;

namespace RenmeLix.Analysis
{
	/// <summary>
	/// Units are held as flat lists of singular names, one entry per power, e.g. "sq ft per hour"
	/// is Top ["foot","foot"] and Bottom ["hour"]. Dimension is top entries minus bottom entries.
	/// </summary>
	public class CVFormulaUnits : ICVFormulaUnits
	{
		ArrayList		_Top =	new ArrayList();
		ArrayList		_Bottom =	new ArrayList();

		int			_iDimension;

		string		_sUnits;

		public CVFormulaUnits()
		{
			MakeString();
		}

		public CVFormulaUnits(string sUnits):	this(sUnits, 0)
		{
		}

		public CVFormulaUnits(string sUnits, int iDimension)
		{
			// SplitUnitString recomputes the dimension, so this argument survives only if parsing
			// throws before that point.
			_iDimension = iDimension;
               
			try 
			{
				SplitUnitString(sUnits);
				MakeString();
			}
			catch (System.Exception ex)
			{
				// Parse errors are shown in a dialog rather than thrown, which leaves the lists
				// partly filled and the text possibly null.
				CVError.ShowError((IWin32Window)null, ex.Message, ex.StackTrace);
			}
		}

		/// <summary>
		/// private constructor for use by methods here in CVFormulaUnits
		/// that want to duplicate a CVFormulaUnits object
		/// </summary>
		/// <param name="units">CVFormulaUnits object to duplicate</param>
		private CVFormulaUnits(CVFormulaUnits units)
		{
			_Top.AddRange(units._Top);
			_Bottom.AddRange(units._Bottom);
			_iDimension = units._iDimension;
			_sUnits = units._sUnits;
		}


		public ICVFormulaUnits Multiply(string sUnits)
		{
			return this.Multiply(new CVFormulaUnits(sUnits));
		}

		public ICVFormulaUnits Multiply(ICVFormulaUnits units)
		{
			// Work on a copy so that neither operand is changed.
			CVFormulaUnits retVal = new CVFormulaUnits(this);

			if (units.Top.Count > 0 && retVal._Top.Count > 0)
			{
				foreach (string sUnit in units.Top)
				{
					// Handle bottoms  e.g., acre per hour * hour = acre	
					if (retVal._Bottom.Contains(sUnit))
					{
						retVal._Bottom.Remove(sUnit);
					}
					else	// Not in bottom so handle as top
					{
						retVal._Top.Add(sUnit);
					}
				}

				foreach (string sUnit in units.Bottom)
				{
					if (retVal._Top.Contains(sUnit))
					{
						retVal._Top.Remove(sUnit);
					}
					else
					{
						retVal._Bottom.Add(sUnit);
					}
				}
			}
			else
			{
				retVal._Top.AddRange(units.Top);
				retVal._Bottom.AddRange(units.Bottom);
			}

			retVal.MakeString();
			// For example, sq ft times hour per hour gives 2 - 1 = 1.
			retVal._iDimension = retVal._Top.Count - retVal._Bottom.Count;

			return retVal;
		}


		public ICVFormulaUnits Divide(ICVFormulaUnits units)
		{
			CVFormulaUnits	Reciprocal = new CVFormulaUnits();

			// Divide is the same as multiply by the reciprocal
			Reciprocal._Bottom.AddRange(units.Top);
			Reciprocal._Top.AddRange(units.Bottom);

			return this.Multiply(Reciprocal);
		}

		public override string ToString()
		{
			return _sUnits;
		}

		private void MakeString()
		{
			string	sRetVal = "";
			string	sUnit = null;
			int		iCount = 0;
			int		i = 0;
			bool	bFirst = true;

			// Do Top
			for (iCount = 0;iCount<_Top.Count;iCount++)
			{
				// Only adjacent equal entries merge into a power group, so the order of entries
				// affects the text.
				sUnit = Convert.ToString(_Top[iCount]).ToLower();
				i++;

				// Check for multiple units
				if (iCount >= _Top.Count - 1 || sUnit != Convert.ToString(_Top[iCount + 1]).ToLower())
				{
					// Is this the first unit
					if (bFirst)
					{
						bFirst = false;
					}
					else // Separate with a space
					{
						sRetVal += " ";
					}

					// Use Singular for all but the last unit
					if (iCount == _Top.Count - 1)
					{
						// Only the last top group is pluralized, and this happens before any
						// "sq"/"cu" prefix is added. Top ["foot","foot","hour"] gives "sq foot
						// hours".
						sUnit = ToPlural(sUnit);
					}

					// Handle powers
					if (i != 1)
					{
						switch (i)
						{
							case 2:
								sUnit = "sq " + sUnit;
								break;
							case 3:
								sUnit = "cu " + sUnit;
								break;
							default:
								sUnit = sUnit + "^" + i.ToString();
								break;
						}
					}

					sRetVal += sUnit;
					i = 0;
				}
			}

			if (_Bottom.Count > 0)
			{
				sRetVal += " per ";
				
				// Reset
				bFirst = true;
				i = 0;

				// Do Bottom
				for (iCount = 0;iCount<_Bottom.Count;iCount++)
				{
					sUnit = Convert.ToString(_Bottom[iCount]).ToLower();
					i++;

					// Check for multiple units
					if (iCount >= _Bottom.Count - 1 || sUnit != Convert.ToString(_Bottom[iCount + 1]).ToLower())
					{
						// Handle powers
						if (i != 1)
						{
							switch (i)
							{
								case 2:
									sUnit = "sq " + sUnit;
									break;
								case 3:
									sUnit = "cu " + sUnit;
									break;
								default:
									sUnit = sUnit + "^" + i.ToString();
									break;
							}
						}

						// Is this the first unit
						if (bFirst)
						{
							bFirst = false;
						}
						else // Separate with a space
						{
							sRetVal += " ";
						}

						sRetVal += sUnit;
						i = 0;
					}
				}
			}

			_sUnits = sRetVal;
		}

		public int Dimension
		{
			get
			{
				return _iDimension;
			}
		}

		private void SplitUnitString(string sUnits)
		{
			ArrayList	Units = new ArrayList();
			int			i = 0;
			int			j = 0;
			int			iPower = 0;
			ArrayList	ListToAddTo = null;
			string		sCurUnit = null;
			bool		bProcessUnit = false;

			_Top.Clear();
			_Bottom.Clear();
			
			Units.AddRange(sUnits.Split(' '));

			if (Units.Count == 0)
			{
				return;
			}

			_iDimension = 0;

			// assume top until we see a "per"
			ListToAddTo = _Top;

			// The first word is read ahead of the loop, and each later word is read at the end of
			// the loop.
			sCurUnit = ToSingle(Convert.ToString(Units[0]).ToLower());

			while (i < Units.Count)
			{
				bProcessUnit = true;

				// Runs of spaces produce empty entries, which are skipped.
				if (sCurUnit.Length == 0)
				{
					// Ignore
					bProcessUnit = false;
				}
				else if (sCurUnit == "per")
				{
					ListToAddTo = _Bottom;
					bProcessUnit = false;
					// Reset so that a power word before "per" does not carry into the bottom.
					iPower = 0;
				}
				// everything so far moves to the bottom
				else if (sCurUnit == "to")
				{
					// "X to Y" becomes Y per X. Everything read so far moves to the bottom, and
					// parsing continues in the top.
					_Bottom.AddRange(_Top);
					_Top.Clear();
					ListToAddTo = _Top;
					bProcessUnit = false;
					iPower = 0;
					_iDimension = -_Bottom.Count;
				}
				// sq and cu added for handling acres and such
				else if (sCurUnit == "sq" || sCurUnit == "sq.")
				{
					iPower++;
					bProcessUnit = false;
				}
				else if (sCurUnit == "cu" || sCurUnit == "cu.")
				{
					// Adds 2 because the unit word itself adds the third, so "cu ft" gives three
					// "foot" entries.
					iPower += 2;
					bProcessUnit = false;
				}
				else if (sCurUnit.IndexOf("^") > 0)
				{
					// Adds n - 1 because the unit itself adds one more, so "ft^3" gives three
					// entries. Conversion.Val reads only the leading number.
					iPower += Convert.ToInt32(Conversion.Val(sCurUnit.Substring(sCurUnit.IndexOf("^") + 1))) - 1;
					sCurUnit = sCurUnit.Substring(0, sCurUnit.IndexOf("^"));
				}

				if (bProcessUnit)
				{
					// Repeated words accumulate power, so "ft ft" is written as one group of two
					// entries.
					iPower++;

					// Check for multiple units
					if (i >= Units.Count - 1 || Convert.ToString(Units[i + 1]).ToLower() != sCurUnit)
					{
						// change _iDimension accordingly
						if (ListToAddTo==_Top)
							_iDimension += iPower;
						else 	// assume in bottom
							_iDimension -= iPower;
						
						for (j = 1;j<= iPower;j++)
						{
							ListToAddTo.Add(sCurUnit);
						}

						iPower = 0;
					}
				}

				// Get Next One
				i++;
				if (i < Units.Count)
				{
					sCurUnit = ToSingle(Convert.ToString(Units[i]).ToLower());
				}
			}
		}

		string ToPlural(String sUnit)
		{
			sUnit = ToSingle(sUnit);

			string sPrefix = "";
			string sSuffix = "";

			// "sq" bypasses the name lookup.
			if (sUnit== "sq")
			{
				return sUnit;
			}

			// handle prefix
			if (sUnit.IndexOf(" ")>=0)
			{
				sPrefix = sUnit.Substring(0,sUnit.IndexOf(" "));
				sUnit = sUnit.Substring(sPrefix.Length, 0);
			}

			// handle scientific notation
			if (sUnit.IndexOf("^") >= 0)
			{
				sSuffix = sUnit.Substring(sUnit.IndexOf("^"));
				sUnit = sUnit.Substring(0, sUnit.Length - sSuffix.Length);
			}

			sUnit = CVUnits.Instance.GetPluralName(sUnit);

			// put the parts back together
			sUnit = sPrefix + sUnit + sSuffix;

			return sUnit;
		}

		string ToSingle(String sUnit)
		{
			string sPrefix = "";
			string sSuffix = "";

			if (sUnit== "sq")
			{
				return sUnit;
			}

			// handle prefix
			if (sUnit.IndexOf(" ")>=0)
			{
				sPrefix = sUnit.Substring(0,sUnit.IndexOf(" "));
				sUnit = sUnit.Substring(sPrefix.Length, 0);
			}

			// handle scientific notation
			if (sUnit.IndexOf("^") >= 0)
			{
				sSuffix = sUnit.Substring(sUnit.IndexOf("^"));
				sUnit = sUnit.Substring(0, sUnit.Length - sSuffix.Length);
			}

			sUnit = CVUnits.Instance.GetSingularName(sUnit);

			// put the parts back together
			sUnit = sPrefix + sUnit + sSuffix;

			return sUnit;
		}

		/// <summary>
		/// This returns the live list. Changes made through it do not update the text or Dimension.
		/// </summary>
		public System.Collections.ArrayList Bottom
		{
			get
			{
				return _Bottom;
			}
		}

		public System.Collections.ArrayList Top
		{
			get
			{
				return _Top;
			}
		}
	}
}
