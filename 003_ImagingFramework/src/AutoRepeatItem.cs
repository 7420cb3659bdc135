using System;
using System.Windows.Forms;

namespace Imaging.Framework
{
	/// <summary>
	/// Represents a button that keeps clicking while it is held down.
	/// </summary>
	internal class AutoRepeatItem : SplitButton
	{
		/// <summary>
		/// The timer is created on press and disposed on release, so it is null while idle.
		/// </summary>
		private Timer _timer;
		private int _repeatInterval;
		private int _currentDelay;
		private int _initialDelay;
		private int _pressDelay;
		private DateTime _startTime;

		public AutoRepeatItem(TextStyle style, params object[] items)
			: base(style, items)
		{
			_initialDelay = 500;
			_repeatInterval = 150;
		}
		public AutoRepeatItem(TextStyle style)
			: this(style, (object[])null)
		{
		}
		public AutoRepeatItem(params object[] items)
			: this((TextStyle)null, items)
		{
		}
		public AutoRepeatItem()
			: this((TextStyle)null, (object[])null)
		{
		}

		#region properties

		/// <summary>
		/// Gets or sets the interval between repeated clicks, in milliseconds.
		/// </summary>
		public int RepeatInterval
		{
			get { return _repeatInterval; }
			set
			{
				_repeatInterval = Math.Max(0, value);
				if (_timer != null)
				{
					_timer.Interval = _repeatInterval;
				}
			}
		}
		/// <summary>
		/// Gets or sets the delay before repeating starts after the mouse button is pressed.
		/// </summary>
		public int InitialDelay
		{
			get { return _initialDelay; }
			set { _initialDelay = Math.Max(0, value); }
		}
		/// <summary>
		/// Gets or sets the delay before repeating starts after the item is activated;
		/// zero disables repeating on activation.
		/// </summary>
		public int PressDelay
		{
			get { return _pressDelay; }
			set { _pressDelay = Math.Max(0, value); }
		}
		#endregion

		#region overrides

		public override void OnMouseDown2(MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Left)
			{
				OnClick();
				_currentDelay = _initialDelay;
				_startTime = DateTime.UtcNow;
				// The first click fires at once and repeats start only once the delay has passed.
				StartTimer();
			}
			base.OnMouseDown2(e);
		}
		public override void OnMouseUp2(MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Left)
			{
				StopTimer();
			}
			base.OnMouseUp2(e);
		}
		public override void OnClick2(EventArgs e)
		{
			if (_pressDelay > 0)
			{
				_currentDelay = _pressDelay;
				_startTime = DateTime.UtcNow;
				StartTimer();
			}
			base.OnClick2(e);
		}
		public override void OnDoubleClick2(EventArgs e)
		{
			StopTimer();
			base.OnDoubleClick2(e);
		}
		#endregion

		#region helpers

		private void OnTimerTick(object sender, EventArgs e)
		{
			// Repeating stops when the item is hidden or an ancestor is disabled, so a held button
			// does not click an unusable item.
			if (!IsShown || !AreAncestorsEnabled)
			{
				StopTimer();
				SetPressed(false);
				return;
			}
			// The timer ticks at RepeatInterval from the start, but clicks are held back until
			// _currentDelay has elapsed.
			if (DateTime.UtcNow.Subtract(_startTime).TotalMilliseconds > _currentDelay)
			{
				OnClick();
			}
		}
		private void StartTimer()
		{
			if (_timer == null)
			{
				_timer = new Timer();
				_timer.Tick += new EventHandler(OnTimerTick);
				_timer.Interval = _repeatInterval;
			}
			// Toggling Enabled off then on restarts the tick interval from now.
			_timer.Enabled = false;
			_timer.Enabled = true;
		}
		private void StopTimer()
		{
			// Stopping always clears the pressed look, even when no timer exists.
			SetPressed(false);
			if (_timer != null)
			{
				_timer.Enabled = false;
				_timer.Dispose();
				_timer = null;
			}
		}
		#endregion
	}
}
