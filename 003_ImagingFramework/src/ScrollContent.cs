/*
 * Shows a single content element shifted by Offset, a point clamped between _bounds and zero on
 * each axis. An arranged paint places each child at the visible area's origin plus Offset, then
 * recomputes _bounds from how far each child overhangs the area. Wheel input and ScrollIntoView
 * move Offset, and each effective change raises OffsetChanged before re-arranging.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace Imaging.Framework
{
	#region ScrollContent

	internal class ScrollContent : PanelElement
	{
		#region object model

		private Point _position = Point.Empty;
		/// <summary>
		/// Holds the most negative allowed offset for X and Y. It stays zero until the first
		/// arranged paint, so until then Offset clamps to zero.
		/// </summary>
		private Point _bounds = Point.Empty;
		private EventHandler _scrolled;

		public ScrollContent(TextStyle style) : base(style)
		{
		}

		public ScrollContent() : this((TextStyle)null)
		{
		}

		#region properties

		/// <summary>
		/// Gets or sets the content element of this scrollable area.
		/// </summary>
		public Element Content
		{
			get
			{
				if (Children.Count <= 0) return null;
				else return Children[0];
			}
			set
			{
				// All children are cleared, so assigning null leaves the area empty.
				Children.Clear();
				if (value != null)
				{
					Children.Add(value);
				}
			}
		}

		/// <summary>
		/// Gets or sets the position of the virtual area displayed.
		/// </summary>
		public Point Offset
		{
			get { return _position; }
			set
			{
				// Example: with _bounds (-200, 0), an X of -300 clamps to -200, an X of 50 clamps
				// to 0, and Y is pinned to 0.
				value.X = Math.Min(0, Math.Max(value.X, _bounds.X));
				value.Y = Math.Min(0, Math.Max(value.Y, _bounds.Y));
				if (value != _position)
				{
					_position = value;
					OnOffsetChanged(EventArgs.Empty);
					SetArranged(true, true);
				}
			}
		}

		/// <summary>
		/// Gets or sets the state shared by the scroll bars of the containing scroll container.
		/// </summary>
		public bool IsOwnProcessForeground
		{
			get
			{
				// Reads the vertical bar's IsHot and writes both bars; with no ScrollContainer
				// ancestor, it reads false and ignores writes.
				ScrollContainer container = (ScrollContainer)FindAncestor(typeof(ScrollContainer));
				if (container == null) return false;
				return container.VerticalBar.IsHot;
			}
			set
			{
				ScrollContainer container = (ScrollContainer)FindAncestor(typeof(ScrollContainer));
				if (container != null)
				{
					ScrollTrackBar vbar = container.VerticalBar;
					container.HorizontalBar.IsHot = value;
					vbar.IsHot = value;
				}
			}
		}
		#endregion

		#region events

		public event EventHandler OffsetChanged
		{
			add { _scrolled = (EventHandler)Delegate.Combine(_scrolled, value); }
			remove { _scrolled = (EventHandler)Delegate.Remove(_scrolled, value); }
		}
		protected void OnOffsetChanged(EventArgs e)
		{
			if (_scrolled != null) _scrolled(this, e);
		}

		#endregion

		#endregion

		#region interface implementation

		public override void OnPaint2(Graphics graphics)
		{
			if (IsArranged)
			{
				RenderChildren(graphics);
				if (IsAutoSized && Content != null)
				{
					// Content is dereferenced here, so an auto-sized area with no child skips
					// this step.
					base.SetContentSize(Content.Size);
				}
				Point maxPt = Point.Empty;
				Rectangle area = this.GetVisibleBounds();
				Point position = area.Location;
				position.Offset(Offset);

				foreach (Element child in this.Children)
				{
					child.SetLocation(position);
					// Example: an area 300 wide and a child 500 wide give -200. A child smaller
					// than the area leaves the value at 0, because maxPt starts at zero.
					maxPt.X = Math.Min(maxPt.X, area.Width - child.Width);
					maxPt.Y = Math.Min(maxPt.Y, area.Height - child.Height);
				}
				_bounds = maxPt;
				// Assigning Offset to itself re-clamps it against the new _bounds; the event fires
				// only if the value actually moves.
				this.Offset = this.Offset;
				Arrange(false);
			}
		}
        
		public override bool OnMouseWheel2(MouseEventArgs e)
		{
			// Integer division: one notch (Delta 120 over 120) with 3 lines gives 3, Shift makes
			// it 30, and the final times 10 moves 30 or 300 pixels. Partial deltas below one notch
			// move nothing.
			int increment = e.Delta / SystemInformation.MouseWheelScrollDelta;
			increment *= SystemInformation.MouseWheelScrollLines;
			if ((Control.ModifierKeys & Keys.Shift) != 0)
			{
				increment *= 10;
			}
			Point point = Offset;
			if ((Control.ModifierKeys & Keys.Control) != 0)
			{
				point.X += increment * 10;
			}
			else
			{
				point.Y += increment * 10;
			}
			if (point != Offset)
			{
				Offset = point;
				// Returns true only when the requested point survives clamping; hitting a limit
				// reports false even if the offset moved partway.
				if (point == Offset) return true;
			}
			return false;
		}
		#endregion
		
		#region helpers

		/// <summary>
		/// Scrolls the specified element into view.
		/// </summary>
		/// <param name="item">The element</param>
		public void ScrollToItem(Element item)
		{
			if (item != null)
			{
				Rectangle rect = item.GetBoundsIn(this);
				this.ScrollIntoView(rect);
			}
		}
		/// <summary>
		/// Tries to adjust the area position to encapsualte the specified rectangle.
		/// </summary>
		/// <param name="rect">The rectangle</param>
		public void ScrollIntoView(Rectangle rect)
		{
			Rectangle area = this.GetVisibleBounds();

			Point point = Point.Empty;
			// Bottom and right are fixed first, then top and left override them, so a rect larger
			// than the area aligns to its top-left. Example: area 0..100 and rect 150..180 give Y
			// -80.
			if (rect.Bottom > area.Bottom)
			{
				point.Y = area.Bottom - rect.Bottom;
			}
			if (rect.Top + point.Y < area.Top)
			{
				point.Y = area.Top - rect.Top;
			}
			if (rect.Right > area.Right)
			{
				point.X = area.Right - rect.Right;
			}
			if (rect.Left + point.X < area.Left)
			{
				point.X = area.Left - rect.Left;
			}
			if (point != Point.Empty)
			{
				// The shift is relative and is added to the current offset; the setter then clamps
				// the result.
				point.Offset(this.Offset);
				this.Offset = point;
			}
		}

		#endregion
	}
	#endregion

}
