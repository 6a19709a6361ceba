#region Using statements
using System;
using System.Collections;
using System.ComponentModel;
using System.Configuration.Install;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;
using System.Windows.Forms;

#endregion Using statements

namespace RenmeLix.AnalysisUI
{
    /// <summary>
    /// A class that provides the ability to perform a custom install.
    /// </summary>
    [ComVisible(false)]
    [RunInstaller(true)]
    public class InstallConfig : Installer
    {
        private IContainer components = null;

        #region Constructor
        /// <summary>
        /// Initializes a new instance of the InstallConfig class.  
        /// </summary>
        public InstallConfig()
        {
            //This call is required to initialize designer created components below
            InitializeComponent();
        }
        #endregion Constructor

        #region Dispose method
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            // components is only disposed on an explicit Dispose call, not when reached from a
            // finalizer.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            
            //Important to call the base disposing method for clean up
            base.Dispose(disposing);
        }
        #endregion Dispose method

        #region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            //Do not perform registration here. Registration must occur in the custom action phase of installation.
        }
        #endregion Component Designer generated code

        #region Overriden Installer methods

        /// <summary>
        /// Override the Install method to provide custom registration of the COM assembly.
        /// </summary>
        /// <param name="stateSaver">The saved state.</param>
        // Constructing a salvage event so suppress "generic exception"
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        public override void Install(IDictionary stateSaver)
        {
            //Make sure the base Install method is called first
            try
            {
                base.Install(stateSaver);
                RegistrationServices regService = new RegistrationServices();
                // SetCodeBase records this assembly's file path in the registration, so the host
                // application can load the library from the install folder instead of only from
                // the global assembly cache.
                bool isRegistered = regService.RegisterAssembly(this.GetType().Assembly, AssemblyRegistrationFlags.SetCodeBase);
                // RegisterAssembly returns false when the assembly has no types eligible for COM
                // registration; treating that as a failure keeps an empty registration from
                // passing silently.
                if (!isRegistered)
                {
                    // Thrown only to reach the shared catch below, so this failure shows in the
                    // same message box as any other error.
                    throw new InstallException("Failded To Register for COM");
                }
            }
            catch (Exception ex)
            {
                // The exception is shown here and then rethrown so the installer engine reports
                // the failure and rolls back the install.
                MessageBox.Show(ex.Message, "Error during installation", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                throw;
            }
        }

        /// <summary>
        /// Override the uninstall method to provide custom unregistration of the COM assembly.
        /// </summary>
        /// <param name="savedState">The saved state.</param>
        // Constructing a salvage event so suppress "generic exception"
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        public override void Uninstall(IDictionary savedState)
        {
            //Make sure the base Uninstall method is called first

            try
            {
                base.Uninstall(savedState);
                RegistrationServices regService = new RegistrationServices();
                // UnregisterAssembly likewise returns false when there was nothing eligible to
                // unregister.
                bool isRegistered = regService.UnregisterAssembly(this.GetType().Assembly);
                if (!isRegistered)
                {
                    throw new InstallException("Failed To Unregister for COM");
                }
            }
            catch (Exception ex)
            {
                // Unlike Install, the error is shown but swallowed, so uninstall still completes
                // and may leave COM registry entries behind.
                MessageBox.Show(ex.Message, "Error during unistallation", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
        }
        #endregion Overriden Installer methods
    }
}
