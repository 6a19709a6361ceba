/*
 * A Windows Forms panel that shows one alert from an analysis for one scenario: an icon, the
 * linked element's name, the alert name and message and, for attribute-linked alerts, an alerted
 * record count, a view checkbox and a select button. Setting Alert or Scenario rebuilds the
 * content through ShowAlert, while ShowAlertInfo refreshes only the alert text and icon. A resize
 * runs LayoutControls, which measures the wrapped text to size the row and raises HeightChanged
 * when the height changes. Analysis events keep the counts and the alert name current.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.Utility;

namespace RenmeLix.AnalysisUI
{
	public class CVAlertRow : System.Windows.Forms.Panel
	{
		private System.Windows.Forms.PictureBox pctIcon = new PictureBox();
		private System.Windows.Forms.Label lblElement = new Label();
		private System.Windows.Forms.Label lblAlert = new Label();
		private System.Windows.Forms.Label lblDetails = new Label();
		private System.Windows.Forms.Label lblLine = new Label();
		private System.Windows.Forms.CheckBox chkView = new CheckBox();
		private System.Windows.Forms.Button btnSelect = new Button();
		private System.Windows.Forms.ToolTip _Tip = new ToolTip();

		private RenmeLix.Analysis.ICVAnalysis _analysis;
		private RenmeLix.Analysis.ICVAlert _Alert;
		private RenmeLix.Analysis.ICVScenario _Scenario;
		private int _iIndex;
		private int _iScrollValue;

		/// <summary>
		/// Starts true to match the button's initial enabled state, so the first AlertActive =
		/// false disables it.
		/// </summary>
		private bool _bActive = true;

		public CVAlertRow(Analysis.ICVAnalysis analysis)
		{
			_analysis = analysis;

			// A one-pixel separator line; LayoutControls stretches it to the row width on every
			// resize.
			lblLine.Size = new System.Drawing.Size(100,1);
			lblLine.BackColor = CVResourceLoader.GetColor("cvorange");

			pctIcon.Location = new System.Drawing.Point(8,9);
			pctIcon.Size = new System.Drawing.Size(16,16);
			// The icon sits at x 8 and is 16 wide, so its Right is 24 and lblElement starts at 28;
			// lblAlert then starts at 128, after the 100-wide element label.
			lblElement.Location = new System.Drawing.Point(pctIcon.Right + 4,1);
			lblElement.Size = new System.Drawing.Size(100,32);
			lblAlert.Location = new System.Drawing.Point(lblElement.Right,1);
			// This is only the starting position; LayoutControls moves lblDetails' Top to the
			// measured text height.
			lblDetails.Location = new System.Drawing.Point(lblAlert.Left,17);

			btnSelect.Image = (System.Drawing.Image)CVResourceLoader.LoadBitmap("SelectAlerted-16.gif");
			btnSelect.Size = new System.Drawing.Size(28,28);
			_Tip.SetToolTip(btnSelect,CVResourceLoader.LoadString("tip_selectalertedfeatures"));

			this.Controls.AddRange(new System.Windows.Forms.Control[] {this.pctIcon,this.lblElement,
																		  this.lblAlert,this.lblDetails,
																		  this.chkView,this.lblLine,this.btnSelect});

			this.chkView.CheckedChanged +=new EventHandler(chkView_CheckedChanged);
			this.btnSelect.Click +=new EventHandler(btnSelect_Click);

			// These subscriptions let the analysis hold a reference to the row until Dispose
			// removes them.
			_analysis.AfterAttributeUpdates += new AfterAttributeUpdatesEventHandler(_AnalysisEvents_AfterAttributeUpdates);

			this._analysis.ComponentChanged += new ComponentChangedEventHandler(_Analysis_ComponentChanged);
			this._analysis.ComponentRenamed += new ComponentRenamedEventHandler(_Analysis_ComponentRenamed);
		}

		/// <summary>
		/// Hides Control.Dispose rather than overriding it, so this only runs when called through a
		/// CVAlertRow reference; the analysis handlers added in the constructor are removed
		/// here.
		/// </summary>
		public new void Dispose()
		{
			if(_analysis != null)
			{
				_analysis.AfterAttributeUpdates -= new AfterAttributeUpdatesEventHandler(_AnalysisEvents_AfterAttributeUpdates);
				_analysis.ComponentChanged -= new ComponentChangedEventHandler(_Analysis_ComponentChanged);
				_analysis.ComponentRenamed -= new ComponentRenamedEventHandler(_Analysis_ComponentRenamed);
			}
			_Alert = null;
			_Scenario = null;
			_analysis = null;
			base.Dispose();
		}

		#region Public Events
		public delegate void CheckedChangedEventHandler(object sender, EventArgs e);
		public event CheckedChangedEventHandler CheckedChanged;
		
		public delegate void HeightChangedEventHandler(object sender, EventArgs e);
		public event HeightChangedEventHandler HeightChanged;
		#endregion

		#region Public Properties
		public bool Checked
		{
			get
			{
				return this.chkView.Checked;
			}
			set
			{
				this.chkView.Checked = value;
			}
		}

		public Analysis.ICVAlert Alert
		{
			set
			{
				_Alert = value;
				ShowAlert();
			}
			get
			{
				return _Alert;
			}
		}
		public Analysis.ICVScenario Scenario
		{
			set
			{
				_Scenario = value;
				ShowAlert();
			}
			get
			{
				return _Scenario;
			}
		}
		public int Index
		{
			set
			{
				_iIndex = value;
			}
			get
			{
				return _iIndex;
			}
		}
		public int ScrollValue
		{
			set
			{
				_iScrollValue = value;
			}
			get
			{
				return _iScrollValue;
			}
		}
		public bool AlertActive
		{
			set
			{
				// Inactive or Active runs only on a real transition, so setting the same value
				// twice does nothing.
				if(_bActive && value == false)
				{
					Inactive();
				}
				else if(!_bActive & value == true)
				{
					Active();
				}
				_bActive = value;
			}
			get
			{
				return _bActive;
			}
		}
		#endregion

		#region Private Methods
		private void Inactive()
		{
			btnSelect.Enabled = false;
		}

		private void Active()
		{
			btnSelect.Enabled = true;
		}

		private void ShowAlert()
		{
			// Both values are needed, so whichever of Alert and Scenario is set first returns here
			// and the second one draws the row.
			if(_Scenario == null || _Alert == null)
				return;

			if(_Alert.LinkType == ecv_ComponentType.Attribute)
			{
				int iTot = 0;
				int iAlert = 0;

				// The casts assume that an attribute-linked element is both an ICVAttribute and an
				// ICVAnalysisComponent; the label shows the attribute name over its layer name.
				lblElement.Text = ((ICVAnalysisComponent)_Alert.LinkElement).Name + System.Environment.NewLine + ((ICVAnalysisComponent)((ICVAttribute)_Alert.LinkElement).Layer).Name;
				chkView.Visible = true;
				chkView.Checked = chkView.Checked;
				btnSelect.Visible = true;

				iTot = _Alert.GetRecordCount(_Scenario);
				iAlert = _Alert.GetAlertRecordCount(_Scenario);

				// For example, 3 alerted records out of 10 pass the arguments "3" and "10" to the
				// resource format.
				lblDetails.Text = CVResourceLoader.CreateString("str_activealertcount",new string[]{iAlert.ToString(),iTot.ToString()});
			}
			else
			{
				lblElement.Text = ((ICVAnalysisComponent)_Alert.LinkElement).Name;
				chkView.Visible = false;
				btnSelect.Visible = false;
			}

			this.ShowAlertInfo();
		}

		private void ShowAlertInfo()
		{
			lblAlert.Text = ((ICVAnalysisComponent)_Alert).Name + " - " + _Alert.UserMessage;

			// Attribute alerts and colored alerts show a bordered color swatch; all others show
			// the bitmap icon.
			if(_Alert.ColorOn || _Alert.LinkType == ecv_ComponentType.Attribute)
			{
				pctIcon.Image = null;
				pctIcon.BorderStyle = BorderStyle.FixedSingle;
				pctIcon.BackColor = _Alert.Color;
			}
			else
			{
				pctIcon.Image = (System.Drawing.Image)CVResourceLoader.LoadBitmap("Alerts-16.gif");
				pctIcon.BackColor = System.Drawing.Color.Transparent;
				pctIcon.BorderStyle = BorderStyle.None;
			}
		}

		private void LayoutControls()
		{
			System.Drawing.SizeF sizeMes = new System.Drawing.SizeF();
			int iHeight = 0;
			int iWidth = 0;
			int iNewHeight = 0;

			iWidth = this.Width;
			iHeight = this.Height;		

			if(chkView.Visible)
			{
				// This reserves 55 pixels on the right: the 28-wide button is placed at width
				// minus 53 and the checkbox at width minus 23.
				lblAlert.Width = iWidth - lblAlert.Left - 55;
				lblDetails.Width = iWidth - lblDetails.Left - 55;
			}
			else
			{
				lblAlert.Width = iWidth - lblAlert.Left - 10;
				lblDetails.Width = iWidth - lblDetails.Left - 10;
			}
			
			System.Drawing.Graphics g = lblAlert.CreateGraphics();
			// Passing the label width makes MeasureString wrap the text, so the height returned
			// covers every wrapped line.
			sizeMes = g.MeasureString(lblAlert.Text,lblAlert.Font,lblAlert.Width);
			iHeight = Convert.ToInt32(Math.Ceiling(sizeMes.Height));
			
			sizeMes = g.MeasureString(lblElement.Text,lblElement.Font,lblElement.Width);
			// The row uses the taller of the alert text and the element text.
			if(Math.Ceiling(sizeMes.Height) > iHeight)
			{
				iHeight = Convert.ToInt32(Math.Ceiling(sizeMes.Height));
			}

			g.Dispose();

			// Keeps the text at least as tall as the 16-pixel icon.
			if(iHeight < 16)
			{
				iNewHeight = 16;
			}
			else 
			{
				iNewHeight = iHeight;
			}
			
			// Relayout happens only when the height changes, which also stops the loop below.
			if(iNewHeight != lblAlert.Height)
			{
				lblElement.Height = iNewHeight;
				lblAlert.Height = iNewHeight;
				lblDetails.Top = iNewHeight;
			
				// Setting Height runs OnSizeChanged and LayoutControls again; that pass measures
				// the same height, skips this block and ends the recursion.
				this.Height = lblDetails.Bottom;
				if(HeightChanged != null)
				{
					HeightChanged.Invoke(this,EventArgs.Empty);
				}
			}

			lblLine.Size = new System.Drawing.Size(iWidth,1);

			chkView.Location = new System.Drawing.Point(iWidth - 23,4);
			btnSelect.Location = new System.Drawing.Point(iWidth - 53,2);
			
		}
		#endregion

		#region Event Processing
		private void chkView_CheckedChanged(object sender, System.EventArgs e)
		{
			// The select button is usable only while the checkbox is checked.
			this.btnSelect.Enabled = chkView.Checked;

			if(CheckedChanged != null)
			{
				CheckedChanged.Invoke(this,e);
			}
		}

		protected override void OnSizeChanged(EventArgs e)
		{
			this.LayoutControls();
			base.OnSizeChanged(e);
		}

		~CVAlertRow()
		{
		}

		private void btnSelect_Click(object sender, System.EventArgs e)
		{
			// Unchecking first disables the button and raises CheckedChanged before the selection
			// runs.
			chkView.Checked = false;

			try
			{
				// The cast assumes an attribute link, which holds because the button is visible
				// only for attribute alerts.
				ICVAttribute attribute = (ICVAttribute)_Alert.LinkElement;
				// Dynamic layers get a query built for this scenario; other layers use the query
				// that takes no scenario.
				if(attribute.Layer.IsDynamic)
				{
					((ICVAnalysisComponent)attribute).Analysis.Document.SelectFeatures(attribute.Layer,_Scenario.Map,_Alert.GetAlertQuery(_Scenario));
				}
				else
				{
					((ICVAnalysisComponent)attribute).Analysis.Document.SelectFeatures(attribute.Layer,_Scenario.Map,_Alert.GetAlertQuery());
				}
			}
			catch(CVException cvExcep)
			{
				// Analysis errors use the standard error dialog; any other exception shows its
				// message and stack trace.
				BasicUI.CVError.ShowError(this,cvExcep);
			}
			catch(Exception excep)
			{
				BasicUI.MessageBox.ShowRes(this,"err_selectalerted","title_selectalerted",MessageBoxButtons.OK,
											MessageBoxIcon.Error,MessageBoxDefaultButton.Button1,
											excep.Message + System.Environment.NewLine + excep.StackTrace,400);
			}
		}

		#endregion

		#region Analysis interface event processing

		private void _AnalysisEvents_AfterAttributeUpdates(ICVScenario scenario)
		{
			if(_Alert == null)
				return;
			
			if(_Alert.LinkType == ecv_ComponentType.Attribute)
			{
				// Other scenarios' updates are ignored because the counts shown belong to this
				// row's scenario.
				if(_Scenario == scenario)
				{
					int iTot = 0;
					int iAlert = 0;

					iTot = _Alert.GetRecordCount(_Scenario);
					iAlert = _Alert.GetAlertRecordCount(_Scenario);

					lblDetails.Text = CVResourceLoader.CreateString("str_activealertcount",new string[]{iAlert.ToString(),iTot.ToString()});

					// While the row is checked, CheckedChanged is raised again so that listeners
					// can redraw with the new counts.
					if(chkView.Checked == true)
					{
						chkView_CheckedChanged(chkView,EventArgs.Empty);
					}
				}
			}
			
		}

		public override void Refresh()
		{
			base.Refresh();
			// After the base redraw, the alert content is rebuilt from the current alert and
			// scenario.
			ShowAlert();
		}

		private void _Analysis_ComponentChanged(object sender, ComponentEventArgs e)
		{
			// Update this control if _alert was the effected object
			if(e.Component == _Alert)
			{
				// Only the name, message and icon are refreshed here; the element label and the
				// counts stay as they are.
				this.ShowAlertInfo();
			}
		}

		private void _Analysis_ComponentRenamed(object sender, ComponentRenamedEventArgs e)
		{
			// Update this control if _alert was the effected object
			if(e.Component == _Alert)
			{
				this.ShowAlertInfo();
			}
		}

		#endregion
	}

}
