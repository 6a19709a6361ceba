/*
 * Supplies default unit and measurement settings for the build-out wizard, plus a separate set of
 * static string helpers. GetDefaultValue maps a setting key to a system default. For the
 * footprint, separation and setback unit keys, it passes that default through GetMatchingOption,
 * so the returned text takes the spelling of an entry in the allowable option list. The unit and
 * size fields are static, so every wizard instance shares them. StringMod stands apart: it
 * increments trailing numbers, adds or strips quotes, filters text down to a number, and rewrites
 * names to a limited character set.
 */
using System;
using System.Windows.Forms;

using Microsoft.VisualBasic;

using RenmeLix.BasicUI;
using RenmeLix.Analysis;
using RenmeLix.BuildOut.Properties;

using ESRI.ArcGIS;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geometry;
using RenmeLix.ProgressMonitor;

namespace RenmeLix.BuildOut 
{
	public partial class BuildoutWizard : System.Windows.Forms.Form, IBuildOutPropertiesPage
	{
        private static ICVUnit _systemOutputFAUnit = CVUnits.Instance["sq foot"];
        private static ICVUnit _systemMinLotUnit = CVUnits.Instance["acre"];
        private static double _systemMinLotSize = 0;
        private static string _systemResDensityUnit = "DU per acre";
        /// <summary>
        /// The working unit and size fields start as copies of the system defaults; GetDefaultValue
        /// reads only the _system fields, so reassigning these leaves its results unchanged.
        /// </summary>
        private static ICVUnit _outputFAUnit = _systemOutputFAUnit;
        private static ICVUnit _minLotUnit = _systemMinLotUnit;
        private static double _minLotSize = _systemMinLotSize;

        private static string[] _areaUnitMenuOptions = { "acres", "hectares", "sq. feet", "sq. meters", "sq. kilometers" };
        private static string[] _linearUnitMenuOptions = { "feet", "meters" };
        private static ICVUnit[] _minLotUnitsOptions = { CVUnits.Instance["sq feet"], CVUnits.Instance["sq yards"], CVUnits.Instance["sq meters"], CVUnits.Instance["acres"], CVUnits.Instance["hectares"] };
        private static ICVUnit[] _faUnitOptions = { CVUnits.Instance["sq feet"], CVUnits.Instance["sq yards"], CVUnits.Instance["sq meters"] };

        private delegate void UnitCallbackDelegate(string sUnit);

        /// <summary>
        /// Get the value of a parameter that can be a system default or a property.
        /// </summary>
        /// <param name="key">key for setting in the AnalysisProperies</param>
        /// <returns></returns>
        public static string GetDefaultValue(string key)
        {
            // Any key not listed falls through to the default branch and yields an empty string
            // rather than throwing.
            switch (key)
            {
                case "BldgFootprintUnits":
                    {
                        string systemDefault = LandUseParameter.SystemBuildingFootprintUnits.ToString();
                        // The "as" cast gives null when the lookup returns anything other than a
                        // string array, and then the unmatched system default text is returned as
                        // is.
                        string[] allowableValues = GetAllowableValues(key) as string[];
                        if (allowableValues != null)
                            return BuildoutWizard.GetMatchingOption(systemDefault, allowableValues);
                        else
                            return systemDefault;
                    }
                case "MinSeparationDistUnits":
                    {
                        string systemDefault = LandUseParameter.SystemMinimumSeparationUnits.ToString();
                        string[] allowableValues = GetAllowableValues(key) as string[];
                        if (allowableValues != null)
                            return BuildoutWizard.GetMatchingOption(systemDefault, allowableValues);
                        else
                            return systemDefault;
                    }
                case "SetbackUnits":
                    {
                        string systemDefault = LandUseParameter.SystemRoadSetbackUnits.ToString();
                        string[] allowableValues = GetAllowableValues(key) as string[];
                        if (allowableValues != null)
                            return BuildoutWizard.GetMatchingOption(systemDefault, allowableValues);
                        else
                            return systemDefault;
                    }
				// These keys return the stored value's ToString directly, with no matching against
				// an option list.
				case "MinLotSizeUnits":
                    return _systemMinLotUnit.ToString();
                case "FloorAreaUnits":
                    return _systemOutputFAUnit.ToString();
                case "MinLotSize":
                    return _systemMinLotSize.ToString();
                case "MinSeparationDist":
                    return LandUseParameter.SystemMinimumSeparation.ToString();
                case "Setback":
                    return LandUseParameter.SystemRoadSetback.ToString();
                case "ResidentialDensityUnits":
                    return LandUseParameter.SystemResidentialMeasurement;
                default:
                    return "";
            }
        }

        /// <summary>
        /// If possible, find an allowable value option that matches the target string transform of punctuation, case and/or whitespace.
        /// </summary>
        /// <param name="target"></param>
        /// <param name="options"></param>
        /// <returns>the matched item of allowed values, or (if no match found) the initial target string.</returns>
        private static string GetMatchingOption(string target, string[] options)
        {
            // Periods are stripped from both sides and case is ignored, so a target "sq feet"
            // matches the option "sq. feet" and that option's spelling is returned; spaces still
            // count.
            string kludge = target.Replace(".", "");
            // The first matching option in array order wins; with no match, the original target
            // comes back unchanged.
            foreach (string option in options)
            {
                if (string.Compare(option.Replace(".", ""), kludge, true) == 0)
                    return option;
            }
            return target;
        }
    }

    #region String Modification Methods

    public class StringMod
    {
        public static string AppendNumber(string inString)
        {
            return AppendNumber(inString, 0);
        }

        public static string AppendNumber(string inString, int MaxLength)
        {
            // Only spaces are trimmed, not tabs or other whitespace.
            int n = 0;
            int slen = 0;
            // With no trailing digits, iStr stays "1" and is incremented, so "Parcel" becomes
            // "Parcel2" and an empty string becomes "2".
            string iStr = "1";
            inString = inString.Trim(' ');
            slen = inString.Length;
            n = slen;
            // Walks back from the end while characters are numeric, leaving iStr as the trailing
            // digit run and n as the length of the text before it. For "Parcel12", iStr becomes
            // "2" then "12", n stops at 6, and the result is "Parcel13".
            while (n >= 1)
            {
                if (Information.IsNumeric(inString.Substring(n - 1, 1)) == false)
                    break;

                iStr = inString.Substring((inString.Length - (slen - n + 1)));
                n -= 1;
            }
            // BigInteger keeps long digit runs from overflowing. Format "D" drops leading zeros,
            // so "File007" becomes "File8".
            iStr = (System.Numerics.BigInteger.Parse(iStr) + 1).ToString("D");
            // A MaxLength of 0 means no length limit.
            if (MaxLength == 0)
            {
                inString = inString.Substring(0, n) + iStr;
            }
            else
            {
                inString = inString.Substring(0, n);
                // When the prefix plus number would reach or pass MaxLength, the prefix is cut so
                // the total is exactly MaxLength. "Parcel99" with MaxLength 8 gives "Parce100". A
                // number longer than MaxLength makes Substring throw.
                if (MaxLength > (inString.Length + iStr.Length))
                {
                    inString += iStr;
                }
                else
                {
                    inString = inString.Substring(0, MaxLength - iStr.Length) + iStr;
                }
            }
            return inString;
        }

        public static string Quote1(string inString)
        {
            return "'" + inString + "'";
        }

        public static string Quote2(string inString)
        {
            return "\"" + inString + "\"";
        }

        public static string Unquote(string inString)
        {
            char[] quotes = { '\'', '\"' };
            // Trim removes every leading and trailing quote of either kind, not just one matching
            // pair, and leaves inner quotes alone.
            return inString.Trim(quotes);
        }

        //======================================================================
        // Method:    ForceNumeric
        // Purpose:   Filter out non-numeric characters from a string.
        //            Allow only one decimal symbol.
        //======================================================================

        public static string ForceNumeric(string str)
        {
            return ForceNumeric(str, false);
        }

        public static string ForceNumeric(string str, bool bIgnoreEmpty)
        {
            char c = '\0';
            int i = 0;
            bool bOkay = false;
            bool bDec = false;
            // The decimal separator comes from the current culture, so a comma or a period is kept
            // depending on the user's locale settings.
            char cDecSep = Application.CurrentCulture.NumberFormat.NumberDecimalSeparator[0];
            string tempString = "";

            // bOkay is true only until the first kept character, so a minus is kept only ahead of
            // any digit or separator. For example, "a-5" gives "-5", and the minus in "5-3" is
            // dropped.
            bOkay = true;
            for (i = 0; i < str.Length; i++)
            {
                c = str[i];
                //compare to the decimal separator char
                if (c == cDecSep)
                {
                    // Only the first decimal separator is kept and later ones are discarded. Under
                    // a period separator, "-1.2.3a" becomes "-1.23".
                    if (bDec == false)
                    {
                        bDec = true;
                        bOkay = false;
                        tempString += c;
                    }
                }
                else if (c >= '0' & c <= '9')
                {
                    bOkay = false;
                    tempString += c;
                }
                else if (c == '-' & bOkay)
                {
                    bOkay = false;
                    tempString += c;
                }

            }
            // Input with nothing usable becomes "0" unless bIgnoreEmpty asks for the empty result.
            if (tempString.Length == 0 && !bIgnoreEmpty) tempString = "0";
            return tempString;

        }

        //======================================================================
        // Method:    RemoveSpaces
        // Purpose:   Remove the spaces from the string.
        //======================================================================
        public static string RemoveSpaces(string str)
        {
            return str.Replace(" ", "");
        }

        //======================================================================
        // Method:    ValidateName
        // Purpose:   Remove or replace illegal GDB name characters
        //======================================================================
        public static string ValidateName(string sName)
        {
            // Each disallowed character is replaced one for one with an underscore, so the length
            // is unchanged. "a/b#c" becomes "a_b_c".
            sName = System.Text.RegularExpressions.Regex.Replace(sName, @"[^A-Za-z0-9\~\!\(\)_\-\+\'\. ]", "_");
            return sName;
        }

        public static string ToHTML(string text)
        {
            // Forwards to the StringMod class in RenmeLix.Utility, which has the same name.
            return RenmeLix.Utility.StringMod.ToHTML(text);
        }
    }
    #endregion
}
