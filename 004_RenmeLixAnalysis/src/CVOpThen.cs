using System;

namespace RenmeLix.Analysis
{
	/// <summary>
	/// Then branch: execution, return type and description pass straight through to its single
	/// operand.
	/// </summary>
	public class CVOpThen : CVFormula
	{
		public CVOpThen(ICVAnalysis analysis)
			: base(analysis, "Then", ecv_OperatorType.Function, 1, 1, ecv_FormulaReturnType.Object)
		{
		}

		public override ICVFormula Clone()
		{
			return new CVOpThen(_Analysis);
		}

		public override object Execute()
		{
			return GetOperand(0).Execute();
		}

		public override ecv_FormulaReturnType ReturnType
		{
			get
			{
				// Before an operand is attached it reports Object.
				if (_Operands.Count > 0)
					return GetOperand(0).ReturnType;
				return ecv_FormulaReturnType.Object;
			}
		}

		public override string EnglishString
		{
			get
			{
				if (_Operands.Count > 0)
					return GetOperand(0).EnglishString;
				return "";
			}
		}
	}
}
