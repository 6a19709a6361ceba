/*
 * Provides a base filter dialog for choosing which analysis components a window shows. It is made
 * of a category checklist, assumption and attribute drop-downs that each start with an "all"
 * entry, an optional indicator drop-down, and a checklist of components. Subclasses supply
 * AllComponents and may add to Passes. FillComponents rebuilds the checklist from those two on
 * Load, and again whenever a filter changes while the form is visible, carrying the check states
 * over. Callers set the filters and the checked list before showing the form and read them back
 * after OK.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.Utility;

namespace RenmeLix.AnalysisUI
{
    /// <summary>
    /// Picks the components a window shows: the list offers the components of the chosen
    /// categories that are linked to the chosen assumption, attribute (and, for charts, indicator);
    /// the checked ones are shown. The filters chosen are handed back with the list.
    /// </summary>
    public abstract class OrganizeComponents : Form
    {
        protected ICVAnalysis _Analysis;
        private CheckedListBox lstCategories;
        private ComboBox cboAssumption;
        private ComboBox cboAttribute;
        protected ComboBox cboIndicator;
        private CheckedListBox lstComponents;
        /// <summary>
        /// Holds the components behind lstComponents' items at the same indexes, since the list
        /// itself shows only names.
        /// </summary>
        private ArrayList _Shown = new ArrayList();
        /// <summary>
        /// While true, check changes on the category list do not refill the component list.
        /// </summary>
        private bool _bHoldFilter = false;

        protected OrganizeComponents(ICVAnalysis analysis, string sTitleKey, bool bIndicatorFilter)
        {
            _Analysis = analysis;
            DialogLayout layout = new DialogLayout(this, CVResourceLoader.LoadString(sTitleKey), 380);
            lstCategories = layout.Add(CVResourceLoader.LoadString("lbl_categories"), new CheckedListBox());
            lstCategories.Height = 70;
            lstCategories.CheckOnClick = true;
            foreach (string sName in analysis.Categories.CategoryNames) lstCategories.Items.Add(sName);
            lstCategories.ItemCheck += new ItemCheckEventHandler(lstCategories_ItemCheck);
            cboAssumption = layout.Add(CVResourceLoader.LoadString("lbl_assumption"), Names(analysis.Assumptions));
            // Index 0 of the attribute combo is the "all" entry; the attributes of each layer
            // follow as combo items.
            cboAttribute = layout.Add(CVResourceLoader.LoadString("lbl_attribute"), DialogLayout.DropDown(CVResourceLoader.LoadString("str_all")));
            foreach (ICVLayer layer in analysis.Layers)
            {
                foreach (ICVAttribute attribute in layer.Attributes) cboAttribute.Items.Add(new CVAttributeComboItem(attribute));
            }
            if (bIndicatorFilter)
                cboIndicator = layout.Add(CVResourceLoader.LoadString("lbl_indicator"), Names(analysis.Indicators));
            lstComponents = layout.Add("", new CheckedListBox());
            lstComponents.Height = 180;
            lstComponents.CheckOnClick = true;
            cboAssumption.SelectedIndexChanged += new EventHandler(Filter_Changed);
            cboAttribute.SelectedIndexChanged += new EventHandler(Filter_Changed);
            if (cboIndicator != null) cboIndicator.SelectedIndexChanged += new EventHandler(Filter_Changed);
            // OK closes the form through its DialogResult, with no check of what is chosen.
            layout.OK.DialogResult = DialogResult.OK;
            layout.Done();
            // The first fill waits for Load, so the filters and check states set by the caller are
            // all in place when it runs.
            this.Load += new EventHandler(OrganizeComponents_Load);
        }

        private static ComboBox Names(ICollection components)
        {
            ComboBox combo = DialogLayout.DropDown(CVResourceLoader.LoadString("str_all"));
            foreach (ICVAnalysisComponent component in components) combo.Items.Add(component.Name);
            return combo;
        }

        /// <summary>
        /// All the components that could be shown.
        /// </summary>
        protected abstract ICollection AllComponents { get; }

        public ICVAssumption Assumption
        {
            // Index 0 is "all" and gives null; any other entry is looked up by its shown name.
            get { return cboAssumption.SelectedIndex > 0 ? _Analysis.Assumptions[cboAssumption.Text] : null; }
            set { Select(cboAssumption, value == null ? null : value.Name); }
        }

        public ICVAttribute Attribute
        {
            get { return cboAttribute.SelectedIndex > 0 ? ((CVAttributeComboItem)cboAttribute.SelectedItem).Attribute : null; }
            set
            {
                // Selecting by a new combo item works because CVAttributeComboItem counts two
                // items as equal when they carry the same attribute.
                if (value == null) cboAttribute.SelectedIndex = 0;
                else cboAttribute.SelectedItem = new CVAttributeComboItem(value);
            }
        }

        /// <summary>
        /// The names of the categories whose components are offered; empty offers all.
        /// </summary>
        public ArrayList Categories
        {
            get
            {
                ArrayList list = new ArrayList();
                foreach (object item in lstCategories.CheckedItems) list.Add(item);
                return list;
            }
            set
            {
                // Holds the filter so the ItemCheck raised for each item does not queue one refill
                // per category.
                _bHoldFilter = true;
                for (int i = 0; i < lstCategories.Items.Count; i++)
                    lstCategories.SetItemChecked(i, value != null && value.Contains(lstCategories.Items[i]));
                _bHoldFilter = false;
            }
        }

        /// <summary>
        /// The components checked, in list order; setting it checks them.
        /// </summary>
        protected ArrayList Checked
        {
            get
            {
                ArrayList list = new ArrayList();
                for (int i = 0; i < lstComponents.Items.Count; i++)
                {
                    // _Shown[i] is the component behind item i, because FillComponents adds to
                    // both in step.
                    if (lstComponents.GetItemChecked(i)) list.Add(_Shown[i]);
                }
                return list;
            }
            // Setting stores a copy without touching the list; FillComponents reads it only when
            // the list is empty, as on the first fill at Load.
            set { _Checked = value == null ? new ArrayList() : new ArrayList(value); }
        }
        private ArrayList _Checked = new ArrayList();

        protected static void Select(ComboBox combo, string sName)
        {
            // A null name selects the "all" entry, and so does a name that is not in the list, for
            // example an assumption that no longer exists.
            int index = sName == null ? 0 : combo.Items.IndexOf(sName);
            combo.SelectedIndex = index < 0 ? 0 : index;
        }

        private void OrganizeComponents_Load(object sender, EventArgs e)
        {
            FillComponents();
        }

        private void Filter_Changed(object sender, EventArgs e)
        {
            // Changes made while the form is hidden, such as a caller setting filters before
            // showing it, are left for the Load fill.
            if (!_bHoldFilter && this.Visible) FillComponents();
        }

        private void lstCategories_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            // ItemCheck is raised before the check state changes, so the refill is posted with
            // BeginInvoke and runs once Categories reports the new state.
            if (!_bHoldFilter && this.Visible) BeginInvoke(new MethodInvoker(FillComponents));
        }

        /// <summary>
        /// True when the component passes the filters: in a chosen category and linked to the
        /// chosen elements.
        /// </summary>
        protected virtual bool Passes(ICVAnalysisComponent component)
        {
            ArrayList categories = Categories;
            if (categories.Count > 0)
            {
                // The category test applies only to components that are ICVElement; other
                // components pass it whatever categories are checked.
                ICVElement element = component as ICVElement;
                if (element != null && !categories.Contains(element.Category)) return false;
            }
            return LinkedTo(component, Assumption) && LinkedTo(component, Attribute);
        }

        protected static bool LinkedTo(ICVAnalysisComponent component, ICVElement element)
        {
            // A null element is the "all" choice, so every component passes.
            if (element == null) return true;
            ICVChart chart = component as ICVChart;
            // A chart passes when it contains the element itself, or when the element of one of
            // its items is among the element's linked components.
            if (chart != null) return chart.ContainsElement(element) || LinkedToItems(chart, element);
            return element.GetLinked(ecv_LinkType.All, null).GetComponentList().Contains(component);
        }

        private static bool LinkedToItems(ICVChart chart, ICVElement element)
        {
            ArrayList linked = element.GetLinked(ecv_LinkType.All, null).GetComponentList();
            foreach (ICVChartItem item in chart.Items)
            {
                if (linked.Contains(item.Element)) return true;
            }
            return false;
        }

        private void FillComponents()
        {
            // The check states carried over come from the current list when it has items, and
            // otherwise from the stored _Checked. An empty carried-over list checks every
            // component shown, so a first fill with nothing set shows all of them checked.
            ArrayList previous = lstComponents.Items.Count > 0 ? Checked : _Checked;
            lstComponents.Items.Clear();
            // The items and _Shown are cleared together to keep their indexes aligned.
            _Shown.Clear();
            foreach (ICVAnalysisComponent component in AllComponents)
            {
                if (!Passes(component)) continue;
                _Shown.Add(component);
                // Each component is added unchecked only when some components were checked before
                // and this one was not among them.
                lstComponents.Items.Add(component.Name, previous.Count == 0 || previous.Contains(component));
            }
        }
    }

    /// <summary>
    /// Picks the charts the charts window shows.
    /// </summary>
    public class OrganizeCharts : OrganizeComponents
    {
        /// <summary>
        /// True builds the indicator drop-down, which the Indicator property reads.
        /// </summary>
        public OrganizeCharts(ICVAnalysis analysis)
            : base(analysis, "title_organizecharts", true)
        {
        }

        protected override ICollection AllComponents
        {
            get { return _Analysis.Charts; }
        }

        public ArrayList Charts
        {
            get { return Checked; }
            set { Checked = value; }
        }

        public ICVIndicator Indicator
        {
            get { return cboIndicator.SelectedIndex > 0 ? _Analysis.Indicators[cboIndicator.Text] : null; }
            set { Select(cboIndicator, value == null ? null : value.Name); }
        }

        protected override bool Passes(ICVAnalysisComponent component)
        {
            // Adds the indicator link to the category, assumption and attribute tests of the base
            // class.
            return base.Passes(component) && LinkedTo(component, Indicator);
        }
    }

    /// <summary>
    /// Picks the indicators the indicator list shows.
    /// </summary>
    public class OrganizeIndicators : OrganizeComponents
    {
        /// <summary>
        /// False leaves cboIndicator null; nothing in this class reads it.
        /// </summary>
        public OrganizeIndicators(ICVAnalysis analysis)
            : base(analysis, "title_organizeindicators", false)
        {
        }

        protected override ICollection AllComponents
        {
            get { return _Analysis.Indicators; }
        }

        public ArrayList Indicators
        {
            get { return Checked; }
            set { Checked = value; }
        }
    }
}
