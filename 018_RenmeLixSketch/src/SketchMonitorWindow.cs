/*
 * Keeps one shared monitor window that lists every indicator of an analysis with its value in that
 * analysis's active scenario. Show finds the extension on the host application, reuses or rebuilds
 * the single instance, and points it at the active analysis. Monitor moves the UpdatesComplete
 * subscription to that analysis and lists at once; each later UpdatesComplete lists again. Closing
 * drops the subscription and the analysis, so ListIndicators needs a Monitor call after any close.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;

namespace RenmeLix.Sketch
{
	/// <summary>
	/// A tool window that follows the effect of sketching: the indicators of the active analysis with
	/// their values in the active scenario, listed again each time the analysis finishes updating.
	/// </summary>
	public class SketchMonitorWindow : Form
	{
		/// <summary>
		/// The single shared window; it is replaced only when it is null or disposed.
		/// </summary>
		private static SketchMonitorWindow _Instance;
		private ListView lvwIndicators;
		private ICVAnalysis _Analysis;

		public static SketchMonitorWindow Instance
		{
			get { return _Instance; }
		}

		public static bool InstanceVisible
		{
			// A modeless form is disposed when it is closed, so a closed window reads false here.
			get { return _Instance != null && !_Instance.IsDisposed && _Instance.Visible; }
		}

		/// <summary>Shows the window for the application's active analysis.</summary>
		public static void Show(IApplication app)
		{
			UID uid = new UIDClass();
			uid.Value = "RenmeLix.MxExtension.MxExtension";
			ICVApplication cvApp = app.FindExtensionByCLSID(uid) as ICVApplication;
			// Without the extension or an active analysis, nothing is created or shown.
			if (cvApp == null || cvApp.ActiveAnalysis == null)
				return;
			// A closed window cannot be shown again, so a new one is built.
			if (_Instance == null || _Instance.IsDisposed)
				_Instance = new SketchMonitorWindow();
			_Instance.Monitor(cvApp.ActiveAnalysis);
			// The host's window handle is passed as the owner of the tool window.
			_Instance.Show(new Win32Window(app.hWnd));
		}

		public SketchMonitorWindow()
		{
			this.lvwIndicators = new ListView();
			this.lvwIndicators.Dock = DockStyle.Fill;
			this.lvwIndicators.Name = "lvwIndicators";
			this.lvwIndicators.View = View.Details;
			this.lvwIndicators.FullRowSelect = true;
			this.lvwIndicators.Columns.Add("Indicator", 180, HorizontalAlignment.Left);
			this.lvwIndicators.Columns.Add("Value", 100, HorizontalAlignment.Right);
			this.lvwIndicators.Columns.Add("Units", 80, HorizontalAlignment.Left);
			this.Controls.Add(this.lvwIndicators);
			this.ClientSize = new Size(380, 240);
			this.FormBorderStyle = FormBorderStyle.SizableToolWindow;
			this.Name = "SketchMonitorWindow";
			this.ShowInTaskbar = false;
			this.Text = "Sketch Monitor";
		}

		private void Monitor(ICVAnalysis analysis)
		{
			// Showing the window again for the same analysis never adds a second handler.
			// Switching analyses first unhooks the old one, so it stops refreshing this window.
			if (_Analysis != analysis)
			{
				if (_Analysis != null)
					_Analysis.UpdatesComplete -= Analysis_UpdatesComplete;
				_Analysis = analysis;
				_Analysis.UpdatesComplete += Analysis_UpdatesComplete;
			}
			ListIndicators();
		}

		private void Analysis_UpdatesComplete(ICVAnalysisComponentCollection updatedComponents)
		{
			// A disposed form's list can no longer be filled, so the event is ignored then.
			if (!IsDisposed)
				ListIndicators();
		}

		/// <summary>Lists each indicator with its value in the active scenario.</summary>
		public void ListIndicators()
		{
			// The scenario is looked up by the active map's name. When the lookup gives null, each
			// indicator is still listed with an empty value.
			ICVScenario scenario = _Analysis.Scenarios[_Analysis.ActiveMapName];
			// Redrawing is held off while the list is cleared and refilled.
			lvwIndicators.BeginUpdate();
			lvwIndicators.Items.Clear();
			foreach (ICVIndicator indicator in _Analysis.Indicators)
			{
				string value = "";
				if (scenario != null)
				{
					ICVValue v = indicator.GetValue(scenario);
					// A missing value shows as an empty cell rather than failing.
					value = v == null ? "" : v.AsFormattedString();
				}
				ListViewItem item = lvwIndicators.Items.Add(indicator.Name);
				item.SubItems.Add(value);
				item.SubItems.Add(indicator.Units);
			}
			lvwIndicators.EndUpdate();
		}

		protected override void OnFormClosed(FormClosedEventArgs e)
		{
			// Unhooking stops the analysis from calling back into the closed window.
			if (_Analysis != null)
				_Analysis.UpdatesComplete -= Analysis_UpdatesComplete;
			_Analysis = null;
			base.OnFormClosed(e);
		}
	}
}
