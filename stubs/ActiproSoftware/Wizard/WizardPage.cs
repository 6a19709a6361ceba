// Stand-in for the Actipro WizardPage (the wizard product can't be had here): a panel holding one
// page's controls, with its caption, description and the state of the wizard buttons while it shows.
using System;
using System.Windows.Forms;

namespace ActiproSoftware.Wizard
{
    public class WizardPage : UserControl
    {
        private WizardButtonEnabledDefault _back, _next, _finish, _cancel, _help;
        private bool _backVisible = true, _nextVisible = true, _finishVisible = true, _helpVisible = true;
        private string _caption = "", _description = "", _titleBarText = "";

        public WizardPage()
        {
            Visible = false;
        }

        /// <summary>The wizard that holds this page (set when the page is added to its Pages).</summary>
        internal Wizard Owner { get; set; }

        public event WizardPageCancelEventHandler NextButtonClick;
        public event WizardPageCancelEventHandler BackButtonClick;
        public event EventHandler FinishButtonClick;

        public string PageCaption { get => _caption; set { _caption = value ?? ""; Changed(); } }
        public string PageDescription { get => _description; set { _description = value ?? ""; Changed(); } }
        /// <summary>Text shown in the form's title bar while this page is selected.</summary>
        public string PageTitleBarText { get => _titleBarText; set { _titleBarText = value ?? ""; Changed(); } }

        public WizardButtonEnabledDefault BackButtonEnabled { get => _back; set { _back = value; Changed(WizardButtonType.Back); } }
        public WizardButtonEnabledDefault NextButtonEnabled { get => _next; set { _next = value; Changed(WizardButtonType.Next); } }
        public WizardButtonEnabledDefault FinishButtonEnabled { get => _finish; set { _finish = value; Changed(WizardButtonType.Finish); } }
        public WizardButtonEnabledDefault CancelButtonEnabled { get => _cancel; set { _cancel = value; Changed(WizardButtonType.Cancel); } }
        public WizardButtonEnabledDefault HelpButtonEnabled { get => _help; set { _help = value; Changed(WizardButtonType.Help); } }

        public bool BackButtonVisible { get => _backVisible; set { _backVisible = value; Changed(); } }
        public bool NextButtonVisible { get => _nextVisible; set { _nextVisible = value; Changed(); } }
        public bool FinishButtonVisible { get => _finishVisible; set { _finishVisible = value; Changed(); } }
        public bool HelpButtonVisible { get => _helpVisible; set { _helpVisible = value; Changed(); } }

        private void Changed()
        {
            if (Owner != null && Owner.SelectedPage == this)
                Owner.UpdateButtons();
        }

        internal void RaiseNextButtonClick(WizardPageCancelEventArgs e) => NextButtonClick?.Invoke(this, e);
        internal void RaiseBackButtonClick(WizardPageCancelEventArgs e) => BackButtonClick?.Invoke(this, e);
        internal void RaiseFinishButtonClick(EventArgs e) => FinishButtonClick?.Invoke(this, e);

        /// <summary>When each button's enabled setting was last set, in the order of the wizard's own settings.</summary>
        internal readonly int[] SetAt = new int[5];

        private void Changed(WizardButtonType button)
        {
            SetAt[(int)button] = Wizard.Stamp();
            Changed();
        }
    }
}
