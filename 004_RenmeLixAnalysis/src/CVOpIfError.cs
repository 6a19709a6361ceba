using System;

namespace RenmeLix.Analysis
{
    /// <summary>
    /// The IfError operator.  Executes the first argument (a formula).  If it generates
    /// an error, it then returns the second argument (a constant).  For example, this
    /// will return zero (0) if x is null or divides by zero, otherwise it returns x.
    ///
    ///     =IfError(x,0)
    ///     
    /// Note that since each argument is evaluated at runtime, arguments should generally
    /// be of the same type (e.g. just numbers).
    /// </summary>
    public class CVOpIfError : CVFormula
    {
        int _fmlaArg = 0;
        int _defaultArg = 1;

        public CVOpIfError(ICVAnalysis analysis)
            : base(analysis, "IfError", ecv_OperatorType.Function, 2, 1, ecv_FormulaReturnType.Number)
        {
        }

        public override ICVFormula Clone()
        {
            return new CVOpIfError(_Analysis);
        }

        /// <summary>
        /// Evaluate the first arg, formulat, and return the result of the second
        /// arg, default_value, if the formula generates an error.
        /// </summary>
        /// <returns></returns>
        public override object Execute()
        {
            // Try the formula first; if it generates an
            // error, invoke the second arg, which may be a
            // formula or a long constant.
            object value = null;
            double result = 0d;
            bool tryDefault = false;
            try
            {
                value = GetOperand(_fmlaArg).Execute();
                // The fallback is used for null, DBNull, infinity, NaN, any exception, and any
                // result whose text does not parse as a double. For example, a text result such as
                // "abc" returns the default.
                if ((value == null) || Convert.IsDBNull(value))
                    tryDefault = true;
                else if (Double.TryParse(value.ToString(), out result))
                {
                   if ((Double.IsInfinity(result)) || (Double.IsNaN(result)))
                    tryDefault = true;
                }
                else
                    tryDefault = true;
            }
            catch (Exception)
            {
                tryDefault = true;
            }
            if (tryDefault)
               value = GetOperand(_defaultArg).Execute();
            return value;
        }

        public override ecv_FormulaReturnType ReturnType
        {
            get
            {
                // The result type follows the formula argument even when the default is returned,
                // which is why the default must also be numeric.
                return GetOperand(_fmlaArg).ReturnType;
            }
        }

        public override void Verify()
        {
            Verify(null);
        }

        public override void Verify(ICVFormulaErrorCollector ErrList)
        {
            base.Verify(ErrList);

            ICVFormula fmla = null, def = null; 
            if (Operands.Count > _fmlaArg)
               fmla = GetOperand(_fmlaArg);
            if (Operands.Count > _defaultArg)
               def = GetOperand(_defaultArg);

            // make sure the first formula is number
            if (fmla != null &&
               ((fmla.ReturnType & (ecv_FormulaReturnType.Number | ecv_FormulaReturnType.Boolean)) == 0))
                MyThrow(new CVFormulaVerifyException(fmla.Position, fmla.OperatorName,
                    Utility.CVResourceLoader.LoadErrorString("err_formula_onlynumbers")), ErrList);

            // Each argument is checked only if present. The base check is relied on for the
            // argument count.
            if (def != null && ((def.ReturnType & (ecv_FormulaReturnType.Number | ecv_FormulaReturnType.Boolean)) == 0))
                MyThrow(new CVFormulaInvalidArgumentException(def.Position, def.OperatorName, 
                    "argument must be a number"), ErrList); 
        }

        // Return the units, although this does not work as a formula constant
        public override ICVFormulaUnits Units
        {
            get
            {
                return GetOperand(_fmlaArg).Units;
            }
        }

        public override string EnglishString
        {
            get
            {
               return "if " + GetOperand(_fmlaArg).EnglishString + " generates an error, then return " + GetOperand(_defaultArg).EnglishString;
            }
        }
    }
}
