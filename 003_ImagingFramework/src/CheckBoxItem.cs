/*
 * A split button that toggles a check state when clicked, on Space, or on a left-button release
 * while pressed. Each state change syncs the pressed look, raises CheckedChanged and invalidates
 * the private CheckGlyph child, which draws the box. CheckGlyph picks a CheckBoxState from the
 * item's visibility, selection, mouse button and Checked value, then asks GetGlyphImage for a
 * bitmap. Bitmaps are drawn once per state, themed or classic depending on visual styles, and kept
 * in static caches shared by every instance.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.VisualStyles;

namespace Imaging.Framework
{
	/// <summary>
	/// Represents a button with a check box glyph.
	/// </summary>
	internal class CheckBoxItem : SplitButton
	{
		private CheckState _checkState;
		private EventHandler _checkedChanged;

		/// <summary>
		/// Indexed by (int)CheckBoxState, whose values run from 1 to 12, so 13 slots cover every
		/// state; filled lazily by the helpers below.
		/// </summary>
		private static Image[] _themedGlyphs = new Image[13];
		private static Image[] _classicGlyphs = new Image[13];

		public event EventHandler CheckedChanged
		{
			add { _checkedChanged = (EventHandler)Delegate.Combine(_checkedChanged, value); }
			remove { _checkedChanged = (EventHandler)Delegate.Remove(_checkedChanged, value); }
		}

		public CheckBoxItem(TextStyle style, params object[] items)
			: base(style, items)
		{
		}
		public CheckBoxItem(TextStyle style)
			: this(style, (object[])null)
		{
		}
		public CheckBoxItem(params object[] items)
			: this((TextStyle)null, items)
		{
		}
		public CheckBoxItem()
			: this((TextStyle)null, (object[])null)
		{
		}

		#region properties

		/// <summary>
		/// Gets or sets whether the check box glyph is shown.
		/// </summary>
		public bool ShowGlyph
		{
			get { return GlyphIndex > -1; }
			set
			{
				// Showing a glyph that is already present leaves it where it is; only a missing
				// glyph is inserted, at position 0.
				if (value != ShowGlyph)
				{
					GlyphIndex = value ? 0 : -1;
				}
			}
		}
		/// <summary>
		/// Gets or sets the position of the glyph among the children, or -1 if there is none.
		/// </summary>
		public int GlyphIndex
		{
			get
			{
				// A linear scan that returns the first CheckGlyph child; any later glyph children
				// are ignored.
				if (HasChildren)
				{
					for (int index = 0; index < Children.Count; index++)
					{
						CheckGlyph glyph = Children[index] as CheckGlyph;
						if (glyph != null)
						{
							return index;
						}
					}
				}
				return -1;
			}
			set
			{
				int index = GlyphIndex;
				if (value != index)
				{
					// The old glyph is removed before the index is clamped. Example: children [A,
					// glyph, B] and value 5 gives [A, B], then an insert at Min(5, 2) = 2, which
					// yields [A, B, glyph].
					if (index > -1)
					{
						Children.RemoveAt(index);
					}
					if (value > -1)
					{
						index = Math.Min(value, Children.Count);
						Children.Insert(index, new CheckGlyph());
					}
				}
			}
		}
		/// <summary>
		/// Gets or sets whether the item is checked.
		/// </summary>
		public bool Checked
		{
			// Indeterminate counts as checked here.
			get { return CheckState != CheckState.Unchecked; }
			set
			{
				// Setting true while Indeterminate is a no-op, because Checked already reads true.
				if (value != Checked)
				{
					CheckState = value ? CheckState.Checked : CheckState.Unchecked;
				}
			}
		}
		/// <summary>
		/// Gets or sets the check state of the item.
		/// </summary>
		public CheckState CheckState
		{
			get { return _checkState; }
			set
			{
				if (value != _checkState)
				{
					_checkState = value;
					// Only the full Checked state shows as pressed; Indeterminate draws unpressed.
					SetPressed(value == CheckState.Checked);
					OnCheckedChanged();
				}
			}
		}
		#endregion

		#region overrides

		/// <summary>
		/// Gets the glyph image for the specified state.
		/// </summary>
		public virtual Image GetGlyphImage(CheckBoxState state)
		{
			if (!Application.RenderWithVisualStyles)
			{
				return GetClassicGlyph(state);
			}
			return GetThemedGlyph(state);
		}
		public override void OnMouseLeave2(EventArgs e)
		{
			// Drops any transient press and restores the look that matches the check state; the
			// base handler is not called.
			SetPressed(Checked);
		}
		public override void OnMouseUp2(MouseEventArgs e)
		{
			// A click counts only if the press is still held when the left button is released.
			if (IsPressed && e.Button == MouseButtons.Left)
			{
				OnClick();
			}
		}
		public override void OnLeave2(EventArgs e)
		{
			SetSelected(false);
		}
		public override void OnKeyUp2(KeyEventArgs e)
		{
			// Each key is handled once; marking Handled keeps a later handler from toggling or
			// deselecting again.
			if (e.KeyCode == Keys.Space && !e.Handled)
			{
				OnClick();
				e.Handled = true;
			}
			if (e.KeyCode == Keys.Escape && !e.Handled)
			{
				SetSelected(false);
				e.Handled = true;
			}
			base.OnKeyUp2(e);
		}
		protected override void OnClick()
		{
			// From Indeterminate, !Checked is false, so a click moves the item to Unchecked rather
			// than Checked.
			bool value = !Checked;
			SetPressed(value);
			Checked = value;
			base.OnClick();
		}
		protected virtual void OnCheckedChanged()
		{
			if (_checkedChanged != null)
			{
				_checkedChanged(this, EventArgs.Empty);
			}
			// The glyph is invalidated after listeners run, so it repaints with any state they
			// changed.
			RefreshGlyph();
		}
		protected override void OnStateChanged(ElementFlags flags)
		{
			base.OnStateChanged(flags);
			RefreshGlyph();
		}
		public override void OnMouseDown2(MouseEventArgs e)
		{
			base.OnMouseDown2(e);
			RefreshGlyph();
		}
		#endregion

		#region helpers

		private void RefreshGlyph()
		{
			int index = GlyphIndex;
			if (index > -1)
			{
				Children[index].Invalidate2();
			}
		}
		private Image GetThemedGlyph(CheckBoxState state)
		{
			Image image = _themedGlyphs[(int)state];
			if (image == null)
			{
				using (Graphics screen = Graphics.FromHwnd(IntPtr.Zero))
				{
					// Every themed state uses the size of the CheckedNormal glyph, measured on a
					// screen Graphics from the null window handle.
					Size size = CheckBoxRenderer.GetGlyphSize(screen, CheckBoxState.CheckedNormal);
					Bitmap bitmap = new Bitmap(size.Width, size.Height);
					using (Graphics g = Graphics.FromImage(bitmap))
					{
						CheckBoxRenderer.DrawCheckBox(g, Point.Empty, state);
					}
					_themedGlyphs[(int)state] = bitmap;
					image = bitmap;
				}
			}
			return image;
		}
		private Image GetClassicGlyph(CheckBoxState state)
		{
			Image image = _classicGlyphs[(int)state];
			if (image == null)
			{
				// Unchecked states keep ButtonState.Normal; mixed states are drawn as Inactive.
				ButtonState buttonState = ButtonState.Normal;
				switch (state)
				{
					case CheckBoxState.CheckedNormal:
					case CheckBoxState.CheckedHot:
					case CheckBoxState.CheckedPressed:
					case CheckBoxState.CheckedDisabled:
						buttonState = ButtonState.Checked;
						break;
					case CheckBoxState.MixedNormal:
					case CheckBoxState.MixedHot:
					case CheckBoxState.MixedPressed:
					case CheckBoxState.MixedDisabled:
						buttonState = ButtonState.Inactive;
						break;
				}
				using (Graphics screen = Graphics.FromHwnd(IntPtr.Zero))
				{
					// The classic glyph has a fixed 13 by 13 size and does not use the screen
					// Graphics.
					Size size = new Size(13, 13);
					Bitmap bitmap = new Bitmap(size.Width, size.Height);
					using (Graphics g = Graphics.FromImage(bitmap))
					{
						ControlPaint.DrawCheckBox(g, 0, 0, size.Width, size.Height, buttonState);
					}
					_classicGlyphs[(int)state] = bitmap;
					image = bitmap;
				}
			}
			return image;
		}
		#endregion

		#region CheckGlyph

		private class CheckGlyph : ValueElement
		{
			public CheckGlyph()
			{
			}

			public override object GetValue()
			{
				// The state starts in the unchecked range: hidden gives disabled, selected gives
				// pressed while the left button is down and hot otherwise. A checked item is then
				// shifted by CheckedNormal minus UncheckedNormal (5 - 1 = 4). For example,
				// UncheckedHot (2) becomes CheckedHot (6). Indeterminate items also land in the
				// checked range, so no mixed state comes from here.
				CheckBoxState state = CheckBoxState.UncheckedNormal;
				CheckBoxItem item = this.Parent as CheckBoxItem;
				if (item != null)
				{
					if (!item.IsShown)
					{
						state = CheckBoxState.UncheckedDisabled;
					}
					else if (item.IsSelected)
					{
						state = (Control.MouseButtons & MouseButtons.Left) != 0
							? CheckBoxState.UncheckedPressed
							: CheckBoxState.UncheckedHot;
					}
					if (item.Checked)
					{
						state += CheckBoxState.CheckedNormal - CheckBoxState.UncheckedNormal;
					}
				}
				return item != null ? item.GetGlyphImage(state) : null;
			}
		}
		#endregion
	}
}
