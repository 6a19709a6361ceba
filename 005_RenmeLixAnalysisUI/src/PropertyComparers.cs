/*
 * Provides comparers that read one property from both items through a PropertyDescriptor and order
 * the items by it. The base Compare handles null values and the sort direction, and each subclass
 * compares two non-null values as case-insensitive text, Int64, bool or double.
 */
using System;
using System.Collections;
using System.ComponentModel;

namespace RenmeLix.AnalysisUI
{
    /// <summary>
    /// Orders list items by one property, for BindingListBase.ApplySort. Items whose property is
    /// null come first.
    /// </summary>
    internal abstract class PropertyComparer : IComparer
    {
        private PropertyDescriptor _Property;
        private ListSortDirection _Direction;

        protected PropertyComparer(PropertyDescriptor property, ListSortDirection direction)
        {
            _Property = property;
            _Direction = direction;
        }

        public int Compare(object x, object y)
        {
            object vx = _Property.GetValue(x);
            object vy = _Property.GetValue(y);
            int i;
            // Null values are ordered by presence: null against a value gives 0-1=-1, a value
            // against null gives 1, and two nulls give 0.
            if (vx == null || vy == null)
                i = (vx == null ? 0 : 1) - (vy == null ? 0 : 1);
            else
                i = CompareValues(vx, vy);
            // Descending negates the result, which also moves null values to the end.
            return _Direction == ListSortDirection.Ascending ? i : -i;
        }

        protected abstract int CompareValues(object x, object y);
    }

    /// <summary>
    /// Compares the text of the values, ignoring case.
    /// </summary>
    internal class StringPropertyComparer : PropertyComparer
    {
        public StringPropertyComparer(PropertyDescriptor property, ListSortDirection direction) : base(property, direction) { }
        protected override int CompareValues(object x, object y)
        {
            // Both values are compared as their ToString text, with current-culture rules and
            // ignoring case.
            return string.Compare(x.ToString(), y.ToString(), StringComparison.CurrentCultureIgnoreCase);
        }
    }

    internal class IntegerPropertyComparer : PropertyComparer
    {
        public IntegerPropertyComparer(PropertyDescriptor property, ListSortDirection direction) : base(property, direction) { }
        protected override int CompareValues(object x, object y)
        {
            // Values go through Convert.ToInt64, which rounds fractional numbers and throws for
            // values that cannot be converted.
            return Convert.ToInt64(x).CompareTo(Convert.ToInt64(y));
        }
    }

    internal class BooleanPropertyComparer : PropertyComparer
    {
        public BooleanPropertyComparer(PropertyDescriptor property, ListSortDirection direction) : base(property, direction) { }
        protected override int CompareValues(object x, object y)
        {
            // The unboxing cast needs both values to be bool; false orders before true.
            return ((bool)x).CompareTo((bool)y);
        }
    }

    internal class DoublePropertyComparer : PropertyComparer
    {
        public DoublePropertyComparer(PropertyDescriptor property, ListSortDirection direction) : base(property, direction) { }
        protected override int CompareValues(object x, object y)
        {
            return Convert.ToDouble(x).CompareTo(Convert.ToDouble(y));
        }
    }
}
