using System;
using RenmeLix.Utility;
using RenmeLix.ProgressMonitor;

namespace RenmeLix.Analysis
{
	/// <summary>
	/// CVIndicator elements calculate results based on formulas relating assumptions and other indicators. 
	/// CVIndicator elements can also extract values from geodatabases.
	/// </summary>
	internal class CVIndicator : CVFormulaElement, ICVIndicator
	{

		/// <summary>
		/// Get the formula text used to define an indicator
		/// </summary>
		public string FormulaString
		{
			get { return _FormulaString; }
		}

        /// <summary>
        /// Set the formula string, clearing the internal formula if need-be.
        /// Optionally update the clas and invalidate dependents.
        /// </summary>
        /// <param name="FormulaString">The new formula to set to.</param>
        /// <param name="UpdateNow">Whether to update and parse internal flags</param>
        public void SetFormulaString (string FormulaString, bool UpdateNow)
        {
            if (FormulaString == null)
                FormulaString = "";

            _FormulaString = FormulaString;
            // The parsed formula is thrown away and rebuilt lazily from the new text unless
            // UpdateNow is set.
            _Formula = null;
            _IsLinked = false;

            if (UpdateNow)
            {
                MakeFormula(_FormulaString);
                if (_Formula != null)
                {
                    _FormulaString = _Formula.FormattedString;

                    // Dependents are told only when the new formula parsed, linked and is not
                    // empty.
                    if (_IsLinked && !_Formula.IsEmpty)
                        Analysis.RaiseFormulaChanged(this);
                }
            }

            Analysis.Dirty = true;
        }

        #region fields
        private int _Decimals;
        private System.Guid _parentID;
        #endregion

        /// <summary>
        /// The number of decimals to show, have in Excel, etc.
        /// </summary>
        /// <value>The number of decimals to show, have in Excel, etc.
        /// Doesn't affect precision.</value>
        public int Decimals
        {
            get { return _Decimals; }
            set { PDecimals = value;  }
        }

        private int PDecimals
        {
            set { _Decimals = value; Analysis.Dirty = true; }
        }

        /// <summary>
        /// The ParentIndicator property, when set, tells the analysis engine the next indicator 
        /// is the parent indicator
        /// </summary>
        public System.Guid ParentIndicatorID
        {
            get { return _parentID; }
            set { _parentID = value; }
        }

        #region Constructor
        /// <summary>
        /// Constructor. Normally you never evoke this one yourself.
        /// </summary>
        public CVIndicator(ICVAnalysis analysis) : base(analysis)
		{
			_Type = ecv_ComponentType.Indicator;
            _FormulaConditions = ecv_FormulaExecutionCondition.AlwaysExecute;
            // This constructor makes the indicator its own parent, while the other constructor
            // uses Guid.Empty.
            _parentID = ID;
        }

    /// <summary>
    /// This overloaded constructor isn't normally used, since CVAnalysis 
    /// has add methods that encapsulate the use of this constructor.
    /// </summary>
    /// <param name="analysis"><see cref="ICVAnalysis"/></param>
    /// <param name="Name">Indicator name</param>
    /// <param name="Category"><see cref="ICVCategory">Category Name</see></param>
    /// <param name="Description">Description</param>
    /// <param name="Units">Units</param>
    /// <param name="FormulaString">Formula</param>
    internal CVIndicator(ICVAnalysis analysis, 
      string Name, string Category, string Description,
      string Units, string FormulaString) 
      : base(analysis, Name, 
             ecv_ComponentType.Indicator, Category, 
             Description, Units)
		{
            _parentID = System.Guid.Empty;
            _FormulaConditions = ecv_FormulaExecutionCondition.AlwaysExecute;
            PDecimals = 2;
            // Don't call SetFormulaString here: it parses which may call for
            // things that need this object to be constructed (be initialized)
			_FormulaString = FormulaString;
			PIsLinked = false;
      // Reset the value in all scenarios
      CVValues.SetValues(this, new CVValue(0.0));

      ICVCategory cat = _Analysis.Categories[Category];
      if (null != cat)
      {
        // The category can only narrow the execution conditions through the bitwise AND; it never
        // adds conditions.
        this._FormulaConditions &= cat.DefinedFormulaConditions;
      }

      ICVFormula f = Formula;
            if (f != null && !f.IsEmpty && IsLinked)
                analysis.RaiseFormulaChanged(this);
		}
    #endregion


    #region CVElement overrides
    /// <summary>
    /// Causes the indicator to recalculate the value based on the
    /// formula (if any) associated with the indicator.
    /// </summary>
    /// <param name="Scenario">The scenario used when updating the indicator</param>
    /// <returns>RenmeLix.Analysis.ecv_UpdateResult protocol code</returns>
    /// <remarks>Invoking the Update method forces the indicator to recompute its
    /// value based on a formula. If the indicator contains an empty formula, 
    /// the update fails.
    /// </remarks>
    public override ecv_UpdateResult Update( 
        ICVScenario Scenario
        )
    {
      // If the formula conditions don't indicate this, don't update
      if ((this._FormulaConditions & Analysis.CurrentExecutionConditions) == 0 ||
        Analysis.FormulaErrorStatus == ecv_FormulaErrorStatus.Abort)
          
      {
        return (ecv_UpdateResult.Failed);
      }

      double	UpdatedValue = 0;
      CVOpParen op = new CVOpParen(Analysis);
      // A missing formula is reported as fatal and the update fails.
      if (Formula == null)
      {
        string msg = "Faulty formula in: " + this.ToString() + 
                            Environment.NewLine + "--> " + this.FormulaString;
        ReportFormulaError(new AnalysisException(msg, ecv_ErrorLevel.Fatal));
        return (ecv_UpdateResult.Failed);
      }
      else if (Formula.IsEmpty)
        return (ecv_UpdateResult.Failed);

      ProgressMonitorForm f = ProgressMonitorForm.Instance;
      f.Message = string.Format("Updating {0} ({1})", 
                                this.Name, Scenario.Name);
      f.StepValue = 0;
      op.SetOperand(0, Formula);
      // These local variables on the wrapping paren operator give formula operators the scenario,
      // the host element and the current value while executing.
      op.SetLocalVariable("__scenario", Scenario);
      op.SetLocalVariable("__hostelement",this);
      op.SetLocalVariable("__currentvalue",this.GetValue(Scenario).AsNumber());
      op.SetLocalVariable("__singlerowupdate", false);
      try
        {
          // The result must convert to a double; text that is not a number or other types go to
          // the general catch.
          UpdatedValue = Convert.ToDouble(Formula.Execute());
          SetValue(Scenario, new CVValue(UpdatedValue));
          Analysis.RaiseElementUpdated(this, Scenario);
        }
        catch(CVFormulaUserInputCancelException)
        {
          //do nothing if the user cancels.
        }
        catch(Exception e)
        {
          if (Analysis.FormulaErrorStatus !=  ecv_FormulaErrorStatus.IgnoreAll)
          {
              //abandon the update if user aborts when the formula execution fails
              Analysis.FormulaErrorStatus = ReportFormulaError(e, true);
              // Retry runs the whole update again by recursion, so repeated retries add to the
              // call stack.
              if (Analysis.FormulaErrorStatus == ecv_FormulaErrorStatus.Retry)
              return (Update(Scenario));
          }
        }
        finally
        {
          // Detaches the formula from the temporary paren wrapper even when execution throws.
          Formula.Parent=null;
        }
      
      Analysis.Dirty = true;
      // Succeeded is returned after a cancel or a reported error too; only the guards at the top
      // return Failed.
      return (ecv_UpdateResult.Succeeded);
    }   // Update

    /// <summary>
    /// Causes a single row operation for a particular updated row
    /// </summary>
    /// <param name="Scenario">The <see cref="ICVScenario"/></param>
    /// <param name="modifiedRow">The <see cref="CVRowChanges"/> that have been affected</param>
    /// <returns>RenmeLix.Analysis.ecv_UpdateResult protocol code</returns>
    public override ecv_UpdateResult IncrementalUpdate(
                                        ICVScenario Scenario, 
                                        CVRowChanges modifiedRow)
    {
      // If the formula conditions don't indicate this, don't update
      if ((this._FormulaConditions & Analysis.CurrentExecutionConditions) == 0 ||
        Analysis.FormulaErrorStatus == ecv_FormulaErrorStatus.Abort
         )
      {
        return (ecv_UpdateResult.Failed);
      }

      double updatedValue = 0;
      double oldValue = 0;
        CVOpParen op = new CVOpParen(Analysis);
        bool retVal = true;
        bool updatedNumberTrusted = false;
      if (Formula == null)
      {
        string msg = "Faulty formula in: " + this.ToString() + 
          System.Environment.NewLine + "--> " + this.FormulaString;
        ReportFormulaError(new AnalysisException(msg, ecv_ErrorLevel.Fatal));
        return (ecv_UpdateResult.Failed);
      }
      else if (Formula.IsEmpty)
        return (ecv_UpdateResult.Failed);
      else if (! Formula.CanDoIncrementalExecute(modifiedRow))
        return (ecv_UpdateResult.Failed);

      op.SetOperand(0, Formula);
      op.SetLocalVariable("__scenario", Scenario);
      op.SetLocalVariable("__hostelement",this);
      oldValue = this.GetValue(Scenario).AsNumber();
      op.SetLocalVariable("__currentvalue",oldValue);
      op.SetLocalVariable("__singlerowupdate", true);
      try
        {
          // updatedNumberTrusted is set by the formula to show whether the result can be used; an
          // untrusted result is discarded.
          updatedValue = Convert.ToDouble(Formula.IncrementalExecute(modifiedRow, ref updatedNumberTrusted));
          // Equal values are not written and raise no event, e.g. old 12.5 and new 12.5 do
          // nothing.
          if (updatedNumberTrusted && updatedValue != oldValue)
          {
              SetValue(Scenario, new CVValue(updatedValue));
              Analysis.RaiseElementUpdated(this, Scenario);
          }
          retVal = true;
        }
        catch(CVFormulaUserInputCancelException)
        {
          //do nothing if the user cancels.
        }
        catch(Exception e)
        {
          if (Analysis.FormulaErrorStatus !=  ecv_FormulaErrorStatus.IgnoreAll)
          {
              //abandon the update if user aborts when the formula execution fails
              Analysis.FormulaErrorStatus = ReportFormulaError(e, true);
              if (Analysis.FormulaErrorStatus == ecv_FormulaErrorStatus.Retry)
                  return (IncrementalUpdate(Scenario, modifiedRow));
          }
          // Unlike Update, an execution error here returns Failed, so the caller can tell the
          // incremental result was not applied.
          retVal = false;
        }
        finally
        {
          Formula.Parent=null;
        }
      
      Analysis.Dirty = true;
      if (retVal) 
        return (ecv_UpdateResult.Succeeded);
      return (ecv_UpdateResult.Failed);

    }
    #endregion
  }
}
