using System;
using System.Windows.Forms;

using System.Drawing;

namespace Imaging.Framework
{
	/// <summary>
	/// Represents a scrolling box with horizontal and/or vertical scroll bars.
	/// </summary>
	internal class ScrollContainer : PanelElement
	{
		/// <summary>
		/// Also forces the horizontal bar on, not just the vertical one.
		/// </summary>
		private bool _keepVScrollVisible;
		private ScrollBars _scrollBars = ScrollBars.Both;
		private int _sleft = -1;
		/// <summary>
		/// The child order is fixed: area at 0, vertical bar at 1, horizontal bar at 2; the
		/// accessors below depend on it.
		/// </summary>
		public ScrollContainer(TextStyle style)
			: base(style)
		{
			this.Children.Add(new ScrollContent());
			this.Children.Add(new ScrollTrackBar(false));
			this.Children.Add(new ScrollTrackBar(true));
			// Area offset and bar values mirror each other with opposite signs; the change check
			// in the offset setter stops the two handlers from looping.
			this.Area.OffsetChanged += new EventHandler(Area_Scrolled);
			this.VerticalBar.ValueChanged += new EventHandler(ScrollBar_ValueChanged);
			this.HorizontalBar.ValueChanged += new EventHandler(ScrollBar_ValueChanged);
		}
		public ScrollContainer()
			: this((TextStyle)null)
		{
		}

		#region object model

		#region properties

		/// <summary>
		/// Determines if the scroll bars are on the right (default) or left side.
		/// </summary>
		public override bool IsRightToLeft
		{
			get { return this.HasFlag(ElementFlags.LayoutPending); }
		}
		public override void SetRightToLeft(bool value)
		{
			if (this.SetFlag(ElementFlags.LayoutPending, value))
			{
				RequestLayout();
				Invalidate2();
			}
		}
		/// <summary>
		/// Gets or sets the scroll bars to display (horizontal and/or vertical)
		/// </summary>
		public ScrollBars ScrollBars
		{
			get { return _scrollBars; }
			set
			{
				if (_scrollBars != value)
				{
					_scrollBars = value;
					RequestLayout();
					Invalidate2();
				}
			}
		}
		/// <summary>
		/// Gets or sets whether to keep the scroll bars always visible, even if
		/// there is very litte content.
		/// </summary>
		public bool AlwaysShowBars
		{
			get { return _keepVScrollVisible; }
			set
			{
				if (_keepVScrollVisible != value)
				{
					_keepVScrollVisible = value;
					RequestLayout();
					Invalidate2();
				}
			}
		}
		/// <summary>
		/// Gets or sets the spacing applied to the scroll bars.
		/// </summary>
		public int ScrollBarSpacing
		{
			get { return _sleft; }
			set
			{
				if (_sleft != value)
				{
					_sleft = value;
					RequestLayout();
				}
			}
		}
		/// <summary>
		/// Retrieves the scrollable area within this box.
		/// </summary>
		public ScrollContent Area
		{
			get { return Children[0] as ScrollContent; }
		}
		/// <summary>
		/// Retrieves the contents within the scroll area.
		/// This element may be a panel if there are more than one item.
		/// </summary>
		public Element ContentItem
		{
			get { return this.Area.Content; }
			set { this.Area.Content = value; }
		}
		/// <summary>
		/// Retrieves the vertical scroll bar.
		/// </summary>
		public ScrollTrackBar VerticalBar
		{
			get { return Children[1] as ScrollTrackBar; }
		}
		/// <summary>
		/// Retrieves the horizontal scroll bar.
		/// </summary>
		public ScrollTrackBar HorizontalBar
		{
			get { return Children[2] as ScrollTrackBar; }
		}
		#endregion

		#endregion

		#region interface implementations

		public override void OnPaint2(Graphics graphics)
		{
			if (IsArranged)
			{
				ScrollContent sarea = this.Area;
				ScrollTrackBar hbar = this.HorizontalBar;
				ScrollTrackBar vbar = this.VerticalBar;
				vbar.HotIndex = this.ScrollBarSpacing;
				hbar.HotIndex = vbar.HotIndex;

				// Right to left places the vertical bar on the left.
				bool rightToLeft = IsRightToLeft;

				// Allow infinite bounds for arrange
				this.ApplyAutoSize(200, 200);

				// The area is arranged first so the content size is known before bars are chosen.
				sarea.OnPaint2(graphics);

				// Perform auto size.
				Size scrollBounds = Size.Empty;
				if (this.ContentItem != null)
				{
					scrollBounds = this.ContentItem.Size;
					if (this.IsAutoSized)
					{
						Rectangle area = new Rectangle(Point.Empty, scrollBounds);
						area = this.Container.GetOuterBounds(area);
						ApplyAutoSize(area.Size);
					}
				}

				// Position children.
				vbar.ApplyAutoWidth(SystemInformation.VerticalScrollBarWidth);
				hbar.ApplyAutoHeight(SystemInformation.HorizontalScrollBarHeight);

				Rectangle areabounds = this.GetVisibleBounds();
				bool checkVScroll = false;
				if (_scrollBars == ScrollBars.Both || _scrollBars == ScrollBars.Vertical)
				{
					// The vertical bar is decided first, and it narrows the area before the
					// horizontal check.
					checkVScroll = (scrollBounds.Height > areabounds.Height) || _keepVScrollVisible;
				}
				if (checkVScroll)
				{
					if (rightToLeft) areabounds.X += vbar.Width;
					areabounds.Width -= vbar.Width;
				}
				vbar.SetEnabled(checkVScroll);
				// Visible only on real overflow, while enabled can also come from AlwaysShowBars.
				vbar.SetVisible(scrollBounds.Height > areabounds.Height);

				bool checkHScroll = false;
				if (_scrollBars == ScrollBars.Both || _scrollBars == ScrollBars.Horizontal)
				{
					checkHScroll = (scrollBounds.Width > areabounds.Width) || _keepVScrollVisible;
				}
				if (checkHScroll)
				{
					areabounds.Height -= hbar.Height;
					// The horizontal bar took height, so content that fit before may now overflow
					// vertically; the vertical bar is then added late, when both bars are allowed.
					if (!checkVScroll && scrollBounds.Height > areabounds.Height
						&& _scrollBars == ScrollBars.Both)
					{
						if (rightToLeft) areabounds.X += vbar.Width;
						areabounds.Width -= vbar.Width;
						vbar.SetEnabled(true);
						vbar.SetVisible(true);
					}
				}
				hbar.SetEnabled(checkHScroll);
				hbar.SetVisible(scrollBounds.Width > areabounds.Width);

				sarea.SetLocation(areabounds.Location);
				sarea.SetSize(areabounds.Size);

				vbar.SetHeight(areabounds.Height);
				if (!rightToLeft)
				{
					vbar.SetLocation(new Point(areabounds.Right, areabounds.Y));
				}
				else
				{
					vbar.SetLocation(new Point(areabounds.X - vbar.Width, areabounds.Y));
				}
				hbar.SetWidth(areabounds.Width);
				hbar.SetLocation(new Point(areabounds.X, areabounds.Bottom));

				// The bar range is the overflow in pixels and zero when the content fits.
				vbar.Maximum = Math.Max(0, scrollBounds.Height - areabounds.Height);
				hbar.Maximum = Math.Max(0, scrollBounds.Width - areabounds.Width);

				foreach (Element child in Children)
				{
					child.OnPaint2(graphics);
				}
				Arrange(false);

			}
		}
        
		/// <summary>
		/// The clone's handlers still point at the source object, so they are rewired to the
		/// clone's own methods.
		/// </summary>
		public override Element Clone()
		{
			ScrollContainer r = (ScrollContainer)base.Clone();
			r.Area.OffsetChanged -= new EventHandler(Area_Scrolled);
			r.VerticalBar.ValueChanged -= new EventHandler(ScrollBar_ValueChanged);
			r.HorizontalBar.ValueChanged -= new EventHandler(ScrollBar_ValueChanged);
			r.Area.OffsetChanged += new EventHandler(r.Area_Scrolled);
			r.VerticalBar.ValueChanged += new EventHandler(r.ScrollBar_ValueChanged);
			r.HorizontalBar.ValueChanged += new EventHandler(r.ScrollBar_ValueChanged);
			return r;
		}
		#endregion

		#region helpers

		private void Area_Scrolled(object sender, EventArgs e)
		{
			Point offset = Area.Offset;
			HorizontalBar.Value = -offset.X;
			VerticalBar.Value = -offset.Y;
		}
		private void ScrollBar_ValueChanged(object sender, EventArgs e)
		{
			this.Area.Offset
				= new Point(-HorizontalBar.Value, -VerticalBar.Value);
		}
		#endregion
	}
}
