using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

namespace RenmeLix.BasicUI
{
	 /// <summary>
	/// Class Palette.  Used to display a form with a palette of
	/// RenmeLix tools. 
	/// </summary>
	public class Palette : System.Windows.Forms.Form
	{
        private System.ComponentModel.IContainer components;
		#region Private Varaibles
		private System.Windows.Forms.ImageList	_Images;			// Buttom images. 
		private int            _iColumns;          // Number of columns to use. 
		private ArrayList      _Buttons = new ArrayList();  // Array of buttons. Use an array list to facilitate initization. 
		private IList          _Order;             // Order of buttons on form. 
		private int            _iSelected = -1;     // The button that was selected. 
		private Size           _szButton=new Size(24,24); // Size of each button. 
		#endregion

		#region Public Delegatates
		public delegate void ButtonSelectedEventHandler(object sender, EventArgs e); 
		#endregion

		#region Public Events
		public event ButtonSelectedEventHandler ButtonSelected;
		#endregion

		public Palette()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			Initialize(); 
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		[System.Diagnostics.DebuggerStepThrough()]private void InitializeComponent()
		{
			// 
			// Palette
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(115, 94);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.Name = "Palette";
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;

		}

		#region Public Properties
		/// <summary>
		/// Setting this replaces every button with a new, unconfigured RadioButton; MakeButtons
		/// styles and places them when ShowPalette runs.
		/// </summary>
		public int ButtonCount
		{
			get
			{
				return _Buttons.Count; 
			} // get
			set
			{
				_Buttons = new ArrayList();
				while(_Buttons.Count < value)
				{
					_Buttons.Add(new RadioButton()); 
				} // while(_Buttons.Count < value)
			} // set
		} // public int ButtonCount{get;set;}		
		public int Columns
		{
			get
			{
				return _iColumns; 
			} // get
			set
			{
				_iColumns = value; 
			} // set
		} // public int Columns{get;set;}
		public ImageList ButtonImages
		{
			get
			{
				return _Images; 
			} // get
			set
			{
				_Images = value; 
			} // set
		} // public ImageList ButtonImages{get;set;}
		/// <summary>
		/// Entry i is the image index for button i, so the list needs at least ButtonCount entries,
		/// each convertible to int.
		/// </summary>
		public IList ButtonOrder 
		{
			set
			{
				_Order = value; 
			} // set
		} // public IList ButtonOrder {set:}
		public RadioButton GetButton(int iIndex)
		{
			return((RadioButton)_Buttons[iIndex]); 
		} // public RadioButton GetButton{get;}
		public int Selected
		{
			get
			{
				return _iSelected; 
			} // get
			set
			{
				_iSelected = value; 
			} // set
		} // public int Selected{get;set;}
		/// <summary>
		/// Reads or picks a button by image index rather than by position; a value no button shows
		/// leaves Selected unchanged.
		/// </summary>
		public int SelectedImage
		{
			get
			{
				if(_iSelected != -1)
					return(((RadioButton)_Buttons[_iSelected]).ImageIndex); 
				else
					return(-1); 
			} // get
			set
			{
				foreach(RadioButton btn in _Buttons)
				{
					if(btn.ImageIndex == value)
					{
						Selected = _Buttons.IndexOf(btn); 
						return; 
					} // if(btn.ImageIndex == value)
				} // foreach(RadioButton btn in _Buttons)
			} // set
		} //		public int SelectedImage{get;set;}

		#endregion

		#region Private Methods
		private void Initialize()
		{
			this.BackColor = Utility.CVResourceLoader.GetColor("formbg");
			this.Icon = Utility.CVResourceLoader.LoadIcon("CV.ico"); 
		}
		/// <summary>
		/// Modal. MakeButtons runs outside the try, so its errors reach the caller. Selected is
		/// reset to -1 here, so a value set earlier does not survive, and it stays -1 if the
		/// palette closes without a pick.
		/// </summary>
		public void ShowPalette()
		{
			MakeButtons  ( _Order ); // Make the buttons. 
			try
			{
				_iSelected = -1;      // Nothing has been selected yet. 
				ShowDialog(); 
			} // try.
			catch(Exception e)
			{
				MessageBox.Show(this, e.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, e.StackTrace); 
			} // catch
		} // public void ShowPalette()
		private void MakeButtons(IList order)
		{

			// Set my size so the buttons fit on me nicely. 
			int x = 0; 
			int y = 0; 
			int i = 0; 
			Size d = new Size();
			d.Width   = this.Width  - this.ClientSize.Width; 
			d.Height  = this.Height - this.ClientSize.Height; 
			// Integer math: window border plus 24 px per column and per row, e.g. 12 buttons in 4
			// columns gives 3 rows, 24*3 = 72 px of height; a partial row counts as a full row.
			// Columns must not be zero.
			this.Size = new Size(d.Width + _szButton.Width * _iColumns+1, Convert.ToInt32(d.Height + _szButton.Height*((_Buttons.Count+_iColumns-1)/_iColumns)+1)); 
			foreach(RadioButton btn in _Buttons)
			{
				btn.Size = _szButton; 
				btn.Appearance = System.Windows.Forms.Appearance.Button; 
				btn.FlatStyle = FlatStyle.Popup; 
				// Buttons fill rows left to right, wrapping after Columns buttons.
				btn.Location = new Point(x * _szButton.Width,y * _szButton.Height); 
				btn.ImageList = _Images;  
				btn.ImageIndex = Convert.ToInt32(order[i]); 
				// The grid position, read back by ButtonCheck as Selected.
				btn.Tag = i; 
				btn.BackColor = System.Drawing.Color.FromKnownColor(KnownColor.Control); 
				btn.CheckedChanged -= new EventHandler(ButtonCheck); 
				btn.CheckedChanged += new EventHandler(ButtonCheck); 
				Controls.Add(btn); 
				x++; 
				if(x == _iColumns)
				{
					x = 0; 
					y++; 
				} // 
				i++; 
			} // foreach(RadioButton b  in _Buttons)
		} // private void MakeButtons()
		private void ButtonCheck(object sender, EventArgs e)
		{
			RadioButton b = (RadioButton)sender; 
			// Checking one radio button unchecks its siblings, which also raises CheckedChanged;
			// only the newly checked one counts.
			if(b.Checked)
			{
				Selected = Convert.ToInt32(b.Tag); 
				ClosePalette();
			} // if(b.Checked)
		} // private void ButtonCheck(object sender)

		private void ClosePalette()
		{
			// The event fires before Close so handlers can read Selected while the form is still
			// open.
			if(ButtonSelected != null)
				ButtonSelected(this, EventArgs.Empty); 
			Close(); 
		} // private void ClosePalette()
		protected override void OnClosing(CancelEventArgs e)
		{
			base.OnClosing (e);
		}
		#endregion 

	}
}
