using System;
using System.Runtime.InteropServices;

namespace RenmeLix.Scene
{
	/// <summary>
	/// Represents a Windows tree view control.
	/// </summary>
	public class CVTree
	{
		/// <summary>
		/// lParam is an IntPtr so a structure copied into AllocHGlobal memory can be passed as the
		/// message's pointer argument.
		/// </summary>
		[DllImport("user32.dll", CharSet=CharSet.Auto, SetLastError=true)]
		public extern static IntPtr SendMessage(IntPtr hWnd, int iMsg, int wParam, IntPtr lParam);

		// access to the window
		private IntPtr _hWnd;
		public IntPtr hWnd 
		{
			get { return _hWnd; }
		}

		/// <summary>
		/// Wraps an existing tree view window. No message is sent here, so a bad handle only shows
		/// up on the first call.
		/// </summary>
		public CVTree(IntPtr hWnd)
		{
			this._hWnd = hWnd;
		}

		// tvm constants
		private const int TV_FIRST = 0x1100;
		private const int TVM_INSERTITEM =			TV_FIRST;
		private const int TVM_GETIMAGELIST =		TV_FIRST + 8;
		private const int TVM_GETNEXTITEM =			TV_FIRST + 10;
		private const int TVM_GETITEM =				TV_FIRST + 12;
		private const int TVM_SETITEM =				TV_FIRST + 13;
		private const int TVM_HITTEST =				TV_FIRST + 17;


		// tvgn constants
		private const int TVGN_ROOT =				0;
		private const int TVGN_NEXT =				1;
		private const int TVGN_PREVIOUS =			2;
		private const int TVGN_PARENT =				3;
		private const int TVGN_CHILD =				4;
		private const int TVGN_FIRSTVISIBLE =		5;
		private const int TVGN_NEXTVISIBLE =		6;
		private const int TVGN_PREVIOUSVISIBLE =	7;
		private const int TVGN_DROPHILITE =			8;
		private const int TVGN_CARET =				9;
		private const int TVGN_LASTVISIBLE =		10;

		// tvif constants
		private const int TVIF_TEXT =				0x0001;
		private const int TVIF_IMAGE =				0x0002;
		private const int TVIF_PARAM =				0x0004;
		private const int TVIF_STATE =				0x0008;
		private const int TVIF_HANDLE =				0x0010;
		private const int TVIF_SELECTEDIMAGE =		0x0020;
		private const int TVIF_CHILDREN = 			0x0040;
		private const int TVIF_INTEGRAL = 			0x0080;
		private const int TVIF_DI_SETITEM = 		0x1000;

		// additional special case hInsertAfters for TVINSERTTIEM
		// specifes that the new item should be sorted via the 
		// TreeView_SortChildren{Cb} function
		private static IntPtr TVI_ROOT = new IntPtr(-0x10000); 
		private static IntPtr TVI_FIRST = new IntPtr(-0x0FFFF); 
		private static IntPtr TVI_LAST = new IntPtr(-0x0FFFE); 
		private static IntPtr TVI_SORT = new IntPtr(-0x0FFFD);

		/// <summary>
		/// Returns the image list.
		/// </summary>
		public CVImageList ImageList
		{
			get
			{
				// A wParam of 0 asks for the normal image list. Null means no list is attached to
				// the control.
				IntPtr hList = SendMessage(_hWnd, TVM_GETIMAGELIST, (int) 0, (IntPtr) 0); 
				if(hList.ToInt32() != 0) return (new CVImageList( (IntPtr) hList ) );
				else return null;
			}
		}

		/// <summary>
		/// Returns the root tree node.
		/// </summary>
		public CVTreeNode RootNode
		{
			get
			{
				IntPtr hNode = new IntPtr(0);
				// TVGN_ROOT returns the topmost item. A zero handle means the tree is empty, and
				// null is returned.
				hNode = SendMessage(_hWnd, TVM_GETNEXTITEM, (int) TVGN_ROOT, (IntPtr) 0); 
				int i = Marshal.GetLastWin32Error(); //check for error
				if(((IntPtr)hNode).ToInt32() == 0)
				{
					return null;
				}
				else return GetNode(hNode);
			}
		}

		/// <summary>
		/// Creates a root node by using the given text string.
		/// </summary>
		public CVTreeNode MakeRootNode(string text)
		{
			IntPtr hMem = new IntPtr(0);
			TVITEMEX tvi = new TVITEMEX();
			TVINSERTITEM tvInsert = new TVINSERTITEM();
			// take care of the insert requirements
			tvInsert.pszText = Marshal.StringToHGlobalAnsi(text);
			tvInsert.cchTextMax = text.Length + 1;
			tvInsert.mask = TVIF_TEXT | TVIF_STATE | TVIF_IMAGE | TVIF_SELECTEDIMAGE;
			// Using TVI_ROOT as both parent and insert-after places the item at the top level.
			tvInsert.hInsertAfter = TVI_ROOT;
			tvInsert.hParent = TVI_ROOT;
			// send the insert message with remote mem
			hMem = Marshal.AllocHGlobal(52); //TVINSERTITEM is 52 wide
			// Pass false because hMem is freshly allocated and holds nothing to release first.
			Marshal.StructureToPtr(tvInsert, hMem, false);
			// The result is the new item's handle. Zero means the insert failed and null is
			// returned.
			tvi.hItem = SendMessage(_hWnd, TVM_INSERTITEM, (int) 0, (IntPtr) hMem); 
			int i = Marshal.GetLastWin32Error(); //check for error
			if(((IntPtr)tvi.hItem).ToInt32() == 0)
			{
				return null;
			}
			// update the item from the structure
			Marshal.PtrToStructure(hMem, tvInsert);
			// clean up and create new struct
			Marshal.FreeHGlobal(hMem);
			Marshal.FreeHGlobal(tvi.pszText);
			// The ANSI text buffer passes to the returned node, whose finalizer frees it.
			tvi.pszText = tvInsert.pszText;
			tvi.cchTextMax = tvInsert.cchTextMax;
			tvi.mask = tvInsert.mask;
			return new CVTreeNode(this, tvi);
		}

		/// <summary>
		/// Adds a child to the TreeNode.
		/// </summary>
		public CVTreeNode AddChild(CVTreeNode parent, string text)
		{
			IntPtr hMem = new IntPtr(0);
			TVITEMEX tvi = new TVITEMEX();
			TVINSERTITEM tvInsert = new TVINSERTITEM();
			// take care of the insert requirements
			tvInsert.pszText = Marshal.StringToHGlobalAnsi(text);
			tvInsert.cchTextMax = text.Length + 1;
			tvInsert.mask = TVIF_TEXT | TVIF_STATE | TVIF_IMAGE | TVIF_SELECTEDIMAGE;
			// TVI_LAST appends after the existing children, so the order of calls sets the display
			// order.
			tvInsert.hInsertAfter = TVI_LAST;
			// Reading TVITEMEX re-queries the control before its hItem is used as the parent.
			tvInsert.hParent = parent.TVITEMEX.hItem;
			// send the insert message with remote mem
			hMem = Marshal.AllocHGlobal(52); //TVINSERTITEM is 52 wide
			Marshal.StructureToPtr(tvInsert, hMem, false);
			tvi.hItem = SendMessage(_hWnd, TVM_INSERTITEM, (int) 0, (IntPtr) hMem); 
			int i = Marshal.GetLastWin32Error(); //check for error
			if(((IntPtr)tvi.hItem).ToInt32() == 0)
			{
				return null;
			}
			// update the item from the structure
			Marshal.PtrToStructure(hMem, tvInsert);
			// clean up and create new struct
			Marshal.FreeHGlobal(hMem);
			Marshal.FreeHGlobal(tvi.pszText);
			tvi.pszText = tvInsert.pszText;
			tvi.cchTextMax = tvInsert.cchTextMax;
			tvi.mask = tvInsert.mask;
			return new CVTreeNode(this, tvi);
		}

		/// <summary>
		/// Returns the tree node at the given x,y position.
		/// </summary>
		public CVTreeNode GetNodeAt(int x, int y)
		{
			// x and y are in the tree window's client coordinates. Null means the point is not
			// over an item.
			IntPtr hMem = new IntPtr(0);
			TVHITTESTINFO tvhit = new TVHITTESTINFO();
			IntPtr hNode = new IntPtr(0);
			tvhit.x = x;
			tvhit.y = y;
			// get the info remotely on the bounding rect
			hMem = Marshal.AllocHGlobal(16); //TVHITTESTINFO is 16 wide
			Marshal.StructureToPtr(tvhit, hMem, false);
			// send the message
			hNode = SendMessage(_hWnd, TVM_HITTEST, (int) 0, (IntPtr) hMem);
			// update the item from the structure
			Marshal.PtrToStructure(hMem, tvhit);
			// free resources
			Marshal.FreeHGlobal(hMem);
			// test for failure
			if(((IntPtr)hNode).ToInt32() == 0) 
			{
				return null;
			}
			else
				// create new node based on item
				return GetNode(hNode);
		}
		
		/// <summary>
		/// Returns a tree node given a tree node item.
		/// </summary>
		public CVTreeNode GetNode(IntPtr hNode)
		{
			// Builds a node for an existing item handle. The returned node owns the new text
			// buffer.
			IntPtr hMem = new IntPtr(0);
			TVITEMEX tvi = new TVITEMEX();
			IntPtr pszText = new IntPtr(0);
			// initialize string buffer
			pszText = Marshal.AllocHGlobal(100 + 1); //strings copied later get treated as wstrings
			hMem = Marshal.AllocHGlobal(44); //TVITEMEX is 44 wide
			// The mask selects which fields TVM_GETITEM fills. TVIF_CHILDREN fills cChildren,
			// which Children reads.
			tvi.mask = TVIF_TEXT | TVIF_IMAGE | TVIF_STATE | TVIF_SELECTEDIMAGE | TVIF_CHILDREN;
			tvi.hItem = hNode;
			tvi.pszText = pszText;
			tvi.cchTextMax = 100;
			Marshal.StructureToPtr(tvi, hMem, false);
			// send the message
			SendMessage(_hWnd, TVM_GETITEM, (int) 0, (IntPtr) hMem);
			// update local structure
			// copy the item struct off the remote memory to the local one
			Marshal.PtrToStructure(hMem, tvi);
			// free resources
			Marshal.FreeHGlobal(hMem);
			// create new node based on item
			return new CVTreeNode(this, tvi);
		}
		
	}
}
