/*
 * Runs a named script from the analysis's document as a formula function. The first operand gives
 * the script name, the remaining operands fill the script's parameters in order, and the result is
 * converted to the formula's return type. Verify checks the name and argument count ahead of time
 * and reports through MyThrow, while Execute throws at run time. Subclasses choose the return type
 * through the protected constructor.
 */
using System;
using RenmeLix.Utility;

namespace RenmeLix.Analysis
{
	/// <summary>
	/// CustomScript("name", arg1, …): runs a script tool of the map document with the arguments
	/// as its parameters and gives the tool's result (untyped Value).
	/// </summary>
	public class CVOpCustomScript : CVFormula
	{
		public CVOpCustomScript(ICVAnalysis analysis)
			: this(analysis, "CustomScript", ecv_FormulaReturnType.Value)
		{
		}

		protected CVOpCustomScript(ICVAnalysis analysis, string sOpName, ecv_FormulaReturnType returnType)
			: base(analysis, sOpName, ecv_OperatorType.Function, -1, 1, returnType)
		{
		}

		public override ICVFormula Clone()
		{
			// Rebuilds the runtime type through a constructor taking only the analysis, so any
			// subclass needs such a public constructor.
			return (ICVFormula)Activator.CreateInstance(GetType(), new object[] { _Analysis });
		}

		private string ScriptName
		{
			// The first operand is evaluated again on each read.
			get { return Convert.ToString(GetOperand(0).Execute()); }
		}

		/// <summary>
		/// The script named by the first operand, from the document of the analysis.
		/// </summary>
		private ICVCustomScriptDefinition GetScript()
		{
			if (_Analysis == null || _Analysis.Document == null)
				return null;
			return _Analysis.Document.GetCustomScript(ScriptName);
		}

		public override object Execute()
		{
			ICVCustomScriptDefinition script = GetScript();
			if (script == null)
				throw new CVFormulaScriptNotFoundException(Position, OperatorName, ScriptName);
			// Operand 0 is the name, so CustomScript("s", 5, 7) passes two arguments and needs a
			// script with exactly two parameters.
			if (script.ParameterCount != _Operands.Count - 1)
				throw new CVFormulaScriptArgumentCountException(Position, OperatorName, ScriptName, _Operands.Count - 1, script.ParameterCount);
			for (int i = 1; i < _Operands.Count; i++)
			{
				// Operand i fills parameter i-1 because of the leading name operand.
				script.GetParameter(i - 1).ParameterValue = GetOperand(i).Execute();
			}
			object result = _Analysis.Document.ExecuteCustomScript(script);
			switch (ReturnType)
			{
				case ecv_FormulaReturnType.String:
					return Convert.ToString(result);
				case ecv_FormulaReturnType.Boolean:
					return Convert.ToBoolean(result);
				// Value and other return types pass the script's result through unconverted.
				default:
					return result;
			}
		}

		public override void Verify(ICVFormulaErrorCollector ErrList)
		{
			base.Verify(ErrList);
			if (_Operands.Count < 1)
				return;
			// A bitwise test, so any return type that includes the String flag is accepted.
			if ((GetOperand(0).ReturnType & ecv_FormulaReturnType.String) == 0)
			{
				MyThrow(new CVFormulaArgumentTypeException(Position, OperatorName, 1, GetOperand(0).ReturnType, ecv_FormulaReturnType.String), ErrList);
				return;
			}
			ICVCustomScriptDefinition script = null;
			// Any lookup failure is swallowed and reported below as script not found.
			try
			{
				script = GetScript();
			}
			catch (Exception)
			{
			}
			if (script == null)
				MyThrow(new CVFormulaScriptNotFoundException(Position, OperatorName, ScriptName), ErrList);
			else if (script.ParameterCount != _Operands.Count - 1)
				MyThrow(new CVFormulaScriptArgumentCountException(Position, OperatorName, ScriptName, _Operands.Count - 1, script.ParameterCount), ErrList);
		}
	}
}
