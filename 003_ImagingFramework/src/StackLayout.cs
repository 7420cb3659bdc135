using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.ComponentModel.Design;

namespace Imaging.Framework
{
	/// <summary>
	/// Stacks enabled children along one axis with the container's fixed spacing, aligns or
	/// stretches them, and reports the occupied size as content size.
	/// </summary>
	internal class StackLayout : PanelElement
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="StackLayout"/> class.
		/// </summary>
		/// <param name="layoutContainer">The layout container.</param>
		public StackLayout(TextStyle layoutContainer)
			: this(layoutContainer, false)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="StackLayout"/> class.
		/// </summary>
		/// <param name="horizontal">if set to <c>true</c> [horizontal].</param>
		public StackLayout(bool horizontal)
			: this(null, horizontal)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="StackLayout"/> class.
		/// </summary>
		/// <param name="layoutContainer">The layout container.</param>
		/// <param name="horizontal">if set to <c>true</c> [horizontal].</param>
		public StackLayout(TextStyle layoutContainer, bool horizontal)
		{ 
			this.SetHost(layoutContainer);
			this.SetFlag(ElementFlags.Horizontal, horizontal);
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="StackLayout"/> class.
		/// </summary>
		public StackLayout()
			: this(null, false)
		{ 
		}

		/// <summary>
		/// Gets or sets the orientation.
		/// </summary>
		/// <value>The orientation.</value>
		public Orientation Orientation
		{
			get
			{
				return this.HasFlag(ElementFlags.Horizontal) ? Orientation.Horizontal : Orientation.Vertical;
			}
			set
			{
				if (this.SetFlag(ElementFlags.Horizontal, value == Orientation.Horizontal))
				{
					this.RequestLayout();
				}
			}
		}

		/// <summary>
		/// Draws the specified graphics object.
		/// </summary>
		/// <param name="graphics">The graphics.</param>
		public override void OnPaint2(Graphics graphics)
		{
			if (this.IsArranged)
			{
				// Children are positioned first, because the alignment and stretching in
				// RenderOverlay read the bounds set here.
				this.RenderChildren(graphics);
				this.RenderOverlay(graphics);
				this.Arrange(false);
			}
		}

		/// <summary>
		/// Draws the children.
		/// </summary>
		/// <param name="graphics">The graphics.</param>
		protected override void RenderChildren(Graphics graphics)
		{
			Rectangle backgroundRect = this.GetVisibleBounds();
			Point pt = backgroundRect.Location;
			Size contentSize = Size.Empty;
			TextStyle layout = this.Container;
			int hSpacing = layout.FixedSize.Width;
			int vSpacing = layout.FixedSize.Height;
			bool hDirection = this.HasFlag(ElementFlags.Horizontal);
			bool bOverflowBack;
			// When the cross axis uses Distribute, auto-sized children are flagged Arranged, so
			// the loops below also call their OnPaint2.
			if ((hDirection && layout.VerticalAlignment == SpacingMode.Distribute) ||
				(!hDirection && layout.HorizontalAlignment == SpacingMode.Distribute))
			{
				foreach (Element item in this.Children)
				{
					if (item.IsAutoSized)
					{
						item.SetFlag(ElementFlags.Arranged, true);
					}
				}
			}
			// This stays true until a child with positive extent advances pt. Only then has a
			// trailing spacing been added that must be taken back.
			bOverflowBack = true;
			// Right to left, children fill from the right edge. In a vertical stack each
			// child is right-aligned and rows still grow downward.
			if (!this.IsRightToLeft)
			{
				// forward direction
				foreach (Element item in this.Children)
				{
					if (item.IsEnabled)
					{
						if (item.IsArranged)
						{
							item.OnPaint2(graphics);
						}

						// Children with zero or negative extent are placed but do not advance pt,
						// so they share a position with the next child.
						item.SetLocation(pt);
						if (hDirection)
						{
							if (item.Width > 0)
							{
								// Ignore items which width is <= 0
								bOverflowBack = false;
								pt.X += (item.Width + hSpacing);
							}

							if (item.Height > contentSize.Height)
							{
								contentSize.Height = item.Height;
							}
						}
						else
						{
							if (item.Height > 0)
							{
								// Ignore items which height is <= 0
								bOverflowBack = false;
								pt.Y += (item.Height + vSpacing);
							}

							if (item.Width > contentSize.Width)
							{
								contentSize.Width = item.Width;
							}
						}
					}
				}

				if (hDirection)
				{
					if (!bOverflowBack)
					{
						pt.X -= hSpacing;
					}

					// Example: X 0, widths 20 and 30, spacing 5. pt.X reaches 60, minus 5 gives
					// width 55.
					contentSize.Width = pt.X - backgroundRect.X;
				}
				else
				{
					if (!bOverflowBack)
					{
						pt.Y -= vSpacing;
					}

					contentSize.Height = pt.Y - backgroundRect.Y;
				}
			}
			else
			{
				// reverse direction
				pt.X += backgroundRect.Width;
				int left = pt.X;
				foreach (Element item in this.Children)
				{																
					if (item.IsEnabled)
					{
						if (item.IsArranged)
						{
							item.OnPaint2(graphics);
						}

						int x = pt.X - item.Width;
						
						item.SetLocation(new Point(x, pt.Y));

						if (x < left)
						{
							left = x;
						}

						if (hDirection)
						{
							if (item.Width > 0)
							{
								bOverflowBack = false;
								pt.X -= (item.Width + hSpacing);
							}

							if (item.Height > contentSize.Height)
							{
								contentSize.Height = item.Height;
							}
						}
						else
						{
							if (item.Height > 0)
							{
								bOverflowBack = false;
								pt.Y += (item.Height + vSpacing);
							}

							if (item.Width > contentSize.Width)
							{
								contentSize.Width = item.Width;
							}
						}
					}
				}

				if (hDirection)
				{
					if (!bOverflowBack)
					{
						pt.X += hSpacing;
					}

					// Example: right edge 100, widths 20 and 30, spacing 5. The children land at
					// 80 and 45 and pt.X ends at 40. Adding 5 back gives width 55.
					contentSize.Width = backgroundRect.Right - pt.X;
				}
				else
				{
					if (!bOverflowBack)
					{
						pt.Y -= vSpacing;
					}

					contentSize.Height = pt.Y - backgroundRect.Y;
				}

				// display overflow children to the top-left corner
				if (left < backgroundRect.X)
				{
					// When the children reach left of X, delta is positive here, and every
					// enabled child shifts right until the leftmost one starts at X.
					int delta = backgroundRect.X - left;
					if (delta > 0)
					{
						foreach (Element item in this.Children)
						{
							if (item.IsEnabled)
							{
								item.SetLocation(new Point(item.X + delta, item.Y));
							}
						}
					}
				}
			}

			base.SetContentSize(contentSize);
		}

		/// <summary>
		/// Applies the alignment of the children.
		/// </summary>
		/// <param name="graphics">The graphics.</param>
		protected override void RenderOverlay(Graphics graphics)
		{
			if (this.HasChildren)
			{
				TextStyle layoutContainer = this.Container;
				Rectangle clientRect = this.GetVisibleBounds();

				if (this.HasFlag(ElementFlags.Horizontal))
				{
					SpacingMode align = layoutContainer.VerticalAlignment;
					if (align != SpacingMode.None && align != SpacingMode.Distribute2)
					{
						if (align == SpacingMode.Distribute)
						{
							this.DrawBorder(graphics, false);
						}

						// Vertical alignment is applied to each child alone; horizontal alignment
						// is applied to all children as one group.
						for (int i = 0; i < this.Children.Count; i++)
						{
							this.DistributeVertical(clientRect, align, i, 1);
						}
					}

					align = layoutContainer.HorizontalAlignment;
					if (align != SpacingMode.None && align != SpacingMode.Distribute2)
					{
						// A single child under Distribute is stretched to full width, and the
						// group distribution is skipped.
						if (align == SpacingMode.Distribute && this.Children.Count == 1)
						{
							this.DrawBorder(graphics, true);
							return;
						}

						this.DistributeHorizontal(clientRect, align, 0, this.Children.Count);
					}
				}
				else
				{
					SpacingMode align = layoutContainer.HorizontalAlignment;
					if (align != SpacingMode.None && align != SpacingMode.Distribute2)
					{
						// In a vertical stack, horizontal Distribute only stretches widths; other
						// modes align each child separately.
						if (align == SpacingMode.Distribute)
						{
							this.DrawBorder(graphics, true);
						}
						else
						{
							for (int i = 0; i < this.Children.Count; i++)
							{
								this.DistributeHorizontal(clientRect, align, i, 1);
							}
						}
					}

					align = layoutContainer.VerticalAlignment;
					if (align != SpacingMode.None && align != SpacingMode.Distribute2)
					{
						if (align == SpacingMode.Distribute && this.Children.Count == 1)
						{
							this.DrawBorder(graphics, false);
							return;
						}

						this.DistributeVertical(clientRect, align, 0, this.Children.Count);
					}
				}
			}
		}

		private void DrawBorder(Graphics graphics, bool stretchWidth)
		{
			Size s = this.GetVisibleBounds().Size;
			bool reverse = this.IsRightToLeft;
			foreach (Element item in this.Children)
			{
				if (!item.IsEnabled)
				{
					continue;
				}

				Rectangle r = item.Bounds;

				if (!stretchWidth)
				{
					r.Height = s.Height;
				}
				else if (!reverse)
				{
					r.Width = s.Width;
				}
				else
				{
					// Reverse layout keeps the right edge fixed. With a visible width of 100 and a
					// child at X 70 with width 30, d is 70, so the child becomes X 0, width 100.
					int d = s.Width - r.Width;
					r.Width += d;
					r.X -= d;
				}

				item.ApplyBounds(graphics, r);
			}
		}
	}
}
