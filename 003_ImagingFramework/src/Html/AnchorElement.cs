namespace Imaging.Framework.Html
{
	internal class AnchorElement : InlineElement
	{
		public AnchorElement(BlockElement owner, TextStyle style) 
			: base(owner, style)
		{
		}

		public override void ParseInline(HtmlTag context)
		{
			// A marker with IsActive(true) is added before the link content and a
			// clone with false after it, so the two bracket that content.
			ElementInfo lc = new ElementInfo();
			lc.IsActive(true);
			lc.Name((string)context.GetAttributes()["name"]);
			lc.Href((string)context.GetAttributes()["href"]);
			lc.Target((string)context.GetAttributes()["target"]);
			this.owner.Children.Add(lc);
			int i = this.owner.Children.Count;
			base.ParseInline(context);
			int j = this.owner.Children.Count;
			lc = (ElementInfo)lc.Clone();
			lc.IsActive(false);
			this.owner.Children.Add(lc);
			// i and j are child counts taken before and after the content, so the inclusive loop
			// also reaches the closing clone added at index j.
			for (int k = i; k <= j; k++)
			{
				this.owner.Children.GetElement(k).SetHitTestable(true);
			}
		}
	}
}
