namespace Fenberia.Optimizer
{
	/// <summary>
	/// Pairs an analysis component with the text a combo box shows for it.
	/// </summary>
	internal class ObjectComboItem
	{
		public object Object;
		public string Text;

		public ObjectComboItem(object obj, string text)
		{
			this.Object = obj;
			this.Text = text;
		}

		public override string ToString()
		{
			return Text;
		}
	}
}
