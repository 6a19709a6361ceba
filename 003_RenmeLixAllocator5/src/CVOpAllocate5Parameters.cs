/*
 * Defines list-valued formula operators that hold the capacity, desirability, growth and land use
 * parameters of an Allocate5 operation. The shared base evaluates its operands with the "[]lookup"
 * local variable forced to true and returns the results as an ArrayList. Its VerifyAttributeList
 * requires each lookup operand to be an attribute in the allocation layer, which it takes from a
 * CVOpAllocate5 parent when no layer name is given. Growth and land use override Verify to accept
 * several operand shapes. They drop element-not-found errors raised by their own base verification
 * and then validate the shape they detect.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using ESRI.ArcGIS.Geodatabase;
using RenmeLix.Analysis;
using System.Windows.Forms;
using RenmeLix.Utility;
using RenmeLix.ProgressMonitor;
using ESRI.ArcGIS.Carto;
using RenmeLix.BasicUI;

namespace RenmeLix.Allocator5
{
    /// <summary>
    /// list of target attribute names and weights
    /// </summary>
    public class CVOpAllocate5ParameterList : CVAggregateFormula
    {
        /// <summary>
        /// Operand indexes exempt from the String/Date field-type check in VerifyAttributeList.
        /// Only the growth parameter fills this, and it clears it again around a single call.
        /// </summary>
        protected List<int> _nonNumericTargets;
        /// <summary>
        /// Operand indexes that VerifyAttributeList skips entirely, so those operands need not be
        /// attribute lookups.
        /// </summary>
        protected List<int> _notAttributeTargets;

        public CVOpAllocate5ParameterList(ICVAnalysis analysis, string name) :
            base(analysis, name, ecv_OperatorType.Function, -1, 1, ecv_FormulaReturnType.List)
        {
            // Makes VerifyAttributeList reject String and Date fields for every operand not listed
            // in _nonNumericTargets.
            _bTargetMustBeNumeric = true;
            _nonNumericTargets = new List<int>();
            _notAttributeTargets = new List<int>();
        }
        public CVOpAllocate5ParameterList(ICVAnalysis analysis) : this(analysis, "Allocate5Parameter") { }

        public override ICVFormula Clone()
        {
            return new CVOpAllocate5ParameterList(_Analysis);
        }
        /// <summary>
        /// Evaluates the operands in order into a list, so three lookup operands give a
        /// three-element ArrayList.
        /// </summary>
        public override object Execute()
        {
            ArrayList values = new ArrayList();

            // The previous "[]lookup" value is saved so that, once this list is evaluated, the
            // caller's setting is restored or the key removed. Without this, the forced true would
            // remain visible to later formulas sharing _LocalVariables.
            bool bLookupSet = false;
            bool bLastLookupSetting = false;
            if (_LocalVariables.ContainsKey("[]lookup"))
            {
                bLastLookupSetting = System.Convert.ToBoolean(_LocalVariables["[]lookup"]);
                bLookupSet = true;
            }
            _LocalVariables["[]lookup"] = true;

            foreach (CVFormula operand in _Operands)
                values.Add(operand.Execute());

            if (bLookupSet)
                _LocalVariables["[]lookup"] = bLastLookupSetting;
            else
                _LocalVariables.Remove("[]lookup");

            return values;
        }

        public override ecv_FormulaReturnType ReturnType
        {
            get { return ecv_FormulaReturnType.List; }
        }
        /// <summary>
        /// Runs the ErrList overload with no collector, which dispatches to any subclass override.
        /// Derived checks therefore still run, but all error-list filtering is skipped.
        /// </summary>
        public override void Verify()
        {
            Verify(null);
        }
        public override void Verify(ICVFormulaErrorCollector ErrList)
        {
            base.Verify(ErrList);
            // Removes layer-not-targeted errors from the whole collector, including ones recorded
            // before this call. The layer membership of list operands is checked by
            // VerifyAttributeList instead.
            if (_Operands.Count > 0 && ErrList != null)
            {
                // Matches are collected first and removed afterward so the collection is not
                // modified while it is being enumerated.
                ArrayList toRemove = new ArrayList();
                // Skipped when ErrList is null, as when Verify() is called with no arguments.
                foreach (Exception e in ErrList.Errors)
                {
                    if (e is CVFormulaLayerNotTargettedException)
                        toRemove.Add(e);
                }
                foreach (Exception e in toRemove)
                    ErrList.Errors.Remove(e);
            }
        }

        /// <summary>
        /// test to see if all operands are attributes, and are associated with the specified layer
        /// must run this after verify.
        /// </summary>
        /// <param name="ErrList">Errors reported here</param>
        /// <param name="allocationLayerName">Layer name to which all attributes are compared.  If this is not specified, use our parameter list parent  (which better be an Allocate5 parameter)</param>
        public void VerifyAttributeList(ICVFormulaErrorCollector ErrList, string allocationLayerName)
        {
            // An empty name, as the capacity and desirability parameters pass, falls back to the
            // parent's allocation layer. An explicit name, as the growth parameter passes, is used
            // as given.
            if (string.IsNullOrEmpty(allocationLayerName) && Parent is CVOpAllocate5)
                allocationLayerName = ((CVOpAllocate5)Parent).GetAllocationLayerName();
            allocationLayerName = allocationLayerName.ToLower(); // case insensitive
            for (int i = 0; i < _Operands.Count; i++)
            {
                // Operands listed in _notAttributeTargets are skipped. The others must be
                // attribute lookups, must be in the allocation layer when a name is known, and
                // must be numeric unless listed in _nonNumericTargets.
                if (!_notAttributeTargets.Contains(i))
                {
                    ICVLookup lookup = GetLookup(i);
                    if (lookup != null)
                    {
                        if (lookup.Type != ecv_LookupType.Attribute)
                            MyThrow(new CVFormulaLookupTargetException(Position, "attribute"), ErrList);
                        else if (!string.IsNullOrEmpty(allocationLayerName) && lookup.LayerName.ToLower() != allocationLayerName)
                            MyThrow(new CVFormulaVerifyException(GetOperand(i).Position, OperatorName, "Attributes must be in the same layer as the allocation layer"), ErrList);
                        else if (_bTargetMustBeNumeric && !_nonNumericTargets.Contains(i))
                        {
                            // Reached only after the lookup type was confirmed as Attribute, so
                            // the element is treated as an ICVAttribute. A null element skips the
                            // field-type test.
                            ICVAttribute attr = (ICVAttribute)lookup.GetElement();
                            if (attr != null)
                            {
                                ecv_FieldType type = attr.FieldProps.DataType;
                                if (type == ecv_FieldType.String || type == ecv_FieldType.String || type == ecv_FieldType.Date)
                                    MyThrow(new CVFormulaAttributeNotNumericException(GetOperand(i).Position, OperatorName, attr.Name), ErrList);

                            }
                        }

                    }
                    else
                        MyThrow(new CVFormulaLookupTargetException(i, "attribute"), ErrList);
                }
            }
        }

        public override bool ProcessRow(IRow row)
        {
            // Our output is a list, not a string.  We cannot append to a variable
            return true;
        }

    }


    /// <summary>
    /// Allocate5 Capacity Parameter class
    /// </summary>
    public class CVOpAllocate5CapacityParameter : CVOpAllocate5ParameterList
    {
        public CVOpAllocate5CapacityParameter(ICVAnalysis analysis) : base(analysis, "Allocate5Capacity") { }

        public override ICVFormula Clone()
        {
            return new CVOpAllocate5CapacityParameter(_Analysis);
        }
        public override void Verify(ICVFormulaErrorCollector ErrList)
        {
            base.Verify(ErrList);
            // An empty layer name makes VerifyAttributeList use the CVOpAllocate5 parent's
            // allocation layer, so every operand must be a numeric attribute of that layer.
            VerifyAttributeList(ErrList, "");
        }
    }


    /// <summary>
    /// Allocate5 Desirability Parameter class
    /// </summary>
    public class CVOpAllocate5DesirabilityParameter : CVOpAllocate5ParameterList
    {
        public CVOpAllocate5DesirabilityParameter(ICVAnalysis analysis) : base(analysis, "Allocate5Desirability") { }


        public override ICVFormula Clone()
        {
            return new CVOpAllocate5DesirabilityParameter(_Analysis);
        }
        public override void Verify(ICVFormulaErrorCollector ErrList)
        {
            base.Verify(ErrList);
            // Same rule as capacity: every operand must be a numeric attribute of the parent's
            // allocation layer.
            VerifyAttributeList(ErrList, "");
        }

    }

    /// <summary>
    /// Allocate5 Growth Parameter class
    /// </summary>
    public class CVOpAllocate5GrowthParameter : CVOpAllocate5ParameterList
    {
        public CVOpAllocate5GrowthParameter(ICVAnalysis analysis)
            : base(analysis, "Allocate5Growth")
        {
            _iTargetField = 100;
        }

        public override ICVFormula Clone()
        {
            return new CVOpAllocate5GrowthParameter(_Analysis);
        }
        /// <summary>
        /// Calls the base no-argument Verify, which routes back into the override below with a null
        /// collector.
        /// </summary>
        public override void Verify()
        {
            base.Verify();
        }
        /// <summary>
        /// Operand 0 selects one of three accepted shapes. These are attribute lookups sharing one
        /// layer, a list of numbers, or one or more 'R'/'C' type codes followed by two numeric
        /// amounts.
        /// </summary>
        public override void Verify(ICVFormulaErrorCollector ErrList)
        {
            // Errors already in the collector before this call are left alone; only entries from
            // this index onward are filtered below.
            int originalCount = ErrList != null ? ErrList.Errors.Count : 0;
            base.Verify(ErrList);

            ICVFormula operand = GetOperand(0);
            if (operand is CVOpLookup)
            {
                ICVLookup lookup = GetLookup(0);
                if (lookup.Type == ecv_LookupType.Attribute)           //attribute
                {
                    if (_Operands.Count > 0)
                    {
                        // remove any "element not found" errors that might have been generated in our verification
                        ArrayList toRemove = new ArrayList();
                        for (int i = originalCount; ErrList != null && i < ErrList.Errors.Count; i++)
                        {
                            object o = ErrList.Errors[i];
                            if (o is CVFormulaElementNotFoundException)
                                toRemove.Add(o);
                        }
                        foreach (Exception e in toRemove)
                            ErrList.Errors.Remove(e);

                        // Example with operands (attrA, attrB, 10): attrA may be of any field
                        // type. attrB must be a numeric attribute in attrA's layer. The last
                        // operand, 10, is not checked as an attribute at all.
                        _nonNumericTargets.Add(0);
                        _notAttributeTargets.Add(_Operands.Count - 1);
                        // The layer name comes from the first lookup, so later attributes are
                        // compared with it rather than directly with the allocation layer.
                        VerifyAttributeList(ErrList, lookup.LayerName);
                        // The exemptions are cleared so that later VerifyAttributeList calls on
                        // this instance check every operand again.
                        _nonNumericTargets.Clear();
                        _notAttributeTargets.Clear();
                    }
                }
                else
                    VerifyNumeric(ErrList);   // paramter could be two numerics 

            }
            else // first operand is not an attribute lookup.  
            {
                // Operand 0 is executed at verification time. An integer string such as "25"
                // selects the all-numeric form, while anything that fails int.TryParse, including
                // "2.5", selects the typed form.
                string val = operand.Execute().ToString();
                int value;
                if (int.TryParse(val, out value))    // numeric, so we have a list of numerics
                    VerifyNumeric(ErrList);
                else
                {
                    // not numeric, maybe a list of type designation and numerics? if so, must be odd length list
                    if (_Operands.Count <= 2)
                        MyThrow(new CVFormulaInvalidArgumentException(Position, OperatorName, "There must be at least 3 parameters for aggregating growth by type"), ErrList);
                    else
                    {
                        // With operands ("R", "C", 100, 50), the first two must evaluate exactly
                        // to "R" or "C" (case-sensitive), and the last two must return numbers.
                        for (int i = 0; i < _Operands.Count - 2; i++)
                        {
                            val = GetOperand(i).Execute().ToString();
                            if (val != "R" && val != "C")
                                MyThrow(new CVFormulaInvalidArgumentException(Position, OperatorName, "For aggregating growth by type, type must be designated as 'R' or 'C'"), ErrList);
                        }
                        for (int i = _Operands.Count - 2; i < _Operands.Count; i++)
                        {
                            operand = GetOperand(i);
                            if (!operand.ReturnType.HasFlag(ecv_FormulaReturnType.Number))
                                MyThrow(new CVFormulaVerifyException(operand.Position, operand.OperatorName, "Growth amounts must be numeric"), ErrList);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Requires every operand's return type to include the Number flag. It is used for
        /// all-numeric lists and for non-attribute lookups.
        /// </summary>
        private void VerifyNumeric(ICVFormulaErrorCollector ErrList)
        {
            foreach (CVFormula operand in _Operands)
            {
                if (!operand.ReturnType.HasFlag(ecv_FormulaReturnType.Number))
                    MyThrow(new CVFormulaVerifyException(operand.Position, operand.OperatorName, "Growth amounts must be numeric"), ErrList);
            }
        }
    }

    /// <summary>
    /// Allocate5 Land Use Parameter class
    /// </summary>
    public class CVOpAllocate5LandUseParameter : CVOpAllocate5ParameterList
    {
        public CVOpAllocate5LandUseParameter(ICVAnalysis analysis)
            : base(analysis, "Allocate5LandUse")
        {
            _iTargetField = 100;
        }

        public override ICVFormula Clone()
        {
            return new CVOpAllocate5LandUseParameter(_Analysis);
        }
        public override void Verify()
        {
            base.Verify();
        }
        /// <summary>
        /// Operand 0 is either an attribute lookup in the allocation layer or an integer from 0 to
        /// 3. An attribute lookup, or a value above 0, then requires land use name and short code
        /// pairs after it.
        /// </summary>
        public override void Verify(ICVFormulaErrorCollector ErrList)
        {
            int originalCount = ErrList != null ? ErrList.Errors.Count : 0;
            base.Verify(ErrList);
            ICVFormula operand;
            // Set when operand 0 calls for the name/short-code pairs to be checked. It stays false
            // for a non-attribute lookup or a value of 0.
            bool bVerifyUday = false;

            if (_Operands.Count > 0)
            {
                // remove any "element not found" errors that might have been generated in our verification
                ArrayList toRemove = new ArrayList();
                // Only errors added by base.Verify during this call are filtered, starting at the
                // count taken before it.
                for (int i = originalCount; ErrList != null && i < ErrList.Errors.Count; i++)
                {
                    object o = ErrList.Errors[i];
                    if (o is CVFormulaElementNotFoundException)
                        toRemove.Add(o);
                }
                foreach (Exception e in toRemove)
                    ErrList.Errors.Remove(e);

                operand = GetOperand(0);
                if (operand is CVOpLookup)
                {
                    ICVLookup lookup = GetLookup(0);
                    if (lookup.Type == ecv_LookupType.Attribute)           //attribute
                    {
                        bVerifyUday = true;
                        string allocationLayerName = "";
                        // Without a CVOpAllocate5 parent the name stays empty, and the same-layer
                        // test below is skipped.
                        if (Parent is CVOpAllocate5)
                            allocationLayerName = ((CVOpAllocate5)Parent).GetAllocationLayerName().ToLower();
                        if (!string.IsNullOrEmpty(allocationLayerName) && lookup.LayerName.ToLower() != allocationLayerName)
                            MyThrow(new CVFormulaVerifyException(operand.Position, OperatorName, "Attribute must be in the same layer as the allocation layer"), ErrList);

                    }
                    else
                        MyThrow(new CVFormulaLookupTargetException(operand.Position, "attribute"), ErrList);
                }
                else    // allocate using land pattern requires value (0 to 3)
                {
                    // The value is converted only after the range check passes, so the conversion
                    // sees an integer from 0 to 3.
                    if (!CVFormulaHelper.VerifyIntegerRange(this, 0, 0, 3))
                        MyThrow(new CVFormulaVerifyException(operand.Position, operand.OperatorName, string.Format("{0} must be an integer between {1} and {2}", "LandUse", "0", "3")), ErrList);
                    else if (Convert.ToInt32(operand.Execute().ToString()) > 0)
                        bVerifyUday = true;
                }
            }
            if (bVerifyUday)
            {
                // Example: 5 operands give the selector plus two pairs and pass this test. A count
                // of 4 (even) or of 1 is rejected.
                if (_Operands.Count % 2 == 0 || _Operands.Count <= 1)          // should have land use name, land use short code for each land use
                    MyThrow(new CVFormulaExpectedException(Position, "A land use name and a short code for each included land use"), ErrList);
                else
                {
                    // Operands from index 1 onward alternate land use name and short code. Only
                    // their text return type is checked here, not which member of a pair each one
                    // is.
                    for (int i = 1; i < _Operands.Count; i++)
                    {
                        operand = GetOperand(i);
                        if (!operand.ReturnType.HasFlag(ecv_FormulaReturnType.String))
                            MyThrow(new CVFormulaVerifyException(operand.Position, operand.OperatorName, "Land uses and short codes must be text"), ErrList);
                    }
                }
            }
        }

        public bool IsLandUseAssigned
        {
            // True when land use comes from an attribute lookup rather than a 0-to-3 code.
            get { return (GetOperand(0) is CVOpLookup); }
        }
        public int IncludedLandUseCount
        {
            // Counts the name/code pairs after the selector: 5 operands give (5-1)/2 = 2, and an
            // even count is rounded down by integer division.
            get { return (_Operands.Count - 1) / 2; }

        }
    }
}
