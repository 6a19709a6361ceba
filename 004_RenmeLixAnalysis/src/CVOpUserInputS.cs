using System;
using RenmeLix.BasicUI;

namespace RenmeLix.Analysis
{
    /// <summary>
    /// Formula to prompt the user to enter a text value
    /// </summary>
    public class CVOpUserInputS : CVFormula
    {
        public CVOpUserInputS(ICVAnalysis analysis)
            : base(analysis, "UserInputS", ecv_OperatorType.Function, -1, 1, ecv_FormulaReturnType.String)
        {}

        #region ICVFormula Members

        public override ICVFormula Clone()
        {
            return new CVOpUserInputS(_Analysis);
        }

        /// <summary>
        /// Shows a text dialog. The default text comes from operand 1 if present, otherwise it is
        /// empty. Cancelling throws, which ends the evaluation.
        /// </summary>
        public override object Execute()
        {
            object tempObj = null;
            string msg = null;
            string strVal = null;

            UserInput InputForm = new UserInput();
            ICVElement element = null;

            msg = Convert.ToString(((CVFormula)_Operands[0]).Execute());

            if (tempObj != null)
            {
                strVal = tempObj.ToString();
            }
            else if (_Operands.Count > 1)
            {
                strVal = Convert.ToString(((CVFormula)_Operands[1]).Execute());
            }
            else
            {
                strVal = "";
            }

            InputForm.Message = msg;
            InputForm.Value = strVal;
            InputForm.ScenarioName = ((ICVScenario)GetLocalVariable("__scenario")).Name;
            element = (ICVElement)GetLocalVariable("__hostelement", true);

            //use the units of the host attribute or indicator
            if (element != null)
            {
                if (element.ComponentType == ecv_ComponentType.Attribute)
                {
                    InputForm.Units = ((ICVAttribute)element).Units;
                }
                else if(element.ComponentType == ecv_ComponentType.Indicator)
                {
                    InputForm.Units = ((ICVIndicator)element).Units;
                }
            }

            if (InputForm.ShowDialog(this.Analysis.Application.FormsManager.AppWindow) == System.Windows.Forms.DialogResult.Cancel)
            {
                throw new CVFormulaUserInputCancelException();
            }
           
            // The text is returned as entered, with no check, and may be empty.
            return InputForm.Value;
            
        }

        /// <summary>
        /// Verifies that the formula won't produce a syntax error
        /// </summary>
        public override void Verify()
        {
            Verify(null);
        }


        /// <summary>
        /// Verifies that the formula won't produce a syntax error, and adds the error to a list if error exists
        /// </summary>
        /// <param name="ErrList"></param>
        public override void Verify(ICVFormulaErrorCollector ErrList)
        {
            base.Verify(ErrList);

            CVFormulaHelper.UIVerifyParent(this, (CVFormulaErrorCollector)ErrList);

            //the default operand is optional; nothing more to check without it
            if (_Operands.Count < 2)
            {
                return;
            }

            //make sure operand matches return
            if (Parent != null)
            {
                if (Parent.ReturnType != ((CVFormula)_Operands[1]).ReturnType)
                {
                    MyThrow(new CVFormulaReturnTypeException(Parent.ReturnType, ((CVFormula)_Operands[1]).ReturnType), ErrList);
                }
            }
            else
            {
                if (((CVFormula)_Operands[1]).ReturnType != ecv_FormulaReturnType.String)
                {
                    MyThrow(new CVFormulaArgumentTypeException(this.Position,this.OperatorName, 1,
                    ((CVFormula)_Operands[1]).ReturnType, ecv_FormulaReturnType.String), ErrList);

                }
            }


        }

        public override string EnglishString
        {
            get
            {
                return "prompt the user to type in a text value";
            }
        }

        #endregion
    }
}
