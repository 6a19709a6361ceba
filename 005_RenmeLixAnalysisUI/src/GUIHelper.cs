/*
 * Static helpers for the analysis UI, all on the one class GUIHelper. They turn analysis
 * components, field types and geometry types into localized labels through CVResourceLoader string
 * keys, and format element values by each element's Decimals. They gather unique, minimum and
 * maximum values across scenarios, save and restore form bounds as analysis extended properties
 * under a "CurrentState_" prefix, and set window ownership and placement through user32. They also
 * fill filter combo boxes, launch MxExtension commands and manage the dialogs that create, rename
 * and delete categories. A few static fields hold display modes and column widths that every
 * caller in the process shares.
 */
using System;
using System.ComponentModel;
using System.Collections;
using System.Collections.Specialized;
using System.Collections.Generic;
using System.Drawing;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Framework;
using Microsoft.VisualBasic;

using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;
using CVMath = RenmeLix.Utility.CVMath;

namespace RenmeLix.AnalysisUI
{
	public class GUIHelper
	{
		/// <summary>
		/// The three display-mode flags are plain static state with no locking; whatever one form
		/// sets, every other form sees through the matching properties below.
		/// </summary>
		private static bool _displayMode = false;
		private static bool _assumptionWindowDisplayMode = false;
		private static bool _indicatorWindowDisplayMode = false;

		/// <summary>
		/// Index passed to SetWindowLong to change a window's owner handle.
		/// </summary>
		private const int GWL_HWNDPARENT = (-8);

		private const int RDW_INTERNALPAINT = 0x2;
		private const int RDW_UPDATENOW = 0x100;
		
		private static ICVApplication _S360Ext;
		
		private static int _savedViewIndex;


		/// <summary>
		/// These user32 imports are declared with SetLastError, so after a failed call
		/// Marshal.GetLastWin32Error gives the Win32 error code.
		/// </summary>
		[DllImport("user32.dll", CharSet=CharSet.Auto, SetLastError=true)]
		public static extern IntPtr SetParent(IntPtr hWndChild, IntPtr hWndNewParent);
		[DllImport("user32.dll", CharSet=CharSet.Auto, SetLastError=true)]
		public static extern int SetForegroundWindow(IntPtr hWnd);
		[DllImport("user32.dll", CharSet=CharSet.Auto, SetLastError=true)]
		public static extern int SetWindowLong(IntPtr hWnd, int nIndex, int dwNewLong);
		[DllImport("user32.dll", CharSet=CharSet.Auto, SetLastError=true)]
		public static extern int SetWindowPos(IntPtr hWnd, IntPtr hWndInsertAfter, int x, int y,
			int cx, int cy, int uFlags);

		/// <summary>
		/// GetWindowPlacement and SetWindowPlacement stay private and are reached only through the
		/// two ModifyArcMapWindow overloads.
		/// </summary>
		[DllImport("user32.dll", CharSet=CharSet.Auto, SetLastError=true)]
		static extern bool GetWindowPlacement(IntPtr hWnd, ref WindowPlacement lpwndpl);
		[DllImport("user32.dll", CharSet=CharSet.Auto, SetLastError=true)]
		static extern bool SetWindowPlacement(IntPtr hWnd, ref WindowPlacement lpwndpl);

		[DllImport("user32.dll", CharSet=CharSet.Auto, SetLastError=true)]
		public static extern int RedrawWindow(IntPtr hWnd, IntPtr lprcUpdate, IntPtr hrngUpdate, int flags);
		/// <summary>
		/// Passes flags of zero with no update rectangle or region, so the whole window is the
		/// target and no RDW_ options are added.
		/// </summary>
		public static void RedrawWindow(IntPtr hWnd)
		{
			RedrawWindow(hWnd, IntPtr.Zero, IntPtr.Zero, 0);
		}

		public static void SetOwnerWindow(Form form, IntPtr owner)
		{
			// GWL_HWNDPARENT sets the owner, not the parent, so the form stays above the owner
			// without becoming a child window. ToInt32 truncates handles in a 64-bit process.
			// user32 is a Windows DLL; where it is missing (mono) the form goes on without an owner.
			try { SetWindowLong(form.Handle, GWL_HWNDPARENT, owner.ToInt32()); }
			catch (TypeLoadException) { }
		}

		/// <summary>
		/// Writing zero as the owner detaches the form from whatever SetOwnerWindow attached it to;
		/// a TypeLoadException is ignored for the same reason as there.
		/// </summary>
		public static void ClearOwner(Form form)
		{
			try { SetWindowLong(form.Handle, GWL_HWNDPARENT, 0); }
			catch (TypeLoadException) { }
		}

		/// <summary>
		/// Applies a placement, usually one read earlier by the other overload, and returns
		/// user32's success flag.
		/// </summary>
		public static bool ModifyArcMapWindow(IntPtr hWnd, ref WindowPlacement placement)
		{
			return SetWindowPlacement(hWnd, ref placement) ;
		}

		/// <summary>
		/// Reads the current placement of a window handle; on failure the returned struct keeps its
		/// zeroed fields apart from length.
		/// </summary>
		public static WindowPlacement ModifyArcMapWindow(IntPtr hWnd)
		{
			WindowPlacement placement = new WindowPlacement();
			// The length field must hold the struct's marshalled size before GetWindowPlacement is
			// called.
			placement.length = System.Runtime.InteropServices.Marshal.SizeOf(placement);
			GetWindowPlacement(hWnd, ref placement);

			return placement;
		}

		/// <summary>
		/// Covers only assumptions, attributes and indicators; any other component type returns
		/// null, so callers must handle a null label.
		/// </summary>
		public static string GetElementTypeString(ICVElement element)
		{
			if(element.ComponentType == ecv_ComponentType.Assumption)
				return CVResourceLoader.LoadString("str_assumption");

			if(element.ComponentType == ecv_ComponentType.Attribute)
				return CVResourceLoader.LoadString("str_attribute");

			if(element.ComponentType == ecv_ComponentType.Indicator)
				return CVResourceLoader.LoadString("str_indicator");

			return null;
		}

		public static string GetComponentTypeString(ICVAnalysisComponent component)
		{
			return GetComponentTypeString(component, true);
		}

		public static string GetComponentTypeString(ICVAnalysisComponent component, bool bCapitalize)
		{
			return GetComponentTypeString(component.ComponentType, bCapitalize);
		}

		public static string GetComponentTypeString(ecv_ComponentType type)
		{
			return GetComponentTypeString(type, true);
		}

		/// <summary>
		/// Maps each known component type to its resource key, passing bCapitalize on to the
		/// loader. An unknown type returns readable error text rather than null, so the result can
		/// always be shown.
		/// </summary>
		public static string GetComponentTypeString(ecv_ComponentType type, bool bCapitalize)
		{
			if(type == ecv_ComponentType.Alert)
				return CVResourceLoader.LoadString("str_alert", bCapitalize);
                
			if(type == ecv_ComponentType.Assumption)
				return CVResourceLoader.LoadString("str_assumption", bCapitalize);

			if(type == ecv_ComponentType.Attribute)
				return CVResourceLoader.LoadString("str_attribute", bCapitalize);

			if(type == ecv_ComponentType.Chart)
				return CVResourceLoader.LoadString("str_chart", bCapitalize);

			if(type == ecv_ComponentType.Indicator)
				return CVResourceLoader.LoadString("str_indicator", bCapitalize);

			if(type == ecv_ComponentType.Layer)
				return CVResourceLoader.LoadString("str_layer", bCapitalize);

			if(type == ecv_ComponentType.Category)
				return CVResourceLoader.LoadString("str_category", bCapitalize);

			if(type == ecv_ComponentType.Scenario)
				return CVResourceLoader.LoadString("str_scenario", bCapitalize);
            
			return "ERROR: Unknown component type '" + type.ToString() + "'";
		}

		public static void SetArcMapForeground()
		{
		}

		/// <summary>
		/// An element counts as charted if it is any item's element or target element, any line's
		/// element, or any value in any strip. Every comparison is by reference equality.
		/// </summary>
		public static bool ChartContains(ICVChart chart, ICVElement elem)
		{	
			foreach(ICVChartItem cvChartItem in chart.Items )
			{
				if (cvChartItem.Element == elem)   { return true; } 
				if (cvChartItem.TargetElement == elem) { return true; } 
			}

			foreach(ICVChartLine cvChartLine in chart.Lines) 
			{
				if (cvChartLine.Element == elem) { return true; }
			}

			foreach(ICVChartStrip cvChartStrip in chart.Strips) 
			{
				foreach (ICVChartPositionValue cvChartPositionValue in cvChartStrip.Values )
				{
					if (cvChartPositionValue.GetValueAsElement() == elem) { return true; } 
				}
			}
			return false;
		}

		/// <summary>
		/// Attributes carry their layer name so that same-named attributes on different layers stay
		/// apart. A "Slope" attribute on layer "Parcels" gives "Attribute:Parcels:Slope", while an
		/// indicator "Cost" gives its type label, then ":Cost".
		/// </summary>
		public static string GetFQElementName(ICVAnalysisComponent element)
		{
			if (element.ComponentType == ecv_ComponentType.Attribute)
				return "Attribute:" + ((ICVAttribute)element).Layer.Name + ":" + element.Name;
			else
				return GetComponentTypeString(element, true) + ":" + element.Name;
		}


		// GetUniqueValues returns a collection of all the unique values calculated by the given element 
		// for all the analysis scenarios available.
		public static ArrayList GetUniqueValues(ICVElement element, ICVScenario scenario)
		{
			return GetUniqueValues(element, scenario, 20);
		}
		public static ArrayList GetUniqueValues(ICVElement element)
		{
			return GetUniqueValues(element, null, 20);
		}

		/// <summary>
		/// Collects display values for an element, as strings, numbers or booleans depending on the
		/// branch. The scenario matters only for attributes, where it picks which scenario's ArcGIS
		/// layer is read. iMaxValues limits only the attribute row scan; the assumption and
		/// indicator branches add at most one value per scenario or per choice.
		/// </summary>
		public static ArrayList GetUniqueValues(ICVElement element, ICVScenario scenario, int iMaxValues)
		{
			ArrayList allValues = new ArrayList();
			int iAdded = 0;
			object key = null;
			ICVAnalysis analysis = element.Analysis;
			ArrayList scenarios = new ArrayList(analysis.Scenarios);

			if (scenarios.Count == 0)
				// Nothing to do. This shouldn't happen since we always have a "Current State" scenario.
				// Sanity check. This shouldn't happen but no use taking a chance with indexing arrays.
				return allValues;  

			// With no scenario given, the scenario named after the active map is used; if that
			// lookup throws, the first scenario stands in.
			if (scenario == null)
			{
				try
				{
					scenario = analysis.Scenarios[analysis.ActiveMapName];
				}
				catch
				{
					scenario = (ICVScenario)scenarios[0];
				}
			}
			try
			{
				if (element.ComponentType == ecv_ComponentType.Assumption)
				{
					ICVAssumption assump = (ICVAssumption) element;

					// Continuous assumptions yield one formatted string per scenario,
					// deduplicated, so three scenarios that all hold 5 give a single entry.
					if (assump.Range.Type == ecv_RangeType.Continuous)
					{
						// get all scenarios and loop through adding values as we hit them.
						foreach(ICVScenario scen2 in scenarios)
						{
							key = assump.GetValue(scen2).AsFormattedString();
							if (!allValues.Contains(key)) { allValues.Add(key); }
						}
					}
					else
					{
						ICVDiscreteRange discreteRange;
						discreteRange = (ICVDiscreteRange) assump.Range;
						// Boolean choices become the localized yes and no strings. Numeric choices
						// are added as doubles in range order with no duplicate check.
						if (discreteRange.Type == ecv_RangeType.ChoiceBoolean)
						{
							allValues.Add(CVResourceLoader.LoadString("str_yes"));
							allValues.Add(CVResourceLoader.LoadString("str_no"));
						}
						else
						{
							foreach (double val in discreteRange.Choices)
							{
								key = val;
								allValues.Add(val);	
							}
						}
					}
				}
				else if (element.ComponentType == ecv_ComponentType.Indicator)
				{
					ICVIndicator indic = (ICVIndicator) element;

					// get all scenarios and loop through adding values as we hit them.
					foreach(ICVScenario scen2 in scenarios)
					{
						key = indic.GetValue(scen2).AsFormattedString();
						if (!allValues.Contains(key)) { allValues.Add(key); }
					}
				}
				else if (element.ComponentType == ecv_ComponentType.Attribute)
				{
					// Boolean? When mapping by attribute, we should only deal with actual boolean 
					// attributes, not text and integer attributes which we want to treat as 
					// boolean in a boolean-type test.
					ICVAttribute attr = (ICVAttribute) element;
					// Geometry and blob fields are skipped, and only the listed scalar types are
					// read; any other field type leaves the list empty.
					if (attr.FieldProps.DataType != ecv_FieldType.Geometry
						&& 
						attr.FieldProps.DataType != ecv_FieldType.Blob)
					{
						// Add integer to allow comparisons of boolean attributes as we do to 
						// assumptions when an indicator is mapped to a boolean assumption. :b
						if (attr.FieldProps.DataType == ecv_FieldType.Date
							|| 
							attr.FieldProps.DataType == ecv_FieldType.Double
							||
							attr.FieldProps.DataType == ecv_FieldType.Single
							||
							attr.FieldProps.DataType == ecv_FieldType.Integer
							||
							attr.FieldProps.DataType == ecv_FieldType.SmallInteger
							||
							attr.FieldProps.DataType == ecv_FieldType.OID
							||
							attr.FieldProps.DataType == ecv_FieldType.String)
						{
							// Boolean attributes give the literal true and false rather than
							// localized text, so callers can compare them directly with boolean
							// values.
							if (attr.IsBoolean)
							{
								// return the boolean True/False values.
								allValues.Add(true);
								allValues.Add(false);
							}
							else
							{
							    // get the field position and loop across that field for each row, adding it to the
								// all values array.
						
								ICursor cursor = null;
								IRow row = null;
								int nFieldPos = 0;
							
								// Reads the attribute's layer as it exists for the chosen
								// scenario.
								cursor = ArcHelper.QueryDataset(attr.Layer.GetArcLayer(scenario.Name) , true);

								if (cursor != null)
								{
									// If the field is missing from the cursor, FindField returns a
									// negative position and no rows are read.
									nFieldPos = cursor.FindField(attr.FieldName);
									if (nFieldPos >= 0)
									{
										iAdded = 0;
										row = cursor.NextRow();
										// Stops at the end of the rows or once iMaxValues distinct
										// non-null values have been added; with the default of 20,
										// the 21st distinct value is never read.
										while ((row != null) && (iAdded < iMaxValues))
										{
											key = row.get_Value(nFieldPos);
											if (!Convert.IsDBNull(key))
											{
												if (!allValues.Contains(key))
												{
													allValues.Add(key);
													iAdded++;
												}
											}
											row = cursor.NextRow();
										}
									}

									// Releases the COM cursor as soon as the scan is over, whether
									// or not the field was found.
									System.Runtime.InteropServices.Marshal.ReleaseComObject(cursor);
								}
							} 
						} 
					} 
				} 
			} 
			catch (Exception ex)
			{
				// A failure is written to both the log file and the analysis log, and the values
				// gathered so far are still returned.
				LogFile.LogError(ex);
				analysis.LogError("GUIHelper::GetUniqueValues - " + ex.Message);
			}
			return allValues;
		}

		/// <summary>
		/// With no items the default scheme is returned. Otherwise the items' colours, in item
		/// order, become an unnamed scheme that CVColorSchemes.FindMatch compares against the known
		/// schemes.
		/// </summary>
		public static CVColorScheme GetColorScheme(ICVChart chart)
		{
			ArrayList colors = new ArrayList();

			if (chart.Items.Count == 0)
				return CVChartDefaultSettings.DefaultColorScheme;

			foreach (ICVChartItem item in chart.Items)
				colors.Add(item.Color);

			return CVColorSchemes.FindMatch(new CVColorScheme("", colors));
		}


		/// <summary>
		/// Formats an element's value in one scenario for display. Elements other than assumptions
		/// and indicators return an empty string.
		/// </summary>
		public static string GetValue(ICVElement element, ICVScenario scenario)
		{
			double val = 0;
			string retVal = null;

			// Assumptions
			if (element.ComponentType == ecv_ComponentType.Assumption)
			{
				ICVAssumption assump = (ICVAssumption) element;

				// Continuous or Discrete
				if (assump.Range.Type == ecv_RangeType.Continuous)
				{
					val = assump.GetValue(scenario).AsNumber();
					// Continuous values are rounded with CVMath.Round before formatting. A
					// negative Decimals means no fractional digits.
					val = CVMath.Round(val, assump.Decimals);
					if (assump.Decimals < 0)
						retVal = Strings.FormatNumber(val, 0, TriState.True, TriState.False, TriState.True);
					else
						retVal = Strings.FormatNumber(val, assump.Decimals, TriState.True, TriState.False, TriState.True);
				}
				else	// string
					retVal = assump.GetValue(scenario).AsString();

			}
			// Indicators
			else if (element.ComponentType == ecv_ComponentType.Indicator)
			{
				ICVIndicator indic = (ICVIndicator) element;
				// Indicator values arrive as strings, and only those that parse as numbers are
				// reformatted; text values pass through unchanged.
				retVal = indic.GetValue(scenario).AsString();

				if (Information.IsNumeric(retVal))
				{
					// The string is parsed with the invariant culture and then printed with the
					// current culture, so a stored "1234.5" with Decimals 1 becomes "1,234.5" in
					// US English or "1.234,5" in German.
					val = Convert.ToDouble(retVal, System.Globalization.CultureInfo.InvariantCulture);
					
					string format = "N";
					if (indic.Decimals < 0)
						format += "0";
					else
						format += indic.Decimals.ToString();

					retVal = val.ToString(format, System.Globalization.CultureInfo.CurrentCulture);
				}
			}
			else
				retVal = "";

			return retVal;
		}

		/// <summary>
		/// Formats a raw number the way the given element would show it, rounding to the element's
		/// Decimals with CVMath.Round. Non-continuous assumptions use plain ToString, and other
		/// element types use FormatNumber's default digit count of -1.
		/// </summary>
		public static string MakeValueString(double val, ICVElement element)
		{
			string retVal = null;

			// Assumptions
			if (element.ComponentType == ecv_ComponentType.Assumption)
			{
				ICVAssumption assump = (ICVAssumption) element;

				// Continuous or Discrete
				if (assump.Range.Type == ecv_RangeType.Continuous)
				{
					val = CVMath.Round(val, assump.Decimals);

					if (assump.Decimals < 0)
						retVal = Strings.FormatNumber(val, 0, TriState.True, TriState.False, TriState.True);
					else
						retVal = Strings.FormatNumber(val, assump.Decimals, TriState.True, TriState.False, TriState.True);
				}
				else	// string
					retVal = val.ToString();
			}
			else if (element.ComponentType == ecv_ComponentType.Indicator)
			{
				ICVIndicator indic = (ICVIndicator)element;

				val = CVMath.Round(val, indic.Decimals);
				if (indic.Decimals < 0)
					retVal = Strings.FormatNumber(val, 0, TriState.True, TriState.False, TriState.True);
				else
					retVal = Strings.FormatNumber(val, indic.Decimals, TriState.True, TriState.False, TriState.True);
			}
			else if (element.ComponentType == ecv_ComponentType.Attribute)
			{
				ICVAttribute attr = (ICVAttribute)element;

				val = CVMath.Round(val, attr.Decimals);
				if (attr.Decimals < 0)
					retVal = Strings.FormatNumber(val, 0, TriState.True, TriState.False, TriState.True);
				else
					retVal = Strings.FormatNumber(val, attr.Decimals, TriState.True, TriState.False, TriState.True);

			}
			else
				retVal = Strings.FormatNumber(val, -1, TriState.True, TriState.False, TriState.True);

			return retVal;
		}
        

		/// <summary>
		/// Same number formatting as the element overload but with an explicit decimals count. A
		/// negative count prints no fractional digits, so -2 and 0 both turn 3.7 into "4".
		/// </summary>
		public static string MakeValueString(double val, int decimals)
		{
			string retVal = null;

			if (decimals < 0)
				retVal = Strings.FormatNumber(val, 0, TriState.True, TriState.False, TriState.True);
			else
				retVal = Strings.FormatNumber(val, decimals, TriState.True, TriState.False, TriState.True);

			return retVal;
		}


		/// <summary>
		/// Chooses a resource key from the layer's source type and, for feature classes, its
		/// geometry type. Any exception, or an unlisted type, leaves the key at str_unknown.
		/// </summary>
		public static string GetGeometryTypeString(ICVLayer layer)
		{
			string retVal = "str_unknown";			
			try
			{
				if (layer.SourceType == ecv_DatasetType.FeatureClass)
				{
					if (layer.SourceProps.GeometryType == ecv_GeometryType.MultiPoint)
						retVal = "str_multipoint";
					else if (layer.SourceProps.GeometryType == ecv_GeometryType.Point)
						retVal = "str_point";
					else if (layer.SourceProps.GeometryType == ecv_GeometryType.Polygon)
						retVal = "str_polygon";
					else if (layer.SourceProps.GeometryType == ecv_GeometryType.Polyline)
						retVal = "str_polyline";
				}
				else if (layer.SourceType == ecv_DatasetType.Raster)
					retVal = "str_raster";
				else if (layer.SourceType == ecv_DatasetType.TableClass)
					retVal = "str_table";
				else if (layer.SourceType == ecv_DatasetType.CAD)
					retVal = "str_cad";
				else if (layer.SourceType == ecv_DatasetType.TIN)
					retVal = "str_tin";
			}
			catch {}

			return CVResourceLoader.LoadString(retVal);
		}
        
		/// <summary>
		/// For rows from a feature class the key is "str_shape_" plus the name of the shape-type
		/// enum member, so the resource file needs one entry per member name; other tables give the
		/// unknown label.
		/// </summary>
		public static string GetGeometryTypeString(IRow row)
		{
			string retVal = "str_unknown";

			if (row.Table is IFeatureClass)
			{
				IFeatureClass   fc;
                
				fc = (IFeatureClass) row.Table;
				retVal = "str_shape_" + fc.ShapeType.ToString();
			}

			return CVResourceLoader.LoadString(retVal);
		}

		/// <summary>
		/// Builds the key the same way from the geometry's own type.
		/// </summary>
		public static string GetGeometryTypeString(IGeometry shape)
		{
			return CVResourceLoader.LoadString("str_shape_" + shape.GeometryType.ToString());
		}

		// Test for a grid layer and add them to list of types
		public static bool GridLayersExist(ICVAnalysis analysis)
		{
			try
			{
				foreach(ICVLayer layer in analysis.Layers)
				{
					if (layer.SourceType == ecv_DatasetType.Raster)
						return true;
				}
			}
			catch (Exception)
			{
			}
            
			return false;
		}

		/// <summary>
		/// Boolean attributes get the yes/no label whatever their storage type. Unlisted field
		/// types return null from the type overload.
		/// </summary>
		public static string GetDataTypeString(ICVAttribute attr)
		{
			if(attr.IsBoolean)
				return CVResourceLoader.LoadString("str_yesno");

			return GetDataTypeString( attr.FieldProps.DataType);
		}

		public static string GetDataTypeString(ecv_FieldType type)
		{
			if (type == ecv_FieldType.Blob)
				return CVResourceLoader.LoadString("str_blob");
			if (type == ecv_FieldType.Date)
				return CVResourceLoader.LoadString("str_date");
			if (type == ecv_FieldType.Double)
				return CVResourceLoader.LoadString("str_double");
			if (type == ecv_FieldType.Geometry)
				return CVResourceLoader.LoadString("str_geometry");
			if (type == ecv_FieldType.Integer)
				return CVResourceLoader.LoadString("str_integer");
			if (type == ecv_FieldType.OID)
				return CVResourceLoader.LoadString("str_oid");
			if (type == ecv_FieldType.Single)
				return CVResourceLoader.LoadString("str_single");
			if (type == ecv_FieldType.SmallInteger)
				return CVResourceLoader.LoadString("str_smallinteger");
			if (type == ecv_FieldType.String)
				return CVResourceLoader.LoadString("str_string");

			return null;
		}

		/// <summary>
		/// Unlike ChartContains, this checks only each chart item's own element, not targets, lines
		/// or strips.
		/// </summary>
		public static bool IsIndicatorCharted(ICVIndicator ind)
		{
			foreach(ICVChart chart in ind.Analysis.Charts)
			{
				foreach(ICVChartItem item in chart.Items)
				{
					if (item.Element == ind)
						return true;
				}
			}

			return false;
		}


		/// <summary>
		/// True if any attribute's field type is among those given; with no types passed it is
		/// always false.
		/// </summary>
		public static bool AttributesExist(ICVAnalysis analysis, params ecv_FieldType[] DataTypes)
		{
			ArrayList types= new ArrayList(DataTypes);

			foreach (ICVAttribute attr in analysis.Attributes)
				if (types.Contains(attr.FieldProps.DataType)) return true;

			return false;
		}


		/// <summary>
		/// For continuous assumptions this is the range's stated maximum, not a value in use. For
		/// numeric choices it is the largest choice, so {3, 7, 5} gives 7. For indicators it is the
		/// largest value across all scenarios. Everything else, including an empty choice list,
		/// gives 0.
		/// </summary>
		public static double GetElementMax(ICVElement elem)
		{
			double retVal = 0;
			double val;
			bool bFirst = true;

			if (elem.ComponentType == ecv_ComponentType.Assumption)
			{
				ICVAssumption assump = (ICVAssumption) elem;
                
				if (assump.Range.Type == ecv_RangeType.Continuous)
				{
					ICVContinuousRange range = (ICVContinuousRange) assump.Range;
					retVal = range.Maximum;
				}
				else if (assump.Range.Type == ecv_RangeType.ChoiceNumber)
				{
					ICVDiscreteRange range = (ICVDiscreteRange) assump.Range;

					foreach (double choice in range.Choices)
					{
						if (bFirst)
						{
							bFirst = false;
							retVal = choice;
						}
						else if (choice > retVal)
							retVal = choice;
					}
				}
			}
			else if (elem.ComponentType == ecv_ComponentType.Indicator)
			{
				ICVIndicator indic = (ICVIndicator) elem;

				foreach(ICVScenario scen in elem.Analysis.Scenarios)
				{
					val = indic.GetValue(scen).AsNumber();
					if (bFirst)
					{
						retVal = val;
						bFirst = false;
					}
					else if (val > retVal)
						retVal = val;
				}
			}
			return retVal;
		}

		/// <summary>
		/// Mirror of GetElementMax using the range minimum, the smallest choice or the lowest
		/// scenario value, and also falling back to 0.
		/// </summary>
		public static double GetElementMin(ICVElement elem)
		{
			double retVal = 0;
			double val;
			bool bFirst = true;

			if (elem.ComponentType == ecv_ComponentType.Assumption)
			{
				ICVAssumption assump = (ICVAssumption) elem;
                
				if (assump.Range.Type == ecv_RangeType.Continuous)
				{
					ICVContinuousRange range = (ICVContinuousRange) assump.Range;
					retVal = range.Minimum;
				}
				else if (assump.Range.Type == ecv_RangeType.ChoiceNumber)
				{
					ICVDiscreteRange range = (ICVDiscreteRange) assump.Range;

					foreach (double choice in range.Choices)
					{
						if (bFirst)
						{
							bFirst = false;
							retVal = choice;
						}
						else if (choice < retVal)
							retVal = choice;
					}
				}
			}
			else if (elem.ComponentType == ecv_ComponentType.Indicator)
			{
				ICVIndicator indic = (ICVIndicator) elem;

				foreach(ICVScenario scen in elem.Analysis.Scenarios)
				{
					val = indic.GetValue(scen).AsNumber();
					if (bFirst)
					{
						retVal = val;
						bFirst = false;
					}
					else if (val < retVal)
						retVal = val;
				}
			}
			return retVal;
		}

		/// <summary>
		/// Looks up the attribute by field name and applies its decimals. A failed lookup or apply
		/// is swallowed, so nothing happens.
		/// </summary>
		public static void SetFieldDecimals(ICVLayer layer, string sFieldName, int iDecimals)
		{
			try
			{
				SetFieldDecimals(layer.Attributes.GetByFieldName(sFieldName), iDecimals);
			}
			catch (Exception)
			{
			}
		}

 
		public static void SetFieldDecimals(ICVAttribute attr)
		{
			// -10000 is a sentinel that the overload below replaces with the attribute's own
			// Decimals.
			SetFieldDecimals(attr, -10000);
		}

		public static void SetFieldDecimals(ICVAttribute attr, int iDecimals)
		{
			if (iDecimals == -10000)
				iDecimals = attr.Decimals;
		
			// A dynamic layer has a separate ArcGIS layer per scenario, so the setting is written
			// to each one; a static layer has a single ArcGIS layer.
			if (attr.Layer.IsDynamic)
			{
				foreach (ICVScenario scen in attr.Analysis.Scenarios)
				{
					ArcHelper.SetFieldDecimals(
						attr.Layer.GetArcLayer(scen.Name), 
						attr.FieldName, 
						iDecimals);
				}
			}
			else
			{
				ArcHelper.SetFieldDecimals(
					attr.Layer.GetArcLayer(), 
					attr.FieldName, 
					iDecimals);

			}
		} 


		public static ArrayList SplitString(String s)
		{
			return SplitString(s, false);
		}
        
		/// <summary>
		/// Carriage returns are removed before splitting on newlines, so both CRLF and LF text
		/// split the same way, and each piece is trimmed. "a\r\n\r\n b" gives ["a", "b"], or ["a",
		/// "", "b"] with bIncludeEmpty.
		/// </summary>
		public static ArrayList SplitString(String s, bool bIncludeEmpty)
		{
			ArrayList arlLines = new ArrayList();

			Regex r = new Regex("\\n");

			s = s.Replace("\r", "");

			foreach (String sNext in r.Split(s))
			{
				string sTemp = sNext.Trim();
                
				if ((sTemp.Length > 0) | bIncludeEmpty)
					arlLines.Add(sTemp);
			}

			return arlLines;
		}

		public static Process OpenURL(String sURL)
		{
			if (!sURL.ToLower().StartsWith("http://") && !sURL.ToLower().StartsWith("https://"))
				sURL = "http://" + sURL;

			return Process.Start(sURL);
		}

		public static Process OpenMailTo(String sAddress)
		{
			// Hands a mailto address to the shell's default mail handler; the returned Process can
			// be null when no new process is started.
			return Process.Start("mailto:" + sAddress);
		}

		/// <summary>
		/// Layers count as used when they have dynamic attributes or any links, and attributes when
		/// they have a formula or any links. Every other component type is reported as used.
		/// </summary>
		public static bool IsUsed(ICVAnalysisComponent component)
		{
			ICVLayer layer = null;
			ICVAttribute attr = null;

			//	get any dynamic attributes
			if (component.ComponentType == ecv_ComponentType.Layer)
			{
				layer = (ICVLayer)component;

				if (layer.GetDynamicAttributes().Count > 0 ||
					layer.GetLinked(ecv_LinkType.All).Count > 0)
					return true;

				return false;
			}
			else if (component.ComponentType == ecv_ComponentType.Attribute)
			{
				attr = (ICVAttribute)component;

				if (attr.HasFormula ||
					attr.GetLinked(ecv_LinkType.All, null).Count > 0)
					return true;

				return false;
			}

			return true;
		}

		public static bool ValidateName(string sName, string sDialogTitle)
		{
			// A name is valid only if StringMod.ValidateName returns it unchanged. Otherwise the
			// user sees a message box with no owner window, and false is returned.
			if (StringMod.ValidateName(sName) != sName)
			{
				RenmeLix.BasicUI.MessageBox.Show((IWin32Window)null,
					CVResourceLoader.CreateString("str_invalidname", sName),
					sDialogTitle,
					MessageBoxButtons.OK,
					MessageBoxIcon.Asterisk,
					MessageBoxDefaultButton.Button1,
					null, 400, true);

				return false;
			}

			return true;
		}

		/// <summary>
		/// Restores bounds saved by SaveWindowPos under the form's Name. Nothing changes unless at
		/// least one of X, Y, Width or Height was saved, and each missing value falls back to the
		/// form's current one.
		/// </summary>
		public static void LoadWindowPos(Form window, ICVAnalysis analysis)
		{
			int x = 0;
			int y = 0;
			int width = 0;
			int height = 0;

			IDictionary winState;

			winState = LoadWindowState(window.Name, analysis);

			if (winState["X"] != null || winState["Y"] != null ||
				winState["Width"] != null || winState["Height"] != null)
			{
				if (winState["X"] == null)
					x = window.Left;
				else
					x = Convert.ToInt32(winState["X"]);

				if (winState["Y"] == null)
					y = window.Top;
				else
					y = Convert.ToInt32(winState["Y"]);

				if (winState["Width"] == null)
					width = window.Width;
				else
					width = Convert.ToInt32(winState["Width"]);

				if (winState["Height"] == null)
					height = window.Height;
				else
					height = Convert.ToInt32(winState["Height"]);

				// Keeps the starting location so that bounds landing on no screen, for example
				// after a monitor is removed, put the form back where it was; the restored size is
				// kept either way.
				System.Drawing.Point orig = window.Location;

				window.Location = new System.Drawing.Point(x,y);
				window.Size = new Size(width, height);

				if (!RectangleOverlapsScreen(window.Bounds))
					window.Location = orig;
			}
		}


		public static void SaveWindowPos(Form window, ICVAnalysis analysis)
		{
			IDictionary winState;

			// Loads the existing state first so that keys other than the five written here survive
			// the save.
			winState = LoadWindowState(window.Name, analysis);

			//	store the bounds
			winState["X"] = window.Left;
			winState["Y"] = window.Top;
			winState["Width"] = window.Width;
			winState["Height"] = window.Height;
			winState["Visible"] = window.Visible;

			SaveWindowState(window.Name, analysis, winState);
		}

		/// <summary>
		/// Same restore as the analysis overload but from a caller-held dictionary, and without the
		/// check that the form lands on a screen.
		/// </summary>
		public static void LoadWindowPos(Form window, IDictionary state)
		{
			int x = 0;
			int y = 0;
			int width = 0;
			int height = 0;

			if (state["X"] != null || state["Y"] != null ||
				state["Width"] != null || state["Height"] != null)
			{
				if (state["X"] == null)
					x = window.Left;
				else
					x = Convert.ToInt32(state["X"]);

				if (state["Y"] == null)
					y = window.Top;
				else
					y = Convert.ToInt32(state["Y"]);

				if (state["Width"] == null)
					width = window.Width;
				else
					width = Convert.ToInt32(state["Width"]);

				if (state["Height"] == null)
					height = window.Height;
				else
					height = Convert.ToInt32(state["Height"]);

				window.Location = new System.Drawing.Point(x, y);
				window.Size = new Size(width, height);
			}
		}


		public static void SaveWindowPos(Form window, IDictionary state)
		{
			// A minimized form records only that it is hidden and keeps the earlier bounds, so a
			// later restore does not use its minimized position.
			if (window.WindowState == FormWindowState.Minimized)
			{
				state["Visible"] = false;
				return;
			}
			//	store the bounds
			state["X"] = window.Left;
			state["Y"] = window.Top;
			state["Width"] = window.Width;
			state["Height"] = window.Height;
			state["Visible"] = window.Visible;
		}


		/// <summary>
		/// Gathers every saved window state into one dictionary keyed by window name, the
		/// "CurrentState_" prefix removed, so it holds the same names that LoadWindowState and
		/// SaveWindowState take.
		/// </summary>
		public static IDictionary LoadWindowStates(ICVAnalysis analysis)
		{

			IDictionary dictionary = null;

			dictionary = new ListDictionary();
			foreach (string category in analysis.ExtendedPropertyCategories)
			{

				if (category.StartsWith("CurrentState_"))
				{
					dictionary[category.Substring("CurrentState_".Length)] = analysis.GetExtendedProperties(category);
				}
			}
			return dictionary;
		}

		public static IDictionary LoadWindowState(string sWindowName, ICVAnalysis analysis)
		{
			IDictionary dictionary = null;

			// A window with nothing saved gets a new empty dictionary, so callers can index and
			// fill it without a null check.
			dictionary = analysis.GetExtendedProperties("CurrentState_" + sWindowName);
			if (dictionary == null)
				return new ListDictionary();
			return dictionary;
		}


		public static void SaveWindowState(string sWindowName, ICVAnalysis analysis, IDictionary state)
		{
			analysis.SetExtendedProperties("CurrentState_" + sWindowName, state);
		}


		/// <summary>
		/// Finds the screen holding the largest part of the application window's rectangle and
		/// returns its bounds, falling back to the primary screen.
		/// </summary>
		public static Rectangle GetOwningScreenBounds(IApplication appWindow)
		{
			IWindowPosition winPos = appWindow as IWindowPosition;
			Screen ownerScreen = Screen.FromRectangle(new Rectangle(winPos.Left, winPos.Top, winPos.Width, winPos.Height));
			if(ownerScreen == null)
				ownerScreen = Screen.PrimaryScreen;

			return ownerScreen.Bounds;
		}


		/// <summary>
		/// The rectangle's horizontal span must overlap a screen and its top edge must lie within
		/// that screen's vertical bounds. A 400-wide form at X = -300 still reaches X = 100 and
		/// passes on a screen starting at 0; at X = -500 it fails. An empty rectangle never
		/// overlaps.
		/// </summary>
		public static bool RectangleOverlapsScreen(Rectangle rect)
		{
			bool toReturn = false;

			if (rect.IsEmpty)
			{
				return false;
			}

			Screen [] screens = Screen.AllScreens;
			for(int i = 0; i < screens.Length; i++)
			{
				toReturn = false;
				if (rect.X + rect.Width > screens[i].Bounds.Left)
				{
					if (rect.X <= screens[i].Bounds.Right)
					{
						if (rect.Y >= screens[i].Bounds.Top)
						{
							if (rect.Y <= screens[i].Bounds.Bottom)
							{
								toReturn = true;
								break;
							}
						}
					}
				}
			}

			return toReturn;
		}


		/// <summary>
		/// Asks the active map's screen display to repaint its window now.
		/// </summary>
		public static void UpdateActiveMapWindow(ICVAnalysis analysis)
		{
			(analysis.Document.ActiveMap as IActiveView).ScreenDisplay.UpdateWindow();
		}


		//	static helper methods for forms
		public static void PopulateFilterCombobox(ComboBox cbo, ICVCollection analysisComponents, ICVAnalysisComponent selComponent)
		{
			// Index 0 is the localized "all" entry, which stays selected when no component is
			// given or its name is not in the list.
			int selComponentIndex = 0;
			ArrayList comboItems = new ArrayList();

			cbo.Items.Clear();

			cbo.Items.Add(CVResourceLoader.LoadString("str_all"));

			foreach (ICVAnalysisComponent component in analysisComponents)
				comboItems.Add(component.Name);

			// Names are sorted alphabetically before being added after the "all" entry; duplicate
			// names both appear, and IndexOf selects the first.
			comboItems.Sort();
			cbo.Items.AddRange(comboItems.ToArray());

			if (selComponent != null && cbo.Items.Contains(selComponent.Name))
				selComponentIndex = cbo.Items.IndexOf(selComponent.Name);	//	+1, but the "all" option is already the index...

			cbo.SelectedIndex = selComponentIndex;
		}


		/// <summary>
		/// Same filling as the ICVCollection overload, for a generic list of components.
		/// </summary>
		public static void PopulateFilterCombobox(ComboBox cbo, IList<ICVAnalysisComponent> analysisComponents, ICVAnalysisComponent selComponent)
		{
			int selComponentIndex = 0;
			ArrayList comboItems = new ArrayList();

			cbo.Items.Clear();

			cbo.Items.Add(CVResourceLoader.LoadString("str_all"));

			foreach (ICVAnalysisComponent component in analysisComponents)
				comboItems.Add(component.Name);

			comboItems.Sort();
			cbo.Items.AddRange(comboItems.ToArray());

			if (selComponent != null && cbo.Items.Contains(selComponent.Name))
				selComponentIndex = cbo.Items.IndexOf(selComponent.Name);

			cbo.SelectedIndex = selComponentIndex;
		}


		/// <summary>
		/// True when the element has at least one link of the given kind to a component of the
		/// given type.
		/// </summary>
		public static bool HasLinks(ICVElement element, ecv_LinkType linkType, ecv_ComponentType linkToType)
		{
			return element.GetLinked(linkType, null, linkToType).GetComponentList().Count > 0;
		}


		//
		//	Family of methods to show CV UIs.
		//
		public static void OpenData(ICVAnalysis Analysis)
		{
			// Each Open method runs an MxExtension command by its ID on the ArcGIS document
			// through ArcHelper.ExecuteCommandItem.
			ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.OpenDataCmd");
		}


		public static void OpenScenarios(ICVAnalysis Analysis)
		{
			ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.OpenScenariosCmd");
		}


		public static void OpenAssumptions(ICVAnalysis Analysis)
		{
			ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.OpenAssumptionsCmd");
		}


		public static void OpenCalculations(ICVAnalysis Analysis)
		{
			// The calculations UI is opened through the attributes command.
			ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.OpenAttributesCmd");
		}


		public static void OpenIndicators(ICVAnalysis Analysis)
		{
			ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.OpenIndicatorsCmd");
		}


		public static void OpenAlerts(ICVAnalysis Analysis)
		{
			ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.OpenAlertsCmd");
		}


		//
		//	Dockable windows beyond this point
		//
		public static void OpenCharts(ICVAnalysis Analysis)
		{
			ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.OpenChartsCmd");
		}


		public static void OpenReports(ICVAnalysis Analysis)
		{
			ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.OpenReportsCmd");
		}



		/***************************************************************
		*	New and delete category helpers
		*/
		public static void NewCategory(ICVFormsManager formsmgr)
		{
			// Prefills a unique default name from the category collection before showing the
			// dialog modally over the application window.
			NewCategory newCategory = new NewCategory(formsmgr.Analysis);
			newCategory.CategoryName = formsmgr.Analysis.Categories.GetValidName(CVResourceLoader.LoadString("str_newcategory"));
			newCategory.ShowDialog(formsmgr.AppWindow);
		}


		public static void DeleteCategory(ICVAnalysis analysis, string sName)
		{
			// These dependents decide which dialog appears: a move-or-delete confirmation when the
			// category holds assumptions, indicators or attributes, and a simple yes/no question
			// otherwise.
			ICollection elements = analysis.Categories[sName].Dependents.GetComponentList();

			string msg = null;
			string types = null;

			bool hasAssumptions = false, hasIndicators = false, hasAttributes = false;
			string strComponentNames = "";

			foreach (ICVElement element in elements)
			{
				if (element.ComponentType == ecv_ComponentType.Assumption)
				{
					hasAssumptions = true;
					strComponentNames += GetFQElementName(element) + Environment.NewLine;
				}
				else if (element.ComponentType == ecv_ComponentType.Indicator)
				{
					hasIndicators = true;
					strComponentNames += GetFQElementName(element) + Environment.NewLine;
				}
				else if (element.ComponentType == ecv_ComponentType.Attribute)
				{
					hasAttributes = true;
					strComponentNames += GetFQElementName(element) + Environment.NewLine;
				}
			}

			// Builds a list of the kinds present. Assumptions and attributes give "assumptions and
			// attributes", while all three give "assumptions, indicators, and attributes". When
			// assumptions are absent, types starts null and C# concatenation treats it as empty.
			if (hasAssumptions)
				types = CVResourceLoader.LoadString("str_assumptions");
            
			if (hasIndicators)
			{
				if (hasAssumptions)
				{
					if (hasAttributes)
						types += ", ";
					else
						types += " and ";
				}

				types	+=	CVResourceLoader.LoadString("str_indicators");
			}

			if (hasAttributes)
			{
				if (hasIndicators || hasAssumptions)
				{
					if (hasIndicators && hasAssumptions)
						types += ", and ";
					else
						types += " and ";
				}

				types += CVResourceLoader.LoadString("str_attributes");
			}


			if (hasAssumptions || hasIndicators || hasAttributes)
			{
				DeleteCategoryConfirmation confirm = new DeleteCategoryConfirmation();
				msg = CVResourceLoader.CreateString("msg_categorycontains", types, sName);

				confirm.Message = msg;
				confirm.Text = CVResourceLoader.LoadString("title_confirmdelete");

				// The category being deleted is left out of the list of move targets.
				List<string> categories = new List<string>();
				foreach (string name in analysis.Categories.CategoryNames)
				{
					if (name != sName)
						categories.Add(name);
				}
				confirm.Categories = categories;
				confirm.ComponentNames = strComponentNames;
				confirm.ShowDetails = false;
				if (confirm.ShowDialog(analysis.Application.FormsManager.AppWindow) == DialogResult.OK)
				{
					// Moving reassigns every dependent before the category goes; deleting removes
					// each dependent from its own collection. After an OK the category itself is
					// removed in every case.
					if (confirm.MoveComponents)
						SetCategoryForElements(analysis, sName, confirm.SelectedCategory);

						
					else if (confirm.DeleteAllComponents)
					{
						foreach (ICVElement element in elements)
						{
							if (element.ComponentType == ecv_ComponentType.Assumption)
								analysis.Assumptions.Remove(element);
							else if (element.ComponentType == ecv_ComponentType.Attribute)
								analysis.Attributes.Remove(element);
							else if (element.ComponentType == ecv_ComponentType.Indicator)
								analysis.Indicators.Remove(element);
						}
					}

					analysis.Categories.Remove(sName);



				}
			}
			else
			{    
				// With no dependent elements, a plain Yes/No box asks for confirmation, and only
				// Yes removes the category.
				RenmeLix.BasicUI.MessageBox msgBox = new RenmeLix.BasicUI.MessageBox();
				msg = CVResourceLoader.CreateString("msg_confirmcategorydelete", sName);

				msgBox.Message = msg;
				msgBox.Text = CVResourceLoader.LoadString("title_confirmdelete");
				msgBox.AddButton(CVResourceLoader.LoadString("btn_yes"), ConfirmationDialogResult.Yes, false, true);
				msgBox.AddButton(CVResourceLoader.LoadString("btn_no"), ConfirmationDialogResult.No, true);
				msgBox.Image = RenmeLix.BasicUI.MessageBox.Images.Question;

				if (msgBox.Display(analysis.Application.FormsManager.AppWindow) == ConfirmationDialogResult.Yes)
				{
					analysis.Categories.Remove(sName);
				}
			}

			SetArcMapForeground();
		}

		public static void RenameCategory(ICVFormsManager formsmgr, string sName)
		{
			EditCategory category = new EditCategory(formsmgr.Analysis.Categories[sName]);
			category.ShowDialog(formsmgr.AppWindow);
		}

		/// <summary>
		/// Each reassigned element raises a component-changed event so that open views update its
		/// category.
		/// </summary>
		private static void SetCategoryForElements(ICVAnalysis analysis, string sFrom, string sTo)
		{
			foreach (ICVElement element in analysis.Categories[sFrom].Dependents.GetComponentList())
			{
				element.Category = sTo;
				analysis.RaiseComponentChanged(new ComponentEventArgs(element));
			}
		}

		/// <summary>
		/// Returns an empty list for types other than assumption, indicator and chart, and for
		/// charts when the charts window is not open. The form lookups are cast to their concrete
		/// window types.
		/// </summary>
		public static ICollection GetDisplayedElements(ICVFormsManager formsMgr, ecv_ComponentType type)
		{
			ICollection elements = new ArrayList();

			switch (type)
			{
				case ecv_ComponentType.Assumption:
					elements = ((AssumptionControlWindow)formsMgr.GetForm(ecv_Form.AssumptionControl)).DisplayedAssumptions;
					break;
				case ecv_ComponentType.Indicator:
					elements = ((IndicatorListView)formsMgr.GetForm(ecv_Form.Indicators)).DisplayedIndicators;
					break;

				case ecv_ComponentType.Chart:

					IDockableWindow chartWindow = formsMgr.GetDockableForm(ecv_Form.Charts);
					if (chartWindow != null)
					{
						elements = ((ChartsWindow)chartWindow.UserData).DisplayedCharts;
					}
					break;
			}

			return elements;
		}

		/// <summary>
		/// Only assumption and indicator windows can be organized; any other type does nothing.
		/// </summary>
		public static void OrganizeElements(ICVFormsManager formsMgr, ecv_ComponentType type)
		{
			switch (type)
			{
				case ecv_ComponentType.Assumption:
					((AssumptionControlWindow)formsMgr.GetForm(ecv_Form.AssumptionControl)).Organize();
					break;
				case ecv_ComponentType.Indicator:
					((IndicatorListView)formsMgr.GetForm(ecv_Form.Indicators)).Organize();
					break;
			}

		}

		public static void ListViewCheckAllItems(ListView theListView, bool checkItem)
		{
			foreach (ListViewItem item in theListView.Items)
			{
				item.Checked = checkItem;
			}
		}

		/// <summary>
		/// The font is rebuilt in the same family three points larger and bold.
		/// </summary>
		public static void SetDisplayModeFont(System.Windows.Forms.Control inCntrl)
		{
			int displayMode = 1;

			FontFamily theFontFamily = new FontFamily(inCntrl.Font.Name);

			if( displayMode == 0 )
				inCntrl.Font = new Font(theFontFamily, inCntrl.Font.Size+3, FontStyle.Regular);
			else
				inCntrl.Font = new Font(theFontFamily, inCntrl.Font.Size+3, FontStyle.Bold);
		}

		public static bool DisplayMode
		{
			get { return GUIHelper._displayMode; }
			set { GUIHelper._displayMode = value; }
		}

		public static bool AssumptionWindowDisplayMode
		{
			get { return GUIHelper._assumptionWindowDisplayMode; }
			set { GUIHelper._assumptionWindowDisplayMode = value; }
		}

		public static bool IndicatorWindowDisplayMode
		{
			get { return GUIHelper._indicatorWindowDisplayMode; }
			set { GUIHelper._indicatorWindowDisplayMode = value; }
		}

		/// <summary>
		/// Values match the Win32 show-window codes that WindowPlacement.showCmd carries.
		/// </summary>
		public enum ShowWindowCommands : int
		{
			Hide = 0,
			Normal = 1,
			Minimized = 2,
			Maximized = 3
		} 
		[Serializable]
		public struct WindowPlacement 
		{
			public int length; 
			public int flags; 
			public ShowWindowCommands showCmd; 
			public System.Drawing.Point ptMinPosition; 
			public System.Drawing.Point ptMaxPosition; 
			public Rectangle rcNormalPosition; 
		}

		/// <summary>
		/// Default column widths shared by every caller through the static properties below.
		/// </summary>
		private static int _indicatorColumnWidth = 150;
		private static int _unitsColumnWidth = 80;

		public static int IndicatorColumnWidth
		{
			get	{	return _indicatorColumnWidth; }
			set	{	_indicatorColumnWidth = value;	}
		}

		public static int UnitsColumnWidth
		{
			get	{	return _unitsColumnWidth;	}
			set { _unitsColumnWidth = value; }
		}

		public static int SavedViewIndex
		{
			get { return _savedViewIndex; }
			set { _savedViewIndex = value; }
		}
	}
}
