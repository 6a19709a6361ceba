/*
 * Holds an alert's settings as plain editable fields, filled with defaults, with a new unique
 * name, or read back from an existing alert. The reading constructor turns the alert's linked
 * element into type, element and layer names, and its range into one or two operator and value
 * pairs. Clone gives a separate copy to edit, and Equals compares the settings field by field.
 */
using System;
using System.Drawing;
using RenmeLix.Analysis;

namespace RenmeLix.AnalysisUI
{
    /// <summary>
    /// The settings of an alert while it is edited: what it is attached to, its condition as one or
    /// two operators with their values, and how it is shown. AlertsGrid.MakeAlert turns it into an
    /// analysis alert; the constructor taking an alert reads one back. An empty OriginalName marks
    /// an alert that does not exist yet.
    /// </summary>
    public class GUITempAlert
    {
        public string Name = "";
        public string OriginalName = "";
        public string Description = "";
        public string Message = "";
        public ecv_ComponentType AttachType = ecv_ComponentType.Assumption;
        public string AttachElement = "";
        public string AttachLayer = "";
        public ecv_RangeType RangeType = ecv_RangeType.Continuous;
        public AlertOperator Operator = AlertOperator.Greater;
        public string Value = "";
        /// <summary>
        /// Blank means the condition has only Operator and Value; the reading constructor sets a
        /// second pair only for continuous ranges with both bounds active and different.
        /// </summary>
        public AlertOperator Operator2 = AlertOperator.Blank;
        public string Value2 = "";
        public Color Color = Color.Red;
        public bool bColor = true;
        public bool bIcon = true;
        public bool IsMediaAlert = false;
        public string MediaFile = "";

        public GUITempAlert()
        {
        }

        /// <summary>
        /// A new alert of the analysis named sName (taken from the alert names when it is in use).
        /// </summary>
        public GUITempAlert(ICVAnalysis analysis, string sName)
        {
            Name = analysis.Alerts.GetValidName(sName);
        }

        /// <summary>
        /// Reads the settings of an existing alert (the reverse of AlertsGrid.MakeAlert).
        /// </summary>
        public GUITempAlert(ICVAlert alert)
        {
            Name = alert.Name;
            OriginalName = alert.Name;
            Description = alert.Description ?? "";
            Message = alert.UserMessage ?? "";
            Color = alert.Color;
            bColor = alert.ColorOn;
            bIcon = alert.IconOn;
            IsMediaAlert = alert.IsMediaAlert;
            MediaFile = alert.MediaFile ?? "";

            ICVElement element = alert.LinkElement;
            if (element != null)
            {
                AttachType = element.ComponentType;
                AttachElement = element.Name;
                // The layer is read only for an attribute whose Layer is set; any other element
                // leaves AttachLayer empty.
                if (element is ICVAttribute && ((ICVAttribute)element).Layer != null)
                    AttachLayer = ((ICVAttribute)element).Layer.Name;
            }

            ICVContinuousRange continuous = alert.Range as ICVContinuousRange;
            if (continuous != null)
            {
                RangeType = ecv_RangeType.Continuous;
                // With only the minimum active, the bound becomes a single condition; for example,
                // Minimum 5 with MinInRange gives GreaterEqual and "5". This branch and the next
                // do not consult AlertInRange.
                if (!continuous.MaxActive)
                {
                    Operator = continuous.MinInRange ? AlertOperator.GreaterEqual : AlertOperator.Greater;
                    Value = Convert.ToString(continuous.Minimum);
                }
                else if (!continuous.MinActive)
                {
                    Operator = continuous.MaxInRange ? AlertOperator.LessEqual : AlertOperator.Less;
                    Value = Convert.ToString(continuous.Maximum);
                }
                else if (continuous.Minimum == continuous.Maximum)
                {
                    Operator = alert.AlertInRange ? AlertOperator.Equal : AlertOperator.NotEqual;
                    Value = Convert.ToString(continuous.Minimum);
                }
                else if (alert.AlertInRange)
                {
                    Operator = continuous.MinInRange ? AlertOperator.GreaterEqual : AlertOperator.Greater;
                    Value = Convert.ToString(continuous.Minimum);
                    Operator2 = continuous.MaxInRange ? AlertOperator.LessEqual : AlertOperator.Less;
                    Value2 = Convert.ToString(continuous.Maximum);
                }
                else
                {
                    // Alerting outside the range flips each bound: a bound that is in range is
                    // excluded from the alert, so it becomes strict. For example, MinInRange true
                    // with Minimum 2 gives Less "2", and MaxInRange false with Maximum 8 gives
                    // GreaterEqual "8".
                    Operator = continuous.MinInRange ? AlertOperator.Less : AlertOperator.LessEqual;
                    Value = Convert.ToString(continuous.Minimum);
                    Operator2 = continuous.MaxInRange ? AlertOperator.Greater : AlertOperator.GreaterEqual;
                    Value2 = Convert.ToString(continuous.Maximum);
                }
            }
            else if (alert.Range != null)
            {
                // Any other range keeps its own type and is shown as one Equal or NotEqual
                // condition.
                RangeType = alert.Range.Type;
                Operator = alert.AlertInRange ? AlertOperator.Equal : AlertOperator.NotEqual;
                ICVDiscreteRange discrete = alert.Range as ICVDiscreteRange;
                if (discrete != null && discrete.Choices != null)
                {
                    foreach (object choice in discrete.Choices)
                    {
                        if (choice is bool)
                            Value = (bool)choice ? "1" : "0";
                        else
                            Value = Convert.ToString(choice);
                        // Only the first choice is read; bools become "1" or "0", and an empty
                        // list leaves Value empty.
                        break;
                    }
                }
            }
        }

        public GUITempAlert Clone()
        {
            // Every field is a string, enum, bool or Color, so changing a field of the copy leaves
            // the original as it was.
            return (GUITempAlert)this.MemberwiseClone();
        }

        /// <summary>
        /// Equal when every setting is the same.
        /// </summary>
        public override bool Equals(object obj)
        {
            GUITempAlert other = obj as GUITempAlert;
            if (other == null) return false;
            // OriginalName is not compared. Colors are compared by ARGB value, so a named color
            // and the same unnamed value count as equal.
            return Name == other.Name && Description == other.Description && Message == other.Message
                && AttachType == other.AttachType && AttachElement == other.AttachElement && AttachLayer == other.AttachLayer
                && RangeType == other.RangeType && Operator == other.Operator && Value == other.Value
                && Operator2 == other.Operator2 && Value2 == other.Value2 && Color.ToArgb() == other.Color.ToArgb()
                && bColor == other.bColor && bIcon == other.bIcon && IsMediaAlert == other.IsMediaAlert && MediaFile == other.MediaFile;
        }

        public override int GetHashCode()
        {
            // Hashing only the name stays consistent with Equals, since equal objects have the
            // same Name; the fallback covers a Name set to null.
            return (Name ?? "").GetHashCode();
        }
    }
}
