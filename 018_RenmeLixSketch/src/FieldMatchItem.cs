/*
 * Holds the pairing between style field names and layer field names for an import, and edits those
 * pairings in a DataGrid. A FieldMatchItemCollection is bound as the grid's DataSource, and each
 * row is one FieldMatchItem. DataGridFieldMatchColumn reads that item by row number when editing
 * or painting. Its combo box offers the two sentinel choices plus every editable layer attribute
 * whose data type suits the style field's FieldType. Painting shows the item's LayerFieldAlias
 * rather than the raw stored field name.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using RenmeLix.Analysis;


namespace RenmeLix.Sketch
{
  #region FieldMatchItem class
  // Represents a matching pair of strings - one containing a layer field name, 
  // and one containing a style field name.

  internal class FieldMatchItem
  {
    private string _styleFieldName;
    private string _layerFieldName;
    private ICVLayer _layer;
    /// <summary>
    /// Sentinel values stored in LayerFieldName in place of a real field name; NoImport and
    /// NewField test for them by string equality.
    /// </summary>
    public const string NoImportValue = "(do not import)";
    public const string NewFieldValue = "(create new field)";

    public FieldMatchItem(string styleField, ICVLayer layer)
    {
      _styleFieldName = styleField;
      // Each new pairing starts as "do not import" until a layer field is chosen.
      _layerFieldName = FieldMatchItem.NoImportValue;
      _layer = layer;
    }
    
    public string StyleFieldName
    {
      get { return _styleFieldName; }
    }

    public string LayerFieldName
    {
      get { return _layerFieldName; }
      set { _layerFieldName = value; }
    }

    // Display name of the matched layer field
    public string LayerFieldAlias
    {
      get
      {
        // Sentinels are returned unchanged; any other value is looked up among the layer's
        // attributes and shown by the attribute's Name. A lookup that gives null shows an empty
        // string.
        ICVAttribute att;
        if (_layerFieldName == FieldMatchItem.NoImportValue || 
          _layerFieldName == FieldMatchItem.NewFieldValue)
        {
          return _layerFieldName;
        }
        else
        {
          att = _layer.Attributes[_layerFieldName];
          if (att == null)
            return "";
          return att.Name;
        }
      }
    }

    public bool NoImport
    {
      get { return (_layerFieldName == FieldMatchItem.NoImportValue); }
    }

    public bool NewField
    {
      get { return (_layerFieldName == FieldMatchItem.NewFieldValue); }
    }
  }
  #endregion FieldMatchItem class


  #region FieldMatchItemCollection class

  internal class FieldMatchItemCollection : CollectionBase
  {
    public int Add(FieldMatchItem item)
    {
      return (List.Add(item));
    }
    
    /// <summary>
    /// Linear scan by exact style field name; true on the first match.
    /// </summary>
    public bool ContainsStyleField(string styleField)
    {
      foreach( FieldMatchItem item in this)
      {
        if (item.StyleFieldName == styleField)
          return true;
      }
      
      return false;
    }

    public void Sort()
    {
      // Sorts the underlying list directly, ordering items by style field name.
      InnerList.Sort(new FieldMatchItemComparer());
    }


    public void Remove(FieldMatchItem value)
    {
      List.Remove(value);
    }

    /// <summary>
    /// Returns the layer field of the first item with this style field, or an empty string when
    /// none matches.
    /// </summary>
    public string GetLayerField(string styleField)
    {
      foreach(FieldMatchItem item in this)
      {
        if (item.StyleFieldName == styleField)
          return item.LayerFieldName;
      }
    
    return "";
    }

    public FieldMatchItem this[int index] 
    {
      get
      {
        return (FieldMatchItem) this.List[index];
      }

      set
      {
        this.List[index] = value;
      }
    }
  }
  #endregion FieldMatchItemCollection class


  #region FieldMatchItemComparer Class
  // Used by FieldMatchItemCollection.Sort
  internal class FieldMatchItemComparer : IComparer
  {
    // Required for implementation of IComparer interface.
    public int Compare(Object x, Object y)
    {
      FieldMatchItem firstItem, secondItem;
      firstItem = (FieldMatchItem) x;
      secondItem = (FieldMatchItem) y;
      // Culture-sensitive string comparison of the style field names; items are assumed to be
      // FieldMatchItem, otherwise the casts throw.
      return firstItem.StyleFieldName.CompareTo(secondItem.StyleFieldName);
    }
  }
  #endregion FieldMatchItemComparer Class


  #region DataGridFieldMatchColumn Class
  /// <summary>
  /// DataGridTableStyle column used to edit field matches
  /// </summary>
  internal class DataGridFieldMatchColumn : DataGridComboBoxColumn
  {
    private ICVLayer _Layer;
    private Dictionary<string, FieldType> _FieldTypes;

    /// <summary>
    /// fieldTypes must contain an entry for every style field name in the bound collection, because
    /// Edit indexes it directly.
    /// </summary>
    public DataGridFieldMatchColumn(ICVLayer layer, Dictionary<string,FieldType> fieldTypes) : base()
    {
      _Layer = layer;
      _FieldTypes = fieldTypes;
    }

    protected override void Edit(System.Windows.Forms.CurrencyManager source, int rowNum, System.Drawing.Rectangle bounds, bool readOnly, string instantText, bool cellIsVisible)
    {
        bool addIt;
        FieldType fieldType;
        List<ComboItem> comboItems = new List<ComboItem>();
        ICVAttribute attribute;
        FieldMatchItem item;
        // The grid's DataSource must be a FieldMatchItemCollection, and rowNum is used as its
        // index.
        item=((FieldMatchItemCollection)this.DataGridTableStyle.DataGrid.DataSource)[rowNum];
        fieldType = _FieldTypes[item.StyleFieldName];

        // Items can only be cleared while no DataSource is bound; the DataSource is then detached
        // so the list can be rebuilt for this row.
        if (this.Combo.DataSource==null)
          this.Combo.Items.Clear();
        
        this.Combo.DataSource = null;

        // The two sentinel choices always come first, with value and text both set to the sentinel
        // string.
        comboItems.Add (new ComboItem(FieldMatchItem.NoImportValue, FieldMatchItem.NoImportValue));
        comboItems.Add (new ComboItem(FieldMatchItem.NewFieldValue, FieldMatchItem.NewFieldValue));

        foreach (ICVAttribute a in _Layer.Attributes)
        {
          addIt = false;
          // Skips the scenario field on dynamic layers and any attribute that is not editable.
          if (!(_Layer.IsDynamic && a.Name == AnalysisWorkspace.ScenarioFieldName))
          {
            if (a.FieldProps.Editable)
            {
              // Double, Single and Integer layer fields accept Double, Float, Integer and Short
              // style fields. SmallInteger accepts Double, Float and Short but not Integer. String
              // fields accept any style type, and other data types are never offered.
              switch (a.DataType)
              {
                case ecv_FieldType.Double:
                  if (fieldType==FieldType.Double || fieldType==FieldType.Float ||
                    fieldType==FieldType.Integer || fieldType == FieldType.Short)
                    addIt = true;
                  break;
                case ecv_FieldType.Single:
                  if (fieldType==FieldType.Double || fieldType==FieldType.Float ||
                    fieldType==FieldType.Integer || fieldType == FieldType.Short)
                    addIt = true;
                  break;
                case ecv_FieldType.Integer:
                  if (fieldType==FieldType.Double || fieldType==FieldType.Float ||
                    fieldType==FieldType.Integer || fieldType == FieldType.Short)
                    addIt = true;
                  break;
                case ecv_FieldType.SmallInteger:
                  if (fieldType==FieldType.Double || fieldType==FieldType.Float ||
                    fieldType == FieldType.Short)
                    addIt = true;
                  break;
                case ecv_FieldType.String:
                  addIt = true;
                  break;
                  default:
                  break;
              }
            }
          }
          // The value is the attribute's FieldName and the text is its Name, the same pair
          // LayerFieldAlias resolves.
          if (addIt)
            comboItems.Add(new ComboItem(a.FieldName, a.Name));
        }

        this.Combo.DisplayMember="Text";
        this.Combo.ValueMember="Value";
        this.Combo.DataSource = comboItems;

        // Preselects the entry that matches the cell's current value before the base editor is
        // shown.
        this.Combo.SelectedValue = this.GetColumnValueAtRow(source, rowNum);
        
        base.Edit (source, rowNum, bounds, readOnly, instantText, cellIsVisible);
    }

    protected override void Paint(System.Drawing.Graphics g, System.Drawing.Rectangle bounds, System.Windows.Forms.CurrencyManager source, int rowNum, System.Drawing.Brush backBrush, System.Drawing.Brush foreBrush, bool alignToRight)
    {
      // Draws the alias, not the stored field name, so sentinels appear as-is and real fields
      // appear by attribute Name.
      string text = ((FieldMatchItemCollection)this.DataGridTableStyle.DataGrid.DataSource)[rowNum].LayerFieldAlias;
    
      System.Drawing.Rectangle rect=new System.Drawing.Rectangle();
      rect = bounds;

      g.FillRectangle(backBrush, rect);
      // Text is drawn 2 px below the top of the cell.
      rect.Offset(0,2);
      rect.Height -= 2;
      g.DrawString(text,this.DataGridTableStyle.DataGrid.Font, foreBrush, System.Drawing.RectangleF.FromLTRB((float)rect.X, (float)rect.Y, (float)rect.Right, (float)rect.Bottom));
    }
  }
  #endregion DataGridFieldMatchColumn Class
}
