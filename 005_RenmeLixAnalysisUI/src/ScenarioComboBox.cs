using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace RenmeLix.AnalysisUI
{
	public class ScenarioComboBox : System.Windows.Forms.ComboBox
	{
		private System.Drawing.SolidBrush _brForeColor=null;

		private System.Drawing.Font _fntActiveScenario=null;
		/// <summary>
		/// -2 means no item is active yet; it can never equal a real item index or the -1 that
		/// OnDrawItem receives when nothing is selected.
		/// </summary>
		private int _iActiveScenarioIndex=-2;
		
		#region Windows Form Designer generated code
		private System.ComponentModel.IContainer components = null;
				
		public ScenarioComboBox()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			
			this.InitSCBX();
		}
		
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
				this.DisposeSCBX();
			}
			base.Dispose( disposing );
		}
		#endregion

#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.ItemHeight = 24;
		}
#endregion
		
		protected override void OnDrawItem(DrawItemEventArgs e)
		{
			try
			{
				base.OnDrawItem (e);

				//draw background fill; if any color is desired besides DrawItemState.Default
				e.DrawBackground();

				// Cache the new foreground color so we don't have to create and destroy a new one each repaint
				if (this._brForeColor==null)
				{
					this._brForeColor=new SolidBrush(e.ForeColor);
				}
				else if (!this._brForeColor.Color.Equals(e.ForeColor))
				{
					this._brForeColor.Dispose();
					this._brForeColor=new SolidBrush(e.ForeColor);
				}

				Brush brFore=null;

				//set selected and unselected text colors
				if ((e.State & DrawItemState.Selected) == DrawItemState.Selected) 
				{
					// SystemBrushes are shared system objects and must not be disposed, so only
					// _brForeColor is ever owned and freed here.
					brFore=SystemBrushes.HighlightText;
				}
				else 
				{
					brFore=this._brForeColor;
				}

				//drawstring
				string sItem=null;
				Font fntItem=null;

				// Index -1 is drawn with no text while the list is empty or nothing is selected,
				// because Items[-1] would throw.
				if (e.Index == -1)
				{
					sItem="";
					fntItem=e.Font;
				}
				else if (e.Index == this._iActiveScenarioIndex) // Active Scenario
				{
					sItem=Convert.ToString(Items[e.Index]);
					// The active item is drawn with the bold italic font built in InitSCBX or
					// OnFontChanged.
					fntItem=this._fntActiveScenario;
				}
				else
				{
					sItem=Convert.ToString(Items[e.Index]);
					fntItem=e.Font;
				}
				
				//draw string at item's position in its bounds
				e.Graphics.DrawString(sItem, fntItem, brFore, (float)e.Bounds.X, (float)e.Bounds.Y);
			}
			catch (Exception)
			{
			}
		}
		
		protected override void OnDropDown(EventArgs e)
		{
			try
			{
				base.OnDropDown (e);

				// The drop-down never gets narrower than the control itself; it only widens to fit
				// the longest item.
				int iWidth=this.Width;
			
				int i=0;

				// We need to loop through our items to find the largest width.
				for (i=0;i<this.Items.Count;i++)
				{
					SizeF sSize=new SizeF();
					Font fntItem=null;

					//switch the font based on the text if necessary
					if (i ==  this._iActiveScenarioIndex)
					{
						fntItem=this._fntActiveScenario;
					}
					else
					{
						fntItem=this.Font;
					}

					//measure string at item's position in its bounds
					using (Graphics g = this.CreateGraphics()) { sSize = g.MeasureString(Convert.ToString(Items[i]), fntItem); }
					if (Convert.ToInt32(sSize.Width) > iWidth)
					{
						// This is our new width if we found one here.
						iWidth=Convert.ToInt32(sSize.Width);
					}
				}
				
				this.DropDownWidth=iWidth;
			}
			catch (Exception)
			{
			}
		}

		/// <summary>
		/// Create the bold italic font when the font changes
		/// </summary>
		/// <param name="e"></param>
		protected override void OnFontChanged(EventArgs e)
		{
			try
			{
				base.OnFontChanged(e);

				if (this._fntActiveScenario!=null)
				{
					this._fntActiveScenario.Dispose();
				}

				// The bold italic font is rebuilt from the new Font so that the active item keeps
				// the same size as the other items.
				this._fntActiveScenario=new Font(this.Font, FontStyle.Bold | FontStyle.Italic);			
			}
			catch (Exception)
			{
			}
		}

		public string ActiveScenario
		{
			get
			{
				string sScenario="";
				if (this._iActiveScenarioIndex >= 0)
				{
					sScenario=Convert.ToString(Items[_iActiveScenarioIndex]);
				}
				return sScenario;
			}
			set
			{
				// A name that is not in Items is ignored, and the active index keeps its earlier
				// value.
				if (Items.Contains(value))
				{
					// The index is stored rather than the text, so removing or reordering Items
					// after this call can make it point at a different entry.
					this._iActiveScenarioIndex=Items.IndexOf(value);
					// Refresh repaints the control so the bold item follows the new active
					// scenario.
					this.Refresh();
				}
			}
		}	

		private void InitSCBX()
		{
			this._fntActiveScenario=new Font(this.Font, FontStyle.Bold | FontStyle.Italic);
		}

		private void DisposeSCBX()
		{
			if (this._fntActiveScenario != null)
			{
				this._fntActiveScenario.Dispose();
				this._fntActiveScenario=null;
			}
			if (this._brForeColor!=null)
			{
				this._brForeColor.Dispose();
				this._brForeColor=null;
			}
		}					
	}
}
