using System;
using System.Drawing;
using Imaging.Framework.Html;

namespace Imaging.Framework
{
	/// <summary>
	/// Cuts an HTML document into pages for HtmlLabel.DrawPageAt: Measure lays the document out at
	/// the page width, GetImage draws the top-level blocks from a start index that fit in one
	/// page and tells where the next page starts.
	/// </summary>
	internal class HtmlPaginator
	{
		private BodyElement _body;
		private string _html;
		private Font _font;
		private Brush _brush;
		private float _width = -1;

		/// <summary>Gets or sets whether the document reads right to left.</summary>
		public bool RightToLeft { get; set; }

		/// <summary>Gets the number of top-level blocks of the measured document.</summary>
		public int Count
		{
			get { return _body == null ? 0 : _body.Children.Count; }
		}

		/// <summary>Lays the document out at the given width (again only when something changed).</summary>
		public void Measure(string html, Font font, Brush brush, float width)
		{
			if (_body != null && html == _html && font == _font && brush == _brush && width == _width)
				return;
			_html = html;
			_font = font;
			_brush = brush;
			_width = width;
			TextStyle style = new TextStyle();
			style.Font = font;
			style.ForegroundBrush = brush;
			style.RightToLeft = this.RightToLeft;
			_body = new BodyElement(style, html, this.RightToLeft);
			using (Bitmap bmp = new Bitmap(1, 1))
			using (Graphics g = Graphics.FromImage(bmp))
			{
				_body.SetWidth((int)width);
				_body.SetHeight(-1);
				_body.OnPaint2(g);
			}
		}

		/// <summary>
		/// Draws the page that starts with block start into an image of the frame's size. The page
		/// takes the following blocks while they fit (at least one); next is the first block left
		/// for the next page (Count when none is left).
		/// </summary>
		public Image GetImage(RectangleF frame, int start, out int next)
		{
			int width = Math.Max(1, (int)frame.Width), height = Math.Max(1, (int)frame.Height);
			Bitmap page = new Bitmap(width, height);
			next = this.Count;
			if (start >= this.Count)
				return page;
			int top = _body.Children[start].Y;
			int bottom = height;
			for (int i = start + 1; i < this.Count; i++)
			{
				if (_body.Children[i].Bounds.Bottom - top > height)
				{
					next = i;
					bottom = _body.Children[i].Y - top;
					break;
				}
			}
			using (Graphics g = Graphics.FromImage(page))
			{
				g.SetClip(new Rectangle(0, 0, width, bottom));
				_body.Paint(g, new Rectangle(0, -top, _body.Width, _body.Height));
			}
			return page;
		}
	}
}
