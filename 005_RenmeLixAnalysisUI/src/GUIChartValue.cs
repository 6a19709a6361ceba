using RenmeLix.Analysis;
using RenmeLix.Utility;

namespace RenmeLix.AnalysisUI
{
	/// <summary>
	/// Encapsulates a double value or scenario element that can be used to connote a value that is used in a GUI chart.
	/// </summary>
	public class GUIChartValue
	{
		private double _value;
		/// <summary>
		/// When set, the element takes precedence and the stored value is NaN.
		/// </summary>
		private ICVElement _elem;		// if it is null, the value is not used

		public GUIChartValue(double value)
		{
			_value = value;
			_elem = null;
		}

		/// <summary>
		/// With a null element nothing is assigned, so the value is 0 rather than NaN and the
		/// object acts as a fixed 0.
		/// </summary>
		public GUIChartValue(ICVElement element)
		{
			if (element != null)
			{
				_elem = element;
				_value = double.NaN;
			}
		}

		public ICVElement Element
		{
			get { return _elem; }
			set 
			{
				_elem = value;
				if (_elem != null)
					_value = double.NaN;
			}
		}

		/// <summary>
		/// Setting a real number clears the element, while setting NaN leaves it, so element and
		/// number stay mutually exclusive.
		/// </summary>
		public double Value
		{
			get { return _value; }
			set 
			{ 
				_value = value;
				if (!double.IsNaN(_value))
					_elem = null;
			}
		}

		/// <summary>
		/// Computes this object's numeric value for the given scenario.
		/// If there is no element specified when the object was created, the value specified at construction is returned.
		/// If there is an element specified the scenario value for the element it returned.
		/// </summary>
		/// <param name="scenario">Scenario to use when computing if there is an element specified for this object.</param>
		/// <returns>Value for this object given the scenario.</returns>
		public double GetScenarioValue(ICVScenario scenario)
		{
			double retVal = double.NaN;
            int decimals = 0;

            decimals = 0;

			if (_elem != null)
			{
				retVal = _elem.GetValue(scenario).AsNumber();
                // Only assumptions and indicators are rounded to their decimals; other element
                // types fall back to the stored value, which is NaN when an element is set and so
                // ends up as 0.
                switch (_elem.ComponentType)
                {
                    case (ecv_ComponentType.Assumption):
                        decimals = ((ICVAssumption)_elem).Decimals;
                        break;
                    case (ecv_ComponentType.Indicator):
                        decimals = ((ICVIndicator)_elem).Decimals;
                        break;                                         
                    default:
                        retVal = _value;            // should never get here
                        break;
                }

                retVal = CVMath.Round(retVal, decimals);
            }
			else
			{
				retVal = _value;
			}

			// NaN and Infinity become 0 so the chart always gets a plottable number.
			if (double.IsInfinity(retVal) || double.IsNaN(retVal)) retVal = 0;

            
			return retVal;
		}

		public ICVElement GetValueAsElement()
		{
			return _elem;
		}

		/// <summary>
		/// Reads only the stored number; with an element set this is NaN, or 0 when
		/// defaultIfInvalid is true.
		/// </summary>
		public double GetValueAsNumber(bool defaultIfInvalid)
		{
			if (defaultIfInvalid)
			{
				if (double.IsNaN(_value) || double.IsInfinity(_value))
				{
					return 0;
				}
			}
			return _value;
		}

		/// <summary>
		/// Returns a string that represents the value for this object.
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			if (_elem != null)
			{
				return _elem.Name;
			}
			else
			{
				return _value.ToString();
			}
		}

	}
}
