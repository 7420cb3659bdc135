/*
 * Resolves an inline element's text style. For sub and sup it adds size -1 and shifts the owner's
 * Depth by 4 before font attributes apply, so a Depth of 10 becomes 6 for sub and 14 for sup.
 */
namespace Imaging.Framework.Html
{
	internal class FontElement : InlineElement
	{
		public FontElement(BlockElement owner, TextStyle style) 
			: base(owner, style)
		{
		}

		protected override void ResolveStyle(HtmlTag context)
		{
			string s;
			if ((s = context.GetTagName()) != null)
			{
				if (s == "sub")
				{
					context.GetAttributes().Add("size", "-1");
					int fontSize = this.owner.Depth;
					this.owner.Depth = fontSize - 4;
				}
				else if (s == "sup")
				{
					context.GetAttributes().Add("size", "-1");
					int fontSize = this.owner.Depth;
					this.owner.Depth = fontSize + 4;
				}
			}
			this.style = context.ApplyFontAttributes(this.style, this.owner);
			base.ResolveStyle(context);
		}
	}
}
