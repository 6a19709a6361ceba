using System;
using System.Collections;
using RenmeLix.Analysis;

namespace RenmeLix.AnalysisUI
{
    /// <summary>
    /// A row of the template wizard's component grid: a graph node with its create flag and, when
    /// loading, the name of what it is aligned with. Choices, when given, are what the name may
    /// be aligned with (layers, the fields of a table or the attributes of a layer).
    /// </summary>
    public class TemplateNodeCollectionItem
    {
        public const string DoNotCreate = "[Do Not Create]";

        private TemplateConfigurationWizard _Wizard;
        private TemplateGraphNode _Node;
        private object _Choices;

        public TemplateNodeCollectionItem(TemplateConfigurationWizard wizard, TemplateGraphNode node)
            : this(wizard, node, null)
        {
        }

        public TemplateNodeCollectionItem(TemplateConfigurationWizard wizard, TemplateGraphNode node, object choices)
        {
            _Wizard = wizard;
            _Node = node;
            _Choices = choices;
        }

        public TemplateGraphNode Node
        {
            get { return _Node; }
        }

        public string Name
        {
            get { return _Node.Component == null ? "" : _Node.Component.Name; }
        }

        public bool ToBeCreated
        {
            get { return _Node.ToBeCreated; }
            set { _Node.CreateFlag = value ? ecv_TemplateItemCreateFlag.Create : ecv_TemplateItemCreateFlag.DontCreate; }
        }

        /// <summary>
        /// "[Do Not Create]" when the node is not created; otherwise the name of what it is aligned
        /// with ("" for a new one).
        /// </summary>
        public string AlignedName
        {
            get
            {
                if (!_Node.ToBeCreated) return DoNotCreate;
                return _Node.AlignObjectName;
            }
            set
            {
                if (value == DoNotCreate)
                {
                    ToBeCreated = false;
                    return;
                }
                ToBeCreated = true;
                _Node.AlignObject = FindChoice(value);
            }
        }

        // The aligned object named sName among the choices; a field is aligned by its name.
        private object FindChoice(string sName)
        {
            if (string.IsNullOrEmpty(sName) || _Choices == null) return sName;
            if (_Choices is ESRI.ArcGIS.Geodatabase.IFields)
            {
                ESRI.ArcGIS.Geodatabase.IFields fields = (ESRI.ArcGIS.Geodatabase.IFields)_Choices;
                for (int i = 0; i < fields.FieldCount; i++)
                {
                    if (fields.get_Field(i).Name == sName) return fields.get_Field(i).Name;
                }
                return sName;
            }
            if (_Choices is IEnumerable)
            {
                foreach (object o in (IEnumerable)_Choices)
                {
                    if (o is ObjectListItem && o.ToString() == sName) return ((ObjectListItem)o).Object;
                    if (o is ICVAttribute && ((ICVAttribute)o).Name == sName) return ((ICVAttribute)o).FieldName;
                    if (o is ICVAnalysisComponent && ((ICVAnalysisComponent)o).Name == sName) return o;
                    if (o is ESRI.ArcGIS.Geodatabase.IDataset && ((ESRI.ArcGIS.Geodatabase.IDataset)o).Name == sName) return o;
                    if (o != null && o.ToString() == sName) return o;
                }
            }
            return sName;
        }
    }

    /// <summary>
    /// The rows of the template wizard's component grid. The grid picks its table style by the
    /// name of the collection's class, so each kind of component has its own class.
    /// </summary>
    public class TemplateNodeCollection : CollectionBase
    {
        public TemplateNodeCollectionItem this[int index]
        {
            get { return (TemplateNodeCollectionItem)List[index]; }
        }

        public int Add(TemplateNodeCollectionItem item)
        {
            return List.Add(item);
        }
    }

    public class TemplateAlertCollection : TemplateNodeCollection { }
    public class TemplateAssumptionCollection : TemplateNodeCollection { }
    public class TemplateAlignFieldCollection : TemplateNodeCollection { }
    public class TemplateNoAlignFieldCollection : TemplateNodeCollection { }
    public class TemplateChartCollection : TemplateNodeCollection { }
    public class TemplateIndicatorCollection : TemplateNodeCollection { }
    public class TemplateAlignLayerCollection : TemplateNodeCollection { }
    public class TemplateNoAlignLayerCollection : TemplateNodeCollection { }

    /// <summary>
    /// A choice shown by its name that carries the object chosen.
    /// </summary>
    public class ObjectListItem
    {
        private string _Name;
        private object _Object;

        public ObjectListItem(string sName, object obj)
        {
            _Name = sName;
            _Object = obj;
        }

        public string Name
        {
            get { return _Name; }
        }

        public object Object
        {
            get { return _Object; }
        }

        public override string ToString()
        {
            return _Name;
        }
    }

    /// <summary>
    /// A read-only text column of a DataGrid.
    /// </summary>
    public class DataGridStaticColumn : System.Windows.Forms.DataGridTextBoxColumn
    {
        public DataGridStaticColumn()
        {
            this.ReadOnly = true;
        }

        protected override void Edit(System.Windows.Forms.CurrencyManager source, int rowNum, System.Drawing.Rectangle bounds, bool readOnly, string displayText, bool cellIsVisible)
        {
            // Static: the cell is never edited.
        }
    }
}
