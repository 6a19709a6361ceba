// Stand-in for the ArcMap host program: the status bar (a message and a progress bar) as IStatusBar; its
// ProgressBar is the IStepProgressor the parts step through long runs.
using System;
using System.Windows.Forms;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;

namespace ArcMap
{
    internal sealed class HostStatusBar : IStatusBar, IStepProgressor
    {
        private readonly StatusStrip _strip;
        private readonly ToolStripStatusLabel _label = new ToolStripStatusLabel { Spring = true, TextAlign = System.Drawing.ContentAlignment.MiddleLeft };
        private readonly ToolStripProgressBar _bar = new ToolStripProgressBar { Visible = false, Width = 200 };

        public HostStatusBar(StatusStrip strip)
        {
            _strip = strip;
            _strip.Items.Add(_label);
            _strip.Items.Add(_bar);
        }

        public bool Visible { get { return _strip.Visible; } set { _strip.Visible = value; } }
        public IStepProgressor ProgressBar { get { return this; } }

        /// <summary>
        /// This stub ignores onePanel, so the message label and the bar always stay as separate
        /// items; ArcMap uses that argument to choose how the progress bar is laid out in the
        /// status bar.
        /// </summary>
        public void ShowProgressBar(string message, int min, int max, int step, bool onePanel)
        {
            Message = message;
            MinRange = min; MaxRange = max; StepValue = step; Position = min;
            Show();
        }

        public void StepProgressBar() { Step(); }
        public void HideProgressBar() { Hide(); }

        // ---- IStepProgressor ----
        public string Message
        {
            get { return _label.Text; }
            set { _label.Text = value; Application.DoEvents(); }
        }
        public int MinRange { get { return _bar.Minimum; } set { _bar.Minimum = Math.Min(value, _bar.Maximum); } }
        public int MaxRange { get { return _bar.Maximum; } set { _bar.Maximum = Math.Max(value, _bar.Minimum); } }
        public int Position { get { return _bar.Value; } set { _bar.Value = Math.Max(_bar.Minimum, Math.Min(_bar.Maximum, value)); } }
        public int StepValue { get { return _bar.Step; } set { _bar.Step = value; } }
        public int OffsetPosition(int offsetValue) { Position = Position + offsetValue; return Position; }
        public void Show() { _bar.Visible = true; }
        public void Hide() { _bar.Visible = false; _label.Text = ""; }
        public void Step() { Position = Position + StepValue; Application.DoEvents(); }
    }
}
