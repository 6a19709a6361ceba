// Stand-in for the WinForms chart control (System.Windows.Forms.DataVisualization.Charting): the element base
// classes and the collections of a chart (areas, series, legends, titles, annotations, images, ...).
using System;
using System.Collections.ObjectModel;

namespace System.Windows.Forms.DataVisualization.Charting
{
    /// <summary>Base of every chart element: holds the caller's tag.</summary>
    public abstract class ChartElement
    {
        public object Tag { get; set; }
    }

    /// <summary>A chart element with a name, by which the collections find it.</summary>
    public abstract class ChartNamedElement : ChartElement
    {
        public virtual string Name { get; set; }
    }

    /// <summary>A list of chart elements; a change redraws the chart that owns it.</summary>
    public class ChartElementCollection<T> : Collection<T>
    {
        internal Chart Owner { get; set; }

        protected override void InsertItem(int index, T item) { base.InsertItem(index, item); Changed(item); }
        protected override void SetItem(int index, T item) { base.SetItem(index, item); Changed(item); }
        protected override void RemoveItem(int index) { base.RemoveItem(index); Changed(default(T)); }
        protected override void ClearItems() { base.ClearItems(); Changed(default(T)); }

        internal virtual void Changed(T item)
        {
            if (Owner != null && Owner.IsHandleCreated)
                Owner.Invalidate();
        }
    }

    /// <summary>A list of named chart elements. An element added without a name is given one (prefix + number).</summary>
    public class ChartNamedElementCollection<T> : ChartElementCollection<T> where T : ChartNamedElement
    {
        private readonly string _prefix;

        internal ChartNamedElementCollection(string prefix) { _prefix = prefix; }

        public T this[string name]
        {
            get
            {
                T element = FindByName(name);
                if (element == null)
                    throw new ArgumentException("A chart element with the name '" + name + "' could not be found in the " + typeof(T).Name + " collection.");
                return element;
            }
        }

        public virtual T FindByName(string name)
        {
            foreach (T element in this)
                if (element != null && element.Name == name)
                    return element;
            return null;
        }

        /// <summary>
        /// Unlike the library, which throws an ArgumentException when an added element's name is
        /// already used in the collection, this stub accepts the duplicate, and FindByName then
        /// returns the first element with that name.
        /// </summary>
        protected override void InsertItem(int index, T item)
        {
            if (item != null && string.IsNullOrEmpty(item.Name))
            {
                int i = Count + 1;
                while (FindByName(_prefix + i) != null) i++;
                item.Name = _prefix + i;
            }
            base.InsertItem(index, item);
        }
    }

    public class ChartAreaCollection : ChartNamedElementCollection<ChartArea>
    {
        internal ChartAreaCollection() : base("ChartArea") { }

        internal override void Changed(ChartArea item)
        {
            if (item != null) item.Owner = Owner;
            base.Changed(item);
        }
    }

    public class SeriesCollection : ChartNamedElementCollection<Series>
    {
        internal SeriesCollection() : base("Series") { }

        internal override void Changed(Series item)
        {
            if (item != null) item.Owner = Owner;
            base.Changed(item);
        }
    }

    public class LegendCollection : ChartNamedElementCollection<Legend>
    {
        internal LegendCollection() : base("Legend") { }
    }

    public class TitleCollection : ChartNamedElementCollection<Title>
    {
        internal TitleCollection() : base("Title") { }

        /// <summary>Adds a title named <paramref name="name"/>, showing the name as its text until the text is set.</summary>
        public Title Add(string name)
        {
            Title title = new Title();
            title.Name = name;
            title.Text = name;
            Add(title);
            return title;
        }
    }

    public class AnnotationCollection : ChartNamedElementCollection<Annotation>
    {
        internal AnnotationCollection() : base("Annotation") { }

        internal override void Changed(Annotation item)
        {
            if (item != null) item.Collection = this;
            base.Changed(item);
        }
    }

    public class NamedImagesCollection : ChartNamedElementCollection<NamedImage>
    {
        internal NamedImagesCollection() : base("NamedImage") { }
    }

    public class LegendItemsCollection : ChartElementCollection<LegendItem>
    {
    }

    public class StripLinesCollection : ChartElementCollection<StripLine>
    {
    }

    public class CustomLabelsCollection : ChartElementCollection<CustomLabel>
    {
        public CustomLabel Add(double fromPosition, double toPosition, string text)
        {
            return Add(fromPosition, toPosition, text, 0, LabelMarkStyle.None);
        }

        public CustomLabel Add(double fromPosition, double toPosition, string text, int rowIndex, LabelMarkStyle markStyle)
        {
            CustomLabel label = new CustomLabel(fromPosition, toPosition, text, rowIndex, markStyle);
            Add(label);
            return label;
        }
    }
}
