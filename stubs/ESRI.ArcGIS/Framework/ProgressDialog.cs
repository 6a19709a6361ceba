// Stand-in for the ArcObjects API (ESRI.ArcGIS.Framework progress dialog): the host's progress dialog
// drawn as a small WinForms window (title, description, message, bar, Cancel button).
using System;
using System.Drawing;
using System.Windows.Forms;
using ESRI.ArcGIS.esriSystem;

namespace ESRI.ArcGIS.Framework
{
    public enum esriProgressAnimationTypes
    {
        esriProgressSpiral = 0,
        esriProgressGlobe = 1,
        esriDownloadFile = 2,
        esriProgressPrinting = 3,
        esriDownloadMap = 4
    }

    public partial interface IProgressDialog2
    {
        string Title { get; set; }
        string Description { get; set; }
        bool CancelEnabled { get; set; }
        esriProgressAnimationTypes Animation { get; set; }
        void ShowDialog();
        void HideDialog();
    }

    public partial interface IProgressDialogFactory
    {
        IStepProgressor Create(ITrackCancel trackCancel, int hWnd);
    }

    /// <summary>The parts assign a ProgressDialogFactoryClass where a ProgressDialogFactory is asked, so the Class derives from it.</summary>
    public partial class ProgressDialogFactoryClass : ProgressDialogFactory { }

    public partial class ProgressDialogFactory : IProgressDialogFactory
    {
        /// <summary>
        /// The hWnd argument is ignored, so the dialog has no owner window and just centers on the
        /// screen, whereas ArcObjects uses it as the dialog's parent window.
        /// </summary>
        public IStepProgressor Create(ITrackCancel trackCancel, int hWnd)
        {
            ProgressDialogForm dlg = new ProgressDialogForm(trackCancel);
            if (trackCancel != null) trackCancel.Progressor = dlg;
            return dlg;
        }
    }


    /// <summary>The window behind IProgressDialog2/IStepProgressor.</summary>
    public partial class ProgressDialogForm : Form, IProgressDialog2, IStepProgressor
    {
        private readonly ITrackCancel _tracker;
        private readonly Label _lblDescription = new Label();
        private readonly Label _lblMessage = new Label();
        private readonly System.Windows.Forms.ProgressBar _bar = new System.Windows.Forms.ProgressBar();
        private readonly Button _btnCancel = new Button();
        private int _step = 1;

        public ProgressDialogForm(ITrackCancel tracker)
        {
            _tracker = tracker;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            ShowInTaskbar = false;
            MinimizeBox = MaximizeBox = false;
            ClientSize = new Size(360, 130);
            _lblDescription.SetBounds(10, 8, 340, 20);
            _lblMessage.SetBounds(10, 32, 340, 20);
            _bar.SetBounds(10, 56, 340, 20);
            _btnCancel.Name = "btnCancel";
            _btnCancel.Text = "Cancel";
            _btnCancel.SetBounds(275, 92, 75, 25);
            _btnCancel.Click += (s, e) => { if (_tracker != null) _tracker.Cancel(); };
            Controls.AddRange(new Control[] { _lblDescription, _lblMessage, _bar, _btnCancel });
        }

        public string Title { get { return Text; } set { Text = value; } }
        public string Description { get { return _lblDescription.Text; } set { _lblDescription.Text = value; } }
        public bool CancelEnabled { get { return _btnCancel.Enabled; } set { _btnCancel.Enabled = _btnCancel.Visible = value; } }
        /// <summary>
        /// Animation is only stored and no animation is ever drawn, unlike the ArcObjects dialog,
        /// which shows the chosen animation.
        /// </summary>
        public esriProgressAnimationTypes Animation { get; set; }
        public string Message { get { return _lblMessage.Text; } set { _lblMessage.Text = value; Application.DoEvents(); } }
        public int MinRange { get { return _bar.Minimum; } set { _bar.Minimum = Math.Min(value, _bar.Maximum); } }
        public int MaxRange { get { return _bar.Maximum; } set { _bar.Maximum = Math.Max(value, _bar.Minimum); } }
        public int Position
        {
            get { return _bar.Value; }
            set { _bar.Value = Math.Max(_bar.Minimum, Math.Min(_bar.Maximum, value)); }
        }
        public int StepValue { get { return _step; } set { _step = value; } }
        public int OffsetPosition(int offsetValue) { int old = Position; Position = old + offsetValue; return old; }
        public void Step() { Position = Position + _step; Application.DoEvents(); }

        /// <summary>
        /// IProgressor's Show and Hide do nothing in this stub, so the window appears only through
        /// ShowDialog; in ArcObjects these calls show and hide the progressor.
        /// </summary>
        void IProgressor.Show() { }
        void IProgressor.Hide() { }

        public new void ShowDialog()
        {
            base.Show();
            Application.DoEvents();
        }

        public void HideDialog()
        {
            Close();
            Dispose();
        }
    }
}
