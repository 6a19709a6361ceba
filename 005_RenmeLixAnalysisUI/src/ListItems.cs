using System;
using RenmeLix.Analysis;
using RenmeLix.Utility;

//specific analysis components and the kind of list items that are required to 
// present them in custom display controls

namespace RenmeLix.AnalysisUI
{
		/// <summary>
		/// This is a basic wrapper to an indicator
		/// </summary>
		internal class IndicatorListItem:IComponentListItem
		{
			private ICVIndicator _Indicator;

			/// <summary>
			/// Constructor.
			/// </summary>
			/// <param name="indicator">The Indicator object to present in this list</param>
			public IndicatorListItem(ICVIndicator indicator)
			{
				_Indicator = indicator;
			}

			/// <summary>
			/// Gets the analysis component for this indicator
			/// </summary>
			public ICVAnalysisComponent Component
			{
				get
				{
					return _Indicator;
				}
			}

			public bool IgnoreUpdates
			{
				get
				{
					return false;
				}
			}


			/// <summary>
			/// This will always be true because indicators are always dynamic
			/// </summary>
			public bool IsDynamic
			{
				get
				{
					return true;
				}
			}

			/// <summary>
			/// Gets the name of the indicator
			/// </summary>
			public string Name
			{
				get
				{
					return _Indicator.Name;
				}
			}

			/// <summary>
			/// Gets the Analysis Category for the Indicator
			/// </summary>
			public string Category
			{
				get
				{
					return _Indicator.Category;
				}
			}

			/// <summary>
			/// Gets whether or not the indicator is charted (as a yes/no string only)
			/// </summary>
			public string Charted
			{
				get
				{
                    // The column shows localized yes/no text instead of a bool, so sorting on it
                    // compares the text, not a true/false value.
                    string sRet = CVResourceLoader.LoadString("str_no");

					bool bChartFound = false;
					// Every item of every chart is scanned on each read, so the cost grows with
					// the total number of chart items, and a grid reads it once for every row
					// drawn.
					System.Collections.IEnumerable enumChartTwo = (System.Collections.IEnumerable)_Indicator.Analysis.Charts;
					foreach (ICVChart chart in enumChartTwo)
					{
						foreach(ICVChartItem chartItem in chart.Items)
						{
							// Chart elements are compared by reference to this indicator.
							if(chartItem.Element == _Indicator)
							{
								bChartFound = true;
								break;
							}
						}
						if(bChartFound)
						{
							sRet = CVResourceLoader.LoadString("str_yes");
							break;
						}
					}

					return sRet;
				}
			}

			public bool OnDynamicUpdate
			{
				get
				{
					// Each setter below sets or clears only its own flag bit and leaves the other
					// execution conditions unchanged.
					return ((_Indicator.FormulaConditions & ecv_FormulaExecutionCondition.Automatic) == ecv_FormulaExecutionCondition.Automatic);
				}
				set
				{
					if(value == true)
					{
						_Indicator.FormulaConditions |= ecv_FormulaExecutionCondition.Automatic;
					}
					else
					{
						_Indicator.FormulaConditions &= ~ecv_FormulaExecutionCondition.Automatic;
					}
				}
			}
			public bool OnForcedUpdate
			{
				get
				{
					return ((_Indicator.FormulaConditions & ecv_FormulaExecutionCondition.Forced) == ecv_FormulaExecutionCondition.Forced);
				}
				set
				{
					if(value)
					{
						_Indicator.FormulaConditions |= ecv_FormulaExecutionCondition.Forced;
					}
					else
					{
						_Indicator.FormulaConditions &= ~ecv_FormulaExecutionCondition.Forced;
					}
				}
			}
			public bool OnFormulaChanges
			{
				get
				{
					return ((_Indicator.FormulaConditions & ecv_FormulaExecutionCondition.FormulaChanged) == ecv_FormulaExecutionCondition.FormulaChanged);
				}
				set
				{
					if(value == true)
					{
						_Indicator.FormulaConditions |= ecv_FormulaExecutionCondition.FormulaChanged;
					}
					else
					{
						_Indicator.FormulaConditions &= ~ecv_FormulaExecutionCondition.FormulaChanged;
					}
				}
			}

			/// <summary>
			/// Helper property that removes cr/lf's and tab chars from the indicator's formula
			/// so that the formula can be handled correctly in the CVGrid control
			/// </summary>
			public string Formula
			{
				get
				{
					// Line breaks are removed outright rather than replaced with spaces, so text
					// on either side of a line break is joined together; tabs become single
					// spaces.
					return _Indicator.FormulaString.Replace("\n", "").Replace("\r", "").Replace("\t", " ");
				}
			}
		}


		/// <summary>
		/// Provides a wrapper to present an Attribute so that it "binds" to CVGridControlLib correctly
		/// </summary>
		internal class AttributeListItem:IComponentListItem
		{
			private ICVAttribute _Attribute;
			private System.Drawing.Image _img;
			/// <summary>
			/// This is false in the constructor and no code here ever sets it, so IgnoreUpdates
			/// always returns false.
			/// </summary>
			private bool _ignoreUpdates;

			/// <summary>
			/// Constructor
			/// </summary>
			/// <param name="val">An attribute object</param>
			public AttributeListItem(ICVAttribute val)
			{
				_Attribute = val;
				_ignoreUpdates = false;
			}

			public ICVAnalysisComponent Component
			{
				get
				{
					return _Attribute;
				}
			}

			public bool IgnoreUpdates
			{
				get
				{
					return _ignoreUpdates;
				}
			}

			/// <summary>
			/// Gets the Name of this attribute
			/// </summary>
			public string Name
			{
				get
				{
					return _Attribute.Name;
				}
			}

			/// <summary>
			/// Gets the name of the layer for this attribute
			/// </summary>
			public string Layer
			{
				get
				{
					// This throws if the attribute has no layer; when sorting or filtering on this
					// column, such an item is then treated as a non-match by ItemFilter.
					return _Attribute.Layer.Name;
				}
			}

			/// <summary>
			/// Gets the value format for this attribute
			/// </summary>
			public string Format
			{
				get
				{
					// Blob and geometry branches can only be reached for items made outside
					// AttributeList, because DisplayAttribute excludes those types; OID and string
					// are the others it allows.
					if(_Attribute.FieldProps.DataType == ecv_FieldType.Date)
					{
						return CVResourceLoader.LoadString("str_date");
					}
					else if(_Attribute.FieldProps.DataType == ecv_FieldType.Single ||
						_Attribute.FieldProps.DataType == ecv_FieldType.Double ||
						_Attribute.FieldProps.DataType == ecv_FieldType.SmallInteger ||
						_Attribute.FieldProps.DataType == ecv_FieldType.Integer)
					{
						// A numeric field flagged as boolean is shown as yes/no instead of a
						// number.
						if(_Attribute.IsBoolean == true)
						{
							return CVResourceLoader.LoadString("str_yesno");
						}
						return CVResourceLoader.LoadString("str_number");
					}
					else if(_Attribute.FieldProps.DataType == ecv_FieldType.OID)
					{
						return CVResourceLoader.LoadString("str_oid");
					}
					else if(_Attribute.FieldProps.DataType == ecv_FieldType.Blob)
					{
						return CVResourceLoader.LoadString("str_blob");
					}
					else if(_Attribute.FieldProps.DataType == ecv_FieldType.Geometry)
					{
						return CVResourceLoader.LoadString("str_geometry");
					}
					else if(_Attribute.FieldProps.DataType == ecv_FieldType.String)
					{
						return CVResourceLoader.LoadString("str_string");
					}
					// Any type not matched above shows a blank format.
					return "";
				}
			}

			/// <summary>
			/// Gets the units for this attribute
			/// </summary>
			public string Units
			{
				get
				{
					return _Attribute.Units;
				}
			}

			/// <summary>
			/// Gets whether or not this attribute has a dynamic formula
			/// </summary>
			public string Dynamic
			{
				get
				{
					if(_Attribute.HasFormula)
					{
                        return CVResourceLoader.LoadString("str_yes");
					}
                    return CVResourceLoader.LoadString("str_no");
				}
			}

			/// <summary>
			/// Gets whether or not this attribute has a formula and whether it can be run
			/// </summary>
			public bool IsDynamic
			{
				get
				{
					return _Attribute.HasFormula;
				}
			}

			/// <summary>
			/// Gets the analysis category for this attribute
			/// </summary>
			public string Category
			{
				get
				{
					return _Attribute.Category;
				}
			}

			/// <summary>
			/// Helper property that removes cr/lf's and tab chars from the attribute's formula
			/// so that the formula can be handled correctly in the CVGrid control
			/// </summary>
			public string Formula
			{
				get
				{
					// Line breaks are removed outright rather than replaced with spaces, so text
					// on either side of a line break is joined together; tabs become single
					// spaces.
					return _Attribute.FormulaString.Replace("\n", "").Replace("\r", "").Replace("\t", " ");
				}
			}

			public bool OnDynamicUpdate
			{
				get
				{
					// Each setter sets or clears only its own flag bit and leaves the other
					// execution conditions unchanged.
					return ((_Attribute.FormulaConditions & ecv_FormulaExecutionCondition.Automatic) == ecv_FormulaExecutionCondition.Automatic);
				}
				set
				{
					if(value == true)
					{
						_Attribute.FormulaConditions |= ecv_FormulaExecutionCondition.Automatic;
					}
					else
					{
						_Attribute.FormulaConditions &= ~ecv_FormulaExecutionCondition.Automatic;
					}
			}
			}
			public bool OnForcedUpdate
			{
				get
				{
					return ((_Attribute.FormulaConditions & ecv_FormulaExecutionCondition.Forced) == ecv_FormulaExecutionCondition.Forced);
				}
				set
				{
					if(value)
					{
						_Attribute.FormulaConditions |= ecv_FormulaExecutionCondition.Forced;
					}
					else
					{
						_Attribute.FormulaConditions &= ~ecv_FormulaExecutionCondition.Forced;
							}
						}
			}
			public bool OnFormulaChanges
			{
				get
				{
					return ((_Attribute.FormulaConditions & ecv_FormulaExecutionCondition.FormulaChanged) == ecv_FormulaExecutionCondition.FormulaChanged);
                }
				set
				{
					if(value)
					{
						_Attribute.FormulaConditions |= ecv_FormulaExecutionCondition.FormulaChanged;
					}
					else
					{
						_Attribute.FormulaConditions &= ~ecv_FormulaExecutionCondition.FormulaChanged;
				}
			}
		}
	}
}
