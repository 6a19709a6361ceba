// Stand-in for the ArcObjects API (ESRI.ArcGIS.ArcMapUI): the table window part 015 (the ArcMap extension) opens,
// and the members it uses beyond the others; a plain working replacement written from the callers, not the real
// library. A table window is a plain form listing the rows of the layer's or table's table.
using System.Collections.Generic;
using System.Windows.Forms;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;

namespace ESRI.ArcGIS.ArcMapUI
{
    public enum esriTableSelectionActions
    {
        esriNoAction = 0,
        esriSelectFeatures = 1,
        esriSelectAndZoom = 2
    }

    public partial interface ITableWindow
    {
        ILayer Layer { get; set; }
        IStandaloneTable StandaloneTable { get; set; }
        IApplication Application { get; set; }
        bool ShowSelected { get; set; }
        esriTableSelectionActions TableSelectionAction { get; set; }
        bool IsVisible { get; }
        void Show(bool show);
    }

    public partial interface ITableWindow2 : ITableWindow
    {
        bool ShowAliasNamesInColumnHeadings { get; set; }
        ITableWindow FindViaLayer(ILayer layer);
        ITableWindow FindViaStandaloneTable(IStandaloneTable table);
    }

    public partial class TableWindowClass : ITableWindow2
    {
        private static readonly List<TableWindowClass> Open_ = new List<TableWindowClass>();
        private Form _form;

        public ILayer Layer { get; set; }
        public IStandaloneTable StandaloneTable { get; set; }
        public IApplication Application { get; set; }
        /// <summary>
        /// ShowSelected and TableSelectionAction are only stored in this stub. The window always
        /// lists every row that the table's search returns, and clicking rows selects nothing,
        /// unlike ArcMap, which can list only the selected records.
        /// </summary>
        public bool ShowSelected { get; set; }
        public esriTableSelectionActions TableSelectionAction { get; set; }
        public bool ShowAliasNamesInColumnHeadings { get; set; }
        public bool IsVisible { get { return _form != null && !_form.IsDisposed && _form.Visible; } }

        public ITableWindow FindViaLayer(ILayer layer)
        {
            return Open_.Find(w => w.Layer == layer && w.IsVisible);
        }

        public ITableWindow FindViaStandaloneTable(IStandaloneTable table)
        {
            return Open_.Find(w => w.StandaloneTable == table && w.IsVisible);
        }

        /// <summary>Shows (or hides) the rows of the table: one column a field, one line a row.</summary>
        public void Show(bool show)
        {
            if (!show) { if (_form != null) _form.Hide(); return; }
            if (_form == null || _form.IsDisposed)
            {
                ITable table = Layer != null ? Layer as ITable : StandaloneTable == null ? null : StandaloneTable.Table;
                DataGridView grid = new DataGridView { Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false };
                if (table != null)
                {
                    IFields fields = table.Fields;
                    for (int i = 0; i < fields.FieldCount; i++)
                    {
                        IField f = fields.get_Field(i);
                        grid.Columns.Add(f.Name, ShowAliasNamesInColumnHeadings && !string.IsNullOrEmpty(f.AliasName) ? f.AliasName : f.Name);
                    }
                    ICursor cursor = table.Search(null, false);
                    for (IRow row = cursor.NextRow(); row != null; row = cursor.NextRow())
                    {
                        object[] values = new object[fields.FieldCount];
                        for (int i = 0; i < values.Length; i++)
                        {
                            object v = row.get_Value(i);
                            // In this stub a geometry value is shown as the fixed text Shape,
                            // whereas ArcMap's table window names the shape type, such as Polygon.
                            values[i] = v is ESRI.ArcGIS.Geometry.IGeometry ? (object)"Shape" : v;
                        }
                        grid.Rows.Add(values);
                    }
                }
                _form = new Form { Text = "Table - " + (Layer != null ? Layer.Name : StandaloneTable != null ? StandaloneTable.Name : ""), Width = 600, Height = 400 };
                _form.Controls.Add(grid);
                _form.FormClosed += (s, e) => Open_.Remove(this);
                Open_.Add(this);
            }
            _form.Show();
        }
    }

    public partial class TableWindow : TableWindowClass { }

    public partial class MxDocumentClass
    {
        public IAcceleratorTable Accelerators { get { return _doc.Accelerators; } }
    }
}

namespace ESRI.ArcGIS.ArcScene
{
    public partial class SxDocumentClass
    {
        public ESRI.ArcGIS.Framework.IAcceleratorTable Accelerators { get { return _doc.Accelerators; } }
    }
}
