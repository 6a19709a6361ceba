using System;
using System.Drawing;
using System.Runtime.InteropServices;

namespace RenmeLix.Scene
{
	/// <summary>
	/// Represents a Windows tree view node.
	/// </summary>
	public class CVTreeNode
	{
		[DllImport("user32.dll", CharSet=CharSet.Auto, SetLastError=true)]
		public extern static IntPtr SendMessage(IntPtr hWnd, int iMsg, int wParam, IntPtr lParam);

		/// <summary>
		/// Local copy of the item. Changes reach the control only through SetItem.
		/// </summary>
		private TVITEMEX _Item;
		private CVTree _Tree;
		/// <summary>
		/// While true, property setters change only the local copy. Call Update once the batch of
		/// changes is done.
		/// </summary>
		private bool _bSuspend = false;
		/// <summary>
		/// Nothing in this class clears this flag, so every read of TVITEMEX re-queries the
		/// control unless updates are suspended.
		/// </summary>
		private bool _bOld = true;
		
		// tvm constants
		private const int TV_FIRST = 0x1100;
		private const int TVM_GETNEXTITEM =			TV_FIRST + 10;
		private const int TVM_GETITEM =				TV_FIRST + 12;
		private const int TVM_SETITEM =				TV_FIRST + 13;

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

		public CVTreeNode(CVTree tree, TVITEMEX Item)
		{
			this._Tree = tree;
			this._Item = Item;
		}

		/// <summary>
		/// Each node must own its own text buffer, because the finalizer frees it.
		/// </summary>
		~CVTreeNode()
		{
			Marshal.FreeHGlobal(_Item.pszText);
		}

		/// <summary>
		/// Suspends update of the underlying item until the value is set
		/// to false.
		/// </summary>
		public bool SuspendUpdate
		{
			get { return (_bSuspend); }
			set { _bSuspend = value; }
		}

		/// <summary>
		/// Sets/returns the selected image of the node.
		/// </summary>
		public int SelectedImage
		{
			// Reads through TVITEMEX, so the value is refreshed from the control first unless updates are suspended.
			get { return (this.TVITEMEX.iSelectedImage); }
			set { 
				_Item.iSelectedImage = value;
				if(_bSuspend == false)
					SetItem();
			}
		}

		/// <summary>
		/// Sets/return the image of the node.
		/// </summary>
		public int Image
		{
			get { return (this.TVITEMEX.iImage); }
			set {
				_Item.iImage = value;
				if(_bSuspend == false)
					SetItem();
			}
		}

		/// <summary>
		/// Sets/returns the text of the node.
		/// </summary>
		public string Text
		{
			// Reads the local buffer without asking the control again.
			get { return (Marshal.PtrToStringAnsi(_Item.pszText)); }
			set { 
				// The old buffer is freed before it is replaced, so each node holds one
				// allocation.
				Marshal.FreeHGlobal(_Item.pszText);
				_Item.pszText = Marshal.StringToHGlobalAnsi(value); 
				// This is a character count including the terminator. "Parks" gives 6.
				_Item.cchTextMax = value.Length + 1; 
				if(_bSuspend == false)
					SetItem();
			}
		}

		/// <summary>
		/// Returns the number of children the node has.
		/// </summary>
		public int Children
		{
			// cChildren as the control reports it. A plain tree view flags whether children exist
			// rather than counting them.
			get { return (this.TVITEMEX.cChildren); }
		}

		/// <summary>
		/// Returns/sets the underlying TVITEMEX for the node.
		/// </summary>
		public TVITEMEX TVITEMEX
		{
			get { 
				if(_bOld == true && _bSuspend == false) //update value from the tree
				{
					IntPtr hMem = new IntPtr(0);
					// initialize string buffer
					hMem = Marshal.AllocHGlobal(44); //TVITEMEX is 44 wide
					_Item.mask = TVIF_TEXT | TVIF_IMAGE | TVIF_STATE | TVIF_SELECTEDIMAGE | TVIF_CHILDREN;
					Marshal.StructureToPtr(_Item, hMem, false);
					// send the message
					SendMessage(_Tree.hWnd, TVM_GETITEM, (int) 0, hMem);
					// update local structure
					// copy the item struct off the remote memory to the local one
					Marshal.PtrToStructure(hMem, _Item);
					// free resources
					Marshal.FreeHGlobal(hMem);
				}
				return(_Item); 
			}
			set { _Item = value; }
		}

		/// <summary>
		/// Resets the item at the server.
		/// </summary>
		public void Update()
		{
			// Pushes the local copy even when SuspendUpdate is true.
			SetItem();
		}

		//
		// internal worker functions
		//
		private void SetItem()
		{
			IntPtr hMem = new IntPtr(0);
			// create memory
			hMem = Marshal.AllocHGlobal(44); //TVITEMEX is 44 wide
			// copy struct values to remote
			Marshal.StructureToPtr(_Item, hMem, false);
			// send the message
			SendMessage(_Tree.hWnd, TVM_SETITEM, (int) 0, hMem);
			// free remote
			Marshal.FreeHGlobal(hMem);
		}

		/// <summary>
		/// Add a child to the current node.
		/// </summary>
		public CVTreeNode AddChild(string text)
		{
			// insert the new child to the end of the existing children
			return (_Tree.AddChild(this, text));
		}

		/// <summary>
		/// Returns the first child in the TreeNode.
		/// </summary>
		public CVTreeNode GetFirstChild()
		{
			IntPtr hMem = new IntPtr(0);
			TVITEMEX tvi = new TVITEMEX();
			// create item
			hMem = Marshal.AllocHGlobal(44); //TVITEMEX is 44 wide
			// TVGN_CHILD from this item gives its first child. Zero means there are no children.
			tvi.hItem = SendMessage(_Tree.hWnd, TVM_GETNEXTITEM, (int) TVGN_CHILD, this._Item.hItem);
			int i = Marshal.GetLastWin32Error(); //check for error
			if(((IntPtr)tvi.hItem).ToInt32() == 0)
			{
				return null;
			}
			// update local structure
			tvi.pszText = Marshal.AllocHGlobal(100 + 1); //string copied later gets treated as wstring
			tvi.cchTextMax = 100;
			tvi.mask = TVIF_TEXT | TVIF_IMAGE | TVIF_STATE | TVIF_SELECTEDIMAGE | TVIF_CHILDREN;
			// copy struct values to remote
			Marshal.StructureToPtr(tvi, hMem, true);
			// send the message
			if(((IntPtr)SendMessage(_Tree.hWnd, TVM_GETITEM, (int) 0, hMem)).ToInt32() == 0)
			{
				i = Marshal.GetLastWin32Error(); //check for error
				return null;
			}
			// copy the item struct off the remote memory to the local one
			Marshal.PtrToStructure(hMem, tvi);
			// free resources
			Marshal.FreeHGlobal(hMem);
			// create new node based on item
			return new CVTreeNode(this._Tree, tvi);
		}
		
		/// <summary>
		/// Returns the next child in the TreeNode given the current child.
		/// </summary>
		public CVTreeNode GetNextChild(CVTreeNode curChild)
		{
			IntPtr hMem = new IntPtr(0);
			TVITEMEX tvi = new TVITEMEX();
			// create item
			hMem = Marshal.AllocHGlobal(44); //TVITEMEX is 44 wide
			// The lookup starts from curChild alone. This node's handle is not used, so any item's
			// next sibling comes back.
			tvi.hItem = SendMessage(_Tree.hWnd, TVM_GETNEXTITEM, (int) TVGN_NEXT, curChild.TVITEMEX.hItem);
			int i = Marshal.GetLastWin32Error(); //check for error
			if(((IntPtr)tvi.hItem).ToInt32() == 0)
			{
				return null;
			}
			// update local structure
			tvi.pszText = Marshal.AllocHGlobal(100 + 1); //string copied later gets treated as wstring
			tvi.cchTextMax = 100;
			tvi.mask = TVIF_TEXT | TVIF_IMAGE | TVIF_STATE | TVIF_SELECTEDIMAGE | TVIF_CHILDREN;
			// copy struct values to remote
			Marshal.StructureToPtr(tvi, hMem, true);
			// send the message
			if(((IntPtr)SendMessage(_Tree.hWnd, TVM_GETITEM, (int) 0, hMem)).ToInt32() == 0)
			{
				i = Marshal.GetLastWin32Error(); //check for error
				return null;
			}
			// copy the item struct off the remote memory to the local one
			Marshal.PtrToStructure(hMem, tvi);
			// free resources
			Marshal.FreeHGlobal(hMem);
			// create new node based on item
			return new CVTreeNode(this._Tree, tvi);
		}

		/// <summary>
		/// Returns the next sibling of the current TreeNode.
		/// </summary>
		public CVTreeNode GetNextSibling()
		{
			IntPtr hMem = new IntPtr(0);
			TVITEMEX tvi = new TVITEMEX();
			// create item
			hMem = Marshal.AllocHGlobal(44); //TVITEMEX is 44 wide
			// Same as GetNextChild, but it starts from this node's own handle.
			tvi.hItem = SendMessage(_Tree.hWnd, TVM_GETNEXTITEM, (int) TVGN_NEXT, this.TVITEMEX.hItem);
			int i = Marshal.GetLastWin32Error(); //check for error
			if(((IntPtr)tvi.hItem).ToInt32() == 0)
			{
				return null;
			}
			// update local structure
			tvi.pszText = Marshal.AllocHGlobal(100 + 1); //string copied later gets treated as wstring
			tvi.cchTextMax = 100;
			tvi.mask = TVIF_TEXT | TVIF_IMAGE | TVIF_STATE | TVIF_SELECTEDIMAGE | TVIF_CHILDREN;
			// copy struct values to remote
			Marshal.StructureToPtr(tvi, hMem, false);
			// send the message
			if(((IntPtr)SendMessage(_Tree.hWnd, TVM_GETITEM, (int) 0, hMem)).ToInt32() == 0)
			{
				i = Marshal.GetLastWin32Error(); //check for error
				return null;
			}
			// copy the item struct off the remote memory to the local one
			Marshal.PtrToStructure(hMem, tvi);
			// free resources
			Marshal.FreeHGlobal(hMem);
			// create new node based on item
			return new CVTreeNode(this._Tree, tvi);
		}

	}

}
