/*
 * Wraps a Windows Forms control as an element. Assigning the control links its Tag to the host and
 * routes its focus, mouse, click and text events to the element's handlers. On each state change
 * and paint, the host copies its enabled state, colours and font to the control. Paint then
 * parents the control to the XView found through GetControl and sets its bounds to the element's
 * rectangle. The control is detached when there is no view, when ancestors are disabled, or when
 * the rectangle is too small and the control holds no focus. Selection tracks whether focus lies
 * inside the hosted control.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Imaging.Framework
{
	/// <summary>
	/// Represents an element that hosts a regular control.
	/// </summary>
	internal class ControlHost : Element, IHostedControl
	{
		private Control _control;

		public ControlHost(TextStyle style, Control control)
			: base(style)
		{
			HostedControl = control;
		}
		public ControlHost(TextStyle style)
			: this(style, (Control)null)
		{
		}
		public ControlHost(Control control)
			: this((TextStyle)null, control)
		{
		}
		public ControlHost()
			: this((TextStyle)null, (Control)null)
		{
		}

		#region properties

		/// <summary>
		/// Gets or sets the hosted control.
		/// </summary>
		public Control HostedControl
		{
			get { return _control; }
			set
			{
				if (value != _control)
				{
					// The old control is unhooked and its Tag cleared before the new one is
					// attached, so a replaced control stops forwarding events to this host.
					if (_control != null)
					{
						_control.Tag = null;
						_control.Enter -= new EventHandler(OnControlEnter);
						_control.Leave -= new EventHandler(OnControlLeave);
						_control.MouseEnter -= new EventHandler(OnControlMouseEnter);
						_control.MouseLeave -= new EventHandler(OnControlMouseLeave);
						_control.Click -= new EventHandler(OnControlClick);
						_control.DoubleClick -= new EventHandler(OnControlDoubleClick);
						_control.TextChanged -= new EventHandler(OnControlTextChanged);
					}
					_control = value;
					if (_control != null)
					{
						// This overwrites any Tag the caller had set on the control.
						_control.Tag = this;
						_control.Enter += new EventHandler(OnControlEnter);
						_control.Leave += new EventHandler(OnControlLeave);
						_control.MouseEnter += new EventHandler(OnControlMouseEnter);
						_control.MouseLeave += new EventHandler(OnControlMouseLeave);
						_control.Click += new EventHandler(OnControlClick);
						_control.DoubleClick += new EventHandler(OnControlDoubleClick);
						_control.TextChanged += new EventHandler(OnControlTextChanged);
						// An auto-sized host adopts the control's size plus the container's insets.
						if (IsAutoSized)
						{
							Rectangle rect = GetVisibleBounds();
							rect.Size = _control.Size;
							rect = Container.GetOuterBounds(rect);
							ApplyAutoSize(rect.Size);
						}
					}
				}
			}
		}
		Control IHostedControl.GetControl()
		{
			return HostedControl;
		}
		#endregion

		#region object model

		/// <summary>
		/// Copies the element's state and style to the hosted control.
		/// </summary>
		public virtual void ApplyControlState()
		{
			if (HostedControl != null)
			{
				// The control is enabled exactly when the element is shown.
				HostedControl.Enabled = IsShown;
				// Alpha is forced to 255 because the resolved style colours may be translucent,
				// and the control always gets opaque colours.
				HostedControl.ForeColor = Color.FromArgb(255, TextStyle.ResolveForegroundColor(this));
				HostedControl.BackColor = Color.FromArgb(255, TextStyle.ResolveFillColor(this));
				HostedControl.Font = TextStyle.ResolveFont(this);
			}
		}
		/// <summary>
		/// Positions the hosted control over the element within its view.
		/// </summary>
		public virtual void UpdateBounds()
		{
			XView view = GetControl() as XView;
			Control control = HostedControl;
			if (control == null)
			{
				return;
			}
			if (view == null || !AreAncestorsEnabled)
			{
				control.Parent = null;
				return;
			}
			Rectangle rect = view.GetElementRect(this, true, true);
			// A focused control is not detached, because that would drop its focus. Instead it is
			// parked far off-screen with zero size.
			if (rect.Width < 2 || rect.Height < 2)
			{
				if (!control.ContainsFocus)
				{
					control.Parent = null;
					return;
				}
				rect = new Rectangle(-32000, -32000, 0, 0);
			}
			// Reparenting and bounds updates happen only on a change, so repeated paints do not
			// re-layout the control.
			if (control.Parent != view)
			{
				control.Parent = view;
			}
			if (control.Bounds != rect || !control.Visible)
			{
				control.Bounds = rect;
				control.Visible = true;
			}
		}
		void IHostedControl.UpdateBounds()
		{
			UpdateBounds();
		}
		/// <summary>
		/// Empty hook for subclasses, called whenever the hosted control's text changes.
		/// </summary>
		public virtual void OnTextChanged(EventArgs e)
		{
		}
		#endregion

		#region overrides

		protected override void OnStateChanged(ElementFlags flags)
		{
			base.OnStateChanged(flags);
			ApplyControlState();
		}
		public override void OnPaint2(Graphics graphics)
		{
			ApplyControlState();
			base.OnPaint2(graphics);
		}
		public override void Paint(Graphics graphics, Rectangle bounds)
		{
			// Runs on every paint, so the control follows the element when layout moves it.
			ApplyControlState();
			UpdateBounds();
			base.Paint(graphics, bounds);
		}
		public override void OnGotFocus2(EventArgs e)
		{
			base.OnGotFocus2(e);
			// With no hosted control, focus alone selects the element.
			SetSelected(HostedControl == null || HostedControl.ContainsFocus);
		}
		public override void OnLostFocus(EventArgs e)
		{
			base.OnLostFocus(e);
			// The element stays selected while focus is still inside the hosted control.
			SetSelected(HostedControl != null && HostedControl.ContainsFocus);
		}
		public override void OnLeave2(EventArgs e)
		{
			base.OnLeave2(e);
			SetSelected(HostedControl != null && HostedControl.ContainsFocus);
		}
		#endregion

		#region helpers

		private void OnControlEnter(object sender, EventArgs e)
		{
			// When the host does not hold focus, Focus is called instead of raising
			// got-focus.
			if (!ContainsFocus)
			{
				Focus();
				return;
			}
			OnGotFocus2(e);
		}
		private void OnControlLeave(object sender, EventArgs e)
		{
			OnLostFocus(e);
		}
		private void OnControlMouseEnter(object sender, EventArgs e)
		{
			// The view re-evaluates hover as the pointer enters or leaves the hosted control.
			UpdateViewHover();
		}
		private void OnControlMouseLeave(object sender, EventArgs e)
		{
			UpdateViewHover();
		}
		private void OnControlClick(object sender, EventArgs e)
		{
			OnClick2(e);
		}
		private void OnControlDoubleClick(object sender, EventArgs e)
		{
			OnDoubleClick2(e);
		}
		private void OnControlTextChanged(object sender, EventArgs e)
		{
			OnTextChanged(e);
		}
		private void UpdateViewHover()
		{
			XView view = GetControl() as XView;
			if (view != null)
			{
				view.UpdateHover();
			}
		}
		#endregion
	}
}
