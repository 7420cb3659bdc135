/*
 * Provides a scroll bar drawn as a StackLayout of five child elements kept in a fixed order:
 * decrease arrow, decrease track, thumb, increase track, increase arrow. OnPaint2 calls
 * CalculatePartSizes to turn Minimum, Maximum and Value into pixel lengths, then lays the children
 * end to end along the bar. CalculatePartSizes also stores trackLength, range and trackSpace,
 * which ClickPart and DragThumb read later, so a layout pass must run before clicks or drags give
 * sensible steps. Clicks on arrows and tracks, and mouse moves on the thumb, change Value. Each
 * real change to Value requests layout, repaints and raises ValueChanged.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Imaging.Framework
{
	internal class ScrollTrackBar : StackLayout
	{
		/// <summary>
		/// Members 0 to 4 equal the child indices set up in the constructor, so ClickPart can cast
		/// Children.IndexOf straight to this enum; None is -1, outside that range.
		/// </summary>
		internal enum ScrollAction
		{
			None = -1,
			SmallDecrease,
			LargeDecrease,
			Drag,
			LargeIncrease,
			SmallIncrease
		}

		int minimum;
		int maximum = 100;

		#region constructor

		public ScrollTrackBar(TextStyle style, bool horizontal)
			: base(style)
		{
			this.Orientation = horizontal ? Orientation.Horizontal : Orientation.Vertical;

			// A negative change means "derive it": ClickPart then uses trackLength as the large
			// step and a tenth of it as the small step.
			smallChange = largeChange = -1;
			proportionalThumb = true;

			// The order of these five Add calls is what the part accessors, ScrollAction and the
			// layout loop in OnPaint2 all index by.
			this.Children.Add(new ArrowButton());
			this.Children.Add(new TrackSection());
			this.Children.Add(new Thumb2());
			this.Children.Add(new TrackSection());
			this.Children.Add(new ArrowButton());
			foreach (Element part in this.Children)
			{
				part.SetFlag(Element.ElementFlags.FixedWidth | Element.ElementFlags.FixedHeight, false);
			}

		}

		#endregion



		public ScrollTrackBar(TextStyle style)
			: this(style, false)
		{
		}

		public ScrollTrackBar(bool horizontal)
			: this(null, horizontal)
		{
		}
		public ScrollTrackBar()
			: this(null, false)
		{
		}

		public int Minimum
		{
			get
			{
				return minimum;
			}
			set
			{
				// The new minimum is capped at maximum, so Minimum never exceeds Maximum; Value is
				// then pulled up into range, which may raise ValueChanged.
				value = System.Math.Min(this.maximum, value);
				if (value != minimum)
				{
					minimum = value;
					this.RequestLayout();
					this.Invalidate2();
					this.Value = System.Math.Max(this.Value, this.Minimum);
				} //end if
			}
		}

		public int Maximum
		{
			get
			{
				return maximum;
			}
			set
			{
				// The new maximum is raised to at least minimum; Value is then pulled down into
				// range.
				value = System.Math.Max(this.minimum, value);
				if (value != maximum)
				{
					maximum = value;
					this.RequestLayout();
					this.Invalidate2();
					this.Value = System.Math.Min(this.Value, this.Maximum);
				} //end if
			}
		}

		#region properties

		public int Value
		{
			get
			{
				return currentValue;
			}
			set
			{
				// The value is clamped to the range, e.g. with range 0 to 100, setting 150 stores
				// 100. Relayout, repaint and ValueChanged happen only when the clamped value
				// differs.
				value = System.Math.Min(this.maximum, System.Math.Max(this.minimum, value));
				if (value != currentValue)
				{
					currentValue = value;

					this.RequestLayout();
					this.Invalidate2();
					this.OnValueChanged(System.EventArgs.Empty);
				} //end if
			}
		}

		public int SmallChange
		{
			get
			{
				return smallChange;
			}
			set
			{
				smallChange = value;
			}
		}

		public int LargeChange
		{
			get
			{
				return largeChange;
			}
			set
			{
				largeChange = value;
			}
		}

		public bool ProportionalThumb
		{
			get
			{
				return proportionalThumb;
			}
			set
			{
				if (value != proportionalThumb)
				{
					proportionalThumb = value;
					RequestLayout();
					Invalidate2();
				} //end if
			}
		}

		/// <summary>
		/// Each part accessor reads a fixed child index and yields null if that child is not of the
		/// expected type.
		/// </summary>
		public ArrowButton DecreaseArrow
		{
			get
			{
				return this.Children.GetElement(0) as ArrowButton;
			}
		}

		public TrackSection DecreaseTrack
		{
			get
			{
				return this.Children.GetElement(1) as TrackSection;
			}
		}

		public Thumb2 Thumb
		{
			get
			{
				return this.Children.GetElement(2) as Thumb2;
			}
		}

		public TrackSection IncreaseTrack
		{
			get
			{
				return this.Children.GetElement(3) as TrackSection;
			}
		}

		public ArrowButton IncreaseArrow
		{
			get
			{
				return this.Children.GetElement(4) as ArrowButton;
			}
		}

		/// <summary>
		/// A positive HotIndex replaces the system arrow size in CalculatePartSizes; changing it
		/// only requests layout.
		/// </summary>
		public int HotIndex
		{
			get
			{
				return hotIndex;
			}
			set
			{
				if (hotIndex != value)
				{
					hotIndex = value;
					RequestLayout();
				}
			}
		}

		/// <summary>
		/// When set, AnimateTo steps through intermediate values instead of jumping.
		/// </summary>
		public bool IsHot
		{
			get
			{
				return isHot;
			}
			set
			{
				isHot = value;
			}
		}

		#endregion

		public event EventHandler ValueChanged
		{
			// Lock-free subscribe: the combined delegate is stored only if the field still holds
			// what was read; otherwise the loop retries with the newer value.
			add
			{
				EventHandler current = this.valueChanged;
				EventHandler previous;
				do
				{
					previous = current;
					EventHandler combined = (EventHandler)System.Delegate.Combine(previous, value);
					current = System.Threading.Interlocked.CompareExchange<EventHandler>(ref this.valueChanged, combined, previous);
				} while (current != previous);
			}
			remove
			{
				EventHandler current = this.valueChanged;
				EventHandler previous;
				do
				{
					previous = current;
					EventHandler combined = (EventHandler)System.Delegate.Remove(previous, value);
					current = System.Threading.Interlocked.CompareExchange<EventHandler>(ref this.valueChanged, combined, previous);
				} while (current != previous);
			}
		}

		protected void OnValueChanged(System.EventArgs e)
		{
			if (this.valueChanged != null)
			{
				this.valueChanged(this, e);
			} //end if
		}

		public event EventHandler StateChanged
		{
			add
			{
				EventHandler current = this.stateChanged;
				EventHandler previous;
				do
				{
					previous = current;
					EventHandler combined = (EventHandler)System.Delegate.Combine(previous, value);
					current = System.Threading.Interlocked.CompareExchange<EventHandler>(ref this.stateChanged, combined, previous);
				} while (current != previous);
			}
			remove
			{
				EventHandler current = this.stateChanged;
				EventHandler previous;
				do
				{
					previous = current;
					EventHandler combined = (EventHandler)System.Delegate.Remove(previous, value);
					current = System.Threading.Interlocked.CompareExchange<EventHandler>(ref this.stateChanged, combined, previous);
				} while (current != previous);
			}
		}

		protected void OnStateChanged(System.EventArgs e)
		{
			if (this.stateChanged != null)
			{
				this.stateChanged(this, e);
			} //end if
		}

		public override void OnPaint2(Graphics g)
		{
			// Layout and child arrangement happen here, so nothing is placed until the element has
			// been arranged once.
			if (this.IsArranged)
			{
				bool horizontal = this.Orientation == Orientation.Horizontal;
				// The system scroll bar thickness sets the cross size and the default arrow
				// length.
				int size = horizontal ? SystemInformation.HorizontalScrollBarHeight : SystemInformation.VerticalScrollBarWidth;
				Rectangle bounds = new Rectangle(0, 0, size, size);
				bounds = this.Container.GetOuterBounds(bounds);
				if (horizontal)
				{
					// The bar is auto-sized with a length of 100 along its axis and the outer
					// thickness across it; the real visible bounds are then read back.
					this.ApplyAutoSize(100, bounds.Height);
					bounds = this.GetVisibleBounds();
					int[] widths = this.CalculatePartSizes(bounds.Width, size);
					// Each child gets the computed length and starts where the previous one ended,
					// so the five parts tile the bar exactly.
					for (int i = 0; i < 5; i++)
					{
						bounds.Width = widths[i];
						this.Children.GetElement(i).SetBounds(bounds);
						bounds.X = bounds.Right;
					}
				}
				else
				{
					this.ApplyAutoSize(bounds.Width, 100);
					bounds = this.GetVisibleBounds();
					int[] heights = this.CalculatePartSizes(bounds.Height, size);
					for (int i = 0; i < 5; i++)
					{
						bounds.Height = heights[i];
						this.Children.GetElement(i).SetBounds(bounds);
						bounds.Y = bounds.Bottom;
					}
				}
				foreach (Element part in this.Children)
				{
					part.Arrange(false);
				}
				this.Arrange(false);
			} //end if
		}

		protected override void OnStateChanged(Element.ElementFlags flags)
		{
			base.OnStateChanged(flags);
			// StateChanged is raised only when IsSelected differs from the Selected bit in flags.
			if (this.IsSelected ^ ((flags & Element.ElementFlags.Selected) == Element.ElementFlags.Selected))
			{
				this.OnStateChanged(EventArgs.Empty);
			} //end if
		}

		internal void ClickPart(Element part)
		{
			// A zero or positive LargeChange or SmallChange is used as is; a negative one falls
			// back. E.g. trackLength 200 gives large 200 and small 20; a trackLength under 10
			// still gives small 1.
			int large = this.largeChange >= 0 ? this.largeChange : this.trackLength;
			int small = this.smallChange >= 0 ? this.smallChange : System.Math.Max(1, large / 10);
			// The thumb maps to Drag, which no case handles, so a click on it changes nothing
			// here.
			this.action = (ScrollAction) this.Children.IndexOf(part);
			try
			{
				switch (this.action)
				{
					case ScrollAction.SmallDecrease:
						{
							this.AnimateTo(this.Value - small);
							break;
						}

					case ScrollAction.LargeDecrease:
						{
							this.AnimateTo(this.Value - large);
							break;
						}

					case ScrollAction.LargeIncrease:
						{
							this.AnimateTo(this.Value + large);
							break;
						}

					case ScrollAction.SmallIncrease:
						{
							this.AnimateTo(this.Value + small);
							break;
						}
				}
			}
			finally
			{
				this.action = ScrollAction.None;
			}
		}

		internal void AnimateTo(int target)
		{
			if (this.IsHot)
			{
				int start = this.Value;
				int end = target;
				// The curve 1.5*(2t² − 4/3·t³) equals 3t² − 2t³, easing in and out; at t = 0.5,
				// moving from 0 to 100 gives 50. Each distinct step forces a synchronous repaint
				// through Update.
				for (float t = 0.05f; t < 1f; t += 0.05f)
				{
					float ease = 1.5f * (2f * t * t - 1.33333337f * t * t * t);
					int step = (int) (start + (end - start) * ease);
					if (step != this.Value)
					{
						this.Value = step;
						this.GetControl().Update();
					} //end if
				}
			} //end if
			// The final assignment lands exactly on the target, clamped by Value, whether or not
			// the animation ran.
			this.Value = target;
		}

		internal void BeginThumbDrag()
		{
			this.dragStartPoint = Control.MousePosition;
			this.dragStartValue = this.Value;
		}

		internal void DragThumb()
		{
			Point mouse = Control.MousePosition;
			// Only movement along the bar's axis counts; movement across it is ignored.
			int delta = this.Orientation == Orientation.Horizontal
				? mouse.X - this.dragStartPoint.X
				: mouse.Y - this.dragStartPoint.Y;
			this.action = ScrollAction.Drag;
			try
			{
				// The pixel offset is scaled by range / trackSpace from the last layout. E.g.
				// range 300, trackSpace 166, 10 px gives 10*300/166 ≈ 18.07, truncated to +18.
				// Value clamps the result.
				this.Value = this.dragStartValue + (int) ((float) (delta * this.range) / this.trackSpace);
			}
			finally
			{
				this.action = ScrollAction.None;
			}
		}

		internal void EndThumbDrag()
		{
		}

		internal void DrawArrow(Graphics g, Rectangle bounds, ArrowButton arrow)
		{
			int state;
			if (Application.RenderWithVisualStyles)
			{
				// Subtracting ScrollBarState.Normal gives a 0 to 3 offset (normal, hot, pressed,
				// disabled). ScrollBarArrowButtonState groups four states per direction, so adding
				// the direction's Normal member picks the matching state.
				state = (int) this.GetScrollBarState(arrow) - (int) System.Windows.Forms.VisualStyles.ScrollBarState.Normal;
				if (this.Orientation == Orientation.Horizontal)
				{
					state += (int) (arrow == this.DecreaseArrow
						? System.Windows.Forms.VisualStyles.ScrollBarArrowButtonState.LeftNormal
						: System.Windows.Forms.VisualStyles.ScrollBarArrowButtonState.RightNormal);
				}
				else
				{
					state += (int) (arrow == this.DecreaseArrow
						? System.Windows.Forms.VisualStyles.ScrollBarArrowButtonState.UpNormal
						: System.Windows.Forms.VisualStyles.ScrollBarArrowButtonState.DownNormal);
				}
				ScrollBarRenderer.DrawArrowButton
				(
					g,
					bounds,
					(System.Windows.Forms.VisualStyles.ScrollBarArrowButtonState) state
				)
				;
			}
			else
			{
				ScrollButton button = this.Orientation == Orientation.Horizontal
					? (arrow == this.DecreaseArrow ? ScrollButton.Left : ScrollButton.Right)
					: (arrow == this.DecreaseArrow ? ScrollButton.Up : ScrollButton.Down);
				System.Windows.Forms.ControlPaint.DrawScrollButton
				(
					g,
					bounds,
					button,
					arrow.IsShown ? arrow.IsPressed ? ButtonState.Pushed : ButtonState.Normal : ButtonState.Inactive
				)
				;
			}
		}

		internal void DrawTrack(Graphics g, Rectangle bounds, TrackSection track)
		{
			if (Application.RenderWithVisualStyles)
			{
				System.Windows.Forms.VisualStyles.ScrollBarState state = this.GetScrollBarState(track);
				if (this.Orientation == Orientation.Horizontal)
				{
					if (track == this.DecreaseTrack)
					{
						ScrollBarRenderer.DrawLeftHorizontalTrack(g, bounds, state);
					}
					else
					{
						ScrollBarRenderer.DrawRightHorizontalTrack(g, bounds, state);
					}
				}
				else if (track == this.DecreaseTrack)
				{
					ScrollBarRenderer.DrawUpperVerticalTrack(g, bounds, state);
				}
				else
				{
					ScrollBarRenderer.DrawLowerVerticalTrack(g, bounds, state);
				}
			}
			else
			{
				// Without visual styles the track is a flat fill, darker while pressed.
				g.FillRectangle(track.IsPressed ? SystemBrushes.ControlDark : SystemBrushes.Control, bounds);
			}
		}

		internal void DrawThumb(Graphics g, Rectangle bounds, Thumb2 thumb)
		{
			if (Application.RenderWithVisualStyles)
			{
				System.Windows.Forms.VisualStyles.ScrollBarState state = this.GetScrollBarState(thumb);
				if (this.Orientation == Orientation.Horizontal)
				{
					// The thumb is drawn only when longer than 4 px, matching the 4 px cutoff in
					// CalculatePartSizes; the grip needs more than 9 px.
					if (bounds.Width > 4)
					{
						ScrollBarRenderer.DrawHorizontalThumb(g, bounds, state);
						if (bounds.Width > 9)
						{
							ScrollBarRenderer.DrawHorizontalThumbGrip(g, bounds, state);
						} //end if
					}
				}
				else if (bounds.Height > 4)
				{
					ScrollBarRenderer.DrawVerticalThumb(g, bounds, state);
					if (bounds.Height > 9)
					{
						ScrollBarRenderer.DrawVerticalThumbGrip(g, bounds, state);
					} //end if
				}
			}
			else
			{
				ControlPaint.DrawButton(g, bounds, ButtonState.Normal);
			}
		}

		private int[] CalculatePartSizes(int length, int arrowSize)
		{
			// Arrows shrink to half the length when the bar is too short for two full arrows, e.g.
			// length 20 with 17 px arrows gives 10 each.
			if (this.HotIndex > 0)
			{
				arrowSize = this.HotIndex;
			}
			if (length < 2 * arrowSize)
			{
				arrowSize = length / 2;
			}
			this.trackLength = length;
			int thumbSize = arrowSize;
			// When the element is hidden the thumb gets no length, and range and trackSpace keep
			// their earlier values.
			if (!this.IsVisible)
			{
				thumbSize = 0;
			}
			else if (this.proportionalThumb)
			{
				this.range = this.maximum - this.minimum + this.trackLength;
				this.trackSpace = length - 2 * arrowSize;
				thumbSize = this.trackSpace * this.trackLength / this.range;
				int minThumbSize = this.Orientation == Orientation.Horizontal
					? SystemInformation.HorizontalScrollBarThumbWidth
					: SystemInformation.VerticalScrollBarThumbHeight;
				if (thumbSize < minThumbSize)
				{
					thumbSize = System.Math.Min(minThumbSize, this.trackSpace);
					if (thumbSize < 4)
					{
						thumbSize = 0;
					} //end if
				} //end if
			}
			else
			{
				// In fixed mode the thumb length comes from the host image, if any, else stays the
				// arrow size. trackSpace excludes the thumb so the thumb's leading edge spans the
				// whole range.
				this.range = this.maximum - this.minimum;
				if (this.Thumb.Host != null)
				{
					Image image = this.Thumb.Host.Image;
					if (image != null)
					{
						thumbSize = this.Orientation == Orientation.Horizontal ? image.Width : image.Height;
					} //end if
				} //end if
				this.trackSpace = length - 2 * arrowSize - thumbSize;
			}

			int[] sizes = new int[5];
			sizes[0] = sizes[4] = arrowSize;
			sizes[2] = thumbSize;
			int free = length - 2 * arrowSize - thumbSize;
			// The free length is split by the value's position. Continuing the example: free = 200
			// − 34 − 110 = 56, and Value 50 gives 28 before and 28 after the thumb. Max(1, …)
			// avoids dividing by zero when Minimum equals Maximum.
			sizes[1] = free * (this.currentValue - this.minimum) / System.Math.Max(1, this.maximum - this.minimum);
			sizes[3] = free - sizes[1];
			int total = 0;
			for (int i = 0; i < 5; i++)
			{
				total += sizes[i];
			}
			// Any rounding remainder goes into the increase track so the five lengths always sum
			// to length.
			sizes[3] += length - total;
			return sizes;
		}

		private System.Windows.Forms.VisualStyles.ScrollBarState GetScrollBarState(Element part)
		{
			// Precedence is pressed, then hot (selected), then disabled (not shown), then normal.
			if (part.IsPressed)
			{
				return System.Windows.Forms.VisualStyles.ScrollBarState.Pressed;
			}
			if (part.IsSelected)
			{
				return System.Windows.Forms.VisualStyles.ScrollBarState.Hot;
			}
			if (!part.IsShown)
			{
				return System.Windows.Forms.VisualStyles.ScrollBarState.Disabled;
			}
			return System.Windows.Forms.VisualStyles.ScrollBarState.Normal;
		}

		public class ArrowButton : AutoRepeatItem
		{
			public ArrowButton()
			{
				// Arrows use a repeat interval of 50 on the auto-repeat base, so holding one keeps
				// stepping the value.
				this.RepeatInterval = 50;
			}

			public override void Paint(System.Drawing.Graphics g, System.Drawing.Rectangle bounds)
			{
				// A part with a Host paints through the base item; otherwise the owning bar draws
				// the system look. This relies on the parent being a ScrollTrackBar.
				if (this.Host != null)
				{
					base.Paint(g, bounds);
				}
				else
				{
					ScrollTrackBar owner = this.Parent as ScrollTrackBar;
					owner.DrawArrow(g, bounds, this);
				} //end if
			}

			protected override void OnStateChanged(Element.ElementFlags flags)
			{
				base.OnStateChanged(flags);
				// Repainting on each state change keeps the hot, pressed and disabled looks
				// current.
				this.Invalidate2();
			}

			protected override void OnClick()
			{
				ScrollTrackBar owner = this.Parent as ScrollTrackBar;
				// The value is stepped before the base click handling runs.
				owner.ClickPart(this);
				base.OnClick();
			}
		}

		public class TrackSection : AutoRepeatItem
		{
			public TrackSection()
			{
			}

			public override void Paint(System.Drawing.Graphics g, System.Drawing.Rectangle bounds)
			{
				if (this.Host != null)
				{
					base.Paint(g, bounds);
				}
				else
				{
					ScrollTrackBar owner = this.Parent as ScrollTrackBar;
					owner.DrawTrack(g, bounds, this);
				} //end if
			}

			protected override void OnStateChanged(Element.ElementFlags flags)
			{
				base.OnStateChanged(flags);
				this.Invalidate2();
			}

			protected override void OnClick()
			{
				ScrollTrackBar owner = this.Parent as ScrollTrackBar;
				owner.ClickPart(this);
				base.OnClick();
			}
		}

		public class Thumb2 : ImageItem
		{
			public Thumb2()
			{
				// The thumb must be hit-testable to receive the mouse events that drive dragging.
				this.SetHitTestable(true);
			}

			public override void OnMouseDown2(System.Windows.Forms.MouseEventArgs e)
			{
				if (e.Button == MouseButtons.Left)
				{
					ScrollTrackBar owner = this.Parent as ScrollTrackBar;
					// The drag start point and value are recorded here; later moves are measured
					// from them, not from the previous move.
					owner.BeginThumbDrag();
				} //end if
				base.OnMouseDown2(e);
			}

			public override void OnMouseUp2(System.Windows.Forms.MouseEventArgs e)
			{
				if (e.Button == MouseButtons.Left)
				{
					ScrollTrackBar owner = this.Parent as ScrollTrackBar;
					owner.EndThumbDrag();
				} //end if
				base.OnMouseUp2(e);
			}

			public override void OnMouseMove2(System.Windows.Forms.MouseEventArgs e)
			{
				// A bit test is used because several buttons may be held during a move.
				if ((e.Button & MouseButtons.Left) != MouseButtons.None)
				{
					ScrollTrackBar owner = this.Parent as ScrollTrackBar;
					owner.DragThumb();
				} //end if
				base.OnMouseMove2(e);
			}

			public override void Paint(System.Drawing.Graphics g, System.Drawing.Rectangle bounds)
			{
				if (this.Host != null)
				{
					base.Paint(g, bounds);
				}
				else
				{
					ScrollTrackBar owner = this.Parent as ScrollTrackBar;
					owner.DrawThumb(g, bounds, this);
				} //end if
			}

			protected override void OnStateChanged(Element.ElementFlags flags)
			{
				base.OnStateChanged(flags);
				this.Invalidate2();
			}
		}

		private int hotIndex = -1;

		private int currentValue;

		private int smallChange;

		private int largeChange;

		/// <summary>
		/// Written by CalculatePartSizes: trackLength is the whole bar length, range the value span
		/// used for scaling, and trackSpace the pixels that span maps onto.
		/// </summary>
		private int trackLength;

		private int trackSpace;

		private int range;

		/// <summary>
		/// Set only while ClickPart or DragThumb applies a change, and None otherwise.
		/// </summary>
		private ScrollAction action = ScrollAction.None;

		private bool proportionalThumb;

		private System.Drawing.Point dragStartPoint;

		private int dragStartValue;

		private bool isHot;

		private System.EventHandler valueChanged = null;
		private System.EventHandler stateChanged = null;
	} //end of class ScrollTrackBar
} //end of namespace Imaging.Framework
