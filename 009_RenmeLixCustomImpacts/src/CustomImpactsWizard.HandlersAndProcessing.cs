/*
 * Wires the wizard's help links and choice controls to the layer, attribute and assumption fields
 * that model generation reads. When the wizard finishes, it turns those choices into formula
 * strings for one attribute on the chosen layer and one indicator per output. It then verifies the
 * formulas, creates or updates the components, evaluates them and records the results in the
 * decision tool. Layer combo handlers set BuildingsLayer or _SecondLayer and refill attribute
 * lists through ListAttributes and ListComponents. ClassifyAttribute fills _ClassifyDataTable from
 * the bounds left in _DistinctAttr, and GenerateModel later reads that table to nest If formulas.
 * ProcessCustomImpacts must call GenerateModel before scheduling, because GenerateModel appends to
 * the _alCustomImpacts list that the scheduler evaluates.
 */
using System;
using System.Collections;
using System.Data;
using System.Globalization;
using System.Windows.Forms;

using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using RenmeLix.BasicUI;
using RenmeLix.Utility;

namespace RenmeLix.CustomImpacts
{
	/// <summary>
	/// The wizard's designer event handlers, ProcessCustomImpacts and the helpers they call, written
	/// after their Common Impacts namesakes (CommonImpactsWizard.ProcessCommonImpacts.cs,
	/// .RemoveAndSaveSettings.cs, .ComponentReferences.cs, .ValidationAndChartProps.cs) for this build.
	/// </summary>
	public partial class CustomImpactsWizard
	{
		#region help links
		/// <summary>
		/// Each link opens one fixed help topic, and links on the same page share a topic, for
		/// example featuresBasedLink and helpLink_countFeatures.
		/// </summary>
		private void helpLink_howCompareCommon_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e) { OnHelp(CustomImpact_Help.Custom_Impacts_Model_Types); }
		private void featuresBasedLink_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e) { OnHelp(CustomImpact_Help.Count_features_based_on_location); }
		private void helpLink_countFeatures_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e) { OnHelp(CustomImpact_Help.Count_features_based_on_location); }
		private void itemsLink_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e) { OnHelp(CustomImpact_Help.Count_items_in_features); }
		private void detailsLink_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e) { OnHelp(CustomImpact_Help.Count_items_in_features); }
		private void perFeatureAttrLink_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e) { OnHelp(CustomImpact_Help.Add_amounts_per_feature_attribute_like_length_or_area); }
		private void detailsLink_addAmts_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e) { OnHelp(CustomImpact_Help.Add_amounts_per_feature_attribute_like_length_or_area); }
		private void byAttrLink_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e) { OnHelp(CustomImpact_Help.Classify_and_count_features_by_attribute_value); }
		private void linkLabel1_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e) { OnHelp(CustomImpact_Help.Classify_and_count_features_by_attribute_value); }
		private void proximityLink_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e) { OnHelp(CustomImpact_Help.Classify_and_Count_Features_by_Proximity_to_Other_Features); }
		private void linkLabel2_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e) { OnHelp(CustomImpact_Help.Classify_and_Count_Features_by_Proximity_to_Other_Features); }
		#endregion

		#region layer, attribute and option choices
		/// <summary>
		/// Only the combo's text is kept: GenerateModel uses _SecondLayer in the overlap formula
		/// and _SecondLayer2 in the distance formula.
		/// </summary>
		private void secondLyrComboBox_SelectedIndexChanged(object sender, EventArgs e) { _SecondLayer = secondLyrComboBox.Text; }
		private void secondLyrComboBox2_SelectedIndexChanged(object sender, EventArgs e) { _SecondLayer2 = secondLyrComboBox2.Text; }

		private void nearFeatureRadioBtn_CheckedChanged(object sender, EventArgs e)
		{
			// These chained assignments enable the near-feature group and its layer combo exactly
			// when the radio is checked, and the overlap layer and relation combos exactly when it
			// isn't, so only one set of controls is active at a time.
			groupBoxNearFeature.Enabled = secondLyrComboBox2.Enabled = nearFeatureRadioBtn.Checked;
			secondLyrComboBox.Enabled = layerIntersectcomboBox.Enabled = !nearFeatureRadioBtn.Checked;
		}

		private void featureComboBox_SelectedIndexChanged(object sender, EventArgs e)
		{
			// Assigning through the property rather than the field also passes the name to every
			// production layer item. The items model reads its per-feature number from a numeric
			// attribute, so only numeric attributes are listed.
			BuildingsLayer = featureComboBox.Text;
			ListAttributes(_BuildingsLayer, existingAttrComboBox, true);
		}

		private void layerComboBox_addAmts_SelectedIndexChanged(object sender, EventArgs e)
		{
			// The amount to add must be numeric, so only numeric attributes are listed for this
			// layer.
			BuildingsLayer = layerComboBox_addAmts.Text;
			ListAttributes(_BuildingsLayer, attributeComboBox_addAmts, true);
		}

		private void cboAddAmts_FromUnits_SelectedIndexChanged(object sender, EventArgs e)
		{
			PromptConversionsTo(cboAddAmts_FromUnits.Text);
		}

		private void layerComboBox_classify_SelectedIndexChanged(object sender, EventArgs e)
		{
			// The first combo lists every attribute, for classifying by existing values. The
			// second lists only numeric ones, because distribution classes are computed from
			// numeric bounds.
			BuildingsLayer = layerComboBox_classify.Text;
			ListAttributes(_BuildingsLayer, attributeComboBox_classify, false);
			ListAttributes(_BuildingsLayer, attributeComboBox_classify2, true);
		}

		private void layerComboBox_classifyProx_SelectedIndexChanged(object sender, EventArgs e)
		{
			// No attribute list is filled here, because proximity classification reads its
			// attribute from the near layer chosen below.
			BuildingsLayer = layerComboBox_classifyProx.Text;
		}

		private void layerComboBox_classifyNear_SelectedIndexChanged(object sender, EventArgs e)
		{
			// Attributes come from the second layer, because GenerateModel's GetFromClosest reads
			// the chosen attribute from _SecondLayer.
			_SecondLayer = layerComboBox_classifyNear.Text;
			ListAttributes(_SecondLayer, attrComboBox_classify, false);
		}

		// The grid's classes follow the numeric attribute and the number of classes chosen.
		private void numClasses_ComboBox_SelectedIndexChanged(object sender, EventArgs e) { ClassifyAttribute(); }
		private void attributeComboBox_classify2_SelectedIndexChanged(object sender, EventArgs e) { ClassifyAttribute(); }
		private void classifyBtn_Click(object sender, EventArgs e) { ClassifyAttribute(); }

		private void classifyDistributionRadioBtn_CheckedChanged(object sender, EventArgs e)
		{
			// Distribution mode enables the numeric attribute, the class count and the grid;
			// existing-values mode enables only the plain attribute combo. The grid is then
			// rebuilt, which leaves it empty when distribution mode is switched off.
			bool bManual = classifyDistributionRadioBtn.Checked;
			attributeComboBox_classify.Enabled = !bManual;
			attributeComboBox_classify2.Enabled = numClasses_ComboBox.Enabled = dgClassify.Enabled = bManual;
			ClassifyAttribute();
		}

		/// <summary>
		/// Fills the grid with the upper bounds of equal classes of the numeric attribute, each with
		/// a class name the user may change.
		/// </summary>
		private void ClassifyAttribute()
		{
			try
			{
				// Rows are cleared first, so even an early return leaves no stale classes. The
				// bound column is the table's primary key: if every value is equal, the interval
				// is zero, all bounds are the same string, and the second Add throws into the
				// catch below.
				_ClassifyDataTable.Rows.Clear();
				if (!classifyDistributionRadioBtn.Checked || attributeComboBox_classify2.Text == "" || numClasses_ComboBox.Text == "")
					return;
				// In distribution mode the query scans the field with a cursor and leaves
				// _DistinctAttr holding one ascending upper bound per class, as strings.
				QueryForDistinctAttributeValues(_BuildingsLayer, attributeComboBox_classify2.Text);
				int i = 1;
				foreach (string sBreak in _DistinctAttr)
				{
					// The lowest bound is named "Class 1". Each row holds the bound and then the
					// name, matching the grid's two columns.
					_ClassifyDataTable.Rows.Add(new object[] { sBreak, "Class " + i++ });
				}
			}
			catch (Exception ex)
			{
				CVError.ShowError(this, CIResourceLoader.LoadString("err_classifyBtn_Click"), ex);
			}
		}

		/// <summary>
		/// Each radio is set to the result, so it ends up unchecked when the window adds no
		/// assumption.
		/// </summary>
		private void btnNewAssump_CntFeatures_Click(object sender, EventArgs e) { assumptionRadioBtn.Checked = NewAssumption(assumptionComboBox); }
		private void btnNewAssump_CntItems_Click(object sender, EventArgs e) { useAssumpRadioBtn.Checked = NewAssumption(assumpComboBox2); }
		private void btnNewAssump_AddAmts_Click(object sender, EventArgs e) { variableAssumRadioBtn_addAmts.Checked = NewAssumption(assumptionComboBox_addAmts); }
		private void newAssumpBtn3_Click(object sender, EventArgs e) { radioButton3.Checked = NewAssumption(assumptionComboBox3); }

		/// <summary>
		/// Opens the New Assumption window in the Custom Impacts category; the assumption made is
		/// listed and chosen in the combo box. Returns whether one was made.
		/// </summary>
		private bool NewAssumption(ComboBox cbo)
		{
			// This snapshot is taken before the window opens. Afterwards the list is rebuilt from
			// the analysis, and the first assumption not found in the snapshot by
			// ArrayList.Contains equality counts as the new one.
			ArrayList alBefore = new ArrayList(_alAssumptions);
			AssumptionsGrid.NewAssumption(_FormsMgr, _Category);
			_alAssumptions.Clear();
			foreach (ICVAssumption oAssumption in this.Analysis.Assumptions)
			{
				_alAssumptions.Add(oAssumption);
			}
			// Because the list is sorted, the combo shows assumptions in the comparer's order, and
			// if several were added the first in that order is chosen.
			_alAssumptions.Sort(new StringComparer());
			// ListComponents selects the first item; when a new assumption is found, the Text
			// assignment below replaces that choice.
			ListComponents(_alAssumptions, cbo, true);
			foreach (ICVAssumption oAssumption in _alAssumptions)
			{
				if (!alBefore.Contains(oAssumption))
				{
					cbo.Text = oAssumption.Name;
					return true;
				}
			}
			return false;
		}

		/// <summary>The layer's attributes in the combo box, only the numeric ones when asked.</summary>
		private void ListAttributes(string sLayerName, ComboBox cbo, bool bNumeric)
		{
			// The list is replaced on every call, so it only holds the latest layer's attributes.
			// An unknown layer name gives an empty list and a blank combo.
			_alAttributes = new ArrayList();
			if (this.Analysis.Layers.Contains(sLayerName))
			{
				foreach (ICVAttribute oAttribute in this.Analysis.Layers[sLayerName].Attributes)
				{
					// Numeric means Single, Double, Integer or SmallInteger; with bNumeric false
					// every attribute is listed.
					if (!bNumeric || oAttribute.DataType == ecv_FieldType.Single || oAttribute.DataType == ecv_FieldType.Double ||
						oAttribute.DataType == ecv_FieldType.Integer || oAttribute.DataType == ecv_FieldType.SmallInteger)
					{
						_alAttributes.Add(oAttribute);
					}
				}
			}
			ListComponents(_alAttributes, cbo, true);
			// Clearing the items does not clear typed text, so the text is blanked to leave no
			// stale attribute name.
			if (cbo.Items.Count == 0)
				cbo.Text = "";
		}
		#endregion

		#region ProcessCustomImpacts
		/// <summary>
		/// Makes the model's attribute and indicators, computes them, charts them and keeps the
		/// model's layer and indicators in the decision tool's settings.
		/// </summary>
		private void ProcessCustomImpacts()
		{
			try
			{
				WaitCursor.Show();
				// The two Initialize calls run before GenerateModel, which appends the attribute
				// and the indicators to _alCustomImpacts; the scheduler below evaluates only that
				// list.
				this.InitializeAssumptions();
				this.InitializeCustomImpacts();
				this.GenerateModel();

				// Evaluation runs forced so every new element is computed fresh, then goes back to
				// automatic.
				Analysis.CurrentExecutionConditions = ecv_FormulaExecutionCondition.Forced;
				// Only the elements in _alCustomImpacts are scheduled, for the analysis's
				// scenarios.
				Analysis.Scheduler.Update(Analysis.Scheduler.ScheduleElements(_alCustomImpacts, Analysis.Scenarios));
				Analysis.CurrentExecutionConditions = ecv_FormulaExecutionCondition.Automatic;

				// Charts are set up only after the forced evaluation has run.
				this.InitializeCharts();

				// The tool keeps the layer and a hashtable used as a set of indicator names, each
				// with the value true; attributes in the list are skipped.
				_CustomImpactsTool.CustomImpactsLayer = this.Analysis.Layers[_BuildingsLayer];
				_CustomImpactsTool.CustomImpactNames = new Hashtable();
				foreach (object oElement in _alCustomImpacts)
				{
					if (oElement is ICVIndicator)
						_CustomImpactsTool.CustomImpactNames[((ICVAnalysisComponent)oElement).Name] = true;
				}
				RenmeLix.BasicUI.ProgressBar.HideProgressBar();
				Close();
			}
			catch (Exception oException)
			{
				// The exception is shown and not rethrown, so the Finish handler still goes on to
				// DecisionToolFinish after a failure here.
				RenmeLix.BasicUI.ProgressBar.HideProgressBar();
				CVError.ShowError(this, CIResourceLoader.LoadString("err_ProcessCustomImpacts"), oException);
				Close();
			}
		}

		/// <summary>
		/// The model's formulas: an attribute of each feature of the chosen layer (its relation to
		/// or distance from the second layer, its number of items, its amount, its class or the
		/// name of its nearest feature) and an indicator per output, counting or adding it up.
		/// </summary>
		private void GenerateModel()
		{
			// This is the layer reference that every Count indicator formula iterates over.
			string sLayer = "[ Layer:" + _BuildingsLayer + " ]";
			string sAttrFormula = null;
			string sCondition = null;
			// The default attribute name is kept by every model except classification by existing
			// attribute, which uses the queried attribute's own name.
			string sAttrName = _analysisAttribute;
			// The defaults are a Double attribute and counted indicators; branches override them
			// where needed. Both classify models keep bCount true.
			ecv_FieldType AttrType = ecv_FieldType.Double;
			bool bCount = true;

			if (featuresBasedRadioBtn.Checked && overlapRadioBtn.Checked)
			{
				string[] sOperators = { "IsContainedIn", "Contains", "Intersects" };
				// SelectedIndex 0, 1 or 2 chooses IsContainedIn, Contains or Intersects, and -1
				// (no selection) is clamped to 0. For example, index 2 with a second layer named
				// Roads gives "Intersects( [ Layer:Roads ] )", which yields an integer counted
				// where it equals 1.
				sAttrFormula = sOperators[Math.Max(0, layerIntersectcomboBox.SelectedIndex)] + "( [ Layer:" + _SecondLayer + " ] )";
				sCondition = " = 1";
				AttrType = ecv_FieldType.Integer;
			}
			else if (featuresBasedRadioBtn.Checked)
			{
				sAttrFormula = "MinDistance( [ Layer:" + _SecondLayer2 + " ] )" + GetConversionFactor();
				// The fixed distance is written with the invariant culture, so 2.5 becomes " <=
				// 2.5" and never " <= 2,5".
				sCondition = " <= " + (assumptionRadioBtn.Checked ? GetAssumptionLookup(assumptionComboBox.Text) : _DISTNEAR.MaxValue.ToString(CultureInfo.InvariantCulture));
			}
			else if (itemsRadioBtn.Checked)
			{
				// The items model sums a per-feature number taken from an assumption, an existing
				// attribute, or the exact-number text, which is used verbatim as the formula.
				bCount = false;
				if (useAssumpRadioBtn.Checked)
					sAttrFormula = GetAssumptionLookup(assumpComboBox2.Text);
				else if (useExistingAttrRadioBtn.Checked)
					sAttrFormula = GetAttributeLookup(_BuildingsLayer, existingAttrComboBox.Text);
				else
					sAttrFormula = useExactNumTextBox.Text;
			}
			else if (perFeatureAttrRadioBtn.Checked)
			{
				bCount = false;
				sAttrFormula = GetAttributeLookup(_BuildingsLayer, attributeComboBox_addAmts.Text);
				// Units are converted only when both units are chosen. For example, attribute
				// Length on layer B, feet to meters, and exact number 1 give "[ Attribute:B:Length
				// ] * [ Conversion: feet to meters ] * 1".
				if (cboAddAmts_FromUnits.Text != "" && cboAddAmts_ToUnits.Text != "")
					sAttrFormula += " * [ Conversion: " + cboAddAmts_FromUnits.Text + " to " + cboAddAmts_ToUnits.Text + " ]";
				sAttrFormula += " * " + (variableAssumRadioBtn_addAmts.Checked ? GetAssumptionLookup(assumptionComboBox_addAmts.Text) : exactNumTextBox_addAmts.Text);
			}
			else if (classifyByAttrRadioBtn.Checked && classifyDistributionRadioBtn.Checked)
			{
				// Each class takes the values up to its bound that an earlier class didn't take.
				sAttrFormula = "\"\"";
				// The formula is built from the last row backwards, so the first row ends up
				// outermost. For example, bounds 18 "A" and 26 "B" give If( x <= 18, Then( "A" ),
				// Else( If( x <= 26, Then( "B" ), Else( "" ) ) ) ), where x is the attribute
				// lookup; values above the last bound get "".
				for (int i = _ClassifyDataTable.Rows.Count - 1; i >= 0; i--)
				{
					DataRow dr = _ClassifyDataTable.Rows[i];
					sAttrFormula = "If( " + GetAttributeLookup(_BuildingsLayer, attributeComboBox_classify2.Text) + " <= " + dr[0] +
						", Then( " + GetStringConstant(dr[1]) + " ), Else( " + sAttrFormula + " ) )";
				}
				AttrType = ecv_FieldType.String;
			}
			else if (classifyByAttrRadioBtn.Checked)
			{
				// sAttrFormula stays null, so no attribute is made and the indicators count the
				// existing attribute directly. _Attribute was set by the distinct-value query on
				// Next.
				sAttrName = _Attribute.Name;
			}
			else if (classifyByProxRadioBtn.Checked)
			{
				// The nearest feature's value of the chosen _SecondLayer attribute is copied, and
				// the new attribute takes that attribute's type.
				sAttrFormula = "GetFromClosest( " + GetAttributeLookup(_SecondLayer, _Attribute.Name) + " )";
				AttrType = _Attribute.DataType;
			}

			ICVLayer oLayer = this.Analysis.Layers[_BuildingsLayer];
			// If no model branch matched, no attribute is made and the indicators use the default
			// name.
			if (sAttrFormula != null)
			{
				// Verification problems are only shown; the attribute is still created with this
				// formula.
				VerifyFormula(sAttrFormula, sAttrName, ecv_ComponentType.Attribute, oLayer);
				// An attribute with the same name is reused and gets the new formula, but its data
				// type is not changed to AttrType.
				ICVAttribute oAttribute = oLayer.Attributes.Contains(sAttrName) ? oLayer.Attributes[sAttrName] : oLayer.Attributes.NewAttribute(sAttrName, AttrType);
				oAttribute.SetFormulaString(sAttrFormula);
				oAttribute.LinkFormula();
				oAttribute.Category = _Category;
				this.Analysis.RaiseComponentChanged(new ComponentEventArgs(oAttribute));
				_alCustomImpacts.Add(oAttribute);
				sAttrName = oAttribute.Name;
			}

			string sAttrLookup = GetAttributeLookup(_BuildingsLayer, sAttrName);
			bool bClassify = classifyByAttrRadioBtn.Checked || classifyByProxRadioBtn.Checked;
			// Each key is an output name, used as the indicator's name. In classify models its
			// value is the class value that indicator counts.
			foreach (DictionaryEntry oEntry in _htCIIndicators)
			{
				string sFormula;
				if (bClassify)
				{
					// Because && binds tighter than ||, the value is quoted when the model uses
					// distribution classes, whose names are text, or when the attribute is a
					// string. Otherwise the value is inserted unquoted.
					bool bText = classifyDistributionRadioBtn.Checked && classifyByAttrRadioBtn.Checked || _Attribute.DataType == ecv_FieldType.String;
					string sValue = bText ? GetStringConstant(oEntry.Value) : Convert.ToString(oEntry.Value);
					// For example: Count( [ Layer:B ], Where( [ Attribute:B:Zone ] = "Class 1" )
					// ).
					sFormula = "Count( " + sLayer + ", Where( " + sAttrLookup + " = " + sValue + " ) )";
				}
				else if (bCount)
					sFormula = "Count( " + sLayer + ", Where( " + sAttrLookup + sCondition + " ) )";
				else
					sFormula = "Sum( " + sAttrLookup + " )";
				// Every indicator gets the same description resource key.
				_htCIDescriptions[oEntry.Key] = "str_customimpact_description";
				// Counted indicators use the unit "features" and 0 decimals; sums have no unit and
				// 2 decimals.
				GenerateCustomImpact((string)oEntry.Key, (string)oEntry.Key, sFormula, bCount ? "features" : "", bCount ? 0 : 2);
			}
		}

		private static string GetAssumptionLookup(string sName) { return "[ Assumption:" + sName + " ]"; }
		private static string GetAttributeLookup(string sLayer, string sName) { return "[ Attribute:" + sLayer + ":" + sName + " ]"; }
		/// <summary>
		/// Embedded quotes are doubled, so a"b becomes "a""b".
		/// </summary>
		private static string GetStringConstant(object oValue) { return "\"" + Convert.ToString(oValue).Replace("\"", "\"\"") + "\""; }
		#endregion

		#region helpers (after CommonImpactsWizard.ComponentReferences.cs/.ValidationAndChartProps.cs)
		private void SetHelp()
		{
			// The help topic follows the current page. Both add-amount pages share one topic, and
			// any other page falls back to the About topic.
			if (wzdCImpacts.SelectedPage == wzdModelType)
				_HelpTopic = CustomImpact_Help.Custom_Impacts_Model_Types;
			else if (wzdCImpacts.SelectedPage == wzdCountFeaturesLoc)
				_HelpTopic = CustomImpact_Help.Count_features_based_on_location;
			else if (wzdCImpacts.SelectedPage == wzdCountItems)
				_HelpTopic = CustomImpact_Help.Count_items_in_features;
			else if (wzdCImpacts.SelectedPage == wzdAddAmtsPerFeature || wzdCImpacts.SelectedPage == wzdAddAmts2)
				_HelpTopic = CustomImpact_Help.Add_amounts_per_feature_attribute_like_length_or_area;
			else if (wzdCImpacts.SelectedPage == wzdClassifyAndCount)
				_HelpTopic = CustomImpact_Help.Classify_and_count_features_by_attribute_value;
			else if (wzdCImpacts.SelectedPage == wzdClassifyAndCountBy)
				_HelpTopic = CustomImpact_Help.Classify_and_Count_Features_by_Proximity_to_Other_Features;
			else if (wzdCImpacts.SelectedPage == wzdOutputs)
				_HelpTopic = CustomImpact_Help.Custom_Impacts_Outputs;
			else
				_HelpTopic = CustomImpact_Help.About_the_Custom_Impacts_Wizard;
		}

		private void OnHelp(string sPage)
		{
			CVHtmlHelper.DisplayTopic(sPage);
		}

		/// <summary>
		/// Layers are listed only if they are valid and come from a flat GIS dataset. Every other
		/// kind of component is always listed.
		/// </summary>
		private void ListComponents(ICollection items, ComboBox cbo, bool bClear)
		{
			// With bClear false, the items are appended to the ones already listed.
			if (bClear)
				cbo.Items.Clear();
			foreach (ICVAnalysisComponent theItem in items)
			{
				if (theItem.ComponentType == ecv_ComponentType.Layer)
				{
					ICVLayer theLayer = (ICVLayer)theItem;
					// The non-short-circuit & evaluates both properties before the layer is
					// tested.
					if (theLayer.IsValid & theLayer.SourceType == ecv_DatasetType.FeatureClass)
						cbo.Items.Add(new ObjectComboItem(theItem, theItem.Name));
				}
				else
					cbo.Items.Add(new ObjectComboItem(theItem, theItem.Name));
			}
			// Once the list has been cleared, setting index 0 changes the selection and raises
			// SelectedIndexChanged, so layer combos immediately trigger their handlers, such as
			// ListAttributes.
			if (cbo.Items.Count > 0)
				cbo.SelectedIndex = 0;
		}

		private void VerifyNumeric(TextBox ctl)
		{
			try
			{
				// The caret position is saved so it can be kept within the rewritten text.
				int origSelStart = ctl.SelectionStart;
				ctl.Text = RenmeLix.CommonImpacts.StringMod.ForceNumeric(ctl.Text, true);
				if (ctl.Text.Length < origSelStart)
					ctl.SelectionStart = ctl.Text.Length;
				else if (origSelStart >= 0)
					ctl.SelectionStart = origSelStart;
			}
			catch (Exception exc)
			{
				// The message names the control whose text failed.
				CVError.ShowError(this, CIResourceLoader.CreateString("err_VerifyNumeric", new string[] { ctl.Name }), exc);
			}
		}

		/// <summary>Shows the formula's errors and warnings, if any; the formula is used anyway.</summary>
		private void VerifyFormula(string sFormulaString, string sComponentName, ecv_ComponentType Type)
		{
			// No host layer is passed, so this overload suits indicator formulas.
			VerifyFormula(sFormulaString, sComponentName, Type, null);
		}

		private void VerifyFormula(string sFormulaString, string sComponentName, ecv_ComponentType Type, ICVLayer HostLayer)
		{
			try
			{
				// Attribute formulas get their host layer as the local variable __layer before
				// they are verified.
				ICVFormula oFormula = _Parser.Parse(sFormulaString);
				ICVFormulaErrorCollector ErrCollector = this._Analysis.FormulaEngine.CreateErrorCollector();
				if (Type == ecv_ComponentType.Attribute)
					oFormula.SetLocalVariable("__layer", HostLayer);
				oFormula.Verify(ErrCollector);

				string sErrFormula = "";
				int iCtr = 1;
				// Errors are numbered first and warnings continue the count: two errors and one
				// warning give (1), (2) and (3).
				foreach (CVFormulaVerifyException FormErr in ErrCollector.Errors)
					sErrFormula += "(" + Convert.ToString(iCtr++) + ") " + FormErr.Message + Environment.NewLine;
				foreach (CVFormulaVerifyException FormErr in ErrCollector.Warnings)
					sErrFormula += "(" + Convert.ToString(iCtr++) + ") " + FormErr.Message + Environment.NewLine;
				// The exception is thrown only to reach the catch below, which shows it; callers
				// carry on afterwards.
				if (sErrFormula != "")
					throw new Exception(Environment.NewLine + sErrFormula);
			}
			catch (Exception exc)
			{
				// The message names either "indicator" or "<layer name> layer attribute".
				string sComponentType = Type == ecv_ComponentType.Indicator ? "indicator" : HostLayer.Name + " layer attribute";
				CVError.ShowError(this, CIResourceLoader.CreateString("err_VerifyFormula", new string[] { sComponentType, sComponentName }), exc);
			}
		}

		private void VerifyChartGenerated(bool bChartGenerated, string sIndicatorLookup)
		{
			if (!bChartGenerated)
			{
				RenmeLix.BasicUI.MessageBox.Show(this, CIResourceLoader.CreateString("msg_msg_NoChart", new string[] { Environment.NewLine, sIndicatorLookup }),
					CIResourceLoader.LoadString("msg_title_NoChart"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk,
					MessageBoxDefaultButton.Button1, null, 0, true);
			}
		}

		/// <summary>
		/// Returns the named assumption, creating it if needed; an existing one gets its category,
		/// description and fixed flag updated.
		/// </summary>
		private ICVAssumption GetAssumptionReference(string sElemName, ecv_RangeType ElemRangeType, bool bElemFixedAssumption, string sElemCategory, string sElemDescription)
		{
			try
			{
				ICVAssumption theAssumption = null;
				// An existing assumption keeps its range type; only its category, description and
				// fixed flag change here.
				if (this.Analysis.Assumptions.Contains(sElemName))
				{
					theAssumption = this.Analysis.Assumptions[sElemName];
					theAssumption.Category = sElemCategory;
					theAssumption.Description = sElemDescription;
					theAssumption.IsFixed = bElemFixedAssumption;
				}
				else
				{
					theAssumption = this.Analysis.Assumptions.NewAssumption(sElemName, ElemRangeType, bElemFixedAssumption, sElemCategory, sElemDescription);
					// A new assumption is made untied, and any alert saved under its name is
					// linked back to it.
					theAssumption.IsTied = false;
					RestoreAlert(theAssumption.Name, theAssumption);
				}
				return theAssumption;
			}
			catch (Exception ex)
			{
				CVError.ShowError(this, CIResourceLoader.CreateString("err_GetAssumptionReference", sElemName), ex);
			}
			// On failure the error is shown and null is returned.
			return null;
		}

		/// <summary>
		/// Names are cut to 50 characters for both lookup and creation. An existing indicator only
		/// has its category and description updated.
		/// </summary>
		private ICVIndicator GetIndicatorReference(string sElemName, string sElemCategory, string sElemDescription)
		{
			try
			{
				ICVIndicator theIndicator = null;
				// A 60-character name is looked up and created under its first 50 characters, so
				// two names that share those 50 characters resolve to one indicator.
				string sTruncName = sElemName.Length > 50 ? sElemName.Substring(0, 50) : sElemName;
				if (this.Analysis.Indicators.Contains(sTruncName))
				{
					theIndicator = this.Analysis.Indicators[sTruncName];
					theIndicator.Category = sElemCategory;
					theIndicator.Description = sElemDescription;
				}
				else
				{
					theIndicator = this.Analysis.Indicators.NewIndicator(sTruncName, sElemCategory, sElemDescription);
					RestoreAlert(sTruncName, theIndicator);
				}
				return theIndicator;
			}
			catch (Exception ex)
			{
				CVError.ShowError(this, CIResourceLoader.CreateString("err_GetIndicatoreReference", sElemName), ex);
			}
			return null;
		}

		/// <summary>Re-attaches an alert kept under the element's name and adds it back to the analysis.</summary>
		private void RestoreAlert(string sElemName, ICVElement theLinkElement)
		{
			// _htCIAlerts is keyed by element name; a matching alert is pointed at the element,
			// added to the analysis's alerts, and announced.
			if (_htCIAlerts.ContainsKey(sElemName))
			{
				((ICVAlert)_htCIAlerts[sElemName]).LinkElement = theLinkElement;
				this.Analysis.Alerts.Add((ICVAnalysisComponent)_htCIAlerts[sElemName]);
				this.Analysis.RaiseComponentAdded(new ComponentEventArgs((ICVAnalysisComponent)_htCIAlerts[sElemName]));
			}
		}

		/// <summary>Sets the assumption's range, labels and units; a new one takes its default value.</summary>
		private void SetAssumptionValues(ICVAssumption NewAssumption, AssumptionParams oValues, bool bNewAssumption)
		{
			try
			{
				// The cast requires a continuous range; any other range type throws into the
				// catch.
				ICVContinuousRange pContRange = (ICVContinuousRange)NewAssumption.Range;
				pContRange.Increment = oValues.Increment;
				pContRange.Minimum = oValues.MinValue;
				pContRange.Maximum = oValues.MaxValue;
				pContRange.Default = oValues.AssumptionValue;
				NewAssumption.Decimals = oValues.Decimals;
				NewAssumption.MinLabel = oValues.MinLabel;
				NewAssumption.MaxLabel = oValues.MaxLabel;
				NewAssumption.DefaultLabel = oValues.AssumptionLabel;
				NewAssumption.Units = oValues.Units;
				this.Analysis.RaiseComponentChanged(new ComponentEventArgs(NewAssumption));
				if (bNewAssumption)
					NewAssumption.SetValuesToDefault();
			}
			catch (Exception ex)
			{
				CVError.ShowError(this, CIResourceLoader.CreateString("err_SetAsssumptionValues", NewAssumption.Name), ex);
			}
		}

		/// <summary>
		/// A fifth of theValue rounded to one significant digit, for use as an axis step.
		/// </summary>
		private double GetYStep(double theValue)
		{
			// Worked example for 37: the loop divides by 10 and then 100 until dTemp is 0.37; then
			// ToInt32(3.8) gives 4, the step becomes 4*100/10 = 40, and 40/5 = 8 is returned.
			// Values below 1, including negatives, skip the loop.
			double dTemp = theValue;
			double dDivisor = 1;
			int iExponent = 0;
			while (!(dTemp < 1))
			{
				iExponent += 1;
				dDivisor = Math.Pow(10, iExponent);
				dTemp = theValue / dDivisor;
			}
			// Convert.ToInt32 rounds half to even, and the 0.01 nudge breaks such ties: 0.25 gives
			// 2.6, which becomes 3, where 2.5 alone would give 2.
			double dStep = Convert.ToDouble(Convert.ToInt32((dTemp + 0.01) * 10));
			// A zero digit, as with an input of 0, falls back to theValue itself before the
			// division by 5.
			dStep = dStep == 0 ? theValue : (dStep * dDivisor) / 10;
			return dStep / 5;
		}
		#endregion
	}
}
