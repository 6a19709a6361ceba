using System;

namespace RenmeLix.Analysis
{
	/// <summary>
	/// Unnamed wrapper that passes evaluation, type, text and deep copies through to its single
	/// operand.
	/// </summary>
	public class CVOpNoOp : CVFormula
	{
		public CVOpNoOp(ICVAnalysis analysis)
			: base(analysis, "", ecv_OperatorType.Function, 1, 1, ecv_FormulaReturnType.Object)
		{
		}

		public override ICVFormula Clone()
		{
			return new CVOpNoOp(_Analysis);
		}

		public override object Execute()
		{
			// With no operand it evaluates to 0.
			if (_Operands.Count == 0)
				return 0;
			return GetOperand(0).Execute();
		}

		public override ecv_FormulaReturnType ReturnType
		{
			get
			{
				if (_Operands.Count > 0)
					return GetOperand(0).ReturnType;
				return ecv_FormulaReturnType.Object;
			}
		}

		public override string FormulaString
		{
			get
			{
				if (_Operands.Count == 0)
					return "";
				return GetOperand(0).FormulaString;
			}
		}

		public override string EnglishString
		{
			get
			{
				if (_Operands.Count == 0)
					return "";
				return GetOperand(0).EnglishString;
			}
		}

		/// <summary>
		/// A deep copy is the inner operand's copy; the wrapper itself is dropped.
		/// </summary>
		public override ICVFormula DeepClone()
		{
			if (_Operands.Count == 0)
				return Clone();
			return GetOperand(0).DeepClone();
		}
	}
}
