using System;
using System.Collections.Generic;
using RenmeLix.Utility;

namespace RenmeLix.Analysis
{
    /// <summary>
    /// Exception for the formula parser
    /// </summary>
    public class CVFormulaException : Exception
    {
        private string _sTok;
        protected string _sErrMsg;
        private int _iPos;

        /// <summary>
        /// Constructs a CVFormulaException
        /// </summary>
        /// <param name="sTok">Token</param>
        /// <param name="sErrMsg">Error Message</param>
        public CVFormulaException(string sTok, string sErrMsg)
        {
            _sTok = sTok;
            _sErrMsg = sErrMsg;
            // A position of -1 means no position is known.
            _iPos = -1;
        }

        /// <summary>
        /// Constructs a CVFormulaException
        /// </summary>
        /// <param name="iPos">Position</param>
        /// <param name="sTok">Token</param>
        /// <param name="sErrMsg">Error Message</param>
        public CVFormulaException(int iPos, string sTok, string sErrMsg)
        {
            _sTok = sTok;
            _sErrMsg = sErrMsg;
            _iPos = iPos;
        }

        /// <summary>
        /// Gets Token
        /// </summary>
        public string Token
        {
            get
            {
                return _sTok;
            }
        }
        

        /// <summary>
        /// Gets Position
        /// </summary>
        public int Position
        {
            get
            {
                return _iPos;
            }
        }

        /// <summary>
        /// Gets Error Message
        /// </summary>
        public override string Message
        {
            get
            {
                return _sErrMsg;
            }
        }
    }

    /// <summary>
    /// Exception thrown when there is an error verifying a formula.
    /// </summary>
    public class CVFormulaVerifyException : CVFormulaException
    {
        /// <summary>
        /// Constructs a CVFormulaVerifyException.
        /// </summary>
        /// <param name="iPos">Position</param>
        /// <param name="sTok">Token</param>
        /// <param name="sErrMsg">Error Message</param>
        public CVFormulaVerifyException(int iPos, string sTok, string sErrMsg) : base(iPos, sTok, sErrMsg)
        {
        }
    };

    /// <summary>
    /// Exception thrown when the formula is null.
    /// </summary>
    public class CVFormulaNullException : CVFormulaException
    {
        /// <summary>
        /// Constructs a CVFormulaNullException
        /// </summary>
        public CVFormulaNullException() : base(0, "", "Null")
        {
        }
    };

    /// <summary>
    /// Exception thrown when there is an argument expected error.
    /// </summary>
    public class CVFormulaArgumentExpectedException : CVFormulaVerifyException
    {
        /// <summary>
        /// Constructs a CVFormulaArgumentExpectedException.
        /// </summary>
        /// <param name="iPos">Position</param>
        /// <param name="sTok">Token</param>
        public CVFormulaArgumentExpectedException(int iPos, string sTok) : base(iPos, sTok, CVResourceLoader.LoadErrorString("err_formula_argumentexpected"))
        {
        }
    };

    /// <summary>
    /// Exception thrown when there are too may or too few arguments to a function.
    /// </summary>
    public class CVFormulaArgumentCountException : CVFormulaVerifyException
    {
        private int _iArgCount;
        private int _iExpectedArgCount;

        /// <summary>
        /// Gets the ArgCount
        /// </summary>
        public int ArgCount
        {
            get
            {
                return _iArgCount;
            }
        }

        /// <summary>
        /// Gets the ExpectedArgCount
        /// </summary>
        public int ExpectedArgCount
        {
            get
            {
                return _iExpectedArgCount;
            }
        }

        /// <summary>
        /// Constructs a CVFormulaArgumentCountException
        /// </summary>
        /// <param name="iPos">Position</param>
        /// <param name="sTok">Token</param>
        /// <param name="iArgCount">Argument Count</param>
        /// <param name="iExpectedArgCount">Expected Argument Count</param>
        public CVFormulaArgumentCountException(int iPos, string sTok, int iArgCount, int iExpectedArgCount) : base(iPos, sTok, "")
        {
            _iArgCount = iArgCount;
            _iExpectedArgCount = iExpectedArgCount;
            if (_iExpectedArgCount < 0)
                _sErrMsg = CVResourceLoader.CreateErrorString("err_formula_notenoughoptionalargs", (-_iExpectedArgCount).ToString(), _iArgCount.ToString());
            else if (_iArgCount < _iExpectedArgCount)
                _sErrMsg = CVResourceLoader.CreateErrorString("err_formula_notenoughargs", _iExpectedArgCount.ToString(), _iArgCount.ToString());
            else
                _sErrMsg = CVResourceLoader.CreateErrorString("err_formula_toomanyargs", _iExpectedArgCount.ToString(), _iArgCount.ToString());
        }
    };

    /// <summary>
    /// Thrown when the types of the arguments don't match.
    /// </summary>
    public class CVFormulaArgumentTypesException : CVFormulaVerifyException
    {
        private ecv_FormulaReturnType _rType;
        private ecv_FormulaReturnType _lType;


        /// <summary>
        /// Get the Right Argument Type
        /// </summary>
        public ecv_FormulaReturnType RightArgType
        {
            get
            {
                return _rType;
            }
        }

        /// <summary>
        /// Gets the Left Argument Type
        /// </summary>
        public ecv_FormulaReturnType LeftArgType
        {
            get
            {
                return _lType;
            }
        }

        /// <summary>
        /// Constructs a CVFormulaArgumentTypesException
        /// </summary>
        /// <param name="iPos">Position</param>
        /// <param name="sTok">Token</param>
        /// <param name="lType">Left Argument Type</param>
        /// <param name="rType">Right Argument Type</param>
        public CVFormulaArgumentTypesException(int iPos, string sTok, ecv_FormulaReturnType lType, ecv_FormulaReturnType rType)
            : base(iPos, sTok, "")
        {
            // The left and right types are kept for callers. The message itself does not include
            // them.
            _lType = lType;
            _rType = rType;
            _sErrMsg = CVResourceLoader.LoadErrorString("err_formula_argumenttypes");
        }
    };

    /// <summary>
    /// Thrown when an addition attribute isn't numeric.
    /// </summary>
    public class CVFormulaAttributeNotNumericException : CVFormulaVerifyException
    {
        /// <summary>
        /// Constructs a CVFormulaAttributeNotNumericException
        /// </summary>
        /// <param name="iPos">Position</param>
        /// <param name="sTok">Token</param>
        /// <param name="sAttribute">Attribute name</param>
        public CVFormulaAttributeNotNumericException(int iPos, string sTok, string sAttribute)
            : base(iPos, sTok, "")
        {
            _sErrMsg = CVResourceLoader.CreateErrorString("err_formula_attributenotnumeric", sAttribute);
        }
    };

    /// <summary>
    /// Thrown when an an argument is the wrong type.
    /// </summary>
    public class CVFormulaArgumentTypeException : CVFormulaVerifyException
    {
        /// <summary>
        /// Construct a CVFormulaArgumentypeException
        /// </summary>
        /// <param name="iPos">Position</param>
        /// <param name="sTok">Token</param>
        /// <param name="iArg">Argument Number </param>
        /// <param name="rType">Argument Type</param>
        /// <param name="expectedType">Expected Type</param>
        public CVFormulaArgumentTypeException(int iPos, string sTok, int iArg, ecv_FormulaReturnType rType, ecv_FormulaReturnType expectedType)
            : base(iPos, sTok, "")
        {
            // A type carrying the Attribute flag is reported as List, so the message names a
            // general type rather than a flag combination.
            if ((rType & ecv_FormulaReturnType.List) != (ecv_FormulaReturnType)0)
                rType = ecv_FormulaReturnType.List;
            _sErrMsg = CVResourceLoader.CreateErrorString("err_formula_argumentreturntype", iArg.ToString(), rType.ToString(), expectedType.ToString());
        }
    };

    /// <summary>
    /// An argument was supplied but was invalid.
    /// </summary>
    public class CVFormulaInvalidArgumentException : CVFormulaVerifyException
    {
        /// <summary>
        /// Constructs a CVFormulaInvalidArgumentException
        /// </summary>
        /// <param name="iPos">Position</param>
        /// <param name="sTok">Token</param>
        /// <param name="sReason">Reason argument is invalid</param>
        public CVFormulaInvalidArgumentException(int iPos, string sTok, string sReason)
            : base(iPos, sTok, "")
        {
            // The reason is passed to the resource string. If the formatted text does not contain
            // it, it is appended so the reason always appears.
            if (sReason != "")
            {
                _sErrMsg = CVResourceLoader.CreateErrorString("err_formula_invalidargument", ": "+sReason);
                if (!_sErrMsg.Contains(sReason))
                    _sErrMsg += ": " + sReason;
            }
            else
                _sErrMsg = CVResourceLoader.CreateErrorString("err_formula_invalidargument");
        }
    };

    /// <summary>
    /// Thrown when an index attribute’s script doesn't exist.
    /// </summary>
    public class CVFormulaScriptNotFoundException : CVFormulaVerifyException
    {
        private string _sScriptName;

        #region getters
        /// <summary>
        /// Gets the script name.
        /// </summary>
        public string ScriptName
        {
            get
            {
                return _sScriptName;
            }
        }
        #endregion

        /// <summary>
        /// Constructs a CVFormulaScriptNotFoundException
        /// </summary>
        /// <param name="iPos">Position</param>
        /// <param name="sTok">Token</param>
        /// <param name="sScriptName">Script name</param>
        public CVFormulaScriptNotFoundException(int iPos, string sTok, string sScriptName)
            : base(iPos, sTok, "")
        {
            _sScriptName = sScriptName;
            // The script name is also kept in ScriptName for callers.
            _sErrMsg = CVResourceLoader.CreateErrorString("err_formula_scriptnotfound", sScriptName);
        }
    };

    /// <summary>
    /// Thrown when the wrong number of arguments is supplied to a script function.
    /// </summary>
    public class CVFormulaScriptArgumentCountException : CVFormulaVerifyException
    {
        private string _sScriptName;
        private int _iArgNum;
        private int _iExpectedArgs;

        #region getters
        /// <summary>
        /// Gets the script name.
        /// </summary>
        public string ScriptName
        {
            get
            {
                return _sScriptName;
            }
        }

        /// <summary>
        /// Gets the argument count.
        /// </summary>
        public int ArgumentCount
        {
            get
            {
                return _iArgNum;
            }
        }

        /// <summary>
        /// Gets the expected argument count.
        /// </summary>
        public int ExpectedArgumentCount
        {
            get
            {
                return _iExpectedArgs;
            }
        }
        #endregion

        /// <summary>
        /// Constructs a CVFormulaScriptArgumentCountException
        /// </summary>
        /// <param name="iPos">Position</param>
        /// <param name="sTok">Token</param>
        /// <param name="sScriptName">Script name</param>
        /// <param name="iArgsSupplied">Arguements supplied</param>
        /// <param name="iArgsExpected">Expected arguments</param>
        public CVFormulaScriptArgumentCountException(int iPos, string sTok, string sScriptName, int iArgsSupplied, int iArgsExpected)
            : base(iPos, sTok, "")
        {
            _sScriptName = sScriptName;
            _iArgNum = iArgsSupplied;
            _iExpectedArgs = iArgsExpected;
            // Arguments are passed to the resource in the order name, expected, supplied.
            _sErrMsg = CVResourceLoader.CreateErrorString("err_formula_scriptargumentcount", sScriptName, iArgsExpected.ToString(), iArgsSupplied.ToString());
        }
    };

    /// <summary>
    /// Thrown when an argument passed to a script is not the expected type.
    /// </summary>
    public class CVFormulaScriptArgumentTypeException : CVFormulaVerifyException
    {
        private string _sScriptName;
        private int _iArgNum;
        private string _sArgType;
        private string _sExpectedType;

        #region getters
        /// <summary>
        /// Gets the script name.
        /// </summary>
        public string ScriptName
        {
            get
            {
                return _sScriptName;
            }
        }

        /// <summary>
        /// Gets the argument index.
        /// </summary>
        public int ArgumentCount
        {
            get
            {
                return _iArgNum;
            }
        }

        /// <summary>
        /// Gets the supplied argument type.
        /// </summary>
        public string SuppliedArgType
        {
            get
            {
                return _sArgType;
            }
        }

        /// <summary>
        /// Gets the expected argument type.
        /// </summary>
        public string ExpectedArgType
        {
            get
            {
                return _sExpectedType;
            }
        }
        #endregion

        /// <summary>
        /// Constructs a CVFormulaScriptArgumentTypeException
        /// </summary>
        /// <param name="iPos">Position</param>
        /// <param name="sTok">Token</param>
        /// <param name="sScriptName">Script name</param>
        /// <param name="iArgNum">Argument index</param>
        /// <param name="sSuppliedType">Supplied type</param>
        /// <param name="sExpectedType">Expected type</param>
        public CVFormulaScriptArgumentTypeException(int iPos, string sTok, string sScriptName, int iArgNum, string sSuppliedType, string sExpectedType)
            : base(iPos, sTok, "")
        {
            _sScriptName = sScriptName;
            _iArgNum = iArgNum;
            _sArgType = sSuppliedType;
            _sExpectedType = sExpectedType;
            // The argument number goes to the resource as text, followed by the supplied and
            // expected types.
            _sErrMsg = CVResourceLoader.CreateErrorString("err_formula_scriptargumenttype", sScriptName, iArgNum.ToString(), sSuppliedType, sExpectedType);
        }
    };

    /// <summary>
    /// Thrown when there is an syntax error in the formula.
    /// </summary>
    public class CVFormulaSyntaxErrorException : CVFormulaVerifyException
    {
        /// <summary>
        /// Constructs a CVFormulaSyntaxErrorException
        /// </summary>
        /// <param name="iPos">Position</param>
        /// <param name="sToken">Token</param>
        public CVFormulaSyntaxErrorException(int iPos, string sToken) : base(iPos, sToken, CVResourceLoader.LoadErrorString("err_formula_syntaxerror"))
        {
        }
    };
}
