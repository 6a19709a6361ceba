/*
 * Draws a horizontal bar split into adjacent regions that cover the integer values from Minimum to
 * Maximum. The user can click a region to select it, drag the border between two regions, or split
 * and delete regions from a right-click menu. Regions are stored in _Regions in left-to-right
 * order, each with a Start and Length. SetRegionStart and SetRegionEnd move one border and then
 * push the neighbouring region, so the regions stay adjacent. Mouse and paint code convert between
 * pixels and values through _fPixelsPerValue, which ComputePixelsPerValue must refresh after the
 * width, Minimum or Maximum changes. Changes are reported by index through the RegionSelected,
 * RegionSized, RegionAdded and RegionDeleted events.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace RenmeLix.BasicUI
{
	public class RangeControl : UserControl
	{
		/// <summary>
		/// _iRegions mirrors _Regions.Count; every add or remove in this class updates both
		/// together.
		/// </summary>
		private int _iRegions = 0;
		private int _iMin;
		// number of pixels per unit value of the field
		private double _fPixelsPerValue;
		/// <summary>
		/// Offset, in values from the start of the clicked region, where a split chosen from the
		/// context menu will cut; it is set on right-click in OnMouseDown and read by mnuNew_Click.
		/// </summary>
		private int _iSplitPos = 0;
		/// <summary>
		/// True only between a mouse-down on a region border and the next mouse-up; while it is
		/// set, OnMouseMove moves the start of region _iDrag to the pointer.
		/// </summary>
		private bool _bDragging = false;
		private IContainer components;
		internal ContextMenu BarMenu;
		internal MenuItem mnuDelete;
		internal MenuItem mnuNew;

		private Color _BarEvenColor = Color.DarkBlue;
		private Color _BarOddColor = Color.Gray;
		/// <summary>
		/// Index of the highlighted region, or -1 when the last click missed the bar; both menu
		/// handlers do nothing while it is negative.
		/// </summary>
		private int _iSelRegion = -1;
		private System.Collections.ArrayList _Regions = new System.Collections.ArrayList();
		private int _iMax = 100;


		public delegate void RegionAddedEventHandler(int iRegion);
		public delegate void RegionDeletedEventHandler(int iRegion);
		public delegate void RegionSelectedEventHandler(int iRegion);
		public delegate void RegionSizedEventHandler(int iRegion);


		public RangeControl()
		{
			InitializeComponent();
			Initialize();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing) {
				if (!(components == null)) {
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		[DebuggerStepThrough()]
		private void InitializeComponent()
		{
			BarMenu = new ContextMenu();
			mnuNew = new MenuItem();
			mnuDelete = new MenuItem();
			BarMenu.MenuItems.AddRange(new MenuItem[]{mnuNew, mnuDelete});
			// 
			// mnuNew
			// 
			mnuNew.Index = 0;
			mnuNew.Text = "New Region";
			// 
			// mnuDelete
			// 
			mnuDelete.Index = 1;
			mnuDelete.Text = "Delete Region";
			Name = "RangeControl";
			Size = new Size(320, 120);
			mnuNew.Click += new EventHandler(mnuNew_Click);
			mnuDelete.Click += new EventHandler(mnuDelete_Click);
		}

		//' RangeControl interface

		public int GetRegionStart(int iRegion)
		{
			return ((RangeControlRegion) _Regions[iRegion]).Start;
		}

		public int GetRegionEnd(int iRegion)
		{
			RangeControlRegion rcr = (RangeControlRegion) (_Regions[iRegion]);
			// The end is inclusive: a region with Start 10 and Length 5 covers 10 to 14.
			return rcr.Start + rcr.Length - 1;
		}

		public int Maximum
		{
			get { return _iMax; }
			set { SetMax(value); }
		}

		public int Minimum
		{
			get { return _iMin; }
			set { SetMin(value); }
		}

		public Color BarEvenColor
		{
			get { return _BarEvenColor; }
			set {
				_BarEvenColor = value;
				// The brush is rebuilt because OnPaint fills with the brush, not with the colour.
				_BarEvenBrush = new SolidBrush( _BarEvenColor );
			}
		}

		public Color BarOddColor
		{
			get { return _BarOddColor; }
			set {
				_BarOddColor = value;
				_BarOddBrush = new SolidBrush( _BarOddColor );
			}
		}

		public int SelectedRegion
		{
			get { return _iSelRegion; }
			// Setting this neither repaints nor raises RegionSelected; the new highlight appears
			// on the next paint.
			set { _iSelRegion = value; }
		}

		public int RegionCount
		{
			get { return _iRegions; }
		}

		private int _iBarWidth = 10;

		public int BarThickness
		{
			get { return _iBarWidth; }
			set { _iBarWidth = value; }
		}

		private int _iSelWidth = 16;

		public int BarSelectedThickness
		{
			get { return _iSelWidth; }
			set { _iSelWidth = value; }
		}

		//' RangeControl procedures

		private void Initialize()
		{
			// Starts with one region covering every value from _iMin to _iMax inclusive; with the
			// defaults 0 and 100 that is Start 0, Length 101.
			RangeControlRegion RA = new RangeControlRegion(_iMin, _iMax - _iMin + 1);
			_Regions.Add(RA);
			_iRegions += 1;
			// Width is already 320 because InitializeComponent set the size, which gives 3.2
			// pixels per value over the default 0 to 100 range.
			ComputePixelsPerValue();
		}

		public event RegionSelectedEventHandler RegionSelected;
		public event RegionSizedEventHandler RegionSized;
		public event RegionAddedEventHandler RegionAdded;
		public event RegionDeletedEventHandler RegionDeleted;

		private Brush _BarEvenBrush = Brushes.DarkBlue;
		private Brush _BarOddBrush = Brushes.Gray;

		private void SetMax(int iMax)
		{
			// Keeps the range at least as wide as the region count so each region can keep one
			// value; with 3 regions and Minimum 0, a requested Maximum of 2 becomes 3.
			if (iMax - _iMin < _iRegions) {
				iMax = _iMin + _iRegions;
			}
			_iMax = iMax;
			ComputePixelsPerValue();
			// Only the last region is stretched or shrunk to the new maximum; SetRegionEnd pushes
			// earlier borders when it has to.
			SetRegionEnd(_iRegions - 1, _iMax);
		}

		private void SetMin(int iMin)
		{
			if (_iMax - iMin < _iRegions) {
				iMin = _iMax - _iRegions;
			}
			_iMin = iMin;
			ComputePixelsPerValue();
			// The first region's start follows the new minimum, and SetRegionStart moves later
			// borders when needed.
			SetRegionStart(0, _iMin);
		}

		//set the ending position for a region.  Automatically recursive along
		//region borders.
		private void SetRegionEnd(int iRegion, int iEnd)
		{
			SetRegionEnd(iRegion, iEnd, false);
		}

		/// <summary>
		/// bIgnoreNext is true when the call comes from SetRegionStart on the next region, which
		/// has already placed its own start, so only earlier regions may still need moving.
		/// </summary>
		private void SetRegionEnd(int iRegion, int iEnd, bool bIgnoreNext)
		{
			RangeControlRegion RA = (RangeControlRegion) _Regions[iRegion];

			// The last region has no next region to push, so it simply takes the new end.
			if ((iRegion == _iRegions - 1) && iEnd > RA.Start) {
				RA.Length = iEnd - RA.Start + 1;
				if (RegionSized != null) {
					RegionSized(iRegion);
				}
				return;
			}

			// Shrinking to or before the start collapses the region to a single value at iEnd,
			// kept no lower than iRegion. It then pulls the previous region's end to iEnd - 1 and
			// the next region's start to iEnd + 1.
			if ((iEnd <= RA.Start)) {
				if (iEnd < iRegion) {
					iEnd = iRegion;
				}
				RA.Start = iEnd;
				RA.Length = 1;
				if (iRegion > 0) {
					SetRegionEnd(iRegion - 1, iEnd - 1, true);
				}
				if (!bIgnoreNext && iRegion < _iRegions - 1) {
					SetRegionStart(iRegion + 1, iEnd + 1, true);
				}

			} else if ((iEnd > RA.Start + RA.Length)) {
				if (_iMax - iEnd < _iRegions - iRegion) {
					iEnd = _iMax - (_iRegions - iRegion);
				}
				RA.Length = iEnd - RA.Start + 1;
				if (iRegion < _iRegions - 1 & !bIgnoreNext) {
					// The next region starts right after this one ends, at Start + Length.
					SetRegionStart(iRegion + 1, RA.Start + RA.Length, true);
				}

			} else {
				// Inside the current extent only the length changes, and the next region's start
				// follows it.
				RA.Length = iEnd - RA.Start + 1;
				if (iRegion < _iRegions - 1 & !bIgnoreNext) {
					SetRegionStart(iRegion + 1, RA.Start + RA.Length, true);
				}
			}

			// RegionSized fires here after the recursive calls, so neighbours that moved report
			// before this region does.
			if (RegionSized == null) {
			} else {
				RegionSized(iRegion);
			}
		}

		//set the start position for a region.  Automatically recursive along
		//region borders.
		private void SetRegionStart(int iRegion, int iStart)
		{
			SetRegionStart(iRegion, iStart, false);
		}

		/// <summary>
		/// bIgnorePrev is true when the call comes from SetRegionEnd on the previous region, which
		/// has already set its own end.
		/// </summary>
		private void SetRegionStart(int iRegion, int iStart, bool bIgnorePrev)
		{
			RangeControlRegion RA = (RangeControlRegion) _Regions[iRegion];

			// Moving the start to or past the current end collapses the region to one value at
			// iStart, capped so later regions keep one value each. It then pushes the next region
			// to start one value later and pulls the previous region's end to one value earlier.
			if ((iStart >= RA.Start + RA.Length)) {
				if (_iMax - iStart < _iRegions - iRegion) {
					iStart = _iMax - (_iRegions - iRegion);
				}
				RA.Start = iStart;
				RA.Length = 1;
				if (iRegion < _iRegions - 1) {
					SetRegionStart(iRegion + 1, RA.Start + 1, true);
				}
				if (!bIgnorePrev && iRegion > 0) {
					SetRegionEnd(iRegion - 1, RA.Start - 1, true);
				}

			} else if ((iStart < RA.Start)) {
				// Moving the start left is bounded by _iMin + iRegion so each earlier region keeps
				// one value; with _iMin 0 and iRegion 2, an iStart of 1 becomes 2.
				if (iStart - _iMin < iRegion) {
					iStart = _iMin + iRegion;
				}
				// Length is updated before Start because it uses the old Start: Start 10, Length 5
				// and iStart 7 give Length 8.
				RA.Length = RA.Length + RA.Start - iStart;
				RA.Start = iStart;
				if (iRegion > 0 & !bIgnorePrev) {
					SetRegionEnd(iRegion - 1, RA.Start - 1, true);
				}

			} else {
				// Moving the start right within the region shrinks it by the same amount while its
				// end stays put.
				RA.Length = RA.Length - (iStart - RA.Start);
				RA.Start = iStart;
				if (iRegion > 0 & !bIgnorePrev) {
					SetRegionEnd(iRegion - 1, RA.Start - 1, true);
				}
			}

			if (RegionSized == null) {
			} else {
				RegionSized(iRegion);
			}
		}

		private void SplitRegion(int iRegion, int iPos)
		{
			RangeControlRegion RAOld = (RangeControlRegion) _Regions[iRegion];
			// iPos is an offset from the region's start: splitting Start 0, Length 101 at 40
			// leaves 0 to 39 and adds 40 to 100 as the next region.
			RangeControlRegion RANew = new RangeControlRegion(RAOld.Start + iPos, RAOld.Length - iPos);
			RAOld.Length = RAOld.Length - RANew.Length;
			// RegionSized reports the shrunk region before the insert, while index iRegion still
			// refers to it; RegionAdded then reports the new index.
			if (RegionSized == null) {
			} else {
				RegionSized(iRegion);
			}
			_Regions.Insert(iRegion + 1, RANew);
			_iRegions += 1;
			if (RegionAdded == null) {
			} else {
				RegionAdded(iRegion + 1);
			}
			Refresh();
		}

		//delete a range from the control and delegate the starting position to 
		//the previous range
		private void DeleteRegion(int iRegion)
		{
			int iPos = 0;
			RangeControlRegion RA = (RangeControlRegion) _Regions[iRegion];
			// The only remaining region is never removed.
			if (_iRegions == 1) {
				return;
			}
			iPos = RA.Start;
			_Regions.RemoveAt(iRegion);
			_iRegions -= 1;
			if (RegionDeleted == null) {
			} else {
				RegionDeleted(iRegion);
			}

			// If the removed region was the last one, the new last region stretches to _iMax.
			// Otherwise the region that moved into this index takes over the removed start and
			// grows leftward.
			if (iRegion == _iRegions) {
				SetRegionEnd(_iRegions - 1, _iMax);
			} else {
				SetRegionStart(iRegion, iPos);
			}

			Refresh();
		}

		private int ValueToPixel(int Value)
		{
			// Convert.ToInt32 rounds to the nearest integer, with halves going to even; at 3.2
			// pixels per value, value 10 maps to pixel 32.
			return Convert.ToInt32(Value * _fPixelsPerValue);
		}

		private int PixelToValue(int Pixels)
		{
			// Inverse of ValueToPixel, also rounded: pixel 50 at 3.2 pixels per value gives
			// 15.625, which becomes 16.
			return Convert.ToInt32(Pixels / _fPixelsPerValue);
		}

		//compute the number of pixels per value when the RangeControl is drawn
		//using the current settings.
		private void ComputePixelsPerValue()
		{
			// Recomputed from the current Width; OnResize, SetMin and SetMax call it so the
			// mapping follows size and range changes.
			_fPixelsPerValue = ((double)Width / (_iMax - _iMin));
		}

		/// <summary>
		/// Index of the region whose left border the pointer is hovering over, or -1. A mouse-down
		/// while it is set starts a drag instead of a selection.
		/// </summary>
		private int _iDrag = -1;
		protected override void OnMouseDown(MouseEventArgs e)
		{
			int iBarY = 0;
			RangeControlRegion RA = null;
			int iPos = 0;
			int iStart = 0;
			int iLength = 0;

			if (_iDrag != -1) {
				_bDragging = true;
				Cursor = Cursors.SizeWE;
				return;
			}

			// Top of the vertically centred bar: with Height 120 and thickness 10 it is 55. Clicks
			// outside this band clear the selection.
			iBarY = Convert.ToInt32((Height - _iBarWidth) / 2);
			int iClickPos = PixelToValue(e.X);
			_iSelRegion = -1;
			if (e.Y >= iBarY & e.Y <= iBarY + _iBarWidth) {
				// Each region's pixel span is rebuilt from its Start and Length, and the first
				// region containing the pointer wins.
				for (int i = 0; i < _iRegions; i++) {
					RA = (RangeControlRegion) _Regions[i];
					iStart = ValueToPixel(RA.Start);
					iLength = ValueToPixel(RA.Length);
					if (e.X >= iStart & e.X < iStart + iLength) {
						_iSelRegion = i;
						break;
					}
				}
			}

			// Fires on every click that does not start a drag, passing -1 when no region was hit.
			if (RegionSelected == null) {
			} else {
				RegionSelected(_iSelRegion);
			}

			Refresh();
			//If we clicked a region and are the right mouse button, show the bartmenu for slicing a region

			if (e.Button == MouseButtons.Right && (e.Y >= iBarY & e.Y <= iBarY + _iBarWidth)) {
				// Delete is offered only when more than one region exists, matching DeleteRegion's
				// refusal to remove the last one.
				mnuDelete.Visible = _iRegions > 1;
				mnuNew.Visible = true;
				// The split offset is the clicked value minus the start of the region found by the
				// loop above.
				_iSplitPos = PixelToValue(e.X) - RA.Start;
				BarMenu.Show(this, new Point(e.X, e.Y));
			}

		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			int iPos = 0;
			int iStart = 0;
			int iBarY = 0;
			int iHash = 1;
			int i = 0;

			RangeControlRegion RA = null;
			if (_bDragging) {
				// While dragging, the pointer's value becomes the new start of region _iDrag, and
				// SetRegionStart moves the previous region's end to match.
				iPos = PixelToValue(e.X);
				SetRegionStart(_iDrag, iPos);
				Refresh();
				return;
			}

			iBarY = Convert.ToInt32((Height - _iBarWidth) / 2);
			if (e.Y >= iBarY & e.Y <= iBarY + _iBarWidth) {
				// Borders are located by summing region pixel widths, and a border counts as hit
				// within iHash pixels either side. The left edge of region 0 is skipped because no
				// region lies before it.
				iHash = 1;
				iStart = 0;
				for (i = 0; i < _iRegions; i++) {
					RA = (RangeControlRegion) _Regions[i];
					iPos = ValueToPixel(RA.Length);
					if (i != 0 && e.X >= iStart - iHash && e.X <= iStart + iHash) {
						Cursor.Current = Cursors.SizeWE;
						_iDrag = i;
						break;
					} else {
						// A border that does not match clears earlier hover state, so _iDrag stays
						// set only while the pointer is over a border.
						if (_iDrag != -1) {
							_iDrag = -1;
							Cursor.Current = Cursors.Default;
						}
					}

					iStart += iPos;
				}
			}

		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			if (_bDragging) {
				_bDragging = false;
				Cursor = Cursors.Default;
			}
		}

		//Procedure to actually draw the bar
		protected override void OnPaint(PaintEventArgs e)
		{
			int iBarY = 0;
			int iSelBarY = 0;
			RangeControlRegion RA = null;
			int iStart = 0;
			int iY = 0;
			int iStepWidth = 0;
			int iWidth = 0;

			// Both bars are centred vertically, so the thicker bar of the selected region sticks
			// out equally above and below the others.
			iBarY = Convert.ToInt32((Height - _iBarWidth) / 2);
			iSelBarY = Convert.ToInt32((Height - _iSelWidth) / 2);
			iStart = 0;
			for (int i = 0; i < _iRegions; i++) {
				RA = (RangeControlRegion) (_Regions[i]);
				iWidth = ValueToPixel(RA.Length);
				// The last region is widened to the control's right edge so rounding leaves no
				// unpainted gap.
				if (i == _iRegions - 1 && (iStart + iWidth < Width)) {
					iWidth = Width - iStart;
				}
				if (i == _iSelRegion) {
					iY = iSelBarY;
					iStepWidth = _iSelWidth;
				} else {
					iY = iBarY;
					iStepWidth = _iBarWidth;
				}
				if (i % 2 == 0) {
					e.Graphics.FillRectangle(_BarEvenBrush, iStart, iY, iWidth, iStepWidth);
				} else {
					e.Graphics.FillRectangle(_BarOddBrush, iStart, iY, iWidth, iStepWidth);
				}
				// Each region starts where the previously painted one ended, so rounded widths
				// never overlap or leave gaps.
				iStart += iWidth;
			}
		}

		protected override void OnResize(EventArgs e)
		{
			// Keeps the pixel mapping in step with the new width.
			ComputePixelsPerValue();
		}

		private void mnuNew_Click(System.Object sender, System.EventArgs e)
		{
			// Does nothing unless the right-click that opened the menu landed on a region.
			if (_iSelRegion < 0) {
				return;
			}
			SplitRegion(_iSelRegion, _iSplitPos);
		}

		private void mnuDelete_Click(System.Object sender, System.EventArgs e)
		{
			if (_iSelRegion < 0) {
				return;
			}
			DeleteRegion(_iSelRegion);
		}
	}
}
