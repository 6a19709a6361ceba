using System;
using System.Collections;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Drawing;

namespace RenmeLix.BasicUI
{
	/// <summary>
	/// List view that reports scrolling, column header and double-click events
	/// and shows tooltips for truncated item text.
	/// </summary>
	public class CVListView : ListView
	{
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// The tooltip is created here, outside the designer container, so Dispose does not release
		/// it.
		/// </summary>
		public CVListView()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			_ItemTip = new ToolTip();
			_ItemTip.AutomaticDelay = 500;
			_ItemTip.Active = true;
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null)
				{
					components.Dispose();
				}
			}

			// Exceptions thrown while the base control disposes are swallowed.
			try 
			{
				base.Dispose( disposing );
			}
			catch (Exception)
			{
			}
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			//
			// CVListView
			//
			this.Name = "CVListView";
		}
		#endregion


		//wm_notify constants
		private static int WM_NOTIFY = 0x004E;
		private static int WM_HSCROLL = 0x0114;
		private static int WM_VSCROLL = 0x0115;
		private static int WM_MOUSEMOVE = 0x0200;
		private static int WM_LBUTTONDOWN = 0x0201;
		private static int WM_LBUTTONUP = 0x0202;
		private static int WM_LBUTTONDBLCLK = 0x0203;
		private static int WM_PARENTNOTIFY = 0x0210;

		/// <summary>
		/// Header notification codes are negative offsets from HDN_FIRST (-300); WndProc sends
		/// codes below -300 to HeaderNotification.
		/// </summary>
		private static int HDN_BEGINDRAG = ((0 - 300) - 10); //-310
		private static int HDN_ENDDRAG = ((0 - 300) - 11);  //-311
		private static int HDN_ITEMCHANGING = ((0 - 300) - 20); //-320
		private static int HDN_ITEMCHANGED = ((0 - 300) - 21); //-321

		//listview messages
		private static int LVM_FIRST = 0x1000;
		private static uint LVM_GETCOLUMN = Convert.ToUInt32(LVM_FIRST + 95); 
		private static uint LVM_SETCOLUMN = Convert.ToUInt32(LVM_FIRST + 96);
		private static uint LVM_SETCOLUMNORDERARRAY = Convert.ToUInt32(LVM_FIRST + 58);
		private static uint LVM_GETCOLUMNORDERARRAY = Convert.ToUInt32(LVM_FIRST + 59);
		private static uint LVM_GETCOLUMNWIDTH = Convert.ToUInt32(LVM_FIRST + 29);

		/// <summary>
		/// Flag marking the column order field in a column structure.
		/// </summary>
		private static uint LVCF_ORDER = Convert.ToUInt32(32); //0x00000020;


		//dll's
		[DllImport("user32.dll", EntryPoint="SendMessage", CharSet=CharSet.Auto, SetLastError=true)] 
		public extern static int SendMessageArray(IntPtr hWnd, uint msg, int wParam, int[] lParam);
		
		[DllImport("user32.dll", EntryPoint="SendMessage", CharSet=CharSet.Auto, SetLastError=true)] 
		public extern static int SendMessageUInt32(IntPtr hWnd, uint msg, int wParam, uint lParam);

		[DllImport("user32.dll", EntryPoint="GetScrollPos", CharSet=CharSet.Auto, SetLastError=true)] 
		public extern static int GetScrollPos(IntPtr hWnd, int nBar);


		//mouse key constants
		private static int MK_LBUTTON = Convert.ToInt32(0x0001);

		//listview events
		public delegate void HorizontalScrollEventHandler(int iScrollPos);
		public event HorizontalScrollEventHandler HorizontalScroll;

		public delegate void VerticalScrollEventHandler(int iScrollPos);
		public event VerticalScrollEventHandler VerticalScroll;

		public delegate void ColumnHeaderMouseUpEventHandler();
		public event ColumnHeaderMouseUpEventHandler ColumnHeaderMouseUp;

		public delegate void ColumnHeaderEndDragEventHandler(int iColumn);
		public event ColumnHeaderEndDragEventHandler ColumnHeaderEndDrag;

		public delegate void ColumnHeaderSizingEventHandler(int iColumn);
		public event ColumnHeaderSizingEventHandler ColumnHeaderSizing;

		public delegate void ItemDoubleClickEventHandler(ListViewItem item);
		public event ItemDoubleClickEventHandler ItemDoubleClick;

		//vars
		private bool _bColumnEndDrag = false;
		/// <summary>
		/// Set by HDN_ENDDRAG and reported once the header releases mouse capture, after the drop
		/// has taken place.
		/// </summary>
		private int _iDraggedColumn;

		#region overrides
		protected override void WndProc(ref Message m)
		{		
			Point pt = new Point();
			NMHDR nmhdr = new NMHDR();
		
			if (m.Msg == CVListView.WM_NOTIFY)
			{
				//for notification sent from custom controls
				nmhdr = (NMHDR)m.GetLParam(typeof(NMHDR));
				// NM_RELEASEDCAPTURE also arrives after ordinary header clicks; the end-drag event
				// fires only once a drag has set the flag, and the flag is cleared on capture release.
				if (nmhdr.code == -16/*NM_RELEASEDCAPTURE */)
				{
					if (_bColumnEndDrag && ColumnHeaderEndDrag != null)
						ColumnHeaderEndDrag(_iDraggedColumn);
					_bColumnEndDrag = false;
				}
				else if (nmhdr.code < -300)
				{
					NMHEADER header = (NMHEADER)m.GetLParam(typeof(NMHEADER));
					HeaderNotification(ref header);
				}			
			}
			else if (m.Msg == CVListView.WM_HSCROLL)
			{
				if (HorizontalScroll != null) 
					HorizontalScroll(GetHScrollPos());
			}
			else if (m.Msg == CVListView.WM_VSCROLL)
			{
				if (VerticalScroll != null) 
					VerticalScroll(GetVScrollPos());
			}
			else if (m.Msg == CVListView.WM_LBUTTONDBLCLK)
			{
				// The double-click is fully handled here and returns without calling base.WndProc,
				// so the default ListView double-click processing does not run.
				pt = GetPoint(m.LParam.ToInt32());
				OnMyDoubleClick(pt);
				m.Result = IntPtr.Zero;
				return;
			} 

			base.WndProc(ref m);
			
		}
		#endregion

		/// <summary>
		/// deal with header notifications
		/// </summary>
		/// <param name="nmhdr"></param>
		private void HeaderNotification(ref NMHEADER nmhdr)
		{
			// Only end-drag and item-changing are acted on; begin-drag and item-changed are
			// received and ignored.
			if (nmhdr.hdr.code == HDN_BEGINDRAG)
			{
			}
			else if (nmhdr.hdr.code == HDN_ENDDRAG)
			{
				_bColumnEndDrag = true;
				_iDraggedColumn = nmhdr.iItem;
			}
			else if (nmhdr.hdr.code == HDN_ITEMCHANGED)
			{
			}
			else if (nmhdr.hdr.code == HDN_ITEMCHANGING)
			{
				// HDN_ITEMCHANGING fires repeatedly while a column is being resized, before the
				// width is applied.
				if (ColumnHeaderSizing != null)
					ColumnHeaderSizing(nmhdr.iItem);
			}

		}


		/// <summary>
		/// static versions of send message
		/// </summary>
		public static void SetColumnOrderArray(IntPtr hWnd, int len, ref int[] array)
		{
			int iRet = 0;
			iRet = SendMessageArray(hWnd, LVM_SETCOLUMNORDERARRAY, Convert.ToInt32(len), array);
		}

		/// <summary>
		/// get the point from the l param
		/// </summary>
		/// <param name="l"></param>
		/// <returns></returns>
		private Point GetPoint(int l)
		{
			Point pt = new Point();
			// Low 16 bits are x and high 16 bits are y. Example: 0x00140032 gives x = 50, y = 20.
			pt.X = (l % 65536);
			pt.Y = Convert.ToInt32((l / 65536));
			return pt;
		}


	
		/// <summary>
		/// set column width
		/// </summary>
		/// <param name="iColumn"></param>
		/// <param name="iWidth"></param>
		public void SetColumnWidth(int iColumn, int iWidth)
		{
			this.Columns[iColumn].Width = iWidth;
		}

		/// <summary>
		/// get column width 
		/// </summary>
		/// <param name="iColumn"></param>
		public int GetColumnWidth (int iColumn)
		{
			// Asks the native control directly, so the width reflects any resize by the user.
			return SendMessageUInt32(this.Handle, LVM_GETCOLUMNWIDTH, Convert.ToInt32(iColumn), Convert.ToUInt32(0));
		}

		/// <summary>
		/// Return y pos of VerticallScrolle bar
		/// </summary>
		/// <returns></returns>
		public int GetVScrollPos()
		{
			return GetScrollPos(Handle, Convert.ToInt32(ScrollBarChoice.SB_VERT));
		}

		/// <summary>
		/// Return x pos of htat awful Horizontal Scroll Bar
		/// </summary>
		/// <returns></returns> 
		public int GetHScrollPos()
		{
			return GetScrollPos(Handle, Convert.ToInt32(ScrollBarChoice.SB_HORZ));
		}

		/// <summary>
		/// Set column order
		/// </summary>
		public void SetColumnOrder(ArrayList iOrder)
		{
			// Entries are column indexes in display order; the array length is passed as the
			// count.
			int[] array = new int[iOrder.Count];
			int i = 0;
			//transform array list to an int[]
			for (i = 0; i < iOrder.Count; i ++)
				array[i] = Convert.ToInt32(iOrder[i]);

			int iRes = 0;				 
			//set the order
			iRes = SendMessageArray(Handle, LVM_SETCOLUMNORDERARRAY, 
				Convert.ToInt32(iOrder.Count), array);
		}

		/// <summary>
		/// returncs an array corresponding to the order in which the columns are displayed
		/// </summary>
		/// <returns></returns>
		public ArrayList GetColumnOrder()
		{
			
			// The native control fills the array; its length must equal Columns.Count.
			int[] array = new int[Columns.Count];
			ArrayList iOrder = new ArrayList();
			int count = Columns.Count;
			int i = 0;
			
			//get the order
			SendMessageArray(Handle, LVM_GETCOLUMNORDERARRAY, Convert.ToInt32(count), array);
			for (i = 0; i < count; i ++)
				iOrder.Add(array[i]);

			return iOrder;

		}

		private ToolTip _ItemTip;
		private bool  _displayIconTooltips = false;
		private ListViewItem.ListViewSubItem _lastSubItem = null;
		private bool _iconTooltipOn = false;

		public bool UseItemTagForIconTooltip
		{
			set {_displayIconTooltips = value;}
			get {return _displayIconTooltips;}
		}
		/// <summary>
		/// A tooltip is shown only for icon tags or for text wider than its space less 5 pixels,
		/// and again only when the hovered sub item changes.
		/// </summary>
		protected override void OnMouseHover(EventArgs e)
		{
			// Get the point and hit location
			Point pt = PointToClient(MousePosition);
			ListViewHitTestInfo hit = HitTest(pt);			

			// Determine if we only want to show tooltips when the item name text is longer than fits before being truncated.
			// In this case we don't want to show text if it will in fact fit before being truncated.
			bool isIconTooltip = false;
			string text = "";
			int availableTextSpace = 0;
			if (hit.Item != null)
			{
				// SubItems[0] is the item's own text; other sub items take their width from their
				// own bounds.
				if (hit.SubItem != null && hit.SubItem != hit.Item.SubItems[0])
				{
					text = hit.SubItem.Text;
					availableTextSpace = hit.SubItem.Bounds.Width;
				}
				else
				{
					ListViewItem item = hit.Item;
					Rectangle itemIconBounds = item.GetBounds(ItemBoundsPortion.Icon);
					if (itemIconBounds.Contains(pt))
					{
						// hovering over icon
						if (_displayIconTooltips && item.Tag != null)
						{
							text = item.Tag.ToString();
							isIconTooltip = true;
						}
					}
					else
					{
						text = item.Text;
					}
					// The name text gets the first column's width minus the space up to the icon's
					// right edge.
					availableTextSpace = Columns[0].Width - itemIconBounds.Right;
				}
			}
			// With no item hit, text is empty and the space is 0, so the check fails and any
			// tooltip is hidden.
			float textWidth;
			using (Graphics g = CreateGraphics())
				textWidth = g.MeasureString(text, this.Font).Width;
			if (isIconTooltip || textWidth > availableTextSpace - 5)

			{
				// Items are considered the same if they are the same listview item, sub item.
				// If the item is different, we will want to show tooltips again
				// even if we don't move the mouse after hiding from a mouse click.  
				// Also, if we're showing an icon tooltip and the icon tooltip was previously turned off 
				// (e.g., by first hovering over the name), we want to show the icon tooltip again.
				if (_lastSubItem != hit.SubItem || (isIconTooltip && !_iconTooltipOn))
				{
					_lastSubItem = hit.SubItem;
					_iconTooltipOn = isIconTooltip;

					// tooltip code
					_ItemTip.Show(text, this, pt.X, pt.Y+50, _ItemTip.AutoPopDelay);
				}
			}
			else
			{
				// Not enough overflow of the text require a tooltip.
				// Hide the tooltip in case we were showing it.
				_ItemTip.Hide(this);
				_lastSubItem = null;
				_iconTooltipOn = false;
			}
			base.OnMouseHover(e);
		}


		/// <summary>
		/// override this to only show the tool tip display if over the same subitem as last time
		/// </summary>
		/// <param name="e"></param>
		protected override void OnMouseMove(MouseEventArgs e)
		{
			// Get the point and hit location; a point outside the list hits nothing (mono's HitTest
			// refuses one left of or above it, and mono hands the list moves at such points).
			ListViewHitTestInfo hit = ClientRectangle.Contains(e.Location) ? HitTest(e.X, e.Y) : new ListViewHitTestInfo(null, null, ListViewHitTestLocations.None);

			// We want to hide tooltips when the user moves off the item they were hovering over that triggered
			// the tooltip.  We also want to hide icon tooltips when the user moves off the icon but not off the
			// name text.
			if (hit.SubItem != _lastSubItem)
			{
				// Clear last sub item on item change (we are not hitting the item we where just visiting)
				_ItemTip.Hide(this);
				_lastSubItem = null;
			}
			else if (hit.Item != null)
			{
				Rectangle iconBounds = hit.Item.GetBounds(ItemBoundsPortion.Icon);
				// A state change is either the pointer entering or leaving the icon while a text
				// tooltip or an icon tooltip is showing; the tooltip is reset until the next
				// hover.
				if (iconBounds.Contains(new Point(e.X, e.Y)) ^ _iconTooltipOn)
				{
					// XOR:  if the mouse location is/was contained by the icon xor we don't currently show an icon tooltip.
					// i.e., if the mouse hovered over the icon xor we're currently showing an icon tooltip, we need to 
					// reset the state, hiding the tooltip, until the tooltip gets shown again by hovering and the
					// OnMouseHover method does whatever appropriate thing it's supposed to based on icon/text checks.
					_ItemTip.Hide(this);
					_lastSubItem = null;
				}
			}
			base.OnMouseMove (e);
		}

		protected override void OnMouseLeave(EventArgs e)
		{
			// EVENT - This control is Exited
			// Hide the tip window and reset the last sub item 
			// so it will be redrawn when the cursor reenter the control...

			_ItemTip.Hide(this);
			_lastSubItem = null;
			_iconTooltipOn = false;
			base.OnMouseLeave (e);
		}

		/// <summary>
		/// Passes the item under the pointer, which is null when the double-click lands on empty
		/// space.
		/// </summary>
		private void OnMyDoubleClick(Point pt)
		{
			if (ItemDoubleClick != null)
				ItemDoubleClick(this.GetItemAt(pt.X, pt.Y));

			// Raises the DoubleClick event, which base.WndProc would otherwise raise but is
			// skipped.
			base.OnDoubleClick(EventArgs.Empty);
		}


		/// <summary>
		/// Send left button down to send click
		/// </summary>
		/// <param name="hWnd"></param>
		/// <param name="pt"></param>
		public static void SendLButtonDown(IntPtr hWnd, Point pt)
		{
			int lParam = 0;
			lParam = 0;
			// Packs y into the high 16 bits and x into the low 16 bits; 2^16 = 65536. Example:
			// (50, 20) gives 0x00140032.
			lParam = lParam | (pt.Y * (((int) (Math.Pow(2, ((8*2)))))));
			lParam = lParam | (pt.X);
			SendMessageUInt32(hWnd, Convert.ToUInt32(WM_LBUTTONDOWN), MK_LBUTTON, Convert.ToUInt32(lParam));
		}

		/// <summary>
		/// Send left button up to send click
		/// </summary>
		/// <param name="hWnd"></param>
		/// <param name="pt"></param>
		public static void SendLButtonUp(IntPtr hWnd, Point pt)
		{
			int lParam = 0;
			lParam = 0;
			lParam = lParam | (pt.Y * (((int) (Math.Pow(2, ((8*2)))))));
			lParam = lParam | (pt.X);
			SendMessageUInt32(hWnd, Convert.ToUInt32(WM_LBUTTONUP ), MK_LBUTTON, Convert.ToUInt32(lParam));
		}

		/// <summary>
		/// Adds column widths in display order; returns the column index under x, or -1 past the
		/// last column.
		/// </summary>
		public int GetColumnAt(int x)
		{
			ArrayList arrOrder = GetColumnOrder();
			ColumnHeader header = null;
			int iTotalWidth=0;

			iTotalWidth = 0;
			foreach (int iCol in arrOrder)
			{
				header = Columns[iCol];
				// A point on a shared edge belongs to the column on the left.
				if (iTotalWidth <= x && iTotalWidth + header.Width >= x)
					return iCol;
				else
					iTotalWidth+= header.Width;
			}
			return -1;
		}

		public int GetColumnLeft(int iColumn)
		{
			ArrayList arrOrder = GetColumnOrder(); 
			int i = 0;
			int iPos = 0;

			iPos = 0;
			for (i = 0; i < arrOrder.Count; i ++)
			{
				if (Convert.ToInt32(arrOrder[i]) == iColumn)
					return iPos;
				else
					iPos += Columns[Convert.ToInt32(arrOrder[i])].Width;
			}
			// A column that is not found gives 0, the same as the first displayed column.
			return 0;
		}
	}
}
