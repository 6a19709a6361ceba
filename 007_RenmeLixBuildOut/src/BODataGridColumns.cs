using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using ESRI.ArcGIS.Geodatabase;

namespace RenmeLix.Controls
{
    // The build-out grid columns named by the layer parameter files' using directive live here.
}

namespace RenmeLix.BuildOut
{
    /// <summary>
    /// A text column whose cells show OverrideValue in place of the row's value while one is set
    /// (e.g. "100" for efficiencies assumed 100 percent).
    /// </summary>
    public class BODataGridTextBoxColumn : DataGridTextBoxColumn
    {
        private string _overrideValue;
        private bool _showOverrideValue;

        public string OverrideValue
        {
            get { return _overrideValue; }
            set { _overrideValue = value; Invalidate(); }
        }

        public bool ShowOverrideValue
        {
            get { return _showOverrideValue; }
            set { _showOverrideValue = value; Invalidate(); }
        }

        protected override object GetColumnValueAtRow(CurrencyManager source, int rowNum)
        {
            if (_overrideValue != null)
                return _overrideValue;
            return base.GetColumnValueAtRow(source, rowNum);
        }

        protected override void Edit(CurrencyManager source, int rowNum, Rectangle bounds, bool readOnly, string displayText, bool cellIsVisible)
        {
            if (!this.ReadOnly && _overrideValue == null)
                base.Edit(source, rowNum, bounds, readOnly, displayText, cellIsVisible);
        }
    }

    /// <summary>
    /// A column that shows the row's value and is never edited (layer names, parameter names).
    /// </summary>
    public class BODataGridStaticColumn : DataGridTextBoxColumn
    {
        public BODataGridStaticColumn()
        {
            this.ReadOnly = true;
        }

        protected override void Edit(CurrencyManager source, int rowNum, Rectangle bounds, bool readOnly, string displayText, bool cellIsVisible)
        {
        }
    }

    /// <summary>
    /// A combo column listing the numeric attributes of the row's layer parameter.
    /// </summary>
    public class BODataGridLayerParamAttributeCbxColumn : BODataGridComboBoxColumn
    {
        private static readonly esriFieldType[] _numericTypes = { esriFieldType.esriFieldTypeSmallInteger, esriFieldType.esriFieldTypeInteger, esriFieldType.esriFieldTypeSingle, esriFieldType.esriFieldTypeDouble };

        protected override void Edit(CurrencyManager source, int rowNum, Rectangle bounds, bool readOnly, string instantText, bool cellIsVisible)
        {
            LayerParameter lp = source.List[rowNum] as LayerParameter;
            _cbx.Items.Clear();
            if (lp != null && lp.FeatureLayer != null)
            {
                foreach (object o in lp.GetAttributes(_numericTypes, ecv_FieldNameType.FIELD_NAME, true))
                    _cbx.Items.Add(o);
            }
            base.Edit(source, rowNum, bounds, readOnly, instantText, cellIsVisible);
        }
    }

    /// <summary>
    /// The "To Field" column of the import dialog: a row offers the table's fields of its own kind
    /// (text, numeric or date).
    /// </summary>
    public class DataGridFieldMapComboColumn : BODataGridComboBoxColumn
    {
        private ArrayList _stringItems = new ArrayList();
        private ArrayList _numericItems = new ArrayList();
        private ArrayList _dateItems = new ArrayList();

        public ArrayList StringItems { get { return _stringItems; } }
        public ArrayList NumericItems { get { return _numericItems; } }
        public ArrayList DateItems { get { return _dateItems; } }

        protected override void Edit(CurrencyManager source, int rowNum, Rectangle bounds, bool readOnly, string instantText, bool cellIsVisible)
        {
            FieldMap fm = source.List[rowNum] as FieldMap;
            ArrayList items = _stringItems;
            if (fm != null)
            {
                switch (fm.FieldType)
                {
                    case esriFieldType.esriFieldTypeSmallInteger:
                    case esriFieldType.esriFieldTypeInteger:
                    case esriFieldType.esriFieldTypeSingle:
                    case esriFieldType.esriFieldTypeDouble:
                        items = _numericItems;
                        break;
                    case esriFieldType.esriFieldTypeDate:
                        items = _dateItems;
                        break;
                }
            }
            _cbx.Items.Clear();
            _cbx.Items.AddRange(items.ToArray());
            base.Edit(source, rowNum, bounds, readOnly, instantText, cellIsVisible);
        }
    }
}
