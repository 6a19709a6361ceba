using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

using ESRI.ArcGIS.Display;

namespace RenmeLix.BasicUI
{
	/// <summary>
	/// Combo box for selecting a color scheme
	/// </summary>
	public class ColorSchemeCombo : ComboBox
	{
		/// <summary>
		/// Owner-drawn combo for color schemes; each item is a ComboItem whose Value is either a
		/// CVColorScheme, drawn as six swatches, or null for a plain text entry.
		/// </summary>
		public ColorSchemeCombo()
		{
			this.ForeColor = Color.Black;

			// DropDownList keeps the user from typing, so the selection is always one of the
			// listed items.
			DropDownStyle = ComboBoxStyle.DropDownList;
			// Fixed-height owner draw routes every item through OnDrawItem with equal bounds.
			DrawMode = DrawMode.OwnerDrawFixed;
		}

		/// <summary>
		/// To get items list properly drawn
		/// Call this after control is placed on form
		/// </summary>
		public void Initialize()
		{
			// Replaces every existing item, so text items inserted earlier are lost; SelectedIndex
			// = 0 then needs at least one scheme or it throws.
			PopulateItems( CVColorSchemes.GetSchemes() );
			SelectedIndex = 0;
		}

		/// <summary>
		/// Draw color rectangles
		/// </summary>
		/// <param name="e"></param>
		protected override void OnDrawItem(DrawItemEventArgs e)
		{
			// Index is -1 when the box is empty or nothing is selected; there is nothing to draw
			// then.
			if (e.Index < 0)
			{
				return;
			}
			e.DrawBackground();

			object oValue = ((ComboItem)Items[e.Index]).Value;
			if (oValue is CVColorScheme )
			{
				Rectangle rect = new Rectangle();
				rect = e.Bounds;
				DrawColorRectangles((CVColorScheme)oValue, rect, e.Graphics);
			}
			else
			{
				// Text items have no scheme, so their display text is drawn in place of swatches.
				e.Graphics.DrawString(Items[e.Index].ToString(), e.Font, new SolidBrush(e.ForeColor), e.Bounds.Left, e.Bounds.Top);
			}
		
		}

		/// <summary>
		/// Draws 6 boxes to visually represent the colorScheme in bitmap
		/// </summary>
		/// <param name="scheme"></param>
		/// <param name="r"></param>
		/// <param name="g"></param>
		private void DrawColorRectangles(CVColorScheme scheme, Rectangle r, Graphics g)
		{
			Rectangle rect = new Rectangle();

			int i = 0;
			int wdBox = 0;
			int wdTotal = 0;
			int x = 0;

			// Leaves 4 pixels of margin. Example: width 100 gives 96, boxes of 16 each, total 96,
			// start x = 50 - 48 = 2.
			wdBox = r.Width - 4;
		
			// Integer division already truncates; rounding the total down to a multiple of 6 keeps
			// the six boxes the same width.
			wdTotal = Convert.ToInt32(wdBox / 6);
			wdBox = wdTotal * 6;
		
			x = Convert.ToInt32(r.Width / 2 - wdBox / 2);
			x += r.X;
		
			//fill in the color boxes
			rect.Height = (r.Height - 2);
			// Each box is inset 1 pixel on each side, so neighbouring outlines leave a 2 pixel
			// gap.
			rect.Width = (wdTotal - 2);
			rect.Y = (r.Top + 1);
			rect.X = (x + 1);
		
			// Draws scheme colors 0 to 5, so the scheme must supply at least six colors.
			for (i = 0; i <= 5; i ++)
			{
				using (SolidBrush br = new SolidBrush(scheme.GetColor(i)))
					g.FillRectangle(br, rect);
				g.DrawRectangle(Pens.Black, rect);
				rect.X += wdTotal;
			}
		
		}

		/// <summary>
		/// Draws only the selected scheme's swatches into the bitmap; any exception falls back to
		/// the standard control rendering.
		/// </summary>
		public void DrawToBitmap(Bitmap bitmap, Rectangle rectangle)
		{
			try
			{
				if (SelectedScheme != null)
				{
					Graphics pGraphicsOnForm = Graphics.FromImage(bitmap);
					{			
						if (SelectedScheme != null)
						{
							DrawColorRectangles(SelectedScheme, rectangle, pGraphicsOnForm);
						}
						else
						{
							Object obj = ComboItem.GetSelectedValue(this);
							pGraphicsOnForm.DrawString(obj.ToString(), this.Font, new SolidBrush(this.ForeColor), rectangle.Left, rectangle.Top);
						}
					}
					pGraphicsOnForm.Dispose();
				}
			}
			catch 
			{		
				base.DrawToBitmap(bitmap, rectangle);
			}
		}

		/// <summary>
		/// Get/Set Selected Name
		/// Returns 'none' if no scheme is selected
		/// </summary>
		public string SelectedName
		{
			get
			{
				if (SelectedIndex >= 0)
				{
					Object obj = ComboItem.GetSelectedValue(this);
					if (obj is CVColorScheme )
					{
						return ( (CVColorScheme)obj).Name;
					}
				}
				// Also returned when a text item is selected, not only when the index is -1.
				return "none";
			}
			set
			{
				// Matching ignores case; when no scheme matches, the selection is left as it was.
				value = value.ToLower();
				foreach (ComboItem item in Items)
				{
					CVColorScheme scheme = item.Value as CVColorScheme;
					if (scheme != null)
					{
						if (scheme.Name.ToLower() == value)
						{
							SelectedIndex = Items.IndexOf(item);
							return;
						}						
					}
				}
			}
		}

		/// <summary>
		/// Get/Set Selected Item
		/// </summary>
		public CVColorScheme SelectedScheme
		{
			get
			{
				Object obj = ComboItem.GetSelectedValue(this);
				if (obj is CVColorScheme)
				{
					return obj as CVColorScheme;
				}
				else
				{
					return null;
				}
			}
			set
			{
				// A scheme that is not yet listed is appended and selected; null is ignored and
				// leaves the selection as it was.
				if (value != null && ContainsScheme(value))
				{
					SelectedIndex = IndexOf(value);
				}
				else
				{
					if (value != null)
						AddScheme(value, true);
				}
			}
		}

		/// <summary>
		/// to get index of color scheme items
		/// call AFTER calling initialization
		/// </summary>
		/// <param name="scheme"></param>
		/// <returns></returns>
		public int IndexOf( CVColorScheme scheme )
		{
			foreach (ComboItem item in Items)
			{				
				CVColorScheme schemeInList = item.Value as CVColorScheme;
				if (schemeInList != null)
				{
					// Uses Matches rather than reference equality, so an equivalent scheme object
					// finds the listed item.
					if (schemeInList.Matches(scheme))
					{
						return Items.IndexOf(item);
					}
				}
			}
			return -1;
		}

		public void AddScheme( CVColorScheme scheme)
		{
			AddScheme(scheme, false);
		}

		/// <summary>
		/// Add given color scheme
		/// </summary>
		/// <param name="scheme"></param>
		/// <param name="bSelect"> to select it</param>
		public void AddScheme( CVColorScheme scheme, bool bSelect)
		{
			ComboItem Item = new ComboItem(scheme, "");
			Items.Add(Item);
			
			// The scheme is already in Items here, so the SelectedScheme setter finds it by
			// IndexOf instead of adding it again.
			if (bSelect)
				SelectedScheme = scheme;
		}

		/// <summary>
		/// Insert given scheme at index
		/// </summary>
		/// <param name="iIndex"></param>
		/// <param name="scheme"></param>
		public void InsertScheme( int iIndex, CVColorScheme scheme)
		{
			ComboItem item = new ComboItem(scheme, "");
			Items.Insert(iIndex, item);
		}

		/// <summary>
		/// Insert any text item
		/// </summary>
		/// <param name="insertIndex"></param>
		/// <param name="itemText"></param>
		/// <param name="select"></param>
		public void InsertTextItem(int insertIndex, string itemText, bool select)
		{
			ComboItem item = new ComboItem(null, itemText);
			Items.Insert(insertIndex, item);

			if( select == true )
				this.SelectedItem = item;
		}

		/// <summary>
		/// Remove all items that are not color schemes
		/// </summary>
		public void RemoveAllNonSchemeItems()
		{
			// Items are collected first, because removing from Items while enumerating it would
			// break the loop.
			ArrayList removeSchemes = new ArrayList();
			foreach (ComboItem item in Items)
			{
				if (!(item.Value is CVColorScheme))
				{
					removeSchemes.Add(item);
				}
			}

			foreach (ComboItem removeSchemeItem in removeSchemes)
			{
				Items.Remove(removeSchemeItem);
			}
		}

		/// <summary>
		/// Remove the given scheme
		/// </summary>
		/// <param name="scheme"></param>
		public void RemoveScheme(CVColorScheme scheme)
		{
			int index = IndexOf(scheme);
			bool bChangeIndex = false;
			if (index > -1)
			{
				if (index == SelectedIndex)
				{
					// When the selected scheme is removed and other items remain, the selection
					// moves to the first item; removing the last item leaves nothing selected.
					if (Items.Count > 1)
						bChangeIndex = true;
				}
				Items.RemoveAt(index);

				if (bChangeIndex)
					SelectedIndex = 0;
			}
		}

		/// <summary>
		/// Check if given scheme is present in the collection
		/// </summary>
		/// <param name="scheme"></param>
		/// <returns></returns>
		public bool ContainsScheme( CVColorScheme scheme)
		{
			return IndexOf(scheme) != -1;
		}

		/// <summary>
		/// Add all given color schemes to the combo box as items
		/// </summary>
		/// <param name="schemes"></param>
		private void PopulateItems(ArrayList schemes)
		{
			Items.Clear();
			foreach( CVColorScheme scheme in schemes)
			{
				ComboItem item = new ComboItem(scheme, "");
				Items.Add(item);
			}
		}

	}
}
