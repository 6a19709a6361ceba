using System.Windows.Forms;

namespace RenmeLix.CustomImpacts
{
	/// <summary>
	/// Text column of the classification grid (values and class names), made with the wizard's
	/// forms manager.
	/// </summary>
	public class DataGridLabelNameColumn : DataGridTextBoxColumn
	{
		private RenmeLix.Analysis.ICVFormsManager _FormsMgr;

		public DataGridLabelNameColumn(RenmeLix.Analysis.ICVFormsManager formsMgr)
		{
			_FormsMgr = formsMgr;
		}
	}
}
