using System;
using System.Web;
using Microsoft.VisualBasic;
using RenmeLix.Utility.Properties;

namespace RenmeLix.Utility
{
    public static class StringMod
    {
        /// <summary>
        /// Returns a string with the last set of numbers in sString increased by 1.
        /// Returns the validated string to the calling procedure.
        /// </summary>
        /// <param name="inString">This is the name we're working with</param>
        /// <returns>Is the new validated name</returns>
        public static string AppendNumber(string inString)
        {
            return AppendNumber(inString, 0);
        }
        /// <summary>
        /// Returns a string with the last set of numbers in sString increased by 1.
        /// Returns the validated string to the calling procedure.
        /// </summary>
        /// <param name="inString">This is the name we're working with</param>
        /// <param name="MaxLength">Maximum string length to be returned.</param>
        /// <returns>Is the new validated name</returns>
        public static string AppendNumber(string inString, int MaxLength)
        {
            // MaxLength of 0 means no length limit; the trailing number is kept whole in every
            // case.
            int lNumStart = 0;
            int lLen = 0;
            string sEndNum = "1";

            inString = inString.Trim(' ');
            lLen = inString.Length;

            // Start at end of string and work towards the front.
            for (lNumStart = lLen; lNumStart >= 1; lNumStart--)
            {
                if (!Information.IsNumeric(inString.Substring(lNumStart - 1, 1)))
                {
                    // Found at least one nonnumeric character, so we know when our number stops.
                    break;
                }
                // Grows the numeric suffix one digit at a time, so "Map12" gives "12" and
                // lNumStart stops at 3, the count of leading non-digit characters.
                sEndNum = inString.Substring(inString.Length - (lLen - lNumStart + 1));
            }

            // A name with no trailing digits keeps the default "1" and gets "2".
            sEndNum = (System.Numerics.BigInteger.Parse(sEndNum) + 1).ToString("D");

            if (MaxLength == 0)
            {
                // Leading zeros in the suffix are lost, so "Map009" becomes "Map10".
                inString = inString.Substring(0, lNumStart) + sEndNum;
            }
            else
            {

                inString = inString.Substring(0, lNumStart);

                // With a limit, the prefix is cut from the right so the new number always fits;
                // "Layer9" with MaxLength 6 gives "Laye10".
                if (MaxLength > inString.Length + sEndNum.Length)
                {
                    inString = inString + sEndNum;
                }
                else
                {
                    inString = inString.Substring(0, MaxLength - sEndNum.Length) + sEndNum;
                }
            }
            return inString;
        } // AppendNumber
        /// <summary>
        /// Surround with single quotes.
        /// </summary>
        /// <param name="inString">String to surround with quotes</param>
        /// <returns>The string with quotes.</returns> 
        public static string Quote1(string inString)
        {
            return "'" + inString + "'";
        }
        /// <summary>
        /// Surround with double quotes.
        /// </summary>
        /// <param name="inString">String to surround in double quotes</param>
        /// <returns>The string with double quotes</returns>
        public static string Quote2(string inString)
        {
            return "\"" + inString + "\"";
        }
        /// <summary>
        /// Removes either the double or single quotes surrounding a string, since the single quotes we allow to be changed.
        /// </summary>
        /// <param name="inString">String to modify.</param>
        /// <returns>Unquoted string.</returns>
        public static string Unquote(string inString)
        {
            // Trims every quote character from both ends, not just one matched pair, and treats
            // single and double quotes alike.
            char[] trimChars = new char[2] { '\'', '"' };
            return inString.Trim(trimChars);
        }
        /// <summary>
        /// Clears the selected string of its alpha characters an returns a string which only contains numeric characters.
        /// This is essentially for removing the comma or any other date formatter that may be being used in another locale.
        /// Doesn't ignore sets which are empty.
        /// </summary>
        /// <param name="str">String to modify.</param>
        /// <returns>Numeric string.</returns>
        public static string ForceNumeric(string str)
        {
            return ForceNumeric(str, false);
        }

        /// <summary>
        /// Walks the text once, collecting integer, fraction and exponent digits and dropping every
        /// other character, then rebuilds the number using the current culture's decimal separator.
        /// </summary>
        public static string ForceNumeric(string str, bool bIgnoreEmpty)
        {
            char c = '\0';
            int i;
            string s, sInt, sDec, sExp;
            bool bInt, bDec, bExp, bNeg, bExpNeg;
            char cDec, cDec2;
            // Two separators are accepted, the one from the resources and the current culture's,
            // so text from either form is read.
            cDec = CVResourceLoader.LoadString("str_decimal")[0];
            // decimal separator based on current CultureInfo
            cDec2 = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator[0];

            s = "";
            sInt = "";
            sDec = "";
            sExp = "";
            bInt = false;
            bDec = false;
            bExp = false;
            bNeg = false;
            bExpNeg = false;

            // bInt stays true until the first digit or separator, so a minus sign only counts as
            // negative when it comes before them.
            bInt = true;
            for (i = 0; i < str.Length; i++)
            {
                c = str[i];
                if (c == cDec)
                {
                    // Only the first separator counts; later ones are skipped, so "1,234.5" can
                    // lose its intended grouping.
                    if (!bDec)
                    {
                        bDec = true;
                        bInt = false;
                    }
                }
                else if (c == cDec2)
                {
                    if (!bDec)
                    {
                        bDec = true;
                        bInt = false;
                    }
                }
                else if (c >= '0' & c <= '9')
                {
                    if (!bExp)
                    {
                        bInt = false;
                        if (bDec)
                        {
                            sDec += c.ToString();
                        }
                        else
                        {
                            sInt += c.ToString();
                        }
                    }
                    else
                    {
                        sExp += c.ToString();
                    }
                }
                else if (c == '-' & bInt)
                {
                    bNeg = true;
                    bInt = false;
                }
                else if (c == 'E' || c == 'e')
                {
                    if (!bExp)
                    {
                        bExp = true;
                        // Only the first E starts the exponent; from then on digits go to sExp.
                        continue;
                    }
                }
                else if (c == '-' & bExp)
                {
                    bExpNeg = true;
                }
            }
            if (bNeg)
            {
                s = "-";
            }

            int expVal = 0;
            // An empty or overflowing exponent is ignored and the digits are joined as if no E
            // were present.
            if (!Int32.TryParse(sExp, out expVal))
                bExp = false;
            if (bExp && expVal != 0)
            {
                // Positive exponent moves the separator right, padding with zeros: "1.5E3" gives
                // "1500" and "1.2345E2" gives "123.45".
                if (!bExpNeg)
                {
                    s += sInt;
                    for (i = 0; i < expVal & i < sDec.Length; i++)
                    {
                        s += sDec[i].ToString();
                    }
                    if (i < sDec.Length)
                    {
                        s += cDec2.ToString();
                        for (; i < sDec.Length; i++)
                        {
                            s += sDec[i].ToString();
                        }
                    }
                    else
                    {
                        while (i < expVal)
                        {
                            s += "0";
                            i++;
                        }
                    }
                }
                else
                {
                    // Negative exponent moves the separator left; "5E-2" gives "0.05".
                    if (sInt.Length <= expVal)
                    {
                        s += "0" + cDec2.ToString();
                        for (i = sInt.Length; i < expVal; i++)
                        {
                            s += "0";
                        }
                        s = s + sInt + sDec;
                    }
                    else
                    {
                        // When sInt is longer than the exponent the separator is put expVal
                        // digits from the right of the integer part.
                        for (i = 0; i < sInt.Length - expVal; i++)
                        {
                            s += sInt[i].ToString();
                        }
                        s += cDec2.ToString();
                        for (; i < sInt.Length; i++)
                        {
                            s += sInt[i].ToString();
                        }
                        s += sDec;
                    }
                }
            }
            else
            {
                s += sInt;
                if (bDec)
                {
                    s += cDec2.ToString();
                    s += sDec;
                }
            }
            // Empty results become "0" unless the caller asked to keep them empty.
            if (s.Length == 0 && !bIgnoreEmpty)
                s = "0";

            return s;

        } // ForceNumeric

        public static string NumberAsUnformattedString(string strVal)
        {
            return NumberAsFormattedString(strVal, System.Globalization.CultureInfo.InvariantCulture);
        }
        public static string NumberAsFormattedString(string strVal)
        {
            return NumberAsFormattedString(strVal, System.Globalization.CultureInfo.CurrentCulture);
        }

        /// <summary>
        /// Strings that do not parse as a double under the current culture are returned unchanged;
        /// parsed ones are cleaned with ForceNumeric and written in the given culture.
        /// </summary>
        public static string NumberAsFormattedString(string strVal, System.Globalization.CultureInfo culture)
        {
            double number;
            if (double.TryParse(strVal, out number))
            {
                double addNumber;
                string cleanValue = ForceNumeric(strVal, true);
                if (!string.IsNullOrEmpty(cleanValue))
                {
                    if (double.TryParse(cleanValue, out addNumber))
                    {
                        number = addNumber;
                    }
                    // If the cleaned text does not parse, the first parse result is written
                    // instead.
                    strVal = number.ToString(culture);
                }

            }
            return strVal;
        }



        /// <summary>
        /// Removes all space characters from the selected string, returns string with no space characters.
        /// </summary>
        /// <param name="str">String to modify.</param>
        /// <returns>String without any space characters in it.</returns>
        public static string RemoveSpaces(string str)
        {
            // Starts as null, so an empty or all-space input returns null rather than an empty
            // string.
            string ret = null;
            int i;
            char c;
            for (i = 0; i < str.Length; i++)
            {
                c = str[i];
                if (c != ' ')
                {
                    ret += c.ToString();
                }
            }
            return ret;
        }  // RemoveSpaces

        public static string ValidateName(string sName)
        {
            return ValidateName(sName, "");
        }
        public static string ValidateName(string sName, bool includeDirectoryChars)
        {
            if (includeDirectoryChars)
                return ValidateName(sName, @"\\\:");

            return ValidateName(sName, "");
        }
        public static string ValidateName(string sName, string additionalPattern)
        {
            // For csIdName - A-Za-z0-9 ~!()_-+'., especially spaces
            // For csComment - A-Za-z0-9 ~!()_-+'.,
            string sPattern;

            // The leading ^ makes this a negated class: every character not listed becomes "_";
            // additionalPattern is added as raw regex class text.
            sPattern = @"^A-Za-z0-9\~\!\(\)_\-\+\'\. \," + additionalPattern;
            sName = System.Text.RegularExpressions.Regex.Replace(sName, "[" + sPattern + "]", "_");

            return sName;
        }

        public static string ToHTML(this string sText)
        {
            sText = HttpUtility.HtmlEncode(sText);
            // Encoding comes first so the inserted tags are not escaped; double spaces keep one
            // real space so lines can still wrap.
            sText = sText.Replace(Environment.NewLine, "<br />").Replace("  ", " &nbsp;");
            // Catches lone line feeds left after CRLF pairs were replaced.
            sText = System.Text.RegularExpressions.Regex.Replace(sText, @"\n", "<br />");
            return sText;
        }

        public static string Capitalize(string sText)
        {
            if (string.IsNullOrEmpty(sText))
                return sText;
            return sText.Substring(0, 1).ToUpper() + sText.Substring(1);
        }

        public static string JavaScriptPath(string inString)
        {
            // escape backslashes and return with double quotes
            return "\"" + inString.Replace(@"\", @"\\") + "\"";

        } // JavaScriptPath



    } // class
} // namespace
