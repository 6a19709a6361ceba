using RenmeLix.Utility;

namespace RenmeLix.Analysis
{
    /// <summary>
    /// Raised when a value's type does not fit the type its container returns (the input
    /// functions inside an If). No position is known.
    /// </summary>
    public class CVFormulaReturnTypeException : CVFormulaVerifyException
    {
        public CVFormulaReturnTypeException(ecv_FormulaReturnType expectedType, ecv_FormulaReturnType returnType) :
            base(-1, "", CVResourceLoader.CreateErrorString("err_formula_returntype", new string[] { returnType.ToString(), expectedType.ToString() }))
        {
        }
    }
}
