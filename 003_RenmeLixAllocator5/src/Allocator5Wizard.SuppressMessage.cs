namespace RenmeLix.Allocator5
{
    using System.Resources;
    using System.Windows.Forms;

    using ESRI.ArcGIS.esriSystem;

    /// <summary>
    /// Wizard to collect parameter information in order to walk through land allocation policy evaluation
    /// </summary>
    public partial class Allocator5Wizard : System.Windows.Forms.Form
    {
        /// <summary>
        /// Label text for the check box that suppresses a repeated prompt; it is static, so every
        /// wizard instance shares the same string.
        /// </summary>
        public static string SuppressMsg = "Don't ask me again this session.";
    }
}
