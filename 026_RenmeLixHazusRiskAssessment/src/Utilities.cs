/*
 * General helpers for the export tool. A list type refuses duplicates, and two list helpers
 * intersect or compare lists. A helper turns a list of values into a comma-separated, optionally
 * single-quoted fragment for a query. Dictionary keys can be filtered by their boolean value, and
 * the machine registry can be searched for an installed program by display name. Exceptions can be
 * shown in an error dialog, and doubles rounded to a number of significant figures.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using RenmeLix.BasicUI;
using RenmeLix.Analysis;
using Microsoft.Win32;

namespace RenmeLix.HazusRiskAssessment
{
    /// <summary>
    /// Add hides List.Add rather than overriding it, so calls made through a List&lt;T&gt; or
    /// IList&lt;T&gt; reference skip the duplicate check; Contains uses default equality and scans
    /// linearly.
    /// </summary>
    public class UniqueList<T> : List<T>
    {
        public bool Add(T value)
        {
            if (!this.Contains(value))
            {
                base.Add(value);
                return true;
            }

            return false;
        }

        /// <summary>
        /// Each element of the non-generic collection is cast to T, so an element of another type
        /// throws InvalidCastException after earlier elements have already been added; duplicates
        /// within c are dropped.
        /// </summary>
        public void AddRange(System.Collections.ICollection c)
        {
            foreach (T value in c)
                Add(value);
        }
    }

    public class Utilities
    {
        public static List<T> IntersectLists<T>(IList<T> list1, IList<T> list2)
        {
            if (list1 == null)
                throw new ArgumentNullException("list1");
            if (list2 == null)
                throw new ArgumentNullException("list2");

            // The smaller list is swapped into list1 so the dictionary is built from it; for
            // [1,2,2,3] and [2,3,4] the dictionary gets 2, 3 and 4 and the scan over the other
            // list marks 2 and 3, giving [2,3].
            if (list1.Count > list2.Count)
            {
                IList<T> itmp = list2;
                list2 = list1;
                list1 = itmp;
            }

            // Keys are unique, so each common element appears once in the result; a null element
            // in the smaller list makes the dictionary throw ArgumentNullException.
            Dictionary<T, bool> dctIntersections = new Dictionary<T, bool>();

            foreach (T element in list1)
            {
                if (!dctIntersections.ContainsKey(element))
                    dctIntersections.Add(element, false);
            }

            foreach (T element in list2)
            {
                if (dctIntersections.ContainsKey(element))
                    dctIntersections[element] = true;
            }

            List<T> lstIntersections = new List<T>();

            foreach (T element in dctIntersections.Keys)
            {
                if (dctIntersections[element])
                    lstIntersections.Add(element);
            }

            return lstIntersections;
        }

        /// <summary>
        /// Lists are equal only when they have the same count and the comparer finds every pair at
        /// the same index equal, so order matters: [1,2] and [2,1] differ; two null lists are
        /// equal, and a null comparer fails only once both lists are non-empty.
        /// </summary>
        public static bool IsEqual<T>(IList<T> sourceList, IList<T> targetList, System.Collections.Generic.IComparer<T> comparer) where T : System.IComparable<T>
        {

            if ((sourceList == null && targetList != null) || (sourceList != null && targetList == null))
                return false;

            if (sourceList == null && targetList == null)
                return true;

            if (sourceList.Count != targetList.Count)
                return false;

            int indx;
            bool elementsDifferent = false;

            for (indx = 0; indx < sourceList.Count; indx++)
            {
                if (comparer.Compare(sourceList[indx], targetList[indx]) != 0) {
                    elementsDifferent = true;
                    break;
                }
            }

            if (elementsDifferent || (indx != sourceList.Count))
                return false;

            return true;
        }

        /// <summary>
        /// Example: names ["a", "O'Neil"] with isString true give "'a', 'O''Neil'"; with isString
        /// false the values are joined unquoted and unescaped, as in "1, 2"; a null element throws
        /// on ToString.
        /// </summary>
        public static string CreateQueryList(System.Collections.ArrayList names, bool isString)
        {
            if (names == null || names.Count == 0)
                return "";

            string flg = "";
            if (isString)
                flg = "'";

            string retList = flg + QuoteValue(names[0].ToString(), isString) + flg;
            for (int i=1; i < names.Count; i++)
                retList = retList + ", " + flg + QuoteValue(names[i].ToString(), isString) + flg;

            return retList;
        }

        private static string QuoteValue(string value, bool isString)
        {
            if (isString && value != null)
                return value.Replace("'", "''");
            return value;
        }

        /// <summary>
        /// A null dictionary yields an empty list rather than an exception.
        /// </summary>
        public static List<string> GetKeysByValue(Dictionary<string, bool> dict, bool searchValue)
        {
            List<string> retList = new List<string>();
            if (dict == null)
                return retList;

            foreach (string key in dict.Keys)
                if (dict[key] == searchValue)
                    retList.Add(key);

            return retList;
        }

        /// <summary>
        /// Searches the HKLM subkey uninstallKey for any child whose DisplayName contains
        /// searchName, ignoring case, and stops at the first match; a missing key gives false, and
        /// a subkey that throws while being read is skipped.
        /// </summary>
        public static bool IsProgramInstalled(string uninstallKey, string searchName)
        {
            string displayName;
            bool retValue = false;

            try
            {
                using (RegistryKey key = Registry.LocalMachine.OpenSubKey(uninstallKey))
                {
                    if (key != null)
                    {
                        foreach (string subKeyName in key.GetSubKeyNames())
                        {
                            using (RegistryKey subkey = key.OpenSubKey(subKeyName))
                            {
                                try
                                {
                                    displayName = subkey.GetValue("DisplayName") as string;
                                    if (!string.IsNullOrEmpty(displayName) && displayName.ToLower().Contains(searchName.ToLower()))
                                    {
                                        retValue = true;
                                        subkey.Close();
                                        break;
                                    }
                                }
                                catch { }
                                subkey.Close();
                            }
                        }
                        key.Close();
                    }
                }
            }
            catch { }
            return retValue;
        }

        public static void ShowError(Exception ex)
        {
            ShowError(ex, "Hazus Risk Assessment Error");
        }
        public static void ShowError(Exception ex, string Title)
        {
            // The exception message is the dialog's main text and the full ex.ToString() is passed
            // as its detail text.
            RenmeLix.BasicUI.MessageBox.Show(null,
                ex.Message,
                Title,
                System.Windows.Forms.MessageBoxButtons.OK,
                System.Windows.Forms.MessageBoxIcon.Error,
                System.Windows.Forms.MessageBoxDefaultButton.Button1,
                ex.ToString(), 400, true);
        }
    }

    public class CVMath
    {
        /// <summary>
        /// vm is the smallest power of ten not below |val|, so val/vm has magnitude in (0.1, 1] and
        /// rounding it to numSigFigs decimals keeps that many significant figures: 1234.5 with 2
        /// gives vm 10000, 0.12345 rounds to 0.12, result 1200.
        /// </summary>
        public static double RoundToSigFigs(double val, int numSigFigs)
        {
            if (val == 0)
                return 0;
            double vm = Math.Pow(10, Math.Ceiling(Math.Log10(Math.Abs(val))));
            // The final multiplication is done in floating point, so the result can differ from
            // the exact decimal in its last bits.
            return (Math.Round((val/vm), numSigFigs, MidpointRounding.AwayFromZero) * vm);
        }
    }
}
