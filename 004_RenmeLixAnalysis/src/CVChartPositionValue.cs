using System;
using System.Xml.XPath;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using RenmeLix.Utility;

namespace RenmeLix.Analysis
{
    /// <summary>
    /// A chart position given either as a number or as an element.
    /// </summary>
    internal class CVChartPositionValue : ICVChartPositionValue
    {
        private double _value;
        private Guid _elemId;
        private ICVElement _elem;
        private string _valueStr;
        private ICVChart _chart;

        /// <summary>
        /// Constructor support a double value
        /// </summary>
        /// <param name="value">The value to be stored</param>
        /// <param name="chart">The chart that owns this value</param>
        public CVChartPositionValue(double value, ICVChart chart)
            : this(value.ToString(), chart)
        {
        }

        /// <summary>
        /// Constructor supportin an element
        /// </summary>
        /// <param name="element">The element to be stored</param>
        /// <param name="chart">The chart that owns this value</param>
        public CVChartPositionValue(ICVElement element, ICVChart chart)
            : this("", chart)
        {
            if (element != null)
            {
                this.ValueString = element.ID.ToString();
            }
        }

        /// <summary>
        /// Constructor supporting a string value.  This could be a number or a Guid (string).
        /// </summary>
        /// <param name="value">The value to be stored.</param>
        /// <param name="chart">The chart that owns this value.</param>
        public CVChartPositionValue(string value, ICVChart chart)
        {
            _chart = chart;

            this._elemId = Guid.Empty;
            this._elem = null;
            this._value = double.NaN;
            this.ValueString = value;
        }

        /// <summary>
        /// Gets or sets the element for this value
        /// </summary>
        private ICVElement Element
        {
            get
            {
                if (_elemId.Equals(Guid.Empty))
                    return null;

                if (this._elem == null)
                {
                    // Only this setter filters on component type; an ID parsed from ValueString
                    // can resolve to any element.
                    this._elem = this._chart.Analysis.FindComponent(this._elemId) as ICVElement;
                }

                return this._elem;
            }
            set
            {
                this._elem = null;
                this._elemId = Guid.Empty;
                if (value != null)
                {
                    if (value.ComponentType == ecv_ComponentType.Assumption || value.ComponentType == ecv_ComponentType.Indicator)
                    {
                        this._elemId = value.ID;
                        this._elem = value;
                    }
                }
            }
        }



        /// <summary>
        /// Element values are rounded to their Decimals setting; numeric strings are used
        /// unrounded. An unparsable string gives 0, because TryParse fails and the fallback below
        /// turns NaN into 0.
        /// </summary>
        public double GetScenarioValue(ICVScenario scenario)
        {

            double val = double.NaN;
            int decimals = 0;
            decimals = 0;
            if (this.Element != null)
            {
                val = this.Element.GetValue(scenario).AsNumber();
                switch (this.Element.ComponentType)
                {
                    case ecv_ComponentType.Assumption:
                        decimals = ((ICVAssumption)this.Element).Decimals;
                        break;
                    case ecv_ComponentType.Indicator:
                        decimals = ((ICVIndicator)this.Element).Decimals;
                        break;
                    default:
                        // Reached for element types other than assumption or indicator; _value is
                        // NaN in that case, so the result ends as 0.
                        val = this._value;
                        break;

                }
                val = CVMath.Round(val, decimals);

            }
            else
            {
                double.TryParse(this._valueStr, out val);
            }

            if (double.IsInfinity(val) || double.IsNaN(val))
            {
                val = 0d;
            }

            return val;
        }

        /// <summary>
        /// Gets or sets the value as a string.  If the string is a valid number, _elemId
        /// is set to Guid.Empty
        /// </summary>
        public string ValueString
        {
            get
            {
                return this._valueStr;
            }
            set
            {
                this._valueStr = value;
                // A numeric string wins over a GUID; anything else is tried as a GUID, and a
                // string that is neither leaves no element and a NaN number.
                if (!double.TryParse(value, out _value))
                {
                    this._value = double.NaN;

                    try
                    {
                        // A null string also ends up here, because Guid(null) throws.
                        this._elemId = new Guid(value);
                    }
                    catch
                    {
                        this._elemId = Guid.Empty;
                    }
                }
                else
                {
                    this._elemId = Guid.Empty;
                }

                // The cached element is kept only while its ID matches the stored ID; otherwise
                // it is cleared.
                if (_elemId.Equals(Guid.Empty) || (this._elem != null && !this._elem.ID.Equals(_elemId)))
                    this._elem = null;
            }
        }


        public ICVElement GetValueAsElement()
        {
            return this.Element;
        }

        /// <summary>
        /// Gets the value as a double.  If the value is not a valid number, it is assumed
        /// to be a element and _elemId serves as its unique identifier.
        /// </summary>
        public double GetValueAsNumber()
        {
            // Returns NaN when the position holds an element.
            return this._value;
        }
    }
}
