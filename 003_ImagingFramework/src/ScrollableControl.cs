using System;
using System.Drawing;
using System.Windows.Forms;

namespace Imaging.Framework
{
	/// <summary>
	/// Base of XView: a control whose content (ScrollSize) may be larger than its client area and
	/// is shown shifted by ScrollPosition. Offsets are zero or negative: (-20, 0) shows the content
	/// 20 pixels further left.
	/// </summary>
	public class ScrollableControl : Control
	{
		/// <summary>The element flag that marks an element as a stop of the Tab key.</summary>
		internal static readonly Element.ElementFlags TabStopFlag = Element.ElementFlags.Hovered;

		private Point _scrollPosition;
		private Size _scrollSize;
		private Cursor _cursor;

		/// <summary>Gets or sets the offset of the content; kept between the content's overflow and zero.</summary>
		public Point ScrollPosition
		{
			get { return _scrollPosition; }
			set
			{
				Point p = new Point(Clamp(value.X, _scrollSize.Width, this.ClientSize.Width),
					Clamp(value.Y, _scrollSize.Height, this.ClientSize.Height));
				if (p != _scrollPosition)
				{
					_scrollPosition = p;
					this.Invalidate();
				}
			}
		}

		/// <summary>Gets or sets the size of the content; the scroll position is kept inside it.</summary>
		public Size ScrollSize
		{
			get { return _scrollSize; }
			set
			{
				_scrollSize = value;
				this.ScrollPosition = _scrollPosition;
			}
		}

		/// <summary>Gets the part of the client area the scrolled content is shown in.</summary>
		public Rectangle ScrollableRectangle
		{
			get { return this.BuildScrollableRectangle(_scrollPosition.X, _scrollPosition.Y); }
		}

		/// <summary>Returns the scrolling part of the client area for the scroll offsets dx, dy.</summary>
		protected virtual Rectangle BuildScrollableRectangle(int dx, int dy)
		{
			return this.ClientRectangle;
		}

		/// <summary>Gets or sets the cursor chosen by the content (null: the control's default).</summary>
		protected Cursor CursorInternal
		{
			get { return _cursor; }
			set
			{
				_cursor = value;
				this.Cursor = value;
			}
		}

		protected override void OnResize(EventArgs e)
		{
			this.ScrollPosition = _scrollPosition;
			base.OnResize(e);
		}

		private static int Clamp(int offset, int content, int client)
		{
			return Math.Min(0, Math.Max(offset, Math.Min(0, client - content)));
		}
	}
}
