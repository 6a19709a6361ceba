using System;

namespace RenmeLix.Analysis
{
	/// <summary>
	/// Unnamed value that takes no operands and always evaluates to an empty string: the formula
	/// of an empty text.
	/// </summary>
	public class CVOpEmpty : CVFormula
	{
		public CVOpEmpty(ICVAnalysis analysis)
			: base(analysis, "", ecv_OperatorType.Value, 0, 0, ecv_FormulaReturnType.String)
		{
		}

		public override ICVFormula Clone()
		{
			return new CVOpEmpty(_Analysis);
		}

		public override object Execute()
		{
			return "";
		}
	}
}
