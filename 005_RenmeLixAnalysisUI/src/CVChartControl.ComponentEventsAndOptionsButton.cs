/*
 * Keeps a chart view in step with changes in its analysis, and provides the drop-down button that
 * opens the chart options menu. The event handlers update shared state (_Chart, _Scenarios,
 * _Scenario, _Alerts, _PrevValues and the _bShown flag) and then redraw through ShowChart or
 * ShowValues. Every handler except the rename handler catches any exception and shows a
 * resource-loaded error message instead of passing it on. The button keeps its horizontal text and
 * image so it can rebuild them after being drawn as a single rotated bitmap in vertical mode.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;
using System.ComponentModel;

using RenmeLix.Analysis;
using RenmeLix.Utility;

namespace RenmeLix.AnalysisUI
{
	public partial class CVChartControl : System.Windows.Forms.UserControl
	{
		#region private members
		/// <summary>
		/// Per-item colour record; both colours start as the given colour and the item starts with
		/// no alert.
		/// </summary>
		private class ChartItemInfo
		{
			public System.Drawing.Color ItemColor;
			public System.Drawing.Color CurrentColor;
			public bool Alerted;
			public Annotation AlertAnnot;

			public ChartItemInfo(System.Drawing.Color col)
			{
				ItemColor = col;
				CurrentColor = col;
				Alerted = false;
			}
		}
		#endregion

		#region GeoCommunity Event handlers & handling methods
		/// <summary>
		/// Dispatches on the component type and redraws only when the change touches what this
		/// chart shows.
		/// </summary>
		private void _Analysis_ComponentChanged(object sender, ComponentEventArgs e)
		{
			try {
				if (e.ComponentType == ecv_ComponentType.Assumption ||
					e.ComponentType == ecv_ComponentType.Indicator ||
					e.ComponentType == ecv_ComponentType.Attribute) {
					// Element changes matter only if the element is plotted; _bShown is cleared
					// before ShowChart, the same as for a changed chart below.
					if (_Chart != null && GUIHelper.ChartContains(_Chart, e.Element)) {
						_bShown = false;
						ShowChart();
					}
				}
				else if (e.ComponentType == ecv_ComponentType.Alert) {
					bool bResult = false;
					if (_Chart != null && GUIHelper.ChartContains(_Chart, e.Alert.LinkElement)) {
						// Every line bound to this alert is deleted, and a fresh alert line is
						// added only if at least one was found, so an alert not already drawn
						// stays off the chart.
						foreach (ICVChartLine cvLine in _Chart.Lines) {
							if (cvLine.Alert == e.Alert) {
								_Chart.DeleteLine(cvLine);
								bResult = true;
							}
						}
						if (bResult) {
							this.AddAlertLine(e.Alert);
						}
					}
				}
				else if (e.ComponentType == ecv_ComponentType.Chart) {
					if (e.Chart == _Chart) {
						_bShown = false;
						this.ShowChart();
					}
				}
				else if (e.ComponentType == ecv_ComponentType.Scenario) {
					// Scenario changes redraw in every "All" mode, but in single-scenario modes
					// only when it is the scenario being shown.
					if (_ChartMode == ecv_ChartMode.AllByItem ||
						_ChartMode == ecv_ChartMode.AllByScenario ||
						_ChartMode == ecv_ChartMode.AllBySelectedScenario ||
						((_ChartMode == ecv_ChartMode.ActiveScenario || _ChartMode == ecv_ChartMode.Scenario) && _Scenario == e.Scenario)) {

						// Moves the scenario to its position in the analysis list, capped at the
						// end of _Scenarios. For example, if it sits at index 2 in _Scenarios and
						// at index 1 in the analysis, it is removed and reinserted at 1.
						int index = this.Analysis.Scenarios.IndexOf(e.Scenario);
						if (index >= _Scenarios.Count) {
							index = _Scenarios.Count;
						}
						if (index != _Scenarios.IndexOf(e.Scenario)) {
							lock (_Scenarios) {
								_Scenarios.Remove(e.Scenario);
								_Scenarios.Insert(index, e.Scenario);
							}
						}

						// Previous-value display is switched off for this redraw and restored
						// afterwards. In AllBySelectedScenario mode _PrevValues is reset to one
						// empty list both before and after drawing.
						bool oldPrev = _bPrevValues;
						_bPrevValues = false;
						if (_ChartMode == ecv_ChartMode.AllBySelectedScenario) {
							_PrevValues.Clear();
							_PrevValues.Add(new ArrayList());
						}

						this.ShowChart();

						if (_ChartMode == ecv_ChartMode.AllBySelectedScenario) {
							_PrevValues.Clear();
							_PrevValues.Add(new ArrayList());
						}
						_bPrevValues = oldPrev;
					}
				}
			}
			catch (Exception) {
				RenmeLix.BasicUI.MessageBox.Show(this, CVResourceLoader.LoadString("err_CVChartControl_Analysis_ComponentChanged"), "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, null, 400, false);
			}
		}

		/// <summary>
		/// Removes chart content tied to a deleted element, alert or scenario and then redraws.
		/// </summary>
		private void _Analysis_ComponentRemoved(object sender, ComponentEventArgs e)
		{
			try {
				if (_Chart != null) {
					if (e.ComponentType == ecv_ComponentType.Assumption ||
						e.ComponentType == ecv_ComponentType.Indicator ||
						e.ComponentType == ecv_ComponentType.Attribute) {
						ArrayList remItems = new ArrayList();
						ArrayList remTargetLines = new ArrayList();
						// An item whose own element was removed is deleted whole. Only otherwise,
						// an item whose target element was removed loses just its target line.
						// Both lists are filled first and deleted from afterwards, so _Chart.Items
						// is not changed while it is being enumerated.
						bool bFound = false;
						foreach (ICVChartItem oItem in _Chart.Items) {
							bFound = false;
							if (oItem.Element == e.Element) {
								if (!remItems.Contains(oItem)) {
									remItems.Add(oItem);
									bFound = true;
								}
							}

							if (!bFound) {
								if (oItem.TargetElement == e.Element) {
									if (!remTargetLines.Contains(oItem.TargetElement)) {
										remTargetLines.Add(oItem);
									}
								}
							}
						}
						foreach (ICVChartItem oItem in remItems) {
							_Chart.DeleteItem(oItem);
						}
						foreach (ICVChartItem oItem in remTargetLines) {
							_Chart.DeleteTargetLine(oItem);
						}

						ShowChart();
					}
				}

				if (_Chart != null && e.ComponentType == ecv_ComponentType.Alert) {
					foreach (ICVChartLine line in _Chart.Lines) {
						try {
							if (line.Alert == e.Alert) {
								_Chart.DeleteLine(line);
							}
						}
						catch {
							_Chart.DeleteLine(line);
						}
					}
					// Each scenario's status for the removed alert is first marked inactive, and
					// the chart is redrawn with that state. Only after the redraw are the statuses
					// removed.
					bool bRedraw = false;
					foreach (ICVScenario oScen in _Scenarios) {
						AlertStatusCollection alerts = _Alerts[oScen] as AlertStatusCollection;
						if (alerts != null) {
							if (alerts.ContainsAlert(e.Alert)) {
								alerts[e.Alert].AlertIsActive = false;
								bRedraw = true;
							}
						}
					}
					if (bRedraw) {
						this.ShowChart();

						foreach (ICVScenario oScen in _Scenarios) {
							AlertStatusCollection alerts = _Alerts[oScen] as AlertStatusCollection;
							if (alerts != null) {
								alerts.Remove(e.Alert);
							}
						}
					}
				}
				else if (e.ComponentType == ecv_ComponentType.Scenario) {
					if (_Scenarios.Contains(e.Component)) {
						lock (_Scenarios) {
							_Scenarios.Remove(e.Component);
						}
						// If the removed scenario was the one shown, the view falls back to the
						// base scenario.
						if (_Scenario == e.Component) {
							_Scenario = Scenario.Analysis.Scenarios.BaseScenario;
						}

						if (_ChartMode == ecv_ChartMode.AllByItem ||
							_ChartMode == ecv_ChartMode.AllByScenario ||
							_ChartMode == ecv_ChartMode.AllBySelectedScenario) {
							_bShown = false;
							this.ShowValues();
						}
					}
				}
			}
			catch (Exception) {
				RenmeLix.BasicUI.MessageBox.Show(this, CVResourceLoader.LoadString("err_CVChartControl_Analysis_ComponentRemoved"), "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, null, 400, false);
			}
		}

		//The event handler for when the active map changes
		private void _AnalysisEvents_ActiveMapChanged(string sCurrentMapName, string sLastMapName)
		{
			try {
				// Only ActiveScenario mode follows the active map. There the map name is looked up
				// as a scenario, and a failed lookup or any other mode sets _bNewScenarioActive
				// instead of redrawing.
				if (_ChartMode == ecv_ChartMode.ActiveScenario &&
					this.Analysis != null) {
					try {
						_Scenario = this.Analysis.Scenarios[sCurrentMapName];
						_bNewScenarioActive = false;
						this.ShowValues();
					}
					catch {	// scenario doesn't exist
						_bNewScenarioActive = true;
					}
				}
				else {
					_bNewScenarioActive = true;
				}
			}
			catch (Exception) {
				RenmeLix.BasicUI.MessageBox.Show(this, CVResourceLoader.LoadString("err_CVChartControl_AnalysisEvents_ActiveMapChanged"), "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, null, 400, false);
			}
		}

		private void _AppMan_AnalysisClosed(object sender)
		{
			try {
					// Drops every reference to the closed analysis; _Scenarios is emptied rather
					// than set to null, so later code can still use it.
					this._Analysis = null;
					_Scenario = null;
					_ChangedScenario = null;
					_ChangedElement = null;
					_Chart = null;
					if (_Elements != null) {
						_Elements.Clear();
					   _Elements = null;
					}
					_Scenarios.Clear();
			}
			catch (Exception) {
				RenmeLix.BasicUI.MessageBox.Show(this, CVResourceLoader.LoadString("err_CVChartControl_AppMan_AnalysisClosed"), "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, null, 400, false);
			}
		}

		private void _AnalysisEvents_BeforeUpdates(ICVScenario scenario)
		{
			try {
				// Records which scenario is about to change. For line charts, the current values
				// are stored as previous values; the min and max it returns are not used here.
				_ChangedScenario = scenario;
				if (_Chart != null && _Chart.Type == ecv_ChartType.Line) {
					double dMin = 0.0;
					double dMax = 0.0;
					StorePrevValues(ref dMin, ref dMax);
				}
			}
			catch (Exception) {
				RenmeLix.BasicUI.MessageBox.Show(this, CVResourceLoader.LoadString("err_CVChartControl_AnalysisEvents_BeforeUpdatesd"), "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, null, 400, false);
			}
		}

		/// <summary>
		/// If the chart we are displaying is renamed, rename our form
		/// </summary>
		private void _Analysis_ComponentRenamed(object sender, ComponentRenamedEventArgs e)
		{
			if (e.Component == _Chart) {
				Title t = null;
				// The main title is taken to be Titles[0]: it is updated, or created with
				// _titleTag when none exists. The subtitle is found by name and is created or
				// updated when non-empty, or removed when the chart subtitle is empty.
				if (_fxChart.Titles.Count > 0) {
					_fxChart.Titles[0].Text = _Chart.Title;
				}
				else {
					t = _fxChart.Titles.Add(_Chart.Title);
					t.Tag = _titleTag;
				}
				_fxChart.Titles[0].Position.Auto = true;
				t = _fxChart.Titles.FindByName(_subtitleTag);
				if (_Chart.Subtitle != "") {
					if (t == null) {
						t = _fxChart.Titles.Add(_Chart.Subtitle);
					}
					t.Text = _Chart.Subtitle;
					t.Name = _subtitleTag;
					t.Tag = _subtitleTag;
					t.Position.Auto = true;
				}
				else {
					if (t != null) {
						_fxChart.Titles.Remove(t);
					}
				}
			}
		}
		#endregion
	}


	/// <summary>
	/// This button class encapsulates a button with the two sections of text and an image.  In addition, it supports horizontal or
	/// vertical orientation- the vertical orientation rotates the image and moves the text.
	/// </summary>
	public class CVChartOptionsButton : System.Windows.Forms.Button
	{
		private System.ComponentModel.IContainer components;
		private CVChartOptionsMenu chartOptionsMenu;

		/// <summary>
		/// _btnText and _btnImg keep the horizontal text and image. _internalSet stops the Text and
		/// Image setters from overwriting them while this class sets the displayed values itself.
		/// </summary>
		private string _btnText = "";
		private Image _btnImg;
		private bool _horizontal = true;
		private bool _internalSet = false;

		/// <summary>
		/// The setup runs with _internalSet raised, so the loaded text and image stay the stored
		/// horizontal values.
		/// </summary>
		public CVChartOptionsButton()
		{
			InitializeComponent();
			_btnImg = CVResourceLoader.LoadBitmap("TriangleDown_7.gif");
			_btnText = CVResourceLoader.LoadString("btn_options");
			this.Text = _btnText;
			_internalSet = true;
			this.Image = _btnImg;
			this.ImageAlign = ContentAlignment.MiddleRight;
			this.TextAlign = ContentAlignment.MiddleLeft; 
			_internalSet = false;
			this.BringToFront();
			this.Click += new System.EventHandler(CVChartOptionsButton_Click);
		}
#region Button details
		/// <summary>
		/// Outside callers change both the stored and the shown text; internal sets change only
		/// what is shown.
		/// </summary>
		public override string Text
		{
			get { return base.Text; }
			set {
				if (!_internalSet) {
					_btnText = value;
				}
				base.Text = value;
			}
		}

		public new Image Image
		{
			get {return base.Image; }
			set {
				if (!_internalSet) {
					_btnImg = value;
				}
				base.Image = value;
			}
		}

		/// <summary>
		/// Switches between horizontal and vertical layouts and swaps the button's width and
		/// height. Vertical mode draws the text and image onto a bitmap and rotates it 270 degrees.
		/// </summary>
		public void SetOrientation(bool horizontal)
		{
			if (horizontal == _horizontal) {	// nothin' to do, already set
				return;
			}

			int iBtnHeight = this.Size.Height;
			int iBtnWidth = this.Size.Width;
			_internalSet = true;
			if (horizontal) {
				this.Text = _btnText;
				this.Image = _btnImg;
				this.ImageAlign = ContentAlignment.MiddleRight;
				this.TextAlign = ContentAlignment.MiddleLeft;
			}
			else {
				Image img = null;
				// Bitmap size is computed before rotation. For an 80x24 button, a text height of
				// 13.6 and a 7-pixel image, the width is 78 and the height is max(14, 7) = 14,
				// capped at 22. The image then goes at 78 - 14 = 64.
				int iHDiff = (iBtnWidth - 2);	// set the target height & width of the new image
				SizeF szTextHeight = this.CreateGraphics().MeasureString(_btnText, this.Font);
				int iWDiff = Convert.ToInt32(System.Math.Ceiling(szTextHeight.Height));
				iWDiff = System.Math.Max(iWDiff, _btnImg.Height);	// select the bigger of the two.
				iWDiff = System.Math.Min(iWDiff, iBtnHeight - 2);

				int imgOffset = iHDiff - (2 * _btnImg.Width);		// position of the "triangle"
				// If two image widths do not fit, one width is tried, and the offset never drops
				// below 0.
				if (imgOffset < 0) {
					imgOffset = iHDiff - _btnImg.Width;
				}
				if (imgOffset < 0) {
					imgOffset = 0;
				}

				img = new Bitmap(iHDiff, iWDiff);		// create the image
				Graphics g = Graphics.FromImage(img);
				SolidBrush foreBrush = new SolidBrush(this.ForeColor);
				g.FillRectangle(new SolidBrush(this.BackColor), 0, 0, img.Width, img.Height);
				g.DrawString(_btnText, this.Font, foreBrush, 0, 0);
				g.DrawImage(_btnImg, imgOffset, 0);

				img.RotateFlip(RotateFlipType.Rotate270FlipNone);	// rotate it
				this.Text = "";
				this.Image = img;
				this.ImageAlign = ContentAlignment.BottomCenter;
			}
			// Width and height are swapped in both directions, so toggling twice restores the
			// original size.
			this.Size = new Size(iBtnHeight, iBtnWidth);
			this.Refresh();
			_horizontal = horizontal;
			_internalSet = false;
		}

		private void CVChartOptionsButton_Click(object sender, System.EventArgs e)
		{
			// The menu opens just below the button when it is horizontal and to its right when it
			// is vertical.
			if (_horizontal) {
				ChartOptionsMenu.Show(this, 2, this.Height);
			}
			else {
				ChartOptionsMenu.Show(this, this.Width, 2);
			}
		}

		public CVChartOptionsMenu ChartOptionsMenu
		{
			get { return chartOptionsMenu; }
		}
#endregion

#region Windows Form Designer generated code
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing )
		{
			if (disposing) {
				if (components != null) {
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}
		
		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.chartOptionsMenu = new CVChartOptionsMenu();
			this.SuspendLayout();
			this.chartOptionsMenu.Location = new System.Drawing.Point(0, 0);
			this.chartOptionsMenu.Name = "chartOptionsMenu";
			this.chartOptionsMenu.Size = new System.Drawing.Size(150, 150);
			this.chartOptionsMenu.TabIndex = 0;
			this.ResumeLayout(false);
		}
		#endregion	
#endregion
	}
}
