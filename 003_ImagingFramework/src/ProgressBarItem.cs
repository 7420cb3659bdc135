using System;
using System.Drawing;
using System.Windows.Forms;

namespace Imaging.Framework
{
	/// <summary>
	/// Represents a horizontal progress bar element.
	/// </summary>
	internal class ProgressBarItem : Element
	{
		private int _value;
		private int _minimum;
		private int _maximum;
		private TextStyle _barStyle;

		public ProgressBarItem(TextStyle style)
			: base(style)
		{
			// Default range is 0 to 100, starting empty.
			_value = _minimum = 0;
			_maximum = 100;
			ApplyAutoSize(100, 18);
		}
		public ProgressBarItem()
			: this((TextStyle)null)
		{
		}

		#region properties

		/// <summary>
		/// Gets or sets the lower bound of the range.
		/// </summary>
		public int Minimum
		{
			get { return _minimum; }
			set
			{
				// Minimum is capped at Maximum and Maximum floored at Minimum, so the range never
				// inverts; Value is clamped again when the range moves.
				value = Math.Min(value, _maximum);
				if (value != _minimum)
				{
					_minimum = value;
					_value = Math.Max(_value, _minimum);
					RequestLayout();
					Invalidate2();
				}
			}
		}
		/// <summary>
		/// Gets or sets the upper bound of the range.
		/// </summary>
		public int Maximum
		{
			get { return _maximum; }
			set
			{
				value = Math.Max(value, _minimum);
				if (value != _maximum)
				{
					_maximum = value;
					_value = Math.Min(_value, _maximum);
					RequestLayout();
					Invalidate2();
				}
			}
		}
		/// <summary>
		/// Gets or sets the current value, kept within the range.
		/// </summary>
		public int Value
		{
			get { return _value; }
			set
			{
				value = Math.Min(_maximum, Math.Max(value, _minimum));
				if (value != _value)
				{
					_value = value;
					RequestLayout();
					Invalidate2();
				}
			}
		}
		/// <summary>
		/// Gets or sets the style used to paint the bar.
		/// </summary>
		public TextStyle BarStyle
		{
			get { return _barStyle; }
			set
			{
				if (_barStyle != value)
				{
					_barStyle = value;
					Invalidate2();
				}
			}
		}
		#endregion

		#region overrides

		public override void Paint(Graphics graphics, Rectangle bounds)
		{
			if (Host != null)
			{
				Host.Paint(graphics, this, null, bounds);
				// With a host style, the bar fills the host's inner bounds; otherwise it sits 2 px
				// inside the frame.
				bounds = Host.GetInnerBounds(bounds);
			}
			else
			{
				if (Application.RenderWithVisualStyles)
				{
					ProgressBarRenderer.DrawHorizontalBar(graphics, bounds);
				}
				else
				{
					ControlPaint.DrawButton(graphics, bounds, ButtonState.Pushed);
				}
				bounds.Inflate(-2, -2);
			}
			// At 40 percent of a 96 px inner width the fill is 38 px, since Convert rounds 38.4 to
			// the nearest integer.
			int width = Convert.ToInt32(bounds.Width * GetProgressRatio());
			// Right to left fills from the right edge.
			if (IsRightToLeft)
			{
				bounds.X += bounds.Width - width;
			}
			bounds.Width = width;
			if (bounds.Width > 0 && bounds.Height > 0)
			{
				if (BarStyle != null)
				{
					BarStyle.Paint(graphics, this, null, bounds);
					return;
				}
				if (Application.RenderWithVisualStyles)
				{
					ProgressBarRenderer.DrawHorizontalChunks(graphics, bounds);
					return;
				}
				graphics.FillRectangle(SystemBrushes.ControlDark, bounds);
			}
		}
		#endregion

		#region helpers

		protected float GetProgressRatio()
		{
			if (_maximum > _minimum)
			{
				// An empty range gives zero, avoiding division by zero.
				return (float)(_value - _minimum) / (_maximum - _minimum);
			}
			return 0f;
		}
		#endregion
	}
}
