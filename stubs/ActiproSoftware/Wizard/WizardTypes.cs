// Stand-in for the Actipro Wizard control's enums, event arguments and delegates (the wizard product
// can't be had here). Written from the parts' calls: only the members they use.
using System;
using System.ComponentModel;

namespace ActiproSoftware.Wizard
{
    /// <summary>Whether a page's button is enabled: decided by the page's place in the wizard, or fixed.</summary>
    public enum WizardButtonEnabledDefault
    {
        FromDefaultStructure = 0,
        False = 1,
        True = 2
    }

    /// <summary>Which wizard button becomes the form's AcceptButton.</summary>
    public enum WizardAcceptButtonDefault
    {
        False = 0,
        Next = 1,
        Finish = 2
    }

    /// <summary>Which wizard button becomes the form's CancelButton.</summary>
    public enum WizardCancelButtonDefault
    {
        False = 0,
        Cancel = 1
    }

    /// <summary>The wizard's own buttons.</summary>
    public enum WizardButtonType
    {
        Back,
        Next,
        Finish,
        Cancel,
        Help
    }

    /// <summary>Arguments of a cancellable page event: the page concerned, and Cancel to stop the move.</summary>
    public class WizardPageCancelEventArgs : CancelEventArgs
    {
        public WizardPageCancelEventArgs(WizardPage page)
        {
            Page = page;
        }

        public WizardPage Page { get; }
    }

    public delegate void WizardPageCancelEventHandler(object sender, WizardPageCancelEventArgs e);
}
