using System;
using System.Windows.Forms;

namespace RenmeLix.BasicUI
{
	/// <summary>
	/// Name/value pair for use with combo boxes
	/// Stores an actual value and a text representation.  Text displays in the combo box,
	/// the value can be retrieved by accessing the SelectedItem value.
	/// </summary>
	public class ComboItem
	{
		private object _Value = null;
		private string _Text = null;

		public ComboItem(object value, string text)
		{
			_Value = value;
			_Text = text;
		}

		public object Value { get { return _Value; } }

		public string Text { get { return _Text; } }

		public override string ToString()
		{
			return _Text;
		}

		/// <summary>
		/// Sets the selected item in a combobox whose items are of type ComboItem
		/// </summary>
		public static void SelectItem(ComboBox cbo, object value)
		{
			// Given a combo box and an actual value, attempts to find and
			// select the combo item with that value.
			foreach (object i in cbo.Items)
			{
				// Reference match first, then Equals, then a match on the wrapped Value, so either
				// a ComboItem or its raw value can be passed.
				if (i == value)
				{
					cbo.SelectedItem = i;
					return;
				}
				// Items must not be null here, because Equals is called on them.
				if (i.Equals(value))
				{
					cbo.SelectedItem = i;
					return;
				}
				if (i is ComboItem)
				{
					if (value is ComboItem)
					{
						// The Value of the item in the list may be null, so the static Equals is used.
						if (((ComboItem)i).Value == ((ComboItem)value).Value || object.Equals(((ComboItem)i).Value, ((ComboItem)value).Value))
						{
							cbo.SelectedItem = i;
							return;
						}
					}
					else if (((ComboItem)i).Value == value || object.Equals(((ComboItem)i).Value, value))
					{
						cbo.SelectedItem = i;
						return;
					}
				}
			}
		}

		/// <summary>
		/// Gets the actual value of a combo item or the value of the item if it isn't a combo item
		/// </summary>
		public static object GetSelectedValue(ComboBox cbo)
		{
			// Falls back to the raw selected item, and returns null when nothing is selected.
			if (cbo.SelectedItem is ComboItem)
			{
				return ((ComboItem)cbo.SelectedItem).Value;
			}
			return cbo.SelectedItem;
		}
	}
}
