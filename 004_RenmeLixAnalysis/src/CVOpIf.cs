using System;

namespace RenmeLix.Analysis
{
    public class CVOpIf : CVFormula
    {
        public CVOpIf(ICVAnalysis analysis)
            : base(analysis, "If", ecv_OperatorType.Function, -1, 1, ecv_FormulaReturnType.Object)
        {
        }

        public override ICVFormula Clone()
        {
            return new CVOpIf(_Analysis);
        }

        public override object Execute()
        {
            // With one operand, If is a boolean cast. If(val > 5) returns true or false.
            if (_Operands.Count == 1) // If(expr) == if expr! (shorthand, where expr is boolean)
            {
                return Convert.ToBoolean(((ICVFormula)_Operands[0]).Execute());
            }
            else // If(expr1, expr2) == if expr1 then expr2; or If(expr1, expr2, expr3) == if expr1 then expr2 else expr3
            {
                if (Convert.ToBoolean(GetOperand(0).Execute()))
                    return GetOperand(1).Execute();

                // With no else branch, a false condition returns the "__currentvalue" local
                // variable unchanged. For example, IF(val>5, val) keeps the existing value when
                // val is 5 or less.
                if (_Operands.Count < 3)
                {
                    // if there is no third argument (like IF(val>5,val)), then return the current value
                    // if they did something sneaky like create a field named __currentvalue and put something 
                    // other than a value there, then let them have it
                    return GetLocalVariable("__currentvalue", true);
                }
                else
                {
                    return ((ICVFormula)_Operands[2]).Execute();
                }
            }
        }

        public override ecv_FormulaReturnType ReturnType
        {
            get
            {
                // If(expr) is really "if(expr) then True else False" if used in the shorthand way (ala: If(val > 5)
                if (_Operands.Count == 1) return ecv_FormulaReturnType.Boolean;

                // Otherwise (If(expr1, expr2) or If(expr1, expr2, expr3), return the equivalent to the second arg
                CVFormula value1, value2;

                // A two-operand If takes the type of its value argument.
                value1 = (CVFormula)_Operands[1];
                if (_Operands.Count < 3) return value1.ReturnType;
                value2 = (CVFormula)_Operands[2];
                if (value1.ReturnType == value2.ReturnType)
                    return value1.ReturnType;
                else if (((value1.ReturnType & ecv_FormulaReturnType.Value) != 0)
                    & ((value2.ReturnType & ecv_FormulaReturnType.Value) != 0))
                    return ecv_FormulaReturnType.Value; // If types are text and boolean, then return value.
                else
                    return ecv_FormulaReturnType.Object;
            }
        }

        public override void Verify()
        {
            Verify(null);
        }

        public override void Verify(ICVFormulaErrorCollector ErrList)
        {
            base.Verify(ErrList);

            if (_Operands.Count > 0)
            {
                // The condition counts as boolean when it is Number or ExtendedNumeric, so boolean
                // results must carry one of those flags.
                if ((GetOperand(0).ReturnType & (ecv_FormulaReturnType.Number | ecv_FormulaReturnType.Boolean)) == 0)
                    MyThrow(new CVFormulaVerifyException(Position, OperatorName, Utility.CVResourceLoader.CreateErrorString("err_formula_mustbeboolean", new string[] { "1" })), ErrList);

                // Checked only after base.Verify, which allows a variable number of arguments
                // (-1). More than three is rejected here.
                if (_Operands.Count > 3)
                    MyThrow(new CVFormulaArgumentCountException(Position, OperatorName, _Operands.Count, 3), ErrList);
            }
        }

        public override string EnglishString
        {
            get
            {
                if (_Operands.Count == 3)
                    return "if " + GetOperand(0).EnglishString +
                        " then " + GetOperand(1).EnglishString +
                        ", else " + GetOperand(2).EnglishString;
                else if (_Operands.Count == 1)
                    return "if " + GetOperand(0).EnglishString;
                else
                    return base.EnglishString;
            }
        }
    }

    public class CVOpIIf : CVFormula
    {
        /// <summary>
        /// The argument count -3 lets this take condition/value pairs followed by an else value.
        /// </summary>
        public CVOpIIf(ICVAnalysis analysis)
            : base(analysis, "IfThenElse", ecv_OperatorType.Function, -3, 1, ecv_FormulaReturnType.Object)
        {
        }

        public override ICVFormula Clone()
        {
            return new CVOpIIf(_Analysis);
        }

        public override  object Execute()
        {
            int i;

            // step through the expressions in the is-if-then-elseif....else until one evaluates to true and then
            // return the result of that expression's true-value expression
            for (i = 0; i < _Operands.Count - 2; i += 2)
            {
                if (Convert.ToBoolean(((CVFormula)_Operands[i]).Execute()))
                    return ((CVFormula)_Operands[i + 1]).Execute();
            }

            // if we got here, then none of the if/elseifs were true, so return the else value
            return ((CVFormula)_Operands[_Operands.Count - 1]).Execute();
        }

        public override ecv_FormulaReturnType ReturnType
        {
            get
            {
                ecv_FormulaReturnType rt = ecv_FormulaReturnType.Object;
                int i = 0;

                // return type is determined by the possibility that may execute because the
                // first one (the if) is obviously like the else (all possibilities must return the same type)
                if (_Operands.Count > 2)
                    rt = ((CVFormula)_Operands[1]).ReturnType;

                // Verify that all the possibilities are in fact the same
                for (i = 3; i < _Operands.Count - 1; i += 2)
                {
                    if (rt != ((CVFormula)_Operands[i]).ReturnType)
                        MyThrow(new CVFormulaVerifyException(Position, OperatorName, Utility.CVResourceLoader.LoadErrorString("err_formula_possibilitiesmustbesame")), null);
                }

                // also verify they are all the same with the else value
                if (rt != ((CVFormula)_Operands[_Operands.Count - 1]).ReturnType)
                    MyThrow(new CVFormulaVerifyException(Position, OperatorName, Utility.CVResourceLoader.LoadErrorString("err_formula_possibilitiesmustbesame")), null);

                return rt;
            }
        }
        public override void Verify()
        {
            Verify(null);
        }
        public override void Verify(ICVFormulaErrorCollector ErrList)
        {
            int i = 0;
            CVFormula ce;
            ecv_FormulaReturnType rt = ecv_FormulaReturnType.Object;

            base.Verify(ErrList);

            // build the expected return type - it is dicated by the initial value of
            // the if expression.  Unless it's null, in which case it doesn't verify
            // and we will have to verify our own selve later during execution
            for (i = 0; i < _Operands.Count - 2; i += 2)
            {
                // The message reports i, which is the zero-based operand index of the condition
                // that failed.
                if ((GetOperand(i).ReturnType &
                    (ecv_FormulaReturnType.Number | ecv_FormulaReturnType.Boolean)) == 0)
                    MyThrow(new CVFormulaVerifyException(Position, OperatorName,
                Utility.CVResourceLoader.CreateErrorString("err_formula_mustbeboolean", new string[] { i.ToString() })),
                ErrList);
            }

            if (_Operands.Count > 2)
                rt = ((CVFormula)_Operands[1]).ReturnType;

            for (i = 3; i < _Operands.Count - 1; i += 2)
            {
                if (rt != GetOperand(i).ReturnType)
                    MyThrow(new CVFormulaVerifyException(Position, OperatorName,
                        Utility.CVResourceLoader.LoadErrorString("err_formula_possibilitiesmustbesame")), ErrList);
            }

            ce = (CVFormula)_Operands[_Operands.Count - 1];
            if (rt != ce.ReturnType)
                MyThrow(new CVFormulaVerifyException(Position, OperatorName,
                    Utility.CVResourceLoader.LoadErrorString("err_formula_possibilitiesmustbesame")), ErrList);
        }

        // english-friendly string functoin.
        public override string EnglishString
        {
            get
            {
                string es = "";

                // The "else" text is appended only when another pair or the final else follows.
                for (int i = 0; i < _Operands.Count - 1; i += 2)
                {
                    es = es + GetOperand(i).EnglishString + System.Environment.NewLine + "\t" + GetOperand(i + 1).EnglishString;
                    if (i < (_Operands.Count - 2))
                        es = es + System.Environment.NewLine + " else ";

                }

                // check for if there is an "else"
                if ((_Operands.Count % 2) == 1)
                    es = es + GetOperand(_Operands.Count - 1).EnglishString;
                return es;
            }
        }

    }

}
