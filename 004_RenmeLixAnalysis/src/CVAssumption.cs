using System;
using RenmeLix.Utility;

namespace RenmeLix.Analysis
{
  /// <summary>
  /// Summary description for CVAssumption.
  /// </summary>
  internal class CVAssumption : CVElement, ICVAssumption
  {
    #region fields
        private bool _IsFixed;
        private bool _IsTied;
        private string _MinLabel;
        private string _MaxLabel;
        private string _DefaultLabel;
        private int _Decimals;
        private ICVRange _Range;
        private bool _autoLabels;
        #endregion

        #region ICVAssumption Members

        public int Decimals
        {
            get { return _Decimals; }
            set { PDecimals = value; }
        }

        /// <summary>
        /// Each private setter below also marks the analysis dirty, so every public change except
        /// AutoLabels flags the analysis as needing a save.
        /// </summary>
        private int PDecimals
        {
            set { _Decimals = value; Analysis.Dirty = true; }
        }

        public ICVRange Range
        {
            get { return _Range; }
            set { PRange = value; }
        }

        private ICVRange PRange
        { 
            set { _Range = value; Analysis.Dirty = true; }
        }

        public bool IsFixed
        {
            get { return _IsFixed; }
            set { PIsFixed = value; }
        }

        private bool PIsFixed
        {
            set { _IsFixed = value; Analysis.Dirty = true; }
        }

        public bool IsTied
        {
            get { return _IsTied; }
            set { PIsTied = value; }
        }

        private bool PIsTied
        { 
            set { _IsTied = value; Analysis.Dirty = true; }
        }

        public string MinLabel
        {
            get { return _MinLabel; }
            set { PMinLabel = value; }
        }

        private string PMinLabel
        {
            set { _MinLabel = value; Analysis.Dirty = true; }
        }

        public string MaxLabel
        {
            get { return _MaxLabel; }
            set { PMaxLabel = value; }
        }

        private string PMaxLabel
        {
            set { _MaxLabel = value; Analysis.Dirty = true; }
        }

        public string DefaultLabel
        {
            get { return _DefaultLabel; }
            set { PDefaultLabel = value; }
        }

        private string PDefaultLabel
        {
            set { _DefaultLabel = value; Analysis.Dirty = true; }
        }

        public bool AutoLabels
        {
            get { return _autoLabels; }
            // Unlike the other properties this does not mark the analysis dirty.
            set { _autoLabels = value; }
        }
        #endregion
        #region Constructor
        /// <summary>
        /// Constructor. You normally never create one yourself.
        /// </summary>
        /// <param name="analysis">The analysis object the element is associated with.</param>
        public CVAssumption(ICVAnalysis analysis) : base(analysis)
    {
      _Type = ecv_ComponentType.Assumption;
      // This constructor sets no range, so Range stays null and SetDefaultValue would fail until a
      // range is assigned.
      _autoLabels = true;
    }

    /// <summary>
    /// Don't use this. Used internally.
    /// </summary>
    /// <param name="analysis"></param>
    /// <param name="Name"></param>
    /// <param name="Category"></param>
    /// <param name="Description"></param>
    /// <param name="Units"></param>
    /// <param name="Range"></param>
    /// <param name="IsFixed"></param>
    internal CVAssumption(ICVAnalysis analysis, 
      string Name, string Category, string Description, string Units, 
      ICVRange Range, bool IsFixed) 
      : base(analysis, Name, ecv_ComponentType.Assumption, 
             Category, Description, (Units.Trim()=="" ? Range.Units ?? "" : Units))
    {
      // The range must be assigned first because the units step and SetDefaultValue both read it.
      PRange = Range;
      // Blank units take the range's units; otherwise the given units are pushed onto the range,
      // so the two always agree afterwards.
      if (Units.Trim()=="")
        Units=Range.Units;
      else
        Range.Units = Units;
      PIsFixed = IsFixed;
      PIsTied = false;
      PMaxLabel = "";
      PMinLabel = "";
      PDefaultLabel = "";
      PDecimals = 2;
      // Runs last so that the range and flags are set before values are written to all scenarios.
      SetDefaultValue();
    }
    #endregion

    /// <summary>
    /// Resets the value of this assumption to its default value as defined
    /// by its range (for future, saved scenarios).
    /// </summary>
    /// <remarks>Note that A) default values for discrete ranges are optional, and
    /// B) there is no way to change a discrete range's default value once it's been 
    /// created. I.e. SetValuesToDefault() will not set the values to blank.</remarks>
    public void SetValuesToDefault()
    {
      SetDefaultValue();
    }

    #region Private Methods
    /// <summary>
    /// Used to set this CVAssumption's value to the value defined in this 
    /// CVAssumption's range
    /// </summary>
    /// <remarks> I had to put this in a separate method, rather than calling 
    /// SetValuesToDefault() in the constructor, because the C# code requires a 
    /// constructor for CVAssumption that does not call SetValuesToDefault(), 
    /// while at the same time we want to call SetValuesToDefault() when an 
    /// assumption is created.
    /// </remarks>
    public void SetDefaultValue()
    {
        ICVValue defaultValue = null;
        
        // Any range type other than Continuous is treated as discrete by the cast below.
        ecv_RangeType rangeType = this.Range.Type;

        // Get the default, if there is one
        if (rangeType == ecv_RangeType.Continuous)
        {
            // Continuous types always contain a default value
            ICVContinuousRange newContinuousRange = (ICVContinuousRange)Range;
            defaultValue = new CVValue(newContinuousRange.Default);
        }
        else
        {
            ICVDiscreteRange newDiscreteRange = (ICVDiscreteRange)Range;
            // Only set the assumption to a default if there is one.
            if (newDiscreteRange.Default != null)
            {
                // A discrete range without a default leaves existing values unchanged rather than
                // clearing them.
                defaultValue = new CVValue(newDiscreteRange.Default);
            }
        }

        // Set values for the assumption
        if (defaultValue != null)
        {
            // Writes the same default into every scenario.
            CVValues.SetValues(this, defaultValue);
        }
    }
    #endregion //Private Methods 

    #region CVElement overrides

    /// <summary>
    /// This uses the knowledge about the range that the CVElement doesn't have
    /// to restrict the value type.
    /// </summary>
    protected override void MySetValue(ICVScenario Scenario, ICVValue Value)
    {
      if (Value != null)
      {
        // The value object passed in is changed in place so its type matches the range before it
        // is stored.
        switch (Range.Type)
        {
          case ecv_RangeType.ChoiceBoolean:
            Value.ValueType = ecv_ValueType.Boolean;
            break;
          case ecv_RangeType.Continuous:
          case ecv_RangeType.ChoiceNumber :
            Value.ValueType = ecv_ValueType.Number;
            break;
          case ecv_RangeType.ChoiceString :
            Value.ValueType = ecv_ValueType.String;
            break;
        }
      }
      // A null value still reaches the base class, which decides how to store it.
      base.MySetValue (Scenario, Value);
    }

    /// <summary>
    /// Raises the element-updated notification for this assumption. An 
    /// assumption has no formula, so nothing is recomputed.
    /// </summary>
    /// <param name="Scenario">The scenario used when updating the assumption</param>
    /// <returns>Always <see cref="ecv_UpdateResult.Succeeded"/></returns>
    public override ecv_UpdateResult Update(
                ICVScenario Scenario)
    {
      // Always reports success because there is nothing to compute.
      Analysis.RaiseElementUpdated(this, Scenario);
      return ecv_UpdateResult.Succeeded;
    }

    #endregion
  }
}
