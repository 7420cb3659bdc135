/*
 * Builds the block-level part of an HTML element tree and lays it out. BodyElement.Html clears the
 * tree and hands an HtmlTag cursor to ParseContent, which walks the markup forward once. Block
 * tags become BlockElement children, created by Create and parsed recursively. Text, void and
 * inline nodes go to InlineElement, which adds runs and children to the block that owns them.
 * Styling is applied as each block is opened. The layout overrides keep nested blocks on their own
 * lines and collapse vertical margins between neighbouring blocks.
 */
namespace Imaging.Framework.Html
{
	using System;
	using System.Drawing;
	using System.Collections;
	using System.ComponentModel;
	using System.ComponentModel.Design;
	using System.Resources;
	using System.IO;
	using System.Drawing.Imaging;

	#region HtmlFragment for DIV container tag
	/// <summary>
	/// A block container that records its tag name and nesting depth; Create picks the concrete
	/// subclass for a tag.
	/// </summary>
	internal class BlockElement : WrappingLayout
	{
		private string tagName;
		private int depth;

		/// <summary>
		/// Maps a tag name to a block type. Only list tags, li and table get dedicated types. p, an
		/// empty name (bare text) and every other name, including div and the headings, become a
		/// Paragraph.
		/// </summary>
		public static BlockElement Create(string tagName)
		{
			string name = tagName;
			switch(name)
			{
				case "ol":
				case "ul":
				case "menu":
				case "dir":
					return new ListBlock();
				case "p":
				case "":
					return new Paragraph();
				case "li":
					return new ListItem();
				case "table":
					return new TableElement();
				default:
					return new Paragraph();
			}
		}

		/// <summary>
		/// Reads children until the stream ends, a child is refused by CanContain, or a matching
		/// end tag is consumed. Each nested block recurses through this method, so the tree depth
		/// follows the markup nesting.
		/// </summary>
		public virtual void ParseContent(HtmlTag tag)
		{
			tag.OnText("div");
			this.tagName = tag.GetTagName();
			// An opening block tag has its attributes applied and is then consumed. Bare text or
			// an inline tag is left in place, styled as "p", so the loop below parses it as
			// content.
			if(tag.IsBlockTag)
			{
				this.ApplyAttributes(tag);
				tag.ReadNextElement();
			}
			else if(tag.GetTagName() == string.Empty || tag.IsInlineTag)
				this.ApplyAttributes(tag,"p");
			while(!tag.IsAtEnd())
			{
				tag.SkipWhitespace();
				// Text, void and inline nodes go to a temporary InlineElement whose runs land in
				// this block; it returns at the next block tag or block end tag.
				if(tag.IsVoidElement || tag.IsInlineTag)
				{
					InlineElement inline = InlineElement.Create(tag.GetTagName(),this,null);
					inline.ParseInline(tag);

				}
				else if( tag.IsBlockTag)
				{
					// A refused child ends this block without consuming the tag, so an enclosing
					// block or the body reads it next.
					if(!this.CanContain(tag.GetTagName()))
						break;
					BlockElement child = Create(tag.GetTagName());
					child.SetRightToLeft(tag.IsRightToLeft());
					Children.Add(child);
					child.ParseContent(tag);
				}
				else if( tag.IsBlockEndTag)
				{
					// Compares from the end tag name's second character, ignoring case, for only
					// TagName.Length characters. A mismatch leaves the end tag for an enclosing
					// block, and a match consumes it. With an empty TagName nothing is compared,
					// so any block end tag closes the block.
					if(string.Compare(tag.GetTagName(),1,TagName,0,this.TagName.Length,true) != 0)
						break;
					tag.ReadNextElement();
					break;
				}
				else
					tag.ReadNextElement();

			}
			tag.OnComment("div");
		}

		/// <summary>
		/// Returning false makes ParseContent close this block. dd and dt cannot nest in each
		/// other, and tr or td are refused by every block that uses this version.
		/// </summary>
		public virtual bool CanContain(string childTag)
		{
			if(this.TagName == "dd" || this.TagName == "dt" )
				if(childTag == "dd" || childTag == "dt")
					return false;
			if(childTag == "tr" || childTag == "td")
				return false;
			return true;
		}

		/// <summary>
		/// Block-level tag names; most of them have no dedicated type in Create.
		/// </summary>
		internal static string[] BlockTags = new string[] {
													   "div",
													   "p",
													   "h1",
													   "h2",
													   "h3",
													   "h4",
													   "h5",
													   "h6",
													   "center",
													   "pre",
													   "blockquote",
													   "ol",
													   "ul",
													   "menu",
													   "dir",
													   "li",
													   "dl",
													   "dt",
													   "dd",
													   "table",
													   "tr",
													   "td"};
        public virtual string TagName
        {
            get { return this.tagName; }
        }

		/// <summary>
		/// Default result of InheritedAttributes, so align is the only presentation attribute the
		/// base ApplyAttributes reads.
		/// </summary>
		private static string[] alignAttributes = new string[] {
													  "align"};

		/// <summary>
		/// Used as the indent for IndentedBox runs; 0 means text runs go through the base
		/// WrappingLayout.
		/// </summary>
		public int Depth
		{
			get { return depth; }
			set { depth = value; }
		}

		/// <summary>
		/// Nested WrappingLayout children answer true here, in ExceedsLeftEdge and in EndsLine,
		/// which places each child block on its own line.
		/// </summary>
		protected override bool ExceedsRightEdge(Element element, int x, int y)
		{
			if(element as WrappingLayout != null)
				return true;
			return base.ExceedsRightEdge(element,x,y);
		}

		protected override bool ExceedsLeftEdge(Element element, int x, int y)
		{
			if(element as WrappingLayout != null)
				return true;
			return base.ExceedsLeftEdge(element,x,y);
		}

		protected override bool EndsLine(Element element)
		{
			if(element as WrappingLayout != null)
				return true;
			return base.EndsLine(element);
		}

		/// <summary>
		/// If either container has a vertical margin, the gap is minus the smaller of bottom and
		/// top. For example, bottom 10 and top 6 give -6, which cancels the smaller margin. Pairs
		/// without margins fall through to the cases below.
		/// </summary>
		protected override int GetGapBetween(Element previous, Element next)
		{
			if(previous != null && next != null)
			{
				BlockElement previousBlock = previous as BlockElement;
				BlockElement nextBlock = next as BlockElement;
				if(previousBlock != null && nextBlock != null)
				{
					int bottom;
					int top;
					int overlap;
					bool previousIsItem;
					bool nextIsItem;
					Thickness margin = previous.Container.Margin;
					bottom = margin.Bottom;
					top = next.Container.Margin.Top;
					if(bottom > 0 || top > 0)
					{
						overlap = System.Math.Min(bottom,top);
						return -overlap;
					}
					// List items next to items or lists, and two adjacent tables, get no gap.
					// Other block pairs get two-thirds of the next block's font height, so a font
					// height of 15 gives 10.
					previousIsItem = (previous as ListItem) != null || (previous.Parent as ListItem) != null;
					nextIsItem = (next as ListItem) != null || (next.Parent as ListItem) != null;
					if( previousIsItem && nextIsItem ||
						previousIsItem && next as ListBlock != null ||
						nextIsItem && previous as ListBlock != null)
						return 0;
					if(previous as TableElement != null && next as TableElement != null)
						return 0;
					return TextStyle.ResolveFont(nextBlock).Height*2/3;
				}
			}
			
			// When the pair is not two blocks, a fixed host height leaves its remainder after one
			// line of this block's font. A fixed height of 40 with a font height of 16 gives 24.
			if(this.Host != null)
			{
				Size fixedSize = this.Host.FixedSize;
				if(fixedSize.Height > 0)
					return this.Host.FixedSize.Height - TextStyle.ResolveFont(this).Height;
			}
			return 0;
		}

		/// <summary>
		/// At depth 0 runs go to the base class; otherwise each run becomes an IndentedBox narrowed
		/// by the depth.
		/// </summary>
		protected override void AddRun(TextStyle style,string text)
		{
			if(depth == 0)
			{
				base.AddRun(style,text);
				return;
			}

			this.Children.Add(new IndentedBox(style,text,this.IsRightToLeft,depth));
		}

		public override void PaintChildren(Graphics graphics, Rectangle bounds)
		{
			base.PaintChildren(graphics,bounds);
		}

		internal class IndentedBox : WrappingLayout.TextRun
		{
			private int indent;

			public IndentedBox(TextStyle style,string text,bool rightToLeft,int indent) : base(style,text,rightToLeft)
			{
				this.indent = indent;
			}

			/// <summary>
			/// Preferred width is the base width minus the indent: 120 at depth 2 gives 118.
			/// </summary>
			public override int GetPreferredWidth()
			{
				return base.GetPreferredWidth() - indent;
			}
		}

		/// <summary>
		/// Overridable list of attribute names that ApplyAttributes reads as presentation
		/// attributes.
		/// </summary>
		protected virtual string[] InheritedAttributes()
		{
			return alignAttributes;
		}

		protected virtual void ApplyAttributes(HtmlTag tag)
		{
			this.ApplyAttributes(tag,tag.GetTagName());
		}

		/// <summary>
		/// Styling runs in a fixed order. First the alignment of the nearest ancestor with a
		/// non-zero horizontal alignment is copied, then presentation attributes, then style rules
		/// for styleName. Each step may return a different style, so its result is stored back
		/// through SetHost.
		/// </summary>
		private void ApplyAttributes(HtmlTag tag,string styleName)
		{
			for(Element ancestor = this.Parent; ancestor != null; ancestor= ancestor.Parent)
				if( ancestor.Host != null && ancestor.Host.HorizontalAlignment != 0)
			{
				// Host is replaced by a copy, or by a new style, before alignment and direction
				// are set on it.
				this.SetHost(this.Host != null? this.Host.Clone() : HtmlHelper.CreateStyle() );
				this.Host.HorizontalAlignment = ancestor.Host.HorizontalAlignment;
				this.Host.RightToLeft = this.IsRightToLeft;
				break;
			}
			this.SetHost(tag.ApplyPresentationAttributes(this.Host,this,this.InheritedAttributes()));
			this.SetHost(tag.ApplyStyleRules(this.Host,this,styleName));

			// A positive StartIndex or EndIndex from the resolved style becomes this block's width
			// or height; zero or negative values leave the size alone.
			if(this.Host != null)
			{
				if(this.Host.StartIndex > 0)
					this.SetWidth(this.Host.StartIndex);
				if(this.Host.EndIndex > 0)
					this.SetHeight(this.Host.EndIndex);
			}
			// A style with a cursor makes the block hit-testable.
			if(this.Host != null && this.Host.Cursor != null)
				this.SetHitTestable(true);
			tag.SkipWhitespace();
		}
	}
	#endregion

	#region RootHtmlFragment
	/// <summary>
	/// Root html fragment, represent the 'html' tag
	/// </summary>
	internal class BodyElement : BlockElement
	{
		private string src;
		private string html;
		private bool showHotkeyPrefix;
		private TextStyle defaultStyle;
		private bool loadImages;
		private IDictionary attributes;
		/// <summary>
		/// Images with more than one frame, gathered after each parse and stepped by AdvanceFrame.
		/// </summary>
		private ArrayList animatedImages;

		private static TextStyle leftToRightStyle;
		private static TextStyle rightToLeftStyle;

		/// <summary>
		/// Shared locked defaults: Times New Roman 12 with padding 12, plus a right-to-left copy.
		/// Instances use only clones of them.
		/// </summary>
		static BodyElement()
		{
			leftToRightStyle = HtmlHelper.CreateStyle();
			leftToRightStyle.Font = new Font("Times New Roman",12.0f);
			leftToRightStyle.Padding = new Thickness(12);
			leftToRightStyle.Locked = true;
			rightToLeftStyle = leftToRightStyle.Clone();
			rightToLeftStyle.RightToLeft = true;
			rightToLeftStyle.Locked = true;
		}

		/// <summary>
		/// A style passed by the caller becomes both the initial Host and the default that
		/// ResetContent restores; otherwise a clone of the matching static style is used. A null
		/// html equals the initial field, so Html does nothing and Host stays as passed.
		/// </summary>
		public BodyElement(TextStyle style,string html,bool rightToLeft)
		{
			this.SetHost(style);
			this.SetRightToLeft(rightToLeft);
			if(style != null)
				defaultStyle = style;
			else
				defaultStyle = rightToLeft?rightToLeftStyle.Clone():leftToRightStyle.Clone();

			animatedImages = new ArrayList();
			this.Html(html);
		}

		public BodyElement(string html,bool rightToLeft) : this(null,html,rightToLeft)
		{
		}

		public BodyElement(TextStyle style,bool rightToLeft) : this(style, null,rightToLeft)
		{
		}

		public BodyElement(bool rightToLeft) : this(null,null,rightToLeft)
		{
		}

		public string Src()
		{
			if(this.src == null)
				return string.Empty;
			return this.src;
		}

		/// <summary>
		/// Loads the text through ContentLoader with the current LoadImages flag, so that flag must
		/// be set first. Setting the same source again does not reload.
		/// </summary>
		public void Src(string value)
		{
			if(this.src != value)
			{
				this.src = value;
				this.Html(ContentLoader.ReadText(value,loadImages));
			}
		}

		public string Html()
		{
			return this.html;
		}

		/// <summary>
		/// Unchanged html is ignored. A change clears the tree, then parses non-empty html from its
		/// first element, collects animated images and applies hotkey prefixes. Invalidate2 runs
		/// even when the new html is empty.
		/// </summary>
		public void Html(string value)
		{
			if(value != this.html)
			{
				this.html = value;
				this.ResetContent();

				if(this.html != null && this.html.Length > 0)
				{
					HtmlTag tag = new HtmlTag(this);
					tag.SkipWhitespace();
					tag.ReadNextElement();
					this.ParseContent(tag);
					CollectAnimatedImages(this.animatedImages,this);
					if(this.showHotkeyPrefix)
						this.ApplyHotkeyPrefix(this);
				}
				this.Invalidate2();
			}
		}

		/// <summary>
		/// Restores the default style and sets both width and height to -1.
		/// </summary>
		public void ResetContent()
		{
			this.animatedImages.Clear();
			this.Children.Clear();
			this.SetHost(this.defaultStyle);
			int size;
			this.SetHeight(size = -1);
			this.SetWidth(size);
		}

		public bool ApplyRecursively()
		{
			return showHotkeyPrefix;
		}

		/// <summary>
		/// Changing the flag re-parses the current html; the field is nulled first because Html
		/// skips unchanged input.
		/// </summary>
		public void ApplyRecursively(bool value)
		{
			if(value != this.showHotkeyPrefix)
			{
				this.showHotkeyPrefix = value;
				if(this.html != null && this.html.Length > 0)
				{
					string current = this.html;
					this.html = null;
					this.Html(current);
				}
			}
		}

		public bool LoadImages()
		{
			return loadImages;
		}

		/// <summary>
		/// Only Src reads this flag, so it affects the next source load.
		/// </summary>
		public void LoadImages(bool value)
		{
			loadImages = value;
		}

		public IDictionary Attributes()
		{
			return attributes;
		}

		/// <summary>
		/// The content is cleared before the attributes are swapped and reloaded, because Html
		/// skips unchanged html.
		/// </summary>
		public void Attributes(IDictionary value)
		{
			if(this.attributes != value)
			{
				string current = this.Html();
				this.Html(string.Empty);
				this.attributes = value;
				this.Html(current);
			}
		}

		public bool HasAnimatedImages()
		{
			return this.animatedImages.Count > 0;
		}

		/// <summary>
		/// Selects frame modulo each image's frame count along its first frame dimension; frame 7
		/// on a 3-frame image selects frame 1.
		/// </summary>
		public void AdvanceFrame(int frame)
		{
			foreach(Image image in this.animatedImages)
			{
				FrameDimension dimension = new FrameDimension(
					image.FrameDimensionsList[0]);
				int count = image.GetFrameCount(dimension);
					
				image.SelectActiveFrame(dimension,frame % count);
			}
		}

		public override void Paint(Graphics graphics, Rectangle bounds)
		{
			base.Paint(graphics,bounds);
			if(this.IsArranged)
				this.Arrange(false);
		}

		/// <summary>
		/// With an auto width, the element is arranged and painted a second time with the flag
		/// cleared, then the flag is restored.
		/// </summary>
		public override void OnPaint2(Graphics graphics)
		{
			base.OnPaint2(graphics);
			if(this.IsAutoWidth)
			{
				this.SetFlag(Element.ElementFlags.FixedWidth, false);
				this.Arrange(true);
				base.OnPaint2(graphics);
				this.SetFlag(Element.ElementFlags.FixedWidth, true);
			}
		}

		/// <summary>
		/// Top-level loop that runs to the end of input. A body tag styles this element, block and
		/// inline tags each open a child block, and end tags and other nodes are skipped. Inline
		/// tags such as b get a Paragraph from Create.
		/// </summary>
		public override void ParseContent(HtmlTag tag)
		{

			while(!tag.IsAtEnd())
			{
				if(tag.GetTagName() == "body")
				{
					this.ApplyAttributes(tag);
					tag.ReadNextElement();
				}
				else if( tag.IsBlockTag || tag.IsInlineTag)
				{
					BlockElement block = BlockElement.Create(tag.GetTagName());
					block.SetRightToLeft(tag.IsRightToLeft());
					this.Children.Add(block);
					block.ParseContent(tag);

				}
				else if(tag.IsVoidElement)
				{
					// A void node opens a text block only when it has a name or non-blank text.
					// The child consumes it, so the loop continues without advancing; blank text
					// is skipped.
					if(tag.GetTagName().Length > 0 || tag.GetText().Trim().Length > 0)
					{
						BlockElement textBlock = BlockElement.Create(tag.GetTagName());
						textBlock.SetRightToLeft(tag.IsRightToLeft());
						this.Children.Add(textBlock);
						textBlock.ParseContent(tag);
						continue;
					}
					tag.ReadNextElement();
				}
				else
					tag.ReadNextElement();
			}
		
		}

		/// <summary>
		/// The body reads only background colour and margin attributes plus tag styles, and skips
		/// the ancestor alignment and size steps of the base version.
		/// </summary>
		protected override void ApplyAttributes(HtmlTag tag)
		{
			string[] names;
			names = new string[] {
								 "bgcolor",
								 "leftmargin",
								 "topmargin",
								 "rightmargin",
								 "bottommargin"};
			this.SetHost(tag.ApplyPresentationAttributes(this.Host,this,names));
			this.SetHost(tag.ApplyTagStyles(this.Host,this));
			tag.SkipWhitespace();
		}

		/// <summary>
		/// Sets HotkeyPrefix.Show on every element's style, depth-first; elements without a style
		/// get a new one with the body's direction.
		/// </summary>
		private void ApplyHotkeyPrefix(Element element)
		{
			if(element != null)
			{
				if(element.Host == null)
				{
					element.SetHost(new TextStyle());
					element.Host.RightToLeft = this.IsRightToLeft;
				}
				element.Host.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show;

				if(element.HasChildren)
					foreach(Element child in element.Children)
						this.ApplyHotkeyPrefix(child);
			}
		}

		/// <summary>
		/// Walks the tree depth-first and keeps each ImageItem image with more than one frame in
		/// its first frame dimension; the same Image object is added only once.
		/// </summary>
		private static void CollectAnimatedImages(ArrayList images,Element element)
		{
			ImageItem source = element as ImageItem;
			if(source != null && source.Image != null)
			{
				FrameDimension dimension = new FrameDimension(
					source.Image.FrameDimensionsList[0]);
				if(source.Image.GetFrameCount(dimension) > 1 && !images.Contains(source.Image))
				   images.Add(source.Image);
			}

			if(element != null && element.HasChildren)
				foreach(Element child in element.Children)
					CollectAnimatedImages(images,child);
		}
	}
	#endregion
}
