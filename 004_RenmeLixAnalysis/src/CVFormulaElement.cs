using System;
using System.Collections;
using RenmeLix.Utility;

namespace RenmeLix.Analysis
{
  /// <summary>
  /// Summary description for CVFormulaElement.
  /// </summary>
  internal abstract class CVFormulaElement : CVElement, ICVFormulaElement
  {
    /// <summary>
    /// The base formula
    /// </summary>
    protected ICVFormula _Formula;

    /// <summary>
    /// <see langword="true"/> for a formula that links
    /// </summary>
    protected bool _IsLinked;

    /// <summary>
    /// The <see cref="ecv_FormulaExecutionCondition">formula execution 
    /// conditions</see> within which this formula is allowed to execute
    /// </summary>
    protected ecv_FormulaExecutionCondition _FormulaConditions;

    /// <summary>
    /// The formula textual expression
    /// </summary>
    protected string _FormulaString = "";

    /// <summary>
    /// Set only while the Formula getter is linking, so a getter call made from inside LinkFormula
    /// does not start linking again.
    /// </summary>
    protected bool _bNoLink = false;   // flag used to break recursion in Formula get property

    /// <summary>
    /// Collection to hold the indexed attributes
    /// </summary>
    protected ArrayList _attToIndex = ArrayList.Synchronized(new ArrayList());

    /// <summary>
    /// A protected constructor. Don't use this one (ever in the C#
    /// world) since it is for internal use only.
    /// </summary>
    /// <param name="analysis">The <see cref="ICVAnalysis">analysis object</see> 
    /// the element is associated with.</param>
    protected CVFormulaElement(ICVAnalysis analysis) 
                                          : base(analysis)
    {
    }

    /// <summary>
    /// A protected constructor. Don't use this one (ever in the C#
    /// world) since it is for internal use only.
    /// </summary>
    protected CVFormulaElement(ICVAnalysis analysis, 
      string Name, 
      ecv_ComponentType Type, string Category, 
      string Description, string Units) 
      : base(analysis, Name, Type, Category, Description, Units)
    {
    }

    #region Class Properties

        public ICVAnalysis Analysis
        {
            get { 
                    return _Analysis; 
                }

            set 
                {
                    // Changing the analysis drops the parsed formula, since it was parsed and
                    // linked against the old analysis; the next Formula read rebuilds it.
                    if (_Analysis != value) 
                    {
                        _Analysis = value;
                        _Formula = null;
                        _IsLinked = false;
                    }    
                }
        }

    /// <summary>
    /// The <see cref="ICVFormula">formula</see>
    /// </summary>
    /// <remarks>
    /// If the underlying formula is <see langword="null"/> it (the formula)
    /// is created and attempted to <see cref="LinkFormula">link</see>.
    /// </remarks>
    /// <returns><see langword="null"/> if the formula is <see langword="null"/>
    /// to begin with.</returns>
    public ICVFormula Formula
    {
      get 
      { 
        // A null formula is parsed again from the stored text on each read; if parsing fails it
        // stays null.
        if (_Formula==null) 
        {
          MakeFormula (_FormulaString);
        } else 
				    if (!_IsLinked && !_bNoLink)
				    {
				        _bNoLink = true;    
					      LinkFormula();
				        _bNoLink = false;
				    }
				  return _Formula; 
			}
    }

        /// <param name="sFormulaString"></param>
    protected virtual void MakeFormula (string sFormulaString) 
    {
      // Just in case we are passed a null string
      if (sFormulaString == null) 
        sFormulaString = "";

            try
            {
                // ParseFormula comes before LinkFormula because linking works on _Formula;
                // LinkFormula reads Formula, which is already non-null here.
                _Formula = CVFormulaParser.ParseFormula(Analysis, sFormulaString);
                // Linking is skipped only when already linked and the text is unchanged.
                if (!IsLinked || sFormulaString != _FormulaString)
                    LinkFormula();
                // Stores the parser's formatted text, so later comparisons with _FormulaString use
                // that normalized form.
                _FormulaString = _Formula.FormattedString;
            }
            catch (Exception)   // formula failed to parse, just make the isLinked false
            {
                // A parse failure leaves the element unlinked with no formula, and _FormulaString
                // keeps the text that failed.
                IsLinked = false;
                _Formula = null;
            }
    }

        /// <summary>
        /// True if this element has an IsSelected clause
        /// </summary>
        public bool HasIsSelectedFormula
        {
            get
            {
                return CVFormulaInfo.IsFormulaIsSelected(Formula);
            }
        }

        /// <summary>
        /// Gets all the Where operands in the given formula
        /// </summary>
        /// <param name="formula"></param>
        /// <returns></returns>
        protected ArrayList GetWhereOperands(ICVFormula formula)
        {
            ArrayList al = new ArrayList();

            if (formula != null)
            {
                foreach (ICVFormula op in formula.Operands)
                {
                    // Recursion stops at a Where operand, so Where clauses nested inside another
                    // Where are not collected separately.
                    if (op is CVOpWhere)
                    {
                        al.Add(op);
                    }
                    else
                    {
                        al.AddRange(GetWhereOperands(op));
                    }
                }
            }

            return al;
        }

        /// <summary>
        /// Recurse through the formula to find LU operands that are attribute-based.
        /// For those attributes that are not already indexed,
        /// add them to the collection of attributes that need to be indexed.
        /// </summary>
        /// <param name="formula"></param>
        /// <param name="attToIndxList"></param>
        protected void AddLUAttributesToBeIndexed(ICVFormula formula, ref ArrayList attToIndxList)
        {
            ICVLookup luOp;
            string parentLayerName;

            foreach (ICVFormula op in formula.Operands)
            {
                if (op is CVOpLookup)
                {
                    // Lookups are resolved relative to the owning layer only when this element is
                    // itself an attribute; otherwise an empty layer name is passed.
                    if (this is ICVAttribute)
                    {
                        parentLayerName = ((ICVAttribute)this).Layer.Name;
                    }
                    else
                    {
                        parentLayerName = "";
                    }

                    luOp = CVFormulaHelper.ParseLookup(Analysis, op.GetOperand(0).FormulaString, parentLayerName);

                    if (luOp.Type == ecv_LookupType.Attribute)
                    {
                        ICVAttribute attrib = luOp.GetElement() as ICVAttribute;

                        // Already indexed attributes and duplicates are skipped, so each attribute
                        // appears at most once.
                        if (attrib != null)
                            if (!attrib.IsFieldIndexed && !attToIndxList.Contains(attrib))
                                attToIndxList.Add(attrib);
                    }
                }
                else if (op.Operands.Count > 0)
                {
                    AddLUAttributesToBeIndexed(op, ref attToIndxList);
                }
            }
        }

        /// <summary>
        /// The <see cref="ICVAttribute">attributes</see> looked up inside the Where 
        /// clauses of the <see cref="Formula">formula</see> that are not yet indexed
        /// </summary>
        public ICVAttribute[] AttributesToIndex
        {
            get
            {
                ArrayList attToIndxList = ArrayList.Synchronized(new ArrayList());
                ArrayList whereStatements = GetWhereOperands(this.Formula);

                if (whereStatements != null)
                {
                    foreach (ICVFormula formula in whereStatements)
                    {
                        AddLUAttributesToBeIndexed(formula, ref attToIndxList);
                    }
                }

                // Returns an empty array when the formula is null or has no Where clauses.
                return (ICVAttribute[])attToIndxList.ToArray(typeof(ICVAttribute));
            }
        }

        /// <summary>
        /// Attempts to link the underlying formula. ((Which depends on knowing the categories 
        /// involved, etc.))
        /// </summary>
        /// <returns><see langword="True"/> if the underlying formula links</returns>
        public bool LinkFormula() 
        {
            // Reading Formula here may itself parse the text; a null formula leaves IsLinked as it
            // was.
            if (Analysis.Links != null && Formula != null)
            {
                IsLinked = Analysis.Links.LinkFormula(this, _Formula);
            }
            return IsLinked;
    }

    public bool HasFormula
    {
      // Assumes _FormulaString is never null; the setters in this file replace null with an empty
      // string.
      get { return _FormulaString.Trim()!=""; }
    }

        /// <summary>
        /// Query on whether the embedded formula is linked
        /// </summary>
        public bool IsLinked
        {
            get { return _IsLinked; }
            set { PIsLinked = value; }
        }

        protected bool PIsLinked
        {
            set { _IsLinked = value; }
        }

        /// <summary>
        /// The formula execution conditions that are currently allowed for this element
        /// </summary>
        public ecv_FormulaExecutionCondition FormulaConditions
        {
            get { return _FormulaConditions; }
            // Any change marks the analysis dirty, even when the value is the same.
            set { _FormulaConditions = value; Analysis.Dirty = true; }
        }
        #endregion
    }
}
