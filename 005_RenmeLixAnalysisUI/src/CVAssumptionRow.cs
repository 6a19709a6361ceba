/*
 * Builds one row of an assumption editor as a Panel holding four parts: a link label with the
 * assumption's name, a CVAssumptionControl that edits its value for the current scenario, a
 * one-pixel coloured line along the bottom, and a blinking alert icon. Events from the inner
 * control and the link are re-raised with the row as sender, so listeners deal with rows rather
 * than inner controls. The constructor subscribes to the analysis's rename, change, removal and
 * alert events, and Dispose must be called through a CVAssumptionRow reference to detach them.
 * Alert handling reacts only to the scenario stored in Scenario.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using RenmeLix.Utility;
using RenmeLix.Analysis;
using System.Collections;

namespace RenmeLix.AnalysisUI
{
	/// <summary>
	/// Summary description for CVAssumptionRow.
	/// </summary>
	public class CVAssumptionRow : Panel
	{
		// events
		// These are "notifications", not "requests".  We'll do things like alert
		// communities when the value of an assumption has changed, but we won't
		// wait for a community to do something just so that we can make this
		// assumption change our value.
		public delegate void AssumptionLinkClickedEventHandler(Object sender);
		/// <summary>
		/// Each forwarded event is raised with the row as sender, and only when it has subscribers.
		/// </summary>
		public event AssumptionLinkClickedEventHandler AssumptionLinkClicked;

		public delegate void AssumptionLostEventHandler(Object sender);
		public event AssumptionLostEventHandler AssumptionLost;

		public delegate void AssumptionValueChangedEventHandler(Object sender);
		public event AssumptionValueChangedEventHandler AssumptionValueChanged;

		public delegate void AssumptionValueRestoredEventHandler(Object sender, bool bAllScenarios);
		public event AssumptionValueRestoredEventHandler AssumptionValueRestored;

		public delegate void DelayedAssumptionUpdateEventHandler(Object sender, ICVAssumption assumption, ICVScenario scenario);
		public event DelayedAssumptionUpdateEventHandler DelayedAssumptionUpdate;

		// private variables
		private ICVAssumption	_Assumption;
		private ICVScenario		_Scenario;
		private LinkLabel		lblAsmp;
		private CVAssumptionControl	ctrlAsmp;
		private Label			lblLine;

		private Color			_ActiveColor = Color.LightGray;

		private ICVAnalysis		_Analysis;

		/// <summary>
		/// Static counts of rows constructed and disposed, shared by all instances.
		/// </summary>
		private static int		_iNew = 0;
		private static int		_iDisposed = 0;

		// layout
		private int				_iColWidth = 70;
		private int				_iCtrlWidth = 200;
		private int				_iLblWidth = 150;

		// warnings
		private PictureBox		pctAlert;
		private ICVFormsManager _FormsMgr;
		/// <summary>
		/// Ticks every 250 ms while the alert icon blinks; _iBlinkCount holds the number of ticks
		/// left.
		/// </summary>
		private Timer			_BlinkTimer = new Timer();
		private int				_iBlinkCount;
		private ToolTip			_AlertTip = new ToolTip();
		private ICVAlert		_Alert;
		/// <summary>
		/// ShowAlerts sets this to false for a single call so that an alert can appear without
		/// blinking; it is reset to true straight afterwards.
		/// </summary>
		private bool			_blink = true;


		//-------------------------------------------------------
		// overhead
		//-------------------------------------------------------
		/// <summary>
		/// RenmeLix.AnalysisUI.CVAssumptionRow
		/// </summary>
		public CVAssumptionRow(ICVFormsManager formsmgr, ICVAssumption assumption)
		{
			_FormsMgr = formsmgr;
			_Analysis = formsmgr.Analysis;
			// The assumption argument goes only to the inner control; the row's own _Assumption
			// and the link text stay unset until the Assumption property is assigned.
			_iNew++;

			lblLine = new Label();
			_BlinkTimer.Interval = 250;

			// The assumption control, so that we can get the value of the 
			ctrlAsmp = new CVAssumptionControl(_Analysis, assumption);

			// warnings
			pctAlert = new PictureBox();
			pctAlert.Location = new Point(0,15);
			pctAlert.Image = CVResourceLoader.LoadBitmap("Alerts-16.gif");
			pctAlert.Visible = false;
			_AlertTip.InitialDelay	= 100;		// milliseconds before showing tip
			_AlertTip.AutoPopDelay	= 20000;	// milliseconds before hiding tip when mouse is over
			_AlertTip.ReshowDelay	= 100;		// milliseconds before reshowing tip when mouse is over

			lblAsmp = new LinkLabel();
			lblAsmp.Location = new Point(16,0);
			lblAsmp.ForeColor = CVResourceLoader.GetColor("link");
			lblAsmp.LinkColor = lblAsmp.ForeColor;
			lblAsmp.TextAlign = ContentAlignment.MiddleCenter;

			lblLine.Height = 1;
			lblLine.BackColor = CVResourceLoader.GetColor("cvorange");

			// set the control fonts, as necessary.
			if(GUIHelper.AssumptionWindowDisplayMode)
			{
				GUIHelper.SetDisplayModeFont(lblAsmp);
			}
			
			this.Controls.AddRange(new Control[] {lblAsmp, ctrlAsmp, lblLine,pctAlert});
			// The inner control is laid out from y=1 with height ht-1, so it overlaps the line's
			// bottom pixel row; bringing the line to the front keeps it drawn on top.
			lblLine.BringToFront();

			// value changed
			ctrlAsmp.DelayedAssumptionUpdate +=new CVAssumptionControl.DelayedAssumptionUpdateEventHandler(ctrlAsmp_DelayedAssumptionUpdate);
			
			// actions
			this.SizeChanged+=new EventHandler(CVAssumptionRow_SizeChanged);
			lblAsmp.LinkClicked+=new LinkLabelLinkClickedEventHandler(lblAsmp_LinkClicked);
			ctrlAsmp.AssumptionLost +=new CVAssumptionControl.AssumptionLostEventHandler(ctrlAsmp_AssumptionLost);

			ctrlAsmp.ValueChanged+=new CVAssumptionControl.ValueChangedEventHandler(ctrlAsmp_ValueChanged);
			ctrlAsmp.ValueRestored +=new CVAssumptionControl.ValueRestoredEventHandler(ctrlAsmp_ValueRestored);
			_BlinkTimer.Tick +=new EventHandler(_BlinkTimer_Tick);
			pctAlert.DoubleClick+=new EventHandler(pctAlert_DoubleClick);

			// These five handlers tie the row to the analysis; Dispose removes the same five.
			_Analysis.ComponentRenamed +=new ComponentRenamedEventHandler(_AnalysisEvents_ElementRenamed);
			_Analysis.ComponentChanged +=new ComponentChangedEventHandler(_Analysis_ComponentChanged);
			_Analysis.ComponentRemoved +=new ComponentRemovedEventHandler(_Analysis_ComponentRemoved);
			_Analysis.AlertsActivated +=new AlertsActivatedEventHandler(_AnalysisEvents_AlertsActivated);
			_Analysis.AlertsCleared +=new AlertsClearedEventHandler(_AnalysisEvents_ClearAlerts);
		}

		/// <summary>
		/// This hides Control.Dispose instead of overriding it, so only calls made through a
		/// CVAssumptionRow reference run this body. The analysis event handlers attached in the
		/// constructor are detached here.
		/// </summary>
		public void Dispose()
		{
			_iDisposed++;
			ctrlAsmp.Dispose();
			_Alert = null;
			_Assumption = null;
			_Scenario = null;
			if(_Analysis != null)
			{
				_Analysis.ComponentRenamed -=new ComponentRenamedEventHandler(_AnalysisEvents_ElementRenamed);
				_Analysis.ComponentChanged -=new ComponentChangedEventHandler(_Analysis_ComponentChanged);
				_Analysis.ComponentRemoved -=new ComponentRemovedEventHandler(_Analysis_ComponentRemoved);
				_Analysis.AlertsActivated -=new AlertsActivatedEventHandler(_AnalysisEvents_AlertsActivated);
				_Analysis.AlertsCleared -=new AlertsClearedEventHandler(_AnalysisEvents_ClearAlerts);
			}
			_Analysis = null;

			this.Controls.Clear();
			base.Dispose();
		}

		~CVAssumptionRow()
		{
		}

		//-------------------------------------------------------------------------------------
		// Properties
		//-------------------------------------------------------------------------------------
		public int LabelWidth
		{
			get{return _iLblWidth;}
			set
			{
				_iLblWidth = value;
				LayoutControls();
			}
		}

		public int ControlWidth
		{
			get{return _iCtrlWidth;}
			set
			{
				_iCtrlWidth = value;
				LayoutControls();
			}
		}

		public ICVScenario Scenario
		{
			get{return _Scenario;}
			set
			{
				// The inner control gets the same scenario, and the alert handlers compare each
				// incoming scenario against this one.
				_Scenario = value;
				ctrlAsmp.Scenario = value;
			}
		}

		public Color Color
		{
			get{return this.BackColor;}
			set
			{
				// Propagates to the label and the control but not to the line or the alert icon.
				this.BackColor = value;
				lblAsmp.BackColor = value;
				ctrlAsmp.BackColor = value;
			}
		}

		/// <summary>
		/// RenmeLix.AnalysisUI.CVAssumptionRow
		/// </summary>
		public ICVAssumption Assumption
		{
			get{return _Assumption;}
			set
			{
				_Assumption = value;
				// Setting the assumption pushes it into the inner control and refreshes the link
				// text.
				ShowAssumption();
			}
		}

		//-------------------------------------------------------
		// interface methods
		//-------------------------------------------------------
		/// <summary>
		/// RenmeLix.AnalysisUI.CVAssumptionRow
		/// <param name="sVal"></param>
		/// </summary>
		public void SetControlValue(string sVal)
		{
			// Reading, writing and committing the value are all delegated to the inner control.
			ctrlAsmp.SetValue(sVal);

		}

		public string GetControlValue()
		{
			return ctrlAsmp.GetValue();
		}

		public void UpdateAssumptionValue()
		{
			ctrlAsmp.UpdateAssumptionValue();
		}

		//-------------------------------------------------------
		// internal methods
		//-------------------------------------------------------
		private void ShowAssumption()
		{
			ctrlAsmp.Assumption = _Assumption;
			lblAsmp.Text = _Assumption.Name;
		}

		private void LayoutControls()
		{
			int ht = this.Height;
			int wd = this.Width;

			this.SuspendLayout();

			// alerts
			pctAlert.Top = System.Convert.ToInt32(ht/2)-8;

			lblAsmp.Height = ht - 1;
			ctrlAsmp.Height = ht - 1;
			lblLine.Top = ht - 1;

			// The width of the line needs to expand with the width of the assumption
			// control for a pleasing look.
			lblLine.Width = wd;

			// Worked example with the default widths: the label starts at x=16, so its width is
			// 150 - 16 = 134 and its right edge is 150. The control then starts at 165 and, in a
			// 400-pixel row, is 235 wide.
			lblAsmp.Width = _iLblWidth - lblAsmp.Left;

			ctrlAsmp.Left = lblAsmp.Right + 15;
			ctrlAsmp.Width = wd - lblAsmp.Right - 15;
			ctrlAsmp.Top = 1;
			this.ResumeLayout();
		}

		#region Alerts
		/// <summary>
		/// ShowAlerts
		/// </summary>
		public void ShowAlerts(ArrayList activeAlerts)
		{
			// Active alerts only, with blinking.
			ShowAlerts(activeAlerts, new ArrayList(), true);
		}

		public void ShowAlerts(ArrayList activeAlerts, ArrayList inactiveAlerts, bool blink)
		{
			// don't blink if someone's editing it.
			_blink = blink;
			// Passes the row's own scenario so the handler's scenario check always passes.
			_AnalysisEvents_AlertsActivated(activeAlerts, inactiveAlerts, _Scenario);
			_blink = true;

			ctrlAsmp.ShowAlerts(activeAlerts, inactiveAlerts);
		}

		#endregion

		#region Events

		private void ctrlAsmp_DelayedAssumptionUpdate(object sender, ICVAssumption assumption, ICVScenario scenario)
		{
			if(DelayedAssumptionUpdate != null)
			{
				DelayedAssumptionUpdate(this, assumption, scenario);
			}
		}

		private void CVAssumptionRow_SizeChanged(object sender, EventArgs e)
		{
			LayoutControls();
		}

		private void lblAsmp_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			if(AssumptionLinkClicked != null)
			{
				AssumptionLinkClicked(this);
			}
		}

		private void ctrlAsmp_AssumptionLost(object sender)
		{
			if(AssumptionLost != null)
			{
				AssumptionLost(this);
			}
		}

		private void ctrlAsmp_ValueChanged(object sender)
		{
			if(AssumptionValueChanged != null)
			{
				AssumptionValueChanged(this);
			}
		}

		private void ctrlAsmp_ValueRestored(object sender, bool bAllScenarios)
		{
			if(AssumptionValueRestored != null)
			{
				AssumptionValueRestored(this, bAllScenarios);
			}
		}

		private void _BlinkTimer_Tick(object sender, EventArgs e)
		{
			// Traced from a count of 8: ticks leave counts 7, 6 and so on down to 0, hiding the
			// icon on odd counts, which gives four hide/show cycles. The next tick sees 0 and
			// stops the timer, but still decrements to -1. Because -1 % 2 is -1 in C#, the icon
			// ends visible.
			if(_iBlinkCount==0)
			{
				_BlinkTimer.Stop();
			}
			_iBlinkCount--;

			if(_iBlinkCount%2==1)
			{
				pctAlert.Visible = false;
			}
			else
			{
				pctAlert.Visible = true;
			}

		}

		private void pctAlert_DoubleClick(object sender, EventArgs e)
		{
			// _Alert holds only the first active alert linked to this assumption. Double-clicking
			// scrolls the alerts list to that alert, opening the list first if it is hidden.
			if(_Alert != null)
			{
				if(!_FormsMgr.IsFormVisible(ecv_Form.Alerts))
				{
					_FormsMgr.ShowForm(ecv_Form.Alerts);
				}

				((AlertListView)(object)_FormsMgr.GetForm(ecv_Form.Alerts)).EnsureVisible(_Alert,_Scenario);
			}
		}

		private void _AnalysisEvents_ElementRenamed(object sender, ComponentRenamedEventArgs e)
		{
			// Reference comparison, so only events about this row's own assumption change the link
			// text.
			if(e.Component == _Assumption)
			{
				lblAsmp.Text = e.Component.Name;
			}
		}

		private void _Analysis_ComponentChanged(object sender, ComponentEventArgs e)
		{
			if(e.Component == _Assumption)
			{
				lblAsmp.Text = e.Component.Name;
				// Forwarded as a value change even when the change came from the analysis rather
				// than from the inner control.
				if(AssumptionValueChanged != null)
				{
					AssumptionValueChanged(this);
				}
			}
		}

		private void _Analysis_ComponentRemoved(object sender, ComponentEventArgs e)
		{
			// When the alert currently shown is removed, it is passed in as inactive, with no
			// active alerts and no blinking, so the handler hides the icon.
			if(e.ComponentType == ecv_ComponentType.Alert && _Alert == e.Alert)
			{
				ArrayList al = new ArrayList();
				al.Add(e.Alert);
				ShowAlerts(new ArrayList(), al, false);
			}

		}


		
		private void _AnalysisEvents_AlertsActivated(ArrayList alerts, ArrayList inactiveAlerts, ICVScenario scenario)
		{
			// Alerts for any other scenario are ignored.
			if(scenario == _Scenario)
			{
				string sWarn = "";
				bool bFound = false;
				_BlinkTimer.Stop();
				_Alert = null;
				// An inactive alert linked to this assumption only records that the icon may need
				// hiding.
				foreach(ICVAlert tmpAlert in inactiveAlerts)
				{
					if(tmpAlert.LinkElement == _Assumption)
					{
						sWarn = "";
						bFound = true;
					}
				}

				foreach(ICVAlert tmpAlert in alerts)
				{
					if(tmpAlert.LinkElement == _Assumption)
					{
						if(_Alert == null)
						{
							_Alert = tmpAlert;
						}

						if(sWarn.Length>0)
						{
							sWarn+=System.Environment.NewLine;
						}
						// Example: two linked active alerts named A and B produce "A: " plus its
						// message, a newline, then "B: " plus its message as the tooltip.
						sWarn+=tmpAlert.Name+": "+tmpAlert.UserMessage;
					}
				}

				if(sWarn.Length>0)
				{
					_AlertTip.SetToolTip(pctAlert,sWarn);
					if(_blink)
					{
						_iBlinkCount = 8;
						_BlinkTimer.Start();
					}
					pctAlert.Visible = true;
				}
				else
				{
					// With no active warnings, the icon is hidden only if an inactive alert for
					// this assumption was seen; otherwise it keeps its current state, although
					// _Alert has already been cleared.
					if(bFound)
					{
						pctAlert.Visible = false;
						_iBlinkCount = 0;
					}
				}
			}
		}
		private void _AnalysisEvents_ClearAlerts(ICVScenario scenario)
		{
			if(scenario == _Scenario)
			{
				// Stopping the timer and zeroing the count keeps a pending tick from showing the
				// icon again.
				_BlinkTimer.Stop();
				_iBlinkCount = 0;
				pctAlert.Visible = false;
			}
		}

		#endregion
	}
}
