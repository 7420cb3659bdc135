/*
 * Parses inline HTML into the runs and children of an owning BlockElement. InlineElement is not
 * itself an Element; it only carries a TextStyle while ParseInline walks text, br, hr and nested
 * inline tags. Each nested tag gets a new InlineElement whose style starts from its parent's.
 * Parsing stops at a block tag or block end tag without consuming it, so the owner's ParseContent
 * can continue. HorizontalRule is the element created for hr, and its size is worked out when it
 * is painted.
 */
namespace Imaging.Framework.Html
{
	using System;
	using System.Drawing;
	using System.ComponentModel.Design;
	using System.Resources;

	#region HtmlFragment for SPAN tag, and tag not belonged to div
	internal class InlineElement
	{
		protected TextStyle style;
		protected BlockElement owner;

		public InlineElement(BlockElement owner,TextStyle style)
		{
			this.owner = owner;
			this.style = style;
		}

		internal static string[] InlineTags = new string[] {
													  "span",
													  "font",
													  "b",
													  "i",
													  "u",
													  "em",
													  "strong",
													  "sub",
													  "sup",
													  "code",
													  "tt",
													  "small",
													  "big",
													  "s",
													  "strike",
													  "img",
													  "a",
													  "address",
													  "q",
													  "cite",
													  "del",
													  "ins",
													  "dfn",
													  "kbd",
													  "samp",
													  "var",
													  "abbr",
													  "acronym"};

		/// <summary>
		/// font, sub and sup share FontElement, while img and a get their own types. Any other
		/// name, or null, gets a plain InlineElement.
		/// </summary>
		public static InlineElement Create(string tagName,BlockElement owner,TextStyle style)
		{
			string name;
			if((name = tagName) != null)
			{
				switch(name)
				{
					case "font":
					case "sub":
					case "sup":
						return new FontElement(owner,style);
					case "img":
						return new ImageElement(owner,style);
					case "a":
						return new AnchorElement(owner,style);
				}
			}
			return new InlineElement(owner,style);

		}

		public virtual void ParseInline(HtmlTag tag)
		{
			tag.OnText("span");
			tag.GetTagName();
			// The owner's depth is saved here and restored at the end, so a change made while
			// parsing this inline does not outlast it.
			int depth =  this.owner.Depth;
			// Only an opening inline tag is styled and consumed here; text or void nodes passed in
			// are parsed by the loop from the current position.
			if(tag.IsInlineTag)
			{
				this.ResolveStyle(tag);
				tag.ReadNextElement();
			}
			while(!tag.IsAtEnd())
			{
				if(tag.GetTagName() == string.Empty)
				{
					// The normalize flag is true only when the owner has a style with WordWrap
					// turned off.
					bool normalize = this.owner.Host != null && !this.owner.Host.WordWrap;
					string text = tag.GetNormalizedText(normalize);
					if(text.Length > 0)
					{
						this.owner.SplitIntoRuns(text,this.style);
					}
					tag.ReadNextElement();
				}
				else if(tag.GetTagName() == "br")
				{
					this.owner.SetText("\r\n");
					tag.SkipWhitespace();
					tag.ReadNextElement();
				}
				else if(tag.GetTagName() == "hr")
				{
					this.owner.Children.Add(new HorizontalRule(tag));
					tag.SkipWhitespace();
					tag.ReadNextElement();
				}
				else if(tag.IsInlineTag)
				{
					// Nested inline tags start from this element's style, so styles build up
					// through nesting.
					InlineElement inline = InlineElement.Create(tag.GetTagName(),this.owner,this.style);
					inline.ParseInline(tag);
				}
				else if(tag.IsInlineEndTag)
				{
					// Any inline end tag closes this element, whichever tag it names. Block tags
					// and block end tags stop parsing without being consumed, leaving them to the
					// owning block.
					tag.ReadNextElement();
					break;
				}
				else if(tag.IsBlockTag || tag.IsBlockEndTag)
					break;	
				else
				{
					tag.SkipWhitespace();
					tag.ReadNextElement();
				}
			}
			this.owner.Depth = depth;
			tag.OnComment("span");
		}

		/// <summary>
		/// Merges the tag's styles into the current style; overridable per inline type.
		/// </summary>
		protected virtual void ResolveStyle(HtmlTag tag)
		{
			this.style = tag.ApplyTagStyles(this.style,this.owner);
		}

	}

	/// <summary>
	/// A centred container holding one line element, 2 high by default; its width and height are
	/// computed when painted.
	/// </summary>
	internal class HorizontalRule : StackLayout
	{
		private static System.Drawing.Bitmap edgeImage;
		private int widthPercent = -1;

		/// <summary>
		/// Draws a 6x6 edge bitmap, light on the bottom and right and dark on the top and left,
		/// which the line stretches as its image.
		/// </summary>
		static HorizontalRule()
		{
			int size = 5;
			edgeImage = new Bitmap(size + 1,size +1);
			using(Graphics graphics = Graphics.FromImage(edgeImage))
			{
				graphics.FillRectangle(Brushes.Transparent,0,0,size+1,size+1);
				graphics.DrawLine(SystemPens.Control, 0,size, size, size);
				graphics.DrawLine(SystemPens.Control, size,size,size,0);

				graphics.DrawLine(SystemPens.ControlDark, 0, size, 0, 0);
				graphics.DrawLine(SystemPens.ControlDark, 0,0,size,0);
			}
		}

		public HorizontalRule(HtmlTag tag)
		{
			bool rightToLeft = tag != null && tag.IsRightToLeft();
			this.SetRightToLeft(rightToLeft);
			this.SetHost(HtmlHelper.CreateStyle());
			this.Host.VerticalAlignment = SpacingMode.Center;
			this.Host.HorizontalAlignment = SpacingMode.Center;
			this.Host.RightToLeft = rightToLeft;
			TextStyle lineStyle = HtmlHelper.CreateStyle();
			lineStyle.Image = edgeImage;
			lineStyle.ImageLayout = BulletStyle.Stretch;
			lineStyle.RightToLeft = rightToLeft;
			Element line = new Element(lineStyle);
			line.SetHeight(2);
			this.Children.Add(line);
			if(tag != null)
			{
				this.SetHost(tag.ApplyStyleRules(this.Host,this,tag.GetTagName()));
				// noshade replaces the stretched bitmap with a solid Control fill.
				if(tag.GetAttributes().Contains("noshade"))
				{
					lineStyle.Image = null;
					lineStyle.FillBrush = SystemBrushes.Control;
				}
				string color;
				color = tag.GetAttributes()["color"] as string;
				if(color != null && color.Length >0)
					lineStyle.ForegroundColor = HtmlHelper.ToColor(color);

				string size;
				size = tag.GetAttributes()["size"] as string;
				if(size != null && size.Length > 0)
					line.SetHeight(System.Math.Max(HtmlHelper.ToInt(size),1));
		
				string width;
				width = tag.GetAttributes()["width"] as string;
				// Only percentage widths are kept: "50%" stores 50, and plain widths are ignored.
				if(width != null && width.Length > 0 && width.EndsWith("%"))
				{
					width = width.Substring(0,width.Length-1);
					this.widthPercent = HtmlHelper.ToInt(width);
				}	

				string align;
				align = tag.GetAttributes()["align"] as string;
				if(align != null && align.Length > 0)
				{
					// An unrecognised value keeps the centred alignment.
					object alignment = HtmlHelper.ToAlignment(align);
					if(alignment != null)
						this.Host.HorizontalAlignment = (SpacingMode)alignment;
				}
			}
		}

		public HorizontalRule() : this(null)
		{
		}
		
		public override void OnPaint2(Graphics graphics)
		{
			if(this.IsArranged)
			{
				int width =10;
				// With an unbounded parent width the rule falls back to a width of 10.
				if(this.Parent != null && this.Parent.Width != WrappingLayout.UnboundedWidth)
				{
					if(this.Parent.GetVisibleBounds().Width > 0)
						width = this.Parent.GetVisibleBounds().Width;
				}
				this.SetWidth(width);

				int percent = this.widthPercent;
				// A percent outside 0 to 100, including the unset -1, means full width; a 400-wide
				// rule at 50% gets a 200-wide line.
				if(percent < 0 || percent > 100)
					percent = 100;
				this.Children.GetElement(0).SetWidth(this.GetVisibleBounds().Width*percent/100);
				
				TextStyle style;
				style = this.Host;
				// A non-negative EndIndex fixes the height. Otherwise the height is the line
				// height plus half the font height plus vertical margin and padding: 2 + 8 + 0 + 0
				// = 10 for a font height of 16.
				this.SetHeight((style.EndIndex >= 0? style.EndIndex:
					this.Children.GetElement(0).Height+ TextStyle.ResolveFont(this).Height/2 + style.Margin.Vertical + 
					style.Padding.Vertical
					));
			
				base.OnPaint2(graphics);
			}
		}
	
		/// <summary>
		/// Preferred width is just the font height; the real width is set in OnPaint2.
		/// </summary>
		public override int GetPreferredWidth()
		{
			return TextStyle.ResolveFontHeight(this);
		}
		public override Element.LayoutKind GetLayoutKind()
		{
			return Element.LayoutKind.Horizontal | Element.LayoutKind.Vertical;
		}
	}


	#endregion
}
