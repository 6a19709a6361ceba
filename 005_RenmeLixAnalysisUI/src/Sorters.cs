using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using RenmeLix.Analysis;

namespace RenmeLix.AnalysisUI
{
    /// <summary>
    /// Orders analysis components by name, ignoring case.
    /// </summary>
    public class CVElementSorter : IComparer
    {
        public int Compare(object x, object y)
        {
            return string.Compare(((ICVAnalysisComponent)x).Name, ((ICVAnalysisComponent)y).Name, StringComparison.CurrentCultureIgnoreCase);
        }
    }

    /// <summary>
    /// Orders layers by name, ignoring case; layers named in the given list (the data layers of the
    /// map) come before the others.
    /// </summary>
    public class CVLayerSorter : IComparer
    {
        private ArrayList _FirstNames;

        public CVLayerSorter()
            : this(null)
        {
        }

        public CVLayerSorter(ArrayList firstNames)
        {
            _FirstNames = firstNames ?? new ArrayList();
        }

        public int Compare(object x, object y)
        {
            string sx = ((ICVAnalysisComponent)x).Name;
            string sy = ((ICVAnalysisComponent)y).Name;
            bool bx = _FirstNames.Contains(sx);
            bool by = _FirstNames.Contains(sy);
            if (bx != by) return bx ? -1 : 1;
            return string.Compare(sx, sy, StringComparison.CurrentCultureIgnoreCase);
        }
    }

    /// <summary>
    /// Orders formula functions by their operator name, ignoring case.
    /// </summary>
    public class FunctionComparer : IComparer
    {
        public int Compare(object x, object y)
        {
            return string.Compare(((ICVFormula)x).OperatorName, ((ICVFormula)y).OperatorName, StringComparison.CurrentCultureIgnoreCase);
        }
    }

    /// <summary>
    /// An attribute in a combo box, shown as "layer : attribute".
    /// </summary>
    public class CVAttributeComboItem
    {
        public ICVAttribute Attribute;

        public CVAttributeComboItem(ICVAttribute attr)
        {
            Attribute = attr;
        }

        public override string ToString()
        {
            return Attribute.Layer.Name + " : " + Attribute.Name;
        }

        /// <summary>
        /// Two items are equal when they carry the same attribute.
        /// </summary>
        public override bool Equals(object obj)
        {
            CVAttributeComboItem other = obj as CVAttributeComboItem;
            return other != null && other.Attribute == Attribute;
        }

        public override int GetHashCode()
        {
            return Attribute == null ? 0 : Attribute.GetHashCode();
        }
    }

    /// <summary>
    /// Orders attribute combo items by their text, ignoring case.
    /// </summary>
    public class AttributeComboItemComparer : IComparer
    {
        public int Compare(object x, object y)
        {
            return string.Compare(x.ToString(), y.ToString(), StringComparison.CurrentCultureIgnoreCase);
        }
    }

    /// <summary>
    /// The place of a formula error in the editor's text, kept in step with the edits.
    /// </summary>
    public class CVEditorIndicator
    {
        private int _Start;
        private int _Length;

        public CVEditorIndicator(int start, int length)
        {
            _Start = start;
            _Length = length;
        }

        public int Start
        {
            get { return _Start; }
        }

        public int Length
        {
            get { return _Length; }
        }

        public int EndOffset
        {
            get { return _Start + _Length; }
        }

        /// <summary>
        /// Moves the marker for an edit at startOffset that deleted the text up to deletionEnd and
        /// inserted text up to insertionEnd (-1 when nothing was deleted or inserted). An edit that
        /// deletes part of the marked text makes the length negative: the marker is lost.
        /// </summary>
        public void Adjust(int startOffset, int deletionEnd, int insertionEnd)
        {
            int deleted = deletionEnd >= 0 ? deletionEnd - startOffset : 0;
            int inserted = insertionEnd >= 0 ? insertionEnd - startOffset : 0;
            int end = _Start + _Length;

            if (startOffset >= end)
                return;
            if (deleted > 0 && startOffset + deleted > _Start)
            {
                _Length = -1;
                return;
            }
            if (startOffset <= _Start)
                _Start += inserted - deleted;
            else
                _Length += inserted;
        }
    }

    /// <summary>
    /// A binding list that sorts by any property of its items (for a DataGridView's column
    /// headers) and finds an item by a property value.
    /// </summary>
    public class SortableSearchableList<T> : BindingList<T>
    {
        private bool _bSorted = false;
        private PropertyDescriptor _SortProperty = null;
        private ListSortDirection _SortDirection = ListSortDirection.Ascending;

        public SortableSearchableList()
            : base()
        {
        }

        public SortableSearchableList(IEnumerable<T> items)
            : base(new List<T>(items))
        {
        }

        public void AddRange(IEnumerable<T> items)
        {
            foreach (T item in items) Add(item);
        }

        protected override bool SupportsSortingCore
        {
            get { return true; }
        }

        protected override bool SupportsSearchingCore
        {
            get { return true; }
        }

        protected override bool IsSortedCore
        {
            get { return _bSorted; }
        }

        protected override PropertyDescriptor SortPropertyCore
        {
            get { return _SortProperty; }
        }

        protected override ListSortDirection SortDirectionCore
        {
            get { return _SortDirection; }
        }

        protected override void ApplySortCore(PropertyDescriptor prop, ListSortDirection direction)
        {
            List<T> items = this.Items as List<T>;
            if (items == null) return;
            Comparison<T> compare = delegate(T a, T b)
            {
                object va = prop.GetValue(a);
                object vb = prop.GetValue(b);
                int i;
                if (va == null || vb == null)
                    i = (va == null ? 0 : 1) - (vb == null ? 0 : 1);
                else if (va is IComparable)
                    i = ((IComparable)va).CompareTo(vb);
                else
                    i = string.Compare(va.ToString(), vb.ToString(), StringComparison.CurrentCulture);
                return direction == ListSortDirection.Ascending ? i : -i;
            };
            items.Sort(compare);
            _SortProperty = prop;
            _SortDirection = direction;
            _bSorted = true;
            OnListChanged(new ListChangedEventArgs(ListChangedType.Reset, -1));
        }

        protected override void RemoveSortCore()
        {
            _bSorted = false;
            _SortProperty = null;
        }

        protected override int FindCore(PropertyDescriptor prop, object key)
        {
            for (int i = 0; i < Count; i++)
            {
                if (object.Equals(prop.GetValue(this[i]), key)) return i;
            }
            return -1;
        }
    }

    /// <summary>
    /// The data of a drag from the analysis tree: the kind of component and its name (and its
    /// layer for an attribute).
    /// </summary>
    public class CVDragObject
    {
        private ICVAnalysis _Analysis;
        private ecv_DragObjectType _ObjectType;
        private string _ObjectName;
        private string _LayerName;

        public CVDragObject(ICVAnalysis analysis, ecv_DragObjectType objectType, string sObjectName)
            : this(analysis, objectType, sObjectName, null)
        {
        }

        public CVDragObject(ICVAnalysis analysis, ecv_DragObjectType objectType, string sObjectName, string sLayerName)
        {
            _Analysis = analysis;
            _ObjectType = objectType;
            _ObjectName = sObjectName;
            _LayerName = sLayerName;
        }

        public ecv_DragObjectType ObjectType
        {
            get { return _ObjectType; }
        }

        public string ObjectName
        {
            get { return _ObjectName; }
        }

        public string LayerName
        {
            get { return _LayerName; }
        }

        /// <summary>
        /// The component dragged, looked up by name in the analysis.
        /// </summary>
        public object GetObject()
        {
            switch (_ObjectType)
            {
                case ecv_DragObjectType.Assumption:
                    return _Analysis.Assumptions[_ObjectName];
                case ecv_DragObjectType.Attribute:
                    return _Analysis.Layers[_LayerName].Attributes[_ObjectName];
                case ecv_DragObjectType.Indicator:
                    return _Analysis.Indicators[_ObjectName];
                case ecv_DragObjectType.Chart:
                    return _Analysis.Charts[_ObjectName];
                case ecv_DragObjectType.Scenario:
                    return _Analysis.Scenarios[_ObjectName];
            }
            return null;
        }
    }
}
