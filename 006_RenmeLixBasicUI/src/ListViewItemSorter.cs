using System;
using System.Collections;
using System.Windows.Forms;

namespace RenmeLix.BasicUI
{
    /// <summary>
    /// Handles sorting a list view by clicking on the header.
    /// Klugges with subitems as list view items apparently can't dynamically rearrange
    /// subitems the same as the items themselves in the list items.
    /// </summary>
    public class ListViewItemSorter : IComparer
    {
        /// <summary>
        /// A column index that is out of range for either item makes the sort use the items' own
        /// Text instead.
        /// </summary>
        int _iSubItem = 0;
        bool _bAscending = false;

        public ListViewItemSorter(int iSubItem, bool bAscending)
        {
            _iSubItem = iSubItem;
            _bAscending = bAscending;
        }

        public bool Ascending
        {
            get { return _bAscending; }
            set { _bAscending = value; }
        }

        public int SubItem
        {
            get { return _iSubItem; }
            set { _iSubItem = value; }
        }

        public int Compare(object x, object y)
        {
            ListViewItem lvi1 = null;
            ListViewItem lvi2 = null;

            lvi1 = (ListViewItem)x;
            lvi2 = (ListViewItem)y;
            bool bIsNumeric = false;
            double dbl1 = -1, dbl2 = -1;

            // Magic happens here, because I'm sorting by an encapsulated structure,
            // I must have a special case to sort by index he primary item.
            string sTxt1, sTxt2;
            // Both items' subitem counts are checked, so either item may have fewer subitems.
            if (_iSubItem >= 0 && _iSubItem < lvi1.SubItems.Count && _iSubItem < lvi2.SubItems.Count)
            {
                sTxt1 = lvi1.SubItems[_iSubItem].Text;
                sTxt2 = lvi2.SubItems[_iSubItem].Text;
            }
            else
            {
                sTxt1 = lvi1.Text;
                sTxt2 = lvi2.Text;
            }
            // Numeric order is used only when both texts parse, so "10" sorts after "9"; a number
            // beside plain text falls back to string order, where "10" comes before "9".
            if(double.TryParse(sTxt1, out dbl1) && double.TryParse(sTxt2, out dbl2))
            {
                bIsNumeric = true;
            }

            if (_bAscending)
            {
                if (bIsNumeric)
                {
                    return dbl1.CompareTo(dbl2);
                }
                else
                {
                    return sTxt1.CompareTo(sTxt2);
                }
            }
            else
            {
                if (bIsNumeric)
                {
                    // Negating the result reverses the order; CompareTo returns values well inside
                    // int range, so negating cannot overflow.
                    return (-dbl1.CompareTo(dbl2));
                }
                else
                {
                    return (-sTxt1.CompareTo(sTxt2));
                }
            }
        }
    }
}
