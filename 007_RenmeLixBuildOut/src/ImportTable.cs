/*
 * Defines the dialog that maps land-use rule values to fields of a table taken from the map.
 * Setting Map fills the table list from the map's feature layers and standalone tables. Picking a
 * table goes through Table, which hands it to the base dialog and lists its fields as land-use
 * field choices. Setting StartPage rebuilds the grid, one ParameterFieldMap per value that
 * applies, each starting at the DoNotImport sentinel. OK is held back until a table and a land-use
 * field are chosen.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using RenmeLix.BuildOut.Properties;

namespace RenmeLix.BuildOut
{
    /// <summary>
    /// The rows of the import dialog's grid.
    /// </summary>
    public class FieldMapCollection : CollectionBase
    {
        /// <summary>
        /// Casts each stored item back to FieldMap; there is no setter, so a row is changed through
        /// its own properties.
        /// </summary>
        public FieldMap this[int index] { get { return (FieldMap)List[index]; } }

        public int Add(FieldMap fieldMap) { return List.Add(fieldMap); }
    }

    /// <summary>
    /// One build-out value of the land-use rules and the field of the imported table it is read from.
    /// </summary>
    public class ParameterFieldMap : FieldMap
    {
        /// <summary>
        /// Name is the enum member's text and AliasName the display name a ValueParameter gives
        /// that value; the row has no model name, default or domain.
        /// </summary>
        public ParameterFieldMap(ecv_BuildOutValueType eParam, esriFieldType eType)
            : base(eParam.ToString(), new ValueParameter(eParam).ValueName, null, eType, null, null)
        {
            FromParam = eParam;
            // Every value starts unmapped, so only fields the user picks are imported.
            MappedName = ImportTable.DoNotImport;
        }

        public ecv_BuildOutValueType FromParam { get; }

        public string FromName { get { return AliasName; } }

        /// <summary>
        /// ToName is another name for MappedName, so setting either changes both.
        /// </summary>
        public string ToName
        {
            get { return MappedName; }
            set { MappedName = value; }
        }

        /// <summary>The mapped field's name, or "" while the value is not imported.</summary>
        public string ToField { get { return (MappedName == ImportTable.DoNotImport) ? "" : MappedName; } }
    }

    /// <summary>
    /// Import of land-use rule values from a table of the map: the table, its land-use field and
    /// the field of each value of the wizard's pages from StartPage on.
    /// </summary>
    public class ImportTable : ImportTableBase
    {
        /// <summary>
        /// Sentinel marking an unmapped value; ToField compares against it to return an empty
        /// string.
        /// </summary>
        internal const string DoNotImport = "Do Not Import";

        internal Label lblTable;
        internal ComboBox cboTable;
        internal Label lblLandUseField;
        internal ComboBox cboLandUseField;
        private IMap _map;
        /// <summary>
        /// Kept apart from base.Table so the land-use field list can be refilled from the table set
        /// here.
        /// </summary>
        private ITable _table;
        private ecv_BuildOutStartPage _startPage;

        public ImportTable()
        {
            lblTable = new Label();
            lblTable.SetBounds(8, 10, 110, 16);
            lblTable.Text = "Table:";
            cboTable = new ComboBox();
            cboTable.Name = "cboTable";
            cboTable.DropDownStyle = ComboBoxStyle.DropDownList;
            cboTable.SetBounds(120, 8, 232, 21);
            cboTable.SelectedIndexChanged += new EventHandler(cboTable_SelectedIndexChanged);
            lblLandUseField = new Label();
            lblLandUseField.SetBounds(8, 38, 110, 16);
            lblLandUseField.Text = "Land use field:";
            cboLandUseField = new ComboBox();
            cboLandUseField.Name = "cboLandUseField";
            cboLandUseField.DropDownStyle = ComboBoxStyle.DropDownList;
            cboLandUseField.SetBounds(120, 36, 232, 21);
            // The form grows 64 pixels and Label1 and the grid shift down 64 to clear the two new
            // rows of controls; the grid also loses 64 in height, so its bottom edge stays where
            // it was.
            this.ClientSize = new System.Drawing.Size(this.ClientSize.Width, this.ClientSize.Height + 64);
            this.Label1.Top += 64;
            this.grdFields.Top += 64;
            this.grdFields.Height -= 64;
            this.Controls.AddRange(new Control[] { lblTable, cboTable, lblLandUseField, cboLandUseField });
            this.Text = Resources.title_Import;
            // OK and Cancel answer Enter and Escape; the extra Click handler on OK checks the
            // selections before the dialog closes.
            this.AcceptButton = btnOK;
            this.CancelButton = btnCancel;
            this.btnOK.Click += new EventHandler(btnOK_Click);
        }

        public IMap Map
        {
            get { return _map; }
            set
            {
                _map = value;
                // The list is cleared first so a new map never leaves stale tables; a null map
                // leaves it empty.
                cboTable.Items.Clear();
                if (_map == null) return;
                // the map's layers and standalone tables, by name
                ILayer[] layers = ArcHelper.GetLayerArray(_map, "{40A9E885-5533-11D0-98BE-00805F7CED21}");
                // Only feature layers with a feature class are listed, because that class is cast
                // to ITable for the import.
                foreach (ILayer layer in layers)
                    if (layer is IFeatureLayer && ((IFeatureLayer)layer).FeatureClass != null)
                        cboTable.Items.Add(new TableItem(layer.Name, (ITable)((IFeatureLayer)layer).FeatureClass));
                // A map that is not a standalone table collection adds no tables; the null check
                // in the loop condition handles that.
                IStandaloneTableCollection tables = _map as IStandaloneTableCollection;
                for (int i = 0; tables != null && i < tables.StandaloneTableCount; i++)
                    cboTable.Items.Add(new TableItem(tables.get_StandaloneTable(i).Name, tables.get_StandaloneTable(i).Table));
            }
        }

        public ecv_BuildOutStartPage StartPage
        {
            get { return _startPage; }
            set
            {
                _startPage = value;
                // Rows are rebuilt from scratch on each set, so any mappings made earlier are
                // discarded.
                Fields.Clear();
                // Numeric adds the quantity values, every page except Visual adds the layout and
                // road values, and ModelFile is always added: Numeric lists 11 + 4 + 1 = 16 rows,
                // Visual lists just 1 and any other page 5.
                if (_startPage == ecv_BuildOutStartPage.Numeric)
                {
                    Fields.Add(new ParameterFieldMap(ecv_BuildOutValueType.DUMeasurement, esriFieldType.esriFieldTypeString));
                    Fields.Add(new ParameterFieldMap(ecv_BuildOutValueType.DUQuantity, esriFieldType.esriFieldTypeDouble));
                    Fields.Add(new ParameterFieldMap(ecv_BuildOutValueType.FAMeasurement, esriFieldType.esriFieldTypeString));
                    Fields.Add(new ParameterFieldMap(ecv_BuildOutValueType.FAQuantity, esriFieldType.esriFieldTypeDouble));
                    Fields.Add(new ParameterFieldMap(ecv_BuildOutValueType.ResidentialPct, esriFieldType.esriFieldTypeDouble));
                    Fields.Add(new ParameterFieldMap(ecv_BuildOutValueType.NonResidentialPct, esriFieldType.esriFieldTypeDouble));
                    Fields.Add(new ParameterFieldMap(ecv_BuildOutValueType.MixedUseBldgUses, esriFieldType.esriFieldTypeString));
                    Fields.Add(new ParameterFieldMap(ecv_BuildOutValueType.EfficiencyPct, esriFieldType.esriFieldTypeDouble));
                    Fields.Add(new ParameterFieldMap(ecv_BuildOutValueType.DUPerBuilding, esriFieldType.esriFieldTypeInteger));
                    Fields.Add(new ParameterFieldMap(ecv_BuildOutValueType.FootprintArea, esriFieldType.esriFieldTypeDouble));
                    Fields.Add(new ParameterFieldMap(ecv_BuildOutValueType.FootprintFloors, esriFieldType.esriFieldTypeInteger));
                }
                if (_startPage != ecv_BuildOutStartPage.Visual)
                {
                    Fields.Add(new ParameterFieldMap(ecv_BuildOutValueType.LayoutPattern, esriFieldType.esriFieldTypeString));
                    Fields.Add(new ParameterFieldMap(ecv_BuildOutValueType.MinimumSeparation, esriFieldType.esriFieldTypeDouble));
                    Fields.Add(new ParameterFieldMap(ecv_BuildOutValueType.RoadLayer, esriFieldType.esriFieldTypeString));
                    Fields.Add(new ParameterFieldMap(ecv_BuildOutValueType.RoadSetback, esriFieldType.esriFieldTypeDouble));
                }
                Fields.Add(new ParameterFieldMap(ecv_BuildOutValueType.ModelFile, esriFieldType.esriFieldTypeString));
                // DataSource is set to null first so the grid rebinds to the rebuilt collection,
                // which is the same object as before.
                grdFields.DataSource = null;
                grdFields.DataSource = Fields;
            }
        }

        public LandUseRulesCollection LandUseRules { get; set; }

        /// <summary>
        /// Gives an empty string when nothing is selected, since Convert.ToString of null returns
        /// an empty string.
        /// </summary>
        public string LandUseField { get { return Convert.ToString(cboLandUseField.SelectedItem); } }

        /// <summary>
        /// new hides the base Table property; the setter still assigns base.Table so both levels
        /// hold the same table.
        /// </summary>
        public new ITable Table
        {
            get { return _table; }
            set
            {
                _table = value;
                base.Table = value;
                cboLandUseField.Items.Clear();
                // A null table leaves the land-use field list empty.
                for (int i = 0; _table != null && i < _table.Fields.FieldCount; i++)
                    cboLandUseField.Items.Add(_table.Fields.get_Field(i).Name);
            }
        }

        private void cboTable_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Assigns through the property so the land-use field list refills for the chosen
            // table.
            this.Table = ((TableItem)cboTable.SelectedItem).Table;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Setting DialogResult to None stops the close that clicking OK would otherwise cause,
            // leaving the dialog open after the warning.
            if (_table == null || cboLandUseField.SelectedIndex < 0)
            {
                MessageBox.Show(this, Resources.str_lblImportInfo, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                this.DialogResult = DialogResult.None;
            }
        }

        /// <summary>
        /// Pairs a displayed name with its table; ToString supplies the text the combo box shows.
        /// </summary>
        private class TableItem
        {
            public TableItem(string sName, ITable table) { Name = sName; Table = table; }
            public string Name { get; }
            public ITable Table { get; }
            public override string ToString() { return Name; }
        }
    }
}
