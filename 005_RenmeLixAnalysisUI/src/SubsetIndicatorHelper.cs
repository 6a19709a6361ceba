/*
 * Splits a parent indicator into one new indicator per distinct value of a chosen subset
 * attribute. The caller sets the parent indicator, subset attribute, name prefix, chart options
 * and optional alert templates, then calls BuildSubsetIndicators, optionally after
 * ReadUniqueValues. For each cached unique value, it copies the parent's settings into a new
 * indicator. It clones the parent formula and adds a where condition tying the attribute to that
 * value on each aggregate operation over the attribute's layer. It then optionally adds the
 * indicator to one shared chart and/or its own chart and copies the alerts onto it. Chart failures
 * do not stop the loop; they are gathered and shown in one error message at the end.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.Drawing;
using ESRI.ArcGIS.Geodatabase;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;

namespace RenmeLix.AnalysisUI
{
	/// <summary>
	/// Summary description for SubsetIndicatorHelper.
	/// </summary>
	internal class SubsetIndicatorHelper
	{
        /// <summary>
        /// Analysis whose chart, alert and indicator collections receive everything built here; its
        /// formula engine parses the rewritten where clauses.
        /// </summary>
        private ICVAnalysis _analysis;
        private ICVIndicator _parentIndicator = null;
        private ICVAttribute _subsetAttribute = null;
        private string _baseName = "";
        private bool _addToOwnChart = false;
        private bool _addToOneChart = false;
        /// <summary>
        /// GUITempAlert templates; when not null, each one is copied onto every subset indicator.
        /// </summary>
        private ArrayList _tempAlerts = null;

        private ICVFormulaEngine _fmlaEngine = null;
        /// <summary>
        /// Cached distinct values of the subset attribute; null means not read yet, and
        /// _readAllVals says whether the list is complete or was cut off at a read limit.
        /// </summary>
        private ArrayList _uniqueVals = null;
        private bool _readAllVals = false;

        private static int _maxValueStrLength = 24; //can't be longer than 24 to keep name length < max name length = 50
        private static int _maxElementNameLength = 50; //editing.cs expect element names to be no more (50)

        public SubsetIndicatorHelper(ICVAnalysis analysis)
        {
            _analysis = analysis;
            _fmlaEngine = analysis.FormulaEngine;
        }

        public ICVIndicator ParentIndicator
        {
            set { _parentIndicator = value; }
        }

        public ICVAttribute SubsetAttribute
        {
            get { return _subsetAttribute; }
            set 
            { 
                // Only a different attribute drops the cached values, but any assignment clears
                // _readAllVals, so the next build rereads every value even when the same attribute
                // is set again.
                if (_subsetAttribute != value)
                {
                    _subsetAttribute = value;
                    _uniqueVals = null;
                }
                _readAllVals = false;
            }
        }

        public string BaseNamePrefix
        {
            set { _baseName = value; }
        }

        public bool AddEachToNewChart
        {
            set { _addToOwnChart = value; }
        }

        public bool AddAllToOneChart
        {
            set { _addToOneChart = value; }
        }

        public ArrayList ParentTempAlerts
        {
            set { _tempAlerts = value; }
        }

        public int UniqueValuesCount
        {
            get 
            {
                // -1 means the values were never read, which is distinct from 0 for an attribute
                // with no values.
                if (_uniqueVals == null) return -1;
                else return _uniqueVals.Count; 
            }
        }

        /// <summary>
        /// Returns a deep clone of the parent formula with the subset condition added, or null for
        /// a null or empty parent formula, in which case the caller does not set a formula on the
        /// new indicator.
        /// </summary>
        private ICVFormula BuildSubsetFormula(ICVFormula parentFormula, int valueIndex)
        {
            if (parentFormula == null || parentFormula.IsEmpty) return null;

            // Dates go through DateTime.ToString and strings are quoted; other types are inserted
            // bare, so a string value R1 becomes "R1" with quotes while 7 stays 7.
            string fmlaValue = _uniqueVals[valueIndex].ToString();
            //format date or string values appropriately
            if (_subsetAttribute.DataType == ecv_FieldType.Date)
            {
                fmlaValue = Convert.ToDateTime(_uniqueVals[valueIndex]).ToString();
                fmlaValue = "\"" + fmlaValue + "\"";
            }
            else if (_subsetAttribute.DataType == ecv_FieldType.String)
                fmlaValue = "\"" + fmlaValue + "\"";

            // Example: layer Parcels, attribute Zone, value R1 gives ` [Attribute: Parcels: Zone ]
            // = "R1"`.
            string indicatorWhereFmla = " [Attribute: " + _subsetAttribute.Layer.Name + ": " + _subsetAttribute.Name + " ] = " + fmlaValue;
            ICVFormula duplicate = parentFormula.DeepClone(); //duplicate parent formula
            //add new where condition to outer most aggregate operation
            //or to the edit area
            ICVFormula wheredFormula; //formula with where condition added
            int whereOperandIndex;
            string updatedWhereFmla;
            //Adding a where condition chenages the aggregation level of the formula.
            //We need to add the same where condition to each aggregate operation on the
            //subsets layer in the formula.
            //There may be more than one aggregate operation on a layer in the formula if
            //the user had the advanced area in which they typed more than one (i.e. comma separated list)
            ArrayList layerOperands = System.Collections.ArrayList.Synchronized(new ArrayList());
            // Collects the aggregate operations over the subset layer; when there are none, the
            // condition is attached to the top level of the cloned formula instead.
            GetSubsetLayerOperands(duplicate, _subsetAttribute.Layer.Name, ref layerOperands); 
            if (layerOperands.Count == 0)
                layerOperands.Add(duplicate);
            foreach (ICVFormula layerOp in layerOperands)
            {
                whereOperandIndex = WhereOperandIndex(layerOp);
                if (whereOperandIndex >= 0)
                {
                    // The new condition is inserted before the clause's final character, so `Where
                    // (X > 1)` becomes `Where (X > 1 AND [Attribute: ...] = ...)` with the closing
                    // parenthesis kept last.
                    updatedWhereFmla = ((ICVFormula)layerOp.Operands[whereOperandIndex]).FormulaString; //get user's where clause
                    updatedWhereFmla = updatedWhereFmla.Insert(updatedWhereFmla.Length - 1, " AND " + indicatorWhereFmla); //add new where condition to display operation
                    wheredFormula = _fmlaEngine.CreateFormula(updatedWhereFmla);
                    layerOp.SetOperand(whereOperandIndex, wheredFormula); //replace user's display op with new one
                }
                else
                {
                    wheredFormula = _fmlaEngine.CreateFormula("Where (" + indicatorWhereFmla + ")");
                    // Passing Operands.Count as the index appends the new where operation after
                    // the existing operands.
                    layerOp.SetOperand(layerOp.Operands.Count, wheredFormula);
                }
            }
            return duplicate;
        }
		/// <summary>
		/// Fills operands with the aggregate formulas whose lookup layer matches layerName,
		/// checking the formula itself and then walking its operand tree.
		/// </summary>
		private void GetSubsetLayerOperands(ICVFormula formula, string layerName, ref ArrayList operands)
		{
			ArrayList parents = new ArrayList(); //used to track operation path when no opWhere found
			CVAggregateFormula aFormula = formula as CVAggregateFormula;
            ICVLookup aLookup = null;
			if (aFormula != null)
			{
                // A lookup that throws is treated as no lookup, so that formula is simply not
                // matched.
                try{aLookup= aFormula.GetLookup();}
                catch{ aLookup = null;}
				if (aLookup != null && string.Compare(aLookup.LayerName, layerName) == 0)
					operands.Add(formula);
			}
			foreach (ICVFormula op in formula.Operands)
			{
				parents.Clear();
				aFormula = op as CVAggregateFormula;
				if (aFormula != null)
				{
                    try { aLookup = aFormula.GetLookup(); }
                    catch { aLookup = null; }
					if (aLookup != null && string.Compare(aLookup.LayerName, layerName, true) == 0)
						operands.Add(op);
				}
				else GetSubsetLayerOperands(op, layerName, ref operands);
			}
		}
		/// <summary>
		/// Returns the index of the first CVOpWhere operand, or -1 when the formula has none.
		/// </summary>
		private int WhereOperandIndex(ICVFormula formula)
		{
			//Expect no more than one where operanon in a formula
			for(int j = 0; j < formula.Operands.Count; j++)
			{
				if (formula.Operands[j] is CVOpWhere)
				{
					return j;
				}
			}
			return -1;
		}

        /// <summary>
        /// Returns false only when no attribute is set. A positive maxToRead caps the read, and the
        /// list counts as complete only when fewer than the cap came back: with a cap of 100, 60
        /// values means complete, but exactly 100 may mean more exist. Zero or a negative value
        /// reads everything.
        /// </summary>
        public bool ReadUniqueValues(int maxToRead)
        {
            if (_subsetAttribute == null)
                return false;

            if (maxToRead > 0)
            {
                _uniqueVals = (ArrayList)ArcHelper.GetUniqueValues((ITable)ArcHelper.GetArcClassFromLayer(_subsetAttribute.Layer), _subsetAttribute.FieldName, maxToRead);
                _readAllVals = _uniqueVals.Count < maxToRead;
            }
            else
            {
                _uniqueVals = (ArrayList)ArcHelper.GetUniqueValues((ITable)_subsetAttribute.Layer.GetArcLayer(), _subsetAttribute.FieldName);
                _readAllVals = true;
            }
            return true;
        }

        /// <summary>
        /// Example: parent Population, base Zone, value R1 gives Population_Zone_R1. If the joined
        /// name passes 50 characters, the parent is cut to 50 minus the suffix length minus 1 and
        /// joined without the underscore. A 45-character parent with Zone_R1 keeps 42 characters,
        /// for 49 in total. The result then passes through ValidateName and the collection's
        /// GetValidName.
        /// </summary>
        private string GetSubsetIndicatorName(string parentName, string baseName, string valueStr)
        {
            //make names of new indicators shorter
            if (valueStr.Length > _maxValueStrLength)
                valueStr = valueStr.Substring(0, _maxValueStrLength);

            //need to verify with user that indicator name is valid
            valueStr = baseName + "_" + valueStr;
            string nameToVerify = parentName + "_" + valueStr;
            //max ind. naming lenth in snogen 50 - max for our chart
            if (nameToVerify.Length > _maxElementNameLength)
            {
                int nameLenghtLim = _maxElementNameLength - valueStr.Length - 1;//20 recommened for summary2
                nameLenghtLim = Math.Max(nameLenghtLim, 2);
                nameToVerify = parentName.Substring(0, nameLenghtLim) + valueStr;
            }
            string newName = StringMod.ValidateName(nameToVerify, false);
            return _subsetAttribute.Analysis.Indicators.GetValidName(newName);
        }
        public ICollection BuildSubsetIndicators()
        {
            // Values are reread in full when never read, when the last read was capped, or after
            // the attribute was reassigned.
            if (_uniqueVals == null || !_readAllVals)
                ReadUniqueValues(-1);
                
            ICVIndicator subsetInd = null;
            ICVFormula subsetFormula = null;
            string analysisName = _parentIndicator.Name;            
            string newIndName, whereFmla;
            Color clr;
            CVColorScheme clrscheme = null;
            string indNamesNotAdded = "";
            string indNamesNoChart = "";
            bool noError = true;
            Exception theEx = null;
            ICVChart currentChart;
            ICVChart barChart = null;
            double maxOfMaxVals = 0d; 
            double maxVal;
            ArrayList ret = ArrayList.Synchronized(new ArrayList());

            clrscheme = CVChartDefaultSettings.DefaultColorScheme;
            // The shared chart is made only when requested and at least one value exists; if
            // making it fails, barChart stays null and the failure is reported after the loop.
            if (_addToOneChart && _uniqueVals.Count > 0)
            {
                try
                {
                    string chartName = _analysis.Charts.GetValidName(analysisName + "_Subsets");
                    barChart = _analysis.Charts.NewChart(chartName, CVChartDefaultSettings.DefaultChartType);
                    barChart.Decimals = _parentIndicator.Decimals;
                    barChart.YMin = 0;
                    barChart.YLabel = _parentIndicator.Units;
                }
                catch (Exception)
                {
                    barChart = null; 
                }
            }
            for (int i = 0; i < _uniqueVals.Count; i++)
            {
                newIndName = GetSubsetIndicatorName(analysisName, _baseName, _uniqueVals[i].ToString());
                // Plain-text note appended to the parent's description, not part of the formula.
                whereFmla = " where " + _subsetAttribute.Name + " = " + _uniqueVals[i].ToString();
                subsetInd = DuplicateParentIndicator(newIndName, whereFmla);
                subsetFormula = BuildSubsetFormula(_parentIndicator.Formula, i);
                if (subsetFormula != null)
                    subsetInd.SetFormulaString(subsetFormula.FormulaString, false);

                if (barChart != null)
                { //add all 
                    try
                    {
                        // Subset i takes color i of the scheme; the running maximum, starting at 0
                        // to match YMin, later sets the shared chart's Y axis to fit the tallest
                        // subset.
                        clr = clrscheme.GetColor(i);
                        barChart.NewItem(subsetInd, clr, subsetInd.Name);
                        maxVal = GUIHelper.GetElementMax(subsetInd);
                        maxOfMaxVals = Math.Max(maxOfMaxVals, maxVal);                        
                    }
                    catch (Exception exc)
                    {                    
                        // A failure is recorded and the loop goes on; names gain a trailing ", "
                        // trimmed later, and only the latest exception is kept.
                        indNamesNotAdded += subsetInd.Name + ", ";
                        noError = false;
                        theEx = exc;
                    }
                }
                if (_addToOwnChart)
                {//each to new chart
                    try
                    {
                        string chartName = _analysis.Charts.GetValidName(subsetInd.Name); 
                        currentChart = _analysis.Charts.NewChart(chartName,  CVChartDefaultSettings.DefaultChartType);
                        clr = clrscheme.GetColor(0); 
                        currentChart.NewItem(subsetInd, clr, subsetInd.Name);
                        currentChart.YMin = 0;
                        currentChart.YMax = GUIHelper.GetElementMax(subsetInd);
                        // The step is a tenth of the maximum, so a maximum of 250 gives a step of
                        // 25.
                        currentChart.YStep = currentChart.YMax/10;
                        currentChart.Decimals = subsetInd.Decimals;
                        currentChart.YLabel = subsetInd.Units;
                        _analysis.RaiseComponentChanged(new ComponentEventArgs(currentChart));
                    }
                    catch (Exception exc)
                    {
                        indNamesNoChart += subsetInd.Name + ", ";
                        noError = false;
                        theEx = exc;
                    }
                }
                if (_tempAlerts != null)
                {
                    // Alerts are copied whether or not charting succeeded.
                    DuplicateAlerts(subsetInd);
                }
                
                // Every created indicator is returned, including those whose chart steps failed.
                ret.Add(subsetInd);
            }
            

            if (barChart != null)
            {
                // The shared axis is set once, after every subset's maximum is known, and only
                // then is the change announced.
                barChart.YMax = maxOfMaxVals;
                barChart.YStep = maxOfMaxVals/10;
                _analysis.RaiseComponentChanged(new ComponentEventArgs(barChart));
            }
            string errMsg = "";
            if (_addToOneChart && barChart == null)
            {
                errMsg = "Error creating subsets chart." + System.Environment.NewLine;
                noError = false;
            }
            if (!noError)
            {
                if (indNamesNotAdded != "")
                {
                    // Drops the trailing ", " left by the last appended name.
                    indNamesNotAdded = indNamesNotAdded.Substring(0, indNamesNotAdded.Length - 2);
                    errMsg = errMsg + System.Environment.NewLine +
                            "Error adding subset indicators " +
                            indNamesNotAdded + " to chart '" + barChart.Name + "'" +
                            System.Environment.NewLine;
                }
                if (indNamesNoChart != "")
                {
                    indNamesNoChart = indNamesNoChart.Substring(0, indNamesNoChart.Length - 2);
                    errMsg = errMsg + System.Environment.NewLine +
                            "Error creating new chart(s) for subset indicators " +
                            indNamesNoChart + System.Environment.NewLine;
                }
                // Only the last recorded exception's message and stack trace are shown, even when
                // several items failed.
                if (theEx != null)
                {
                    errMsg = errMsg + System.Environment.NewLine + theEx.Message;
                    CVError.ShowError(null, errMsg, theEx.StackTrace);
                }
                else
                {
                    CVError.ShowError(null, errMsg, "");
                }
            }
            return ret;
        }

        /// <summary>
        /// Creates an indicator in the parent's analysis under a name made unique again. It copies
        /// category, decimals, conditions and units and records the parent's ID. It extends the
        /// description only when the parent has one. The formula is set afterwards by the caller.
        /// </summary>
        private ICVIndicator DuplicateParentIndicator(string newName, string descriptionAddition)
        {
            ICVAnalysis analysis = _parentIndicator.Analysis;
            ICVIndicatorCollection indicators = analysis.Indicators;
            string newValidName = indicators.GetValidName(newName);
            ICVIndicator ret = indicators.NewIndicator(newValidName);
            ret.Category = _parentIndicator.Category;
            ret.Decimals = _parentIndicator.Decimals;
            if (!string.IsNullOrEmpty(_parentIndicator.Description))
                ret.Description = _parentIndicator.Description + descriptionAddition;
            ret.FormulaConditions = _parentIndicator.FormulaConditions;
            ret.Units = _parentIndicator.Units;
            ret.ParentIndicatorID = _parentIndicator.ID;
            return ret; 
        }

        /// <summary>
        /// Makes one alert per template for the subset indicator. The name is the template name
        /// plus "_" plus the subset name, made unique. Settings are copied, and every occurrence of
        /// the parent's name in the message becomes the subset's name. The copy is attached by
        /// indicator name and handed to AlertsGrid.MakeAlert.
        /// </summary>
        private void DuplicateAlerts(ICVIndicator subsetIndicator)
        {
            GUITempAlert newAlertTemp;
            string newAlertName;
            string newMsg;
            foreach(GUITempAlert tempAlert in _tempAlerts)
            {
                newAlertName = _analysis.Alerts.GetValidName(tempAlert.Name + "_" + subsetIndicator.Name);
                newAlertTemp = new GUITempAlert(_analysis, newAlertName);
                newAlertTemp.Description = tempAlert.Description;
                newAlertTemp.bColor = tempAlert.bColor;
                newAlertTemp.Color = tempAlert.Color;
                newAlertTemp.bIcon = tempAlert.bIcon;
                newAlertTemp.Operator = tempAlert.Operator;
                newAlertTemp.Operator2 = tempAlert.Operator2;
                newAlertTemp.Value = tempAlert.Value;
                newAlertTemp.Value2 = tempAlert.Value2;
                newAlertTemp.AttachType = tempAlert.AttachType;
                newAlertTemp.AttachLayer = tempAlert.AttachLayer;
                newAlertTemp.RangeType = tempAlert.RangeType;
                newMsg = tempAlert.Message;
                newAlertTemp.Message = newMsg.Replace(_parentIndicator.Name, subsetIndicator.Name);
                newAlertTemp.AttachElement = subsetIndicator.Name;
                AlertsGrid.MakeAlert(_analysis, newAlertTemp);
            }
        }
	}
}
