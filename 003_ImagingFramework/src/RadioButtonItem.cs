/*
 * Checking a radio item sets Checked on each sibling RadioButtonItem, true only for itself.
 * Unchecking leaves siblings alone, and siblings of other types are skipped.
 */
namespace Imaging.Framework
{
	/// <summary>
	/// Represents a check item that unchecks its sibling radio items when checked.
	/// </summary>
	internal class RadioButtonItem : CheckBoxItem
	{
		public RadioButtonItem(TextStyle style, params object[] items)
			: base(style, items)
		{
		}
		public RadioButtonItem(TextStyle style)
			: this(style, (object[])null)
		{
		}
		public RadioButtonItem(params object[] items)
			: this((TextStyle)null, items)
		{
		}
		public RadioButtonItem()
			: this((TextStyle)null, (object[])null)
		{
		}

		protected override void OnCheckedChanged()
		{
			base.OnCheckedChanged();
			if (Checked && Parent != null && Parent.HasChildren)
			{
				foreach (Element element in Parent.Children)
				{
					RadioButtonItem radio = element as RadioButtonItem;
					if (radio != null)
					{
						// Unchecking siblings fires their handler with Checked false, so the walk
						// does not recurse.
						radio.Checked = radio == this;
					}
				}
			}
		}
	}
}
