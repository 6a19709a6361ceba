using System;
using System.Xml.XPath;
using System.Drawing;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using RenmeLix.Utility;


namespace RenmeLix.Analysis
{
	/// <summary>
	/// A threshold line drawn on a chart.
	/// </summary>
	internal class CVChartLine : ICVChartLine
	{
        private Guid _ID;
        /// <summary>
        /// An alert and an element can both be set, but Value and GetScenarioValue read only the
        /// element.
        /// </summary>
        private Guid _AlertID;
        private string _Label;
        private int _Color;
        private double _Value;
        private ICVChart _Chart;
        private ICVAlert _Alert;
        private ICVElement _Element;
        private Guid _ElementID;

        /// <summary>
        /// Default constructor.
        /// </summary>
        public CVChartLine(ICVChart Chart)
        {
            this._Chart = Chart;
        }

        public Guid ID
		{
			get
			{
                return this._ID;
			}
			set
			{
                this.PID = value;
			}
		}
        private Guid PID
        {
            set
            {
                this._ID = value;
            }
        }

        /// <summary>
        /// Construct a new line.  This is internal because it must be created
        /// through the ICVChart->AddLine method.
        /// </summary>
        /// <param name="Chart">The chart containing this line.</param>
        /// <param name="Alert">The alert that gives this line its value.</param>
        /// <param name="Label">The string label associated with this line.</param>
        /// <param name="Color">The color associated with this line.</param>
        /// <param name="Value">The actual value denoted by the line.</param>
        internal CVChartLine(ICVChart Chart, ICVAlert Alert, string Label, System.Drawing.Color Color, double Value)
        {
            this._Chart = Chart;

            // Set backpointer to Chart.
            if (Alert != null)
                this.PAlertID = Alert.ID; 	// Set alert id to save backpointer to Alert.
            else
                this.PAlertID = Guid.Empty;
            this.PLabel = Label;		// Save off label
            this.PColor = Color.ToArgb(); 	// Save off ARGB color integer.
            this.PValue = Value;	// Save off value.
            this.PID = Guid.NewGuid(); 	// Generate a GUID for this property.
        }

        /// <summary>
        /// Construct a new line.  This is internal because it must be created
        /// through the ICVChart->AddLine method.
        /// </summary>
        /// <param name="chrt">The chart containing this line.</param>
        /// <param name="elem">The element that gives this line its value.  This must
        /// be an indicator or assumption, or nothing will happen.</param>
        /// <param name="labl">The string label associated with this line.</param>
        /// <param name="col">The color associated with this line.</param>
        internal CVChartLine(ICVChart chrt, ICVElement elem, string labl, System.Drawing.Color col)
        {
            this._Chart = chrt;

            // Set backpointer to Chart.
            if (elem != null)
                this.Element = elem; 	// Set element id
            else
                this._ElementID = Guid.Empty;
            this.PLabel = labl;		// Save off label
            this.PColor = col.ToArgb(); 	// Save off ARGB color integer.
            // -1 is overridden by element values in GetScenarioValue.
            this.PValue = -1;      // no scripted value at this time
            this.PID = Guid.NewGuid(); 	// Generate a GUID for this property.
        }
        /// <summary>
        /// Gets or sets the alert associated with this line.
        /// </summary>
        public ICVAlert Alert
        {
            get
            {
                if (this._AlertID.Equals(Guid.Empty))
                    return null;
                if (this._Alert == null)
                    this._Alert = this._Chart.Analysis.Alerts[this._AlertID];
                return this._Alert;
            }
            set
            {
                if (value == null)
                {
                    this.PAlertID = Guid.Empty;
                    return;
                }
                this.PAlertID = value.ID;
            }
        }
        /// <summary>
        /// Sets the _AlertID member and dirties the analysis.
        /// </summary>
        private Guid PAlertID
        {
            set
            {
                this._AlertID = value;
                this._Alert = null;
                // Resolves the cached alert right away by looking it up in Analysis.Alerts, which
                // depends on _AlertID already being updated.
                this._Alert = this.Alert;
                this.Chart.Analysis.Dirty = true;
            }
        }
        public Guid AlertID
        {
            get
            {
                if (this._Alert == null)
                    return this._AlertID;
                return this._Alert.ID;
            }
            set { this.PAlertID = value; }
        }

        /// <summary>
        /// Gets or sets the string label that will appear on charts next
        /// to this line.
        /// </summary>
        public string Label
        {
            get
            {
                return this._Label;
            }
            set
            {
                this.PLabel = value;
            }
        }
        /// <summary>
        /// Sets the _Label member and dirties the analysis.
        /// </summary>
        private string PLabel
        {
            set
            {
                this._Label = value;
                this.Chart.Analysis.Dirty = true;
            }
        }

        /// <summary>
        /// Gets or sets the color that will be written for this line when charts
        /// are written.
        /// </summary>
        public System.Drawing.Color Color
        {
            get
            {
                return System.Drawing.Color.FromArgb(this.ColorInt);
            }
            set
            {
                this.PColor = value.ToArgb();
            }
        }
        /// <summary>
        /// Gets or sets the color as an ARGB integer
        /// </summary>
        public int ColorInt
        {
            get
            {
                return this._Color;
            }
            set { this.PColor = value; }
        }

        /// <summary>
        /// Sets the _Color member and dirties the analysis.
        /// </summary>
        private int PColor
        {
            set
            {
                this._Color = value;
                this.Chart.Analysis.Dirty = true;
            }
        }

        /// <summary>
        /// Gets or sets the actual value denoted by this line.  If Alert is not null 
        /// the Value property is ignored and the line assumes its value from the alert.
        /// </summary>
        public double Value
        {
            get
            {
                double value = 0;
                // An assumption or indicator element forces the stored _Value to -1 as a side
                // effect of reading, so the scripted value is lost.
                if (this.Element != null)
                {
                    ecv_ComponentType type = this.Element.ComponentType;
                    switch (type)
                    {
                        case ecv_ComponentType.Assumption:
                        case ecv_ComponentType.Indicator:
                            _Value = -1;
                            break;
                    }
                }
                value = this._Value;
                // NaN and infinity are reported as 0.
                if (double.IsInfinity(value) || double.IsNaN(value))
                {
                    value = 0d;
                }
                return value;

            }
            set { this.PValue = value; }
        }
        /// <summary>
        /// Sets the _Value member and dirties the analysis.
        /// </summary>
        private double PValue
        {
            set
            {
                this._Value = value;
                this.Chart.Analysis.Dirty = true;
            }
        }

        /// <summary>
        /// Gets the chart containing this line.
        /// </summary>
        public ICVChart Chart
        {
            get
            {
                return this._Chart;
            }
            set
            {
                this._Chart = value;
            }
        }

        public ICVElement Element
        {
            get
            {
                if (this._ElementID.Equals(Guid.Empty))
                    return null;

                if (this._Element == null)
                {
                    this._Element = this._Chart.Analysis.FindComponent(this._ElementID) as ICVElement;
                    // A found component that is neither an assumption nor an indicator is
                    // discarded, and the ID is cleared, so it is never looked up again.
                    if (!(this._Element is ICVAssumption) && !(this._Element is ICVIndicator))
                    {
                        this.Element = null;
                    }

                }

                return this._Element;
            }
            set
            {
                if (value == null)
                {
                    // Unlike the item, this setter does not dirty the analysis.
                    this._ElementID = Guid.Empty;
                    this._Element = null;
                    return;
                }

                // only assumptions and indicators affect threshold lines... Alerts take care 
                // of themselves and attributes don't make sense as scalar values
                this._Element = null;
                if (value is ICVAssumption ||
                    value is ICVIndicator)
                {
                    this._ElementID = value.ID;
                }
                 else
                {
                    this._ElementID = Guid.Empty;
                }
            }
        }
        public Guid ElementID
        {
            get
            {
                if (this._Element == null)
                {
                    return this._ElementID;
                }
                return this._Element.ID;
            }
            set
            {
                // Sets the raw ID without type filtering, caching or dirtying.
                this._ElementID = value;
                this._Element = null;
            }
        }

        /// <summary>
        /// The element's value is rounded to the element's Decimals setting, for example 3.456 with
        /// 1 decimal gives 3.5. Without an element the stored Value is used; NaN and infinity
        /// become 0.
        /// </summary>
        public double GetScenarioValue(ICVScenario CurrentScenario)
        {
            double val = 0;
            if (this.Element != null)
            {
                if (this.Element is ICVAssumption || this.Element is ICVIndicator)
                {
                    int decimals = 0;
                    switch (this.Element.ComponentType)
                    {
                        case ecv_ComponentType.Assumption:
                            val = ((ICVAssumption)this.Element).GetValue(CurrentScenario).AsNumber();
                            decimals = ((ICVAssumption)this.Element).Decimals;
                            break;
                        case ecv_ComponentType.Indicator:
                            val = ((ICVIndicator)this.Element).GetValue(CurrentScenario).AsNumber();
                            decimals = ((ICVIndicator)this.Element).Decimals;
                            break;
                        default:
                            val = this.Value;
                            break;

                    }
                    val = CVMath.Round(val, decimals);
                }
                else
                {
                    val = this.Value;

                }
            }
            else
            {
                val = this.Value;
            }

            if (double.IsInfinity(val) || double.IsNaN(val))
            {
                val = 0d;
            }

            return val;
        }

	}
}
