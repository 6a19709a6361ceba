using System;

namespace RenmeLix.Analysis
{
	/// <summary>
	/// Where clause: wraps one condition. Aggregates take it as their selection and turn it into
	/// a query where they can.
	/// </summary>
	public class CVOpWhere : CVFormula
	{
		public CVOpWhere(ICVAnalysis analysis)
			: base(analysis, "Where", ecv_OperatorType.Function, 1, 1, ecv_FormulaReturnType.Boolean)
		{
		}

		public override ICVFormula Clone()
		{
			return new CVOpWhere(_Analysis);
		}

		public override object Execute()
		{
			// Numbers and "True"/"False" convert; any other value throws.
			return Convert.ToBoolean(GetOperand(0).Execute());
		}

		public override string EnglishString
		{
			get
			{
				// No operand, no text.
				if (_Operands.Count > 0)
					return GetOperand(0).EnglishString;
				return "";
			}
		}
	}
}
