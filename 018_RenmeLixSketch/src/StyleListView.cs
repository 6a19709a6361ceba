/*
 * Shows a set of Style objects in an owner-drawn ListView, with each item's Tag holding its Style.
 * ListStyles rebuilds the columns and items, and SetItemValues fills the style name and, when
 * ShowStyleValues is on, one column per field. OnDrawItem and OnDrawSubItem paint the icons from
 * the Style objects instead of from the image lists. In LargeIcon view, SetLargeImageSize grows
 * LargeImageList.ImageSize until item text fits; it runs from EndUpdate, the View setter or
 * RefreshStyleIcon, the first two only while _itemsChanged is set. The _PauseSelChange and
 * _IgnoreItemCheck flags stop events from firing during bulk changes made in code.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Display;

using RenmeLix.Analysis;

namespace RenmeLix.Sketch
{
  /// <summary>
  /// Owner-drawn ListView for managing, displaying and editing Styles.
  /// Mouse button messages that fall outside any item are filtered out when
  /// AllowNoSelection is false, so the selection cannot be cleared by clicking
  /// on empty space.
  /// </summary>
  public class StyleListView : ListView 
  {
    /// <summary>
    /// While true, OnSelectedIndexChanged does not pass events on, so bulk selection changes can
    /// raise a single event.
    /// </summary>
    private bool _PauseSelChange;
    private IFeatureLayer _Layer;
    private bool _ShowValues;
    private bool _AllowNullSelect=true;
    private int _StyleColumnWidth=150;
    private bool _IgnoreItemCheck;
    /// <summary>
    /// Starting edge length of large icons in pixels; SetLargeImageSize may enlarge the image list
    /// beyond it.
    /// </summary>
    private int _largeImageDimension = 64;
    private Image _CheckedItemImage;
    private Image _UncheckedItemImage;
    /// <summary>
    /// Set whenever items are added, removed or refreshed, and cleared by SetLargeImageSize; it
    /// decides whether the large-icon size is recalculated.
    /// </summary>
    private bool _itemsChanged;

    private const int WM_PAINT = 0xF;
    /// <summary>
    /// Windows mouse message numbers checked in WndProc; 513 to 518 are the left and right button
    /// down, up and double-click messages.
    /// </summary>
    private const int WM_LBUTTONDOWN = 513;
    private const int WM_LBUTTONUP = 514;
    private const int WM_LBUTTONDBLCLK = 515;
    private const int WM_RBUTTONDOWN = 516;
    private const int WM_RBUTTONUP = 517;
    private const int WM_RBUTTONDBLCLK = 518;
    private const int WM_MBUTTONDOWN = 519;

    public StyleListView()
    {
      OwnerDraw = true;
      FullRowSelect = true;
      MultiSelect = true;
      HideSelection = false;
      // Each image list holds a single blank bitmap; real icons are drawn by the draw handlers,
      // and LargeImageList.ImageSize sets the space they get.
      SmallImageList = new ImageList();
      SmallImageList.ImageSize = new Size(16, 16);
      SmallImageList.Images.Add(new Bitmap(16, 16));
      LargeImageList = new ImageList();
      LargeImageList.ImageSize = new Size(_largeImageDimension, _largeImageDimension);
      LargeImageList.Images.Add(new Bitmap(64, 64));
      ListViewItemSorter = new StyleItemSorter();

      _CheckedItemImage = Properties.Resources.CheckedItem_16;
      _UncheckedItemImage = Properties.Resources.UncheckedItem_16; 
    }

    public bool ShowStyleValues
    {
      get { return _ShowValues; }
      set { _ShowValues = value; }
    }

    /// <summary>
    /// Clears and refills the list. When onlyShapeStyles is true, only styles with HasShape are
    /// added. The EndUpdate in finally is this class's version, so large-icon sizing runs.
    /// </summary>
    public void ListStyles(StyleCollection styles, IFeatureLayer flayer, bool onlyShapeStyles)
    {
      _Layer = flayer;
      Cursor.Current = Cursors.WaitCursor;
      try
      {
        this.BeginUpdate();
        CreateColumns(styles);
        this.Items.Clear();
        foreach (Style s in styles)
        {
          if (s.HasShape || !onlyShapeStyles)
            AddStyle(s);
        }
      }
      finally
      {
        Cursor.Current = Cursors.Default;
        EndUpdate();
      }
    }

    public void AddStyle(Style style)
    {
      ListViewItem item = Items.Add(style.Name);
      SetItemValues(item, style);
      _itemsChanged = true;
    }

    public void RemoveStyle(Style style)
    {
      ListViewItem item = GetStyleItem(style);
      if (item != null)
      {
        Items.Remove(item);
        _itemsChanged = true;
      }
    }

    public bool AllowNoSelection
    {
      get { return _AllowNullSelect; }
      set { _AllowNullSelect = value; }
    }

    public int StyleColumnWidth
    {
      get { return _StyleColumnWidth; }
      set { _StyleColumnWidth = value; }
    }

    public IFeatureLayer Layer
    {
      get { return _Layer; }
      set{ _Layer = value; }
    }

    public Style SelectedStyle
    {
      get 
      { 
        if (SelectedItems.Count == 1)
        {
          return (Style) SelectedItems[0].Tag;
        }
        else
          return null;
      }
      set
      {
        // Only the clearing is silenced; selecting the new style afterwards raises selection
        // events as usual.
        _PauseSelChange = true;
        SelectedItems.Clear();
        _PauseSelChange = false;
        if (value != null)
          SelectStyle(value);
      }
    }

    public StyleCollection SelectedStyles
    {
      get
      {
        StyleCollection styles = new StyleCollection();
        foreach (ListViewItem item in SelectedItems)
        {
          styles.Add((Style) item.Tag);
        }
        return styles;
      }
      set
      {
        // Suppresses events for both the clearing and each selection, then raises one
        // SelectedIndexChanged at the end.
        _PauseSelChange = true;
        SelectedItems.Clear();
        foreach (Style style in value)
        {
          SelectStyle(style);
        }
        _PauseSelChange = false;
        OnSelectedIndexChanged(EventArgs.Empty);
      }
    }

    public StyleCollection CheckedStyles
    {
      get
      {
        StyleCollection styles = new StyleCollection();
        foreach (ListViewItem item in Items)
        {
          if (item.Checked)
          {
            styles.Add((Style) item.Tag);
          }
        }
        return styles;
      }
    }

    public void RefreshStyleIcons()
    {
      Cursor.Current = Cursors.WaitCursor;
      try
      {
        this.BeginUpdate();
        foreach (ListViewItem item in Items)
        {
          Style s = (Style) item.Tag;
          // Each style is invalidated before its item values are rewritten.
          s.Invalidate();
          SetItemValues(item, s);
          _itemsChanged = true;
        }
      }
      finally
      {
        Cursor.Current = Cursors.Default;
        EndUpdate();
      }
      this.Refresh();
    }

    public void RefreshStyleIcon(Style style)
    {
      ListViewItem item = GetStyleItem(style);
      if (item != null)
      {
        _itemsChanged = true;
        style.Invalidate();
        SetItemValues(item, style);
        if (View == View.LargeIcon)
          SetLargeImageSize();
      }
    }

    /// <summary>
    /// Column 0 is the style name; columns 1 and up take the style's value for the field named by
    /// the column header. Missing subitems are appended, and existing ones are overwritten.
    /// </summary>
    private void SetItemValues(ListViewItem item, Style style)
    {
      item.Text = style.Name;
      item.Tag = style;
      if (_ShowValues)
      {
        string value;
        for (int i = 1; i < Columns.Count; i++)
        {
          value = Convert.ToString(style.GetFieldValue(Columns[i].Text));
          if (item.SubItems.Count <= i)
            item.SubItems.Add(value);
          else
            item.SubItems[i].Text = value;
        }
      }
    }

    /// <summary>
    /// Each field column's width is the widest of its header text and every style's value for that
    /// field, measured in this control's font plus 8 px. Field names are gathered in first-seen
    /// order and then sorted alphabetically.
    /// </summary>
    private void CreateColumns(StyleCollection styles)
    {
      Columns.Clear();
      Columns.Add("Style", _StyleColumnWidth, HorizontalAlignment.Left);
      if (_ShowValues)
      {
        int width;
        List<string> fieldNames = new List<string>();
        Dictionary<string,int> fieldWidths = new Dictionary<string, int>();
        Graphics g = this.CreateGraphics();
        foreach (Style s in styles)
        {
          foreach (string f in s.FieldNames)
          {
            if (!fieldNames.Contains(f))
            {
              fieldNames.Add(f);
              fieldWidths[f] = (int) g.MeasureString(f, this.Font).Width + 8;
            }
          }
          // Only fields already seen by this point are measured, including the ones this style
          // just added.
          foreach (string f in fieldNames)
          {
            if (s.ContainsField(f))
            {
              width = (int) g.MeasureString(Convert.ToString(s.GetFieldValue(f)), this.Font).Width + 8;
              if (width > fieldWidths[f])
                fieldWidths[f] = width;
            }
          }
        }

        g.Dispose();
        fieldNames.Sort();
        foreach (string f in fieldNames)
        {
          Columns.Add(f, fieldWidths[f], HorizontalAlignment.Left);
        }
      }
    }
    /// <summary>
    /// Matches by Name, so every item whose style has the same name becomes selected.
    /// </summary>
    private void SelectStyle(Style style)
    {
      foreach (ListViewItem item in Items)
      {
        if (((Style)item.Tag).Name == style.Name)
        {
          item.Selected = true;
        }
      }
    }

    private ListViewItem GetStyleItem(Style style)
    {
      foreach (ListViewItem item in Items)
      {
        // Matches by reference, unlike SelectStyle, which compares names.
        if (item.Tag == style)
          return item;
      }
      return null;
    }

    protected override void OnMouseDown(MouseEventArgs e)
    {
      // Mouse-down events over empty space never reach the base handler.
      if (GetItemAt(e.X,e.Y) != null)
        base.OnMouseDown(e);
    }

    protected override void OnSelectedIndexChanged(EventArgs e)
    {
      if (!_PauseSelChange)
        base.OnSelectedIndexChanged(e);
    }

    protected override void OnAfterLabelEdit(LabelEditEventArgs e)
    {
      // A null Label means the edit was cancelled; otherwise the new text becomes the Style's
      // Name.
      if (e.Label != null)
        ((Style) Items[e.Item].Tag).Name = e.Label;
      base.OnAfterLabelEdit(e);
    }

    private void SetLargeImageSize()
    {
      int imgWidth = _largeImageDimension;
      int imgHeight = _largeImageDimension; 
      Size lgSize;

      if (Items.Count > 0)
      {
        Graphics g = Graphics.FromHwnd(Handle);
        SizeF size;

        const int Incr = 16;


        // Size the image so the text fits in one line
        int textHeight = int.MaxValue;
        // Space left for text below the image in the current item height, with 4 px margin.
        int maxTextHeight = Items[0].Bounds.Height - LargeImageList.ImageSize.Height - 4;
        int textWidth;
        // Text wraps at 16 px wider than the image. While any item's text is taller than allowed,
        // width grows by 8 and height and allowance by 16. From 64x64, one step gives 72x80 with
        // text wrapping at 88 px.
        while (textHeight > maxTextHeight)
        {
          textHeight = 0;
          textWidth = imgWidth + 16;
            foreach (ListViewItem item in Items)
          {
            size = g.MeasureString(item.Text, item.Font, textWidth);
            if (Convert.ToInt32(size.Height) > textHeight)
              textHeight = Convert.ToInt32(size.Height);
          }

          if (textHeight > maxTextHeight)
          {
            imgWidth += 8;
            imgHeight += Incr;
            maxTextHeight += Incr;
          }
        }

      }

      lgSize = new Size(imgWidth, imgHeight);
      // Assigns the size only when it changed, then marks the items as measured.
      if (LargeImageList.ImageSize != lgSize) LargeImageList.ImageSize = lgSize;
      _itemsChanged = false;

    }

    /// <summary>
    /// Hides the base method with new, so only calls made through a StyleListView reference trigger
    /// large-icon sizing.
    /// </summary>
    public new void EndUpdate()
    {
      if (View == View.LargeIcon && _itemsChanged)
      {
        SetLargeImageSize();
      }
      base.EndUpdate();
    }

    public new View View
    {
      get
      {
        return base.View;
      }
      set
      {
        base.View = value;
        // Switching to LargeIcon resizes the images only if items changed since the last sizing.
        if (value == View.LargeIcon && _itemsChanged)
          SetLargeImageSize();
      }
    }

    protected override void OnItemCheck(ItemCheckEventArgs e)
    {
      if (!_IgnoreItemCheck)
      {
        // If the CTRL key is down, make the other items match this one's value
        if (Control.ModifierKeys == Keys.Control)
        {
          _IgnoreItemCheck = true;
          foreach (ListViewItem item in Items)
          {
            if (item.Index != e.Index)
              item.Checked = (e.NewValue == CheckState.Checked);
          }
          _IgnoreItemCheck = false;
        }
      }
      base.OnItemCheck(e);
    }

    protected override void OnColumnClick(ColumnClickEventArgs e)
    {
      StyleItemSorter sorter = (StyleItemSorter) ListViewItemSorter;
      // Clicking the sorted column again toggles ascending and descending. A new column keeps the
      // current order, which is Ascending at first.
      if (sorter.SortColumn == e.Column)
      {
        // We already sorted by this column, rotate the sort order
        switch (sorter.SortOrder)
        {
          case SortOrder.Ascending:
            sorter.SortOrder = SortOrder.Descending;
            break;
          case SortOrder.Descending:
            sorter.SortOrder = SortOrder.Ascending;
            break;
          case SortOrder.None:
            sorter.SortOrder = SortOrder.Ascending;
            break;
        }
      }
      else
        sorter.SortColumn = e.Column;
      Sort();
      base.OnColumnClick(e);
    }

    protected override void OnDrawColumnHeader(DrawListViewColumnHeaderEventArgs e)
    {
        e.DrawDefault = true;
        base.OnDrawColumnHeader(e);
    }

    protected override void OnDrawItem(DrawListViewItemEventArgs e)
    {
      ListViewItem item = e.Item;
      Graphics g = e.Graphics;
      Rectangle rect = e.Bounds;
      Style style = (Style) item.Tag;
      Image img;

      if (item.Selected)
      {
        g.FillRectangle(System.Drawing.Brushes.LightBlue, rect);
      }

      if (View == View.LargeIcon)
      {
        // When a style yields no large icon, the text still starts below the default image height.
        int top = _largeImageDimension;

        if (style != null)
        {
          int x;
          img = style.GetLargeIcon(_Layer);
          if (img != null) 
          {
            // Centres the icon horizontally; for a 100 px wide item and a 64 px icon, x is rect.X
            // + 18.
            x = rect.X + (rect.Width - img.Width) / 2;
            g.DrawImageUnscaled(img, x, rect.Y + 2);
            top = img.Height;
          }

        }
        // Text sits 4 px below the icon's actual height, inset 2 px at each side.
        RectangleF rt = new RectangleF(rect.X + 2, rect.Y + top + 4, rect.Width - 4, rect.Height - top - 4);
        g.DrawString(item.Text, item.Font, Brushes.Black, rt);

      }

      base.OnDrawItem(e);
    }

    protected override void OnDrawSubItem(DrawListViewSubItemEventArgs e)
    {
      ListViewItem item = e.Item;
      Style style = (Style) item.Tag;
      ListViewItem.ListViewSubItem subItem = e.SubItem;
      Graphics g = e.Graphics;
      Rectangle rect = e.Bounds;
      int x, y;
      RectangleF rt;

      // Column 0 draws the check image when CheckBoxes is on, then the style's small icon, each
      // given a 17 px slot. Text starts at rect.X + 36 with checkboxes and rect.X + 19 without,
      // even when no icon is returned.
      if (e.ColumnIndex == 0)
      {
        Image img;
        // Expects every item's Tag to be a Style, since GetSmallIcon is called without a null
        // check.
        img = style.GetSmallIcon(_Layer, e.Graphics);
        x = rect.X + 2;
        if (CheckBoxes)
        {
          if (item.Checked)
          {
            g.DrawImageUnscaled(_CheckedItemImage, x, rect.Y + 1);
          }
          else
          {
            g.DrawImageUnscaled(_UncheckedItemImage, x, rect.Y + 1);
          }
          x += 17;
        }
        if (img != null)
        {
          g.DrawImageUnscaled(img, x, rect.Y + 1);
        }
        x += 17;
      }
      else
        x = rect.X + 2;

      y = rect.Y + 2;
      rt = new RectangleF(x, y, rect.Right - x, rect.Bottom - y);

      g.DrawString(subItem.Text, e.Item.Font, Brushes.Black, rt);

      base.OnDrawSubItem(e);
    }

    protected override void OnKeyDown(KeyEventArgs e)
    {
      // F2 starts label editing only when exactly one item is selected; other keys go to the base
      // handler.
      if (e.KeyCode == Keys.F2 && SelectedItems.Count == 1)
      {
        SelectedItems[0].BeginEdit();
      }
      else
      {
        base.OnKeyDown(e);
      }
    }

    protected override void WndProc(ref Message m)
    {
      int uMsg = m.Msg;

      if ((uMsg == WM_LBUTTONDOWN) ||
          (uMsg == WM_LBUTTONUP) ||
          (uMsg == WM_LBUTTONDBLCLK) ||
          (uMsg == WM_RBUTTONDOWN) ||
          (uMsg == WM_RBUTTONUP) ||
          (uMsg == WM_RBUTTONDBLCLK))
      {
        // The low and high words of LParam are the client x and y of the click; a click that hits
        // no item is dropped before the base ListView can clear the selection.
        if (!_AllowNullSelect)
        {
          Point cursorCoords = new Point(m.LParam.ToInt32());
          ListViewItem item = GetItemAt(cursorCoords.X, cursorCoords.Y);
          if (item == null)
          {
            return;
          }
        }
      }
      base.WndProc(ref m);
    }

    private class StyleItemSorter : IComparer
    {
      private int _sortColumn;
      private SortOrder _sortOrder;

      public StyleItemSorter()
      {
        // Column -1 means unsorted, so Compare returns 0 until a column header is clicked.
        _sortColumn = -1;
        _sortOrder = SortOrder.Ascending;
      }

      public int SortColumn
      {
        get { return _sortColumn; }
        set { _sortColumn = value; }
      }

      public SortOrder SortOrder
      {
        get { return _sortOrder; }
        set { _sortOrder = value; }
      }

      public int Compare(Object x, Object y)
      {
        if (_sortColumn < 0) return 0;
        ListViewItem xitem;
        ListViewItem yitem;

        xitem = (ListViewItem)x;
        yitem = (ListViewItem)y;
        // Items lacking a subitem for the sort column compare as equal, and so do all items when
        // the order is None; otherwise subitem text is compared as strings.
        if (_sortColumn >= xitem.SubItems.Count || _sortColumn >= yitem.SubItems.Count) return 0;
        if (_sortOrder == SortOrder.Ascending)
          return xitem.SubItems[_sortColumn].Text.CompareTo(yitem.SubItems[_sortColumn].Text);
        else if (_sortOrder == SortOrder.Descending)
          return -xitem.SubItems[_sortColumn].Text.CompareTo(yitem.SubItems[_sortColumn].Text);
        else
          return 0;
      }
    }

  }
}
