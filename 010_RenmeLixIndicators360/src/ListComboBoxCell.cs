using System;
using System.Collections;
using System.Windows.Forms;

namespace RenmeLix.Indicators360
{
    /// <summary>
    /// The drop-down cell of the wizard's grids. Mono's WinForms differ from .NET's in two ways
    /// these cells meet: a cell given a data source keeps its item list empty (.NET fills it from
    /// the source), and the drop-down being edited reports the value it started with instead of
    /// the one chosen. This cell and its editing drop-down behave as .NET's do.
    /// </summary>
    internal class ListComboBoxCell : DataGridViewComboBoxCell
    {
        public override object DataSource
        {
            get { return base.DataSource; }
            set
            {
                base.DataSource = null;
                Items.Clear();
                if (value is IList)
                    foreach (object item in (IList)value)
                        Items.Add(item);
                base.DataSource = value;
            }
        }

        public override Type EditType
        {
            get { return typeof(ListComboBoxEditingControl); }
        }
    }

    internal class ListComboBoxEditingControl : DataGridViewComboBoxEditingControl
    {
        public override object EditingControlFormattedValue
        {
            get { return Text; }
            set { base.EditingControlFormattedValue = value; }
        }
    }
}
