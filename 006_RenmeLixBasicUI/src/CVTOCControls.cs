using System.Windows.Forms;

namespace RenmeLix.BasicUI
{
	// The controls of the extension's table-of-contents panels (015 CVAnalysisViewPanel and
	// CVAnalysisManagementPanel). They are the standard WinForms controls under the suite's own names.

	public class CVTOCPanel : Panel { }

	public class CVTOCGroupBox : GroupBox { }

	public class CVTOCPictureBox : PictureBox { }

	public class CVTOCLinkLabel : LinkLabel { }

	public class CVTOCButton : Button { }

	public class CVTOCTabControl : TabControl { }

	public class CVTOCTabPage : TabPage { }

	public class CVTOCTreeView : TreeView { }

	public class CVTOCVScrollBar : VScrollBar { }

	public class CVTOCHScrollBar : HScrollBar { }
}
