/*
 * Keeps one chart's display settings and three lists it owns: items bound to elements, reference
 * lines bound to an element, an alert or a fixed value, and strips spanning position values. Most
 * setters that change settings, and the item and line methods, set the owning analysis's Dirty
 * flag, so the analysis must be non-null before they run, including during construction. The
 * stored type packs a 3D flag that Type hides and Chart3D reads and writes, and a chart whose
 * single item is an attribute accepts only some types. Clone rebuilds a copy in another analysis
 * by looking up every referenced element, attribute and alert there by name.
 */
namespace RenmeLix.Analysis
{
	using System;
	using System.Collections;
	using System.Collections.Generic;


	/// <summary>
	/// Summary description for CVChart.
	/// </summary>
	internal class CVChart : ICVChart
	{
		private Guid				_ID;
		private string				_Name;
		private string				_Description = "";
		private string				_Subtitle = "";
		/// <summary>
		/// Raw type, possibly with the Chart3D bit set; Type strips that bit on read while Chart3D
		/// tests it here.
		/// </summary>
		private ecv_ChartType		_Type;
		private bool				_ShowValues;
		private bool				_ShowLegend;
		private double				_YMin;
		private double				_YMax;
		private double				_YStep;
		private bool				_AutoYSize;
		private string				_YLabel;
		private string				_XLabel;
		private bool				_YShowGrid;
		private bool				_XShowGrid;
		private int					_Decimals;
		private bool				_3D;
		private bool				_VerticalLabels;
		private bool				_HidePrevValues;
		private bool				_outsideLabels;
		private bool				_rangeMarkers;

		/// <summary>
		/// Owning analysis; most setters and mutating methods write its Dirty flag, so it must be
		/// set before they are called.
		/// </summary>
		private ICVAnalysis			_Analysis;

		// collection of items
		private ArrayList			_ChartItems = new ArrayList();
		/// <summary>
		/// Reference lines; each is bound to an element, or to an alert or nullable alert plus a
		/// fixed value.
		/// </summary>
		private ArrayList			_ChartLines = new ArrayList();
		/// <summary>
		/// Strips; NewStrip adds to this list without marking the analysis dirty, unlike NewItem
		/// and NewLine.
		/// </summary>
		private List<ICVChartStrip> _chartStrips = new List<ICVChartStrip>();


		// --------------------------------------------------------------------
		// Constructor
		// --------------------------------------------------------------------
		public CVChart(ICVAnalysis	analysis)
		{
			_Analysis = analysis;
			// X values start visible; this constructor applies no other defaults, so Clone gets
			// only these and whatever it copies.
			_showXValues = true;
			_rangeMarkers = false;
		}


		// --------------------------------------------------------------------
		// Constructor
		// --------------------------------------------------------------------
		internal CVChart(	ICVAnalysis	analysis	// containing analysis
						,	string		title		// chart title
						,	ecv_ChartType	Type)		// chart type
			: this(analysis)
		{
			// Title runs before Subtitle; _Subtitle is still "" here, so Name starts equal to the
			// title and the Subtitle setter below rebuilds it.
			this.Title = title;
			this.Type = Type;
			this.Subtitle = "";
			this.AutoYSize = true;
			this.YLabel = "";
			this.XLabel = "";
			this.YShowGrid = false;
			this.XShowGrid = false;

			// Runs after the explicit assignments above, so its AutoYSize default is the value
			// that stays.
			SetPropertyDefaults();

			// Each chart made through this constructor gets a fresh identifier; the one-argument
			// constructor assigns none.
			this.ID = Guid.NewGuid();
		}

		/// <summary>
		/// Same as the constructor above but with a subtitle, so Name becomes title, separator and
		/// subtitle, e.g. "Sales" and "Q1" give "Sales - Q1".
		/// </summary>
		internal CVChart(ICVAnalysis analysis, string title, string subTitle, ecv_ChartType type) : this(analysis)
		{
			this.Title = title;
			this.Type = type;
			this.Subtitle = subTitle;
			this.AutoYSize = true;
			this.YLabel = "";
			this.XLabel = "";
			this.YShowGrid = false;
			this.XShowGrid = false;

			SetPropertyDefaults();

			this.ID = Guid.NewGuid();
		}

		/// <summary>
		/// Joins title and subtitle into Name; the chart collection uses the same separator when
		/// building and checking unique names.
		/// </summary>
		internal static string _TitleSubSeparator = " - ";

		/// <summary>
		/// Applies the shared defaults from CVChartDefaultSettings; Chart3D is set through Type, so
		/// the 3D bit lands in _Type.
		/// </summary>
		private void SetPropertyDefaults()
		{
			this.ShowValues = CVChartDefaultSettings.DefaultShowValues;
			this.ShowLegend = CVChartDefaultSettings.DefaultShowLegend;
			this.AutoYSize = CVChartDefaultSettings.DefaultAutoYSize;
			this.VerticalLabels = CVChartDefaultSettings.DefaultShowVerticalLabels;
			this.Chart3D = CVChartDefaultSettings.Default3D;
			this.Decimals = CVChartDefaultSettings.DefaultDecimals;
			this.OutsideLabels = CVChartDefaultSettings.DefaultShowOutsideLabels;
		}

		#region ICVChart Members

		public Guid ID
		{
			get
			{
				return _ID;
			}
			set
			{
				_ID = value;
			}
		}

		/// <summary>
		/// The getter returns the composed name, but the setter only replaces the title, so with
		/// subtitle "Q1" setting Name to "Sales" reads back "Sales - Q1".
		/// </summary>
		public string Name
		{
			get
			{
				return _Name;
			}
			set
			{
				this.Title = value;
			}
		}

		private string _title;

		public string Title
		{
			get
			{
				return _title;
			}
			set
			{
				// Titles longer than 50 characters are cut to the first 50; a null value throws on
				// Length before anything changes.
				if (value.Length > 50)
					value = value.Substring(0, 50);
				this._title = value;
				// Name is recomposed from the new title and the current subtitle so both stay in
				// step.
				this._Name = this._title;
				if (!String.IsNullOrEmpty(this._Subtitle))
					this._Name += CVChart._TitleSubSeparator + _Subtitle;
				this.Analysis.Dirty = true;
			}
		}

		public string Description
		{
			get
			{
				return _Description;
			}
			set
			{
				_Description = value;
				this.Analysis.Dirty = true;
			}
		}

		public string Subtitle
		{
			get
			{
				return _Subtitle;
			}
			set
			{
				// A null or empty subtitle leaves Name equal to the title alone, with no trailing
				// separator.
				_Subtitle = value;
				this._Name = this._title;
				if (!String.IsNullOrEmpty(this._Subtitle))
					this._Name += CVChart._TitleSubSeparator + _Subtitle;
				this.Analysis.Dirty = true;		
			}
		}
		/// <summary>
		/// Types an attribute chart may take; the comparison in the Type setter ignores the 3D bit.
		/// </summary>
		private ecv_ChartType[] attributeChartTypes = new ecv_ChartType[] {ecv_ChartType.Point, ecv_ChartType.Bar, ecv_ChartType.Line};
		public ecv_ChartType Type
		{
			get
			{
				// The 3D bit is masked off, so comparisons against Pie, Bar and so on match 3D
				// charts too; Chart3D reports the bit.
				return (_Type & ecv_ChartType.No3DMask);
			}
			set
			{
				// On an attribute chart any other type is ignored without error and without
				// marking dirty, e.g. setting Pie leaves the old type in place.
				if (!this.IsAttributeChart || Array.IndexOf(attributeChartTypes, value & ecv_ChartType.No3DMask) >= 0)
				{
					_Type = value;
					this.Analysis.Dirty = true;
				}
			}
		}

		public bool ShowValues
		{
			get
			{
				return _ShowValues;
			}
			set
			{
				_ShowValues = value;
				this.Analysis.Dirty = true;
			}
		}

		public bool ShowLegend
		{
			get
			{
				return _ShowLegend;
			}
			set
			{
				_ShowLegend = value;
				this.Analysis.Dirty = true;
			}
		}

		public double YMin
		{
			get
			{
				return _YMin;
			}
			set
			{
				_YMin = value;
				this.Analysis.Dirty = true;
			}
		}

		public double YMax
		{
			get
			{
				return _YMax;
			}
			set
			{
				_YMax = value;
				this.Analysis.Dirty = true;
			}
		}

		public double YStep
		{
			get
			{
				return _YStep;
			}
			set
			{
				_YStep = value;
				this.Analysis.Dirty = true;
			}
		}

		public bool AutoYSize
		{
			get
			{
				return _AutoYSize;
			}
			set
			{
				_AutoYSize = value;
				this.Analysis.Dirty = true;
			}
		}

		public string YLabel
		{
			get
			{
				return _YLabel;
			}
			set
			{
				_YLabel = value;
				this.Analysis.Dirty = true;
			}
		}

		public string XLabel
		{
			get
			{
				return _XLabel;
			}
			set
			{
				_XLabel = value;
				this.Analysis.Dirty = true;
			}
		}

		public bool YShowGrid
		{
			get
			{
				return _YShowGrid;
			}
			set
			{
				_YShowGrid = value;
				this.Analysis.Dirty = true;
			}
		}

		public bool XShowGrid
		{
			get
			{
				return _XShowGrid;
			}
			set
			{
				_XShowGrid = value;
				this.Analysis.Dirty = true;
			}
		}

		public int Decimals
		{
			get
			{
				return _Decimals;
			}
			set
			{
				_Decimals = value;
				this.Analysis.Dirty = true;
			}
		}

		public bool Chart3D
		{
			get
			{
				// Reads the raw field, since the Type getter has already dropped this bit.
				return ((_Type & ecv_ChartType.Chart3D) == ecv_ChartType.Chart3D);
			}
			set
			{
				if (value)
				{
					// Goes through the Type setter, so on an attribute chart the change is dropped
					// when the base type is not Point, Bar or Line.
					this.Type = (_Type | ecv_ChartType.Chart3D);
				}
				else
				{
					this.Type = (_Type & ecv_ChartType.No3DMask);
				}
			}
		}

		public CVDependencyList Dependents
		{
			get
			{
				// A chart has no dependents; each read returns a new empty list.
				return new CVDependencyList();
			}
		}

		public CVDependencyList Precedents
		{
			get
			{
				CVDependencyList result = new CVDependencyList();
				// Each distinct item element is listed once, in item order, even when several
				// items share it.
				foreach (ICVChartItem item in _ChartItems)
				{
					if (!result.ContainsComponent(item.Element, null))
						result.AddComponent(item.Element, null);
				}
				return result;
			}
		}

		/// <summary>
		/// Internal access to the live item list; changes through it bypass the Dirty flag.
		/// </summary>
		internal ArrayList ChartItems
		{ 
			get
			{ 
				return _ChartItems;
			}
			set
			{ 
				_ChartItems = value;
			}
		}

		internal ArrayList ChartLines
		{ 
			get
			{ 
				return _ChartLines;
			}
			set
			{ 
				_ChartLines = value;
			}
		}
		/// <summary>
		/// Returns a copy, so callers may delete items while looping over it without disturbing the
		/// loop.
		/// </summary>
		public ICollection Items
		{
			get
			{
				return new ArrayList(this._ChartItems);
			}
		}

		public ICollection Lines
		{
			get
			{
				return new ArrayList(this._ChartLines);
			}
		}

		public ICollection Strips
		{
			get
			{
				// Unlike Items and Lines, this hands out the live strip list itself.
				return this._chartStrips;
			}
		}

		public bool VerticalLabels
		{
			get
			{
				return this._VerticalLabels;
			}
			set
			{
				this._VerticalLabels = value;
			}
		}

		public bool HidePrevValues
		{
			get
			{
				return this._HidePrevValues;
			}
			set
			{
				this._HidePrevValues = value;
			}
		}

		public bool AllowShowPreviousValues
		{
			get
			{
				// Previous values are offered only for 2D charts that are not doughnut, pie,
				// stacked, range or attribute charts.
				return !this.Chart3D &&
					this.Type != ecv_ChartType.Doughnut && 
					this.Type != ecv_ChartType.Pie && 
					this.Type != ecv_ChartType.Stacked &&
					this.Type != ecv_ChartType.Range &&
					!this.IsAttributeChart;
			}
		}

		public bool AllowShowVerticalLabels
		{
			get
			{
				// Bar charts in 2D or 3D qualify because Type ignores the 3D bit; attribute charts
				// never do.
				return this.Type == ecv_ChartType.Bar &&
					!this.IsAttributeChart;
			}
		}


		public bool AllowShowOutsideLabels
		{
			get
			{
				return this.Type == ecv_ChartType.Pie || this.Type == ecv_ChartType.Doughnut;
			}
		}

		public bool OutsideLabels
		{
			get
			{
				return this._outsideLabels;
			}
			set
			{
				this._outsideLabels = value;
			}
		}

		public bool RangeMarkers
		{
			get
			{
				return this._rangeMarkers;
			}
			set
			{
				this._rangeMarkers = value;
			}
		}

		public bool IsAttributeChart
		{
			get
			{
				// True only with exactly one item whose element is an attribute; zero items or two
				// attribute items give false.
				return (ChartItems.Count == 1 && ((ICVChartItem)ChartItems[0]).Element is ICVAttribute);
			}
		}

		public bool AllowShowValues
		{
			get
			{
				return !IsAttributeChart;
			}
		}
		private bool _showXValues;
		public bool XShowValues
		{
			get
			{
				return this._showXValues;
			}
			set
			{
				this._showXValues = value;
			}
		}

		#endregion

		public override string ToString()
		{
			// Uses the bare title, not the composed Name.
			return "(Chart) " + _title;
		}

		// --------------------------------------------------------------------
		// Destructor
		// --------------------------------------------------------------------
		~CVChart()
		{
		}

		public ICVChartItem NewItem(ICVElement Element, System.Drawing.Color Color, string Label) 
		{
			// Each shorter overload fills the missing arguments from CVChartDefaultSettings and
			// ends in the five-argument overload.
			return this.NewItem(Element, Color, Label, CVChartDefaultSettings.DefaultFillPattern);
		}
		public ICVChartItem NewItem(ICVElement Element, System.Drawing.Color Color)
		{
			return this.NewItem(Element, Color, "", CVChartDefaultSettings.DefaultFillPattern);
		}
		public ICVChartItem NewItem(ICVElement Element, System.Drawing.Color Color, string Label, int HatchStyle)
		{
			return this.NewItem(Element, Color, Label, HatchStyle, CVChartDefaultSettings.DefaultFillIsGradient);
		}

		public ICVChartItem NewItem(ICVElement Element, System.Drawing.Color Color, string Label, int HatchStyle, bool isGradientFill) 
		{
			CVChartItem		newItem = new CVChartItem(this, Element, Color, Label, HatchStyle, isGradientFill);
			// No duplicate check: the same element can be added twice, and GetItem then returns
			// the first.
			_ChartItems.Add(newItem);

			this.Analysis.Dirty = true;
			return newItem;
		}

		public ICVChartLine NewLine(ICVAlert Alert, string Label, System.Drawing.Color Color, double Value)
		{
			// The alert may be null; Clone uses that form for lines that hold only a fixed value.
			CVChartLine	newLine = new CVChartLine(this, Alert, Label, Color, Value);
			_ChartLines.Add(newLine);

			this.Analysis.Dirty = true;
			return newLine;
		}

		public ICVChartLine NewLine(ICVElement Element, string Label, System.Drawing.Color Color)
		{
			return this.NewElementLine(Element, Label, Color);
		}

		public ICVChartLine NewElementLine(ICVElement Element, string Label, System.Drawing.Color Color)
		{
			try
			{
				// Any exception while building or adding the line is swallowed and null is
				// returned, so callers must test the result.
				CVChartLine	newLine = new CVChartLine(this, Element, Label, Color);
				_ChartLines.Add(newLine);

				this.Analysis.Dirty = true;
				return newLine;
			}
			catch (Exception)
			{
			}

			return null;
		}

		public bool NewTargetLine(ICVElement Element, System.Drawing.Color color, ICVChartItem ChartItem)
		{
			return this.NewTargetElement(Element, color, ChartItem);
		}

		public bool NewTargetElement(ICVElement Element, System.Drawing.Color color, ICVChartItem ChartItem)
		{
			try
			{
				if (Element != null)
				{
					// A null element changes nothing; the target is drawn as ItemLine, errors are
					// swallowed and false is returned on every path.
					ChartItem.SetTargetPosition(Element, ecv_ChartItemTarget.ItemLine);
					ChartItem.TargetColor = color;
				}
			}
			catch (Exception)
			{
			}

			return false;
		}

		public bool NewTargetLine(double Value, System.Drawing.Color color, ICVChartItem ChartItem)
		{
			return this.NewTargetValue(Value, color, ChartItem);
		}

		public bool NewTargetValue(double Value, System.Drawing.Color color, ICVChartItem ChartItem)
		{
			try
			{
				// Numeric target drawn as ItemLine; as with the element form, the result is false
				// whether or not it was set.
				ChartItem.SetTargetPosition(Value, ecv_ChartItemTarget.ItemLine);
				ChartItem.TargetColor = color;
			}
			catch (Exception)
			{
			}

			return false;
		}

		public bool NewTargetLine(double Value, System.Drawing.Color color, ICVChartItem ChartItem, ecv_ChartItemTarget targetType)
		{
			try
			{
				// Caller chooses the target style; true on success, false when the item throws,
				// e.g. for a null ChartItem.
				ChartItem.SetTargetPosition(Value, targetType);
				ChartItem.TargetColor = color;
				return true;
			}
			catch (Exception)
			{
			}

			return false;
		}

		public bool NewTargetLine(ICVElement Element, System.Drawing.Color color, ICVChartItem ChartItem, ecv_ChartItemTarget targetType)
		{
			try
			{
				// A null element skips the update but still returns true.
				if (Element != null)
				{
					ChartItem.SetTargetPosition(Element, targetType);
					ChartItem.TargetColor = color;
				}
				return true;
			}
			catch (Exception)
			{
			}

			return false;
		}

		public bool DeleteItem(ICVChartItem Item) 
		{
			// remove the item from the collection
			try
			{
				// ArrayList.Remove ignores an item that is not present, so this still returns true
				// and marks the analysis dirty.
				_ChartItems.Remove(Item);

				this.Analysis.Dirty = true;
				return true;
			}
			catch (Exception )
			{
				return false;
			}
		}

		public bool DeleteTargetLine(ICVChartItem Item) 
		{
			try
			{
				// Clears only the item's target; the item stays on the chart.
				Item.ClearTarget();

				this.Analysis.Dirty = true;
				return true;
			}
			catch (Exception )
			{
				return false;
			}
		}

		public bool DeleteLine(ICVChartLine Line)
		{
			// remove the item from the collection
			try
			{
				_ChartLines.Remove(Line);

				this.Analysis.Dirty = true;
				return true;
			}
			catch (Exception )
			{
				return false;
			}
		}

		public void DeleteAllItems()
		{
			_ChartItems.Clear();
			this.Analysis.Dirty = true;
		}

		public void DeleteAllLines()
		{
			_ChartLines.Clear();
			this.Analysis.Dirty = true;
		}

		#region ICVAnalysisComponent Members
		/// <summary>
		/// Matches by reference on the element; returns the first item found, or null when none
		/// uses it.
		/// </summary>
		public ICVChartItem GetItem(ICVElement Element)
		{
			foreach (ICVChartItem Item in _ChartItems)
			{
				if (Item.Element == Element)
					return Item;
			}
			return null;
		}

		public ecv_ComponentType ComponentType
		{
			get
			{
				return ecv_ComponentType.Chart;
			}
		}

		public ICVAnalysis Analysis
		{
			get
			{
				return _Analysis;
			}
			set
			{
				_Analysis = value;
			}
		}

		public string FullName
		{
			get
			{
				// E.g. title "Sales" with subtitle "Q1" gives "Chart:Sales - Q1".
				return "Chart:" + this.Name;
			}
		}
		#endregion



		public ICVChartStrip NewStrip(double value1, double value2, string label, System.Drawing.Color color) 
		{
			// Both ends are fixed numbers; the strip is added to the list before being returned.
			ICVChartStrip returnedStrip = new CVChartStrip(this, new CVChartPositionValue(value1, this), new CVChartPositionValue(value2, this));
			returnedStrip.Label = label;
			returnedStrip.Color = color;
			_chartStrips.Add(returnedStrip);
			return returnedStrip;
		}

		public ICVChartStrip NewStrip(ICVElement element1, ICVElement element2, string label, System.Drawing.Color color) 
		{
			ICVChartStrip returnedStrip = new CVChartStrip(this, new CVChartPositionValue(element1, this), new CVChartPositionValue(element2, this));
			returnedStrip.Label = label;
			returnedStrip.Color = color;
			_chartStrips.Add(returnedStrip);
			return returnedStrip;
		}

		public ICVChartStrip NewStrip(ICVElement element, double value, string label, System.Drawing.Color color) 
		{
			ICVChartStrip returnedStrip = new CVChartStrip(this, new CVChartPositionValue(element, this), new CVChartPositionValue(value, this));
			returnedStrip.Label = label;
			returnedStrip.Color = color;
			_chartStrips.Add(returnedStrip);
			return returnedStrip;
		}

		#region ICVChart Members


		public void DeleteAllStrips()
		{
			this._chartStrips.Clear();
			this._Analysis.Dirty = true;
		}

		public void DeleteStrip(ICVChartStrip Strip)
		{
			try
			{
				// The analysis is marked dirty even when the strip was not in the list.
				if (_chartStrips.Contains(Strip))
					_chartStrips.Remove(Strip);
				this.Analysis.Dirty = true;
			}
			catch (Exception )
			{
			}
		}

		#endregion

		#region ICVChart Members

		public ICVChart Clone(ICVAnalysis targetAnalysis, bool copyID)
		{
			ICVChartItem newItem;
			ICVElement newElement;
			ICVAlert newAlert;
			// The one-argument constructor applies no defaults and no new ID, so every setting the
			// copy needs is assigned below.
			ICVChart returnedChart = new CVChart(targetAnalysis);
			ICVChart original = this;
			// Title before Subtitle so Name ends up composed; these setters write
			// targetAnalysis.Dirty, so it must not be null.
			returnedChart.Title = original.Title;
			returnedChart.Subtitle = original.Subtitle;
			returnedChart.AutoYSize = original.AutoYSize;
			returnedChart.Decimals = original.Decimals;
			returnedChart.Description = original.Description;
			if (copyID)
				returnedChart.ID = original.ID;
			returnedChart.OutsideLabels = original.OutsideLabels;
			returnedChart.ShowLegend = original.ShowLegend;
			returnedChart.ShowValues = original.ShowValues;
			// Type is set while the copy has no items, so the attribute-chart filter cannot reject
			// it; Chart3D then restores the 3D bit Type dropped.
			returnedChart.Type = original.Type;
			returnedChart.Chart3D = original.Chart3D;
			returnedChart.VerticalLabels = original.VerticalLabels;
			returnedChart.XLabel = original.XLabel;
			returnedChart.XShowGrid = original.XShowGrid;
			returnedChart.YLabel = original.YLabel;
			returnedChart.YMax = original.YMax;
			returnedChart.YMin = original.YMin;
			returnedChart.YShowGrid = original.YShowGrid;
			returnedChart.YStep = original.YStep;
			returnedChart.XShowValues = original.XShowValues;
			returnedChart.DeleteAllItems();
			ICVAttribute attr;
			foreach (ICVChartItem item in original.Items)
			{
				// Attributes are found by layer name then attribute name; other elements by name
				// and component type.
				attr = item.Element as ICVAttribute;
				if (attr != null)
				{
					newElement = returnedChart.Analysis.Layers[attr.Layer.Name].Attributes[attr.Name];
				}
				else
				{
					newElement = returnedChart.Analysis.FindComponentByName(item.Element.Name, item.Element.ComponentType) as ICVElement;
				}
				// Items whose element has no match in the target analysis are dropped.
				if (newElement != null)
				{
					newItem = returnedChart.NewItem(newElement, item.Color, item.Label, item.ItemPattern, item.IsGradientFill);
					// An element-based range is looked up again by name and falls back to 0 when
					// missing; a numeric range is copied as is.
					if (item.RangePosition != null)
					{
						newElement = item.RangePosition.GetValueAsElement();
						if (newElement != null)
						{
							newElement = returnedChart.Analysis.FindComponentByName(newElement.Name, newElement.ComponentType) as ICVElement;
							if (newElement != null)
								newItem.SetRangePosition(newElement);
							else
								newItem.SetRangePosition(0d);
						}
						else
						{
							newItem.SetRangePosition(item.RangePosition.GetValueAsNumber());
						}
					}
					if (item.SortAttribute != null)
					{
						attr = returnedChart.Analysis.Layers[item.SortAttribute.Layer.Name].Attributes[item.SortAttribute.Name];
						newItem.SortAttribute = attr;
					}
					// The four-argument overloads keep the original TargetType; an element target
					// with no match leaves the item without one.
					if (item.HasTarget)
					{
						if (item.TargetElement != null)
						{
							newElement = returnedChart.Analysis.FindComponentByName(item.TargetElement.Name, item.TargetElement.ComponentType) as ICVElement;
							if (newElement != null)
								returnedChart.NewTargetLine(newElement, item.TargetColor, newItem, item.TargetType);
						}
						else
						{
							returnedChart.NewTargetLine(item.TargetValue, item.TargetColor, newItem, item.TargetType);
						}
					}
				}
			}
			returnedChart.DeleteAllLines();
			foreach (ICVChartLine line in original.Lines)
			{
				// Element lines are dropped when the element has no match; alert lines are kept
				// with a null alert when the alert has no match.
				if (line.Element != null)
				{
					newElement = returnedChart.Analysis.FindComponentByName(line.Element.Name, line.Element.ComponentType) as ICVElement;
					if (newElement != null)
						returnedChart.NewLine(newElement, line.Label, line.Color);
				}
				else if (line.Alert != null)
				{
					newAlert = returnedChart.Analysis.FindComponentByName(line.Alert.Name, ecv_ComponentType.Alert) as ICVAlert;
					returnedChart.NewLine(newAlert, line.Label, line.Color, line.Value);
				}
				else
				{
					// The cast picks the alert overload, giving a fixed-value line with no alert.
					returnedChart.NewLine((ICVAlert)null, line.Label, line.Color, line.Value);
				}
			}
			returnedChart.DeleteAllStrips();
			ICVChartStrip newStrip;
			foreach (ICVChartStrip strip in original.Strips)
			{
				// The strip starts with both ends at 0; each slot is overwritten by index, and an
				// element slot with no match stays 0.
				newStrip = returnedChart.NewStrip(0d, 0d, strip.Label, strip.Color);
				for (int counter = 0; counter < strip.Values.Count; counter++)
				{
					newElement = strip.Values[counter].GetValueAsElement();
					if (newElement != null)
					{
						newElement = returnedChart.Analysis.FindComponentByName(newElement.Name, newElement.ComponentType) as ICVElement;
						if (newElement != null)
							newStrip.SetValue(counter, newElement);
					}
					else
					{
						newStrip.SetValue(counter, strip.Values[counter].GetValueAsNumber());
					}
				}
			}
			return returnedChart;
		}

		#endregion

		#region ICVChart Members


		/// <summary>
		/// Compares references; checks each item's element, target, range and sort attribute, then
		/// line elements (not alerts), then strip values, stopping at the first match.
		/// </summary>
		public bool ContainsElement(ICVElement element)
		{
			bool returnedBool = false;
			foreach (ICVChartItem item in this.ChartItems)
			{
				if (item.Element == element)
				{
					returnedBool = true;
					break;
				}
				if (item.TargetPosition != null && item.TargetPosition.GetValueAsElement() == element)
				{
					returnedBool = true;
					break;
				}
				if (item.RangePosition != null && item.RangePosition.GetValueAsElement() == element)
				{
					returnedBool = true;
					break;
				}
				if (item.SortAttribute == element)
				{
					returnedBool = true;
					break;
				}
			}
			if (!returnedBool)
			{
				foreach (ICVChartLine line in this.Lines)
				{
					if (line.Element == element)
					{
						returnedBool = true;
						break;
					}
				}
			}
			if (!returnedBool)
			{
				foreach (ICVChartStrip strip in this.Strips)
				{
					foreach (ICVChartPositionValue value in strip.Values)
					{
						if (value.GetValueAsElement() == element)
						{
							returnedBool = true;
							break;
						}
					}
					if (returnedBool)
						break;
				}
			}
			return returnedBool;
		}

		#endregion

	}
}
