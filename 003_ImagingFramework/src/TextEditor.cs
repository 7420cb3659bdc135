using System;
using System.ComponentModel;
using System.Drawing.Printing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Drawing;

namespace Imaging.Framework
{
	/// <summary>
	/// Represents a text box element.
	/// </summary>
	internal class TextEditor : ControlHost
	{
        /// <summary>
        /// EM_SETRECT replaces the edit control's formatting rectangle. Multiline edit controls
        /// draw their text inside it, so shifting it moves the text without moving or resizing the
        /// box.
        /// </summary>
        private const int EM_CHARFROMPOS = 0xD7;
        private const int EM_LINEFROMCHAR = 0xC9;
        private const int EM_GETLINECOUNT = 0xBA;
        private const int EM_GETRECT = 0xB2;
        private const int EM_SETRECT = 0xB3;

        [DllImport("user32.dll")]
        static extern int SendMessage(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam);

        [DllImport("user32.dll")]
        static extern int SendMessage(IntPtr hWnd, int msg, IntPtr wParam, ref Rectangle lParam);


		/// <summary>
		/// Initializes a new instance of the <see cref="TextEditor"/> class.
		/// </summary>
		/// <param name="style">The style.</param>
		/// <param name="text">The text.</param>
		public TextEditor(TextStyle style, string text)
			: base(style)
		{
			// add text box view
            HostedControl = CreateEditor();
            Control.Visible = false;
            Control.AutoSize = false;
            Control.BorderStyle = BorderStyle.None;
            Control.Margin = Padding.Empty;
            Control.Multiline = true;
            Control.AcceptsReturn = true;
            SetText(text);
		}
		/// <summary>
		/// Initializes a new instance of the <see cref="TextEditor"/> class.
		/// </summary>
		/// <param name="text">The text.</param>
		public TextEditor(string text)
			: this(null, text)
		{
		}
		/// <summary>
		/// Initializes a new instance of the <see cref="TextEditor"/> class.
		/// </summary>
		/// <param name="style">The style.</param>
		public TextEditor(TextStyle style)
			: this(style, string.Empty)
		{
		}
		/// <summary>
		/// Initializes a new instance of the <see cref="TextEditor"/> class.
		/// </summary>
		public TextEditor()
			: this(null, string.Empty)
		{
		}
		/// <summary>
		/// Gets the text for this element.
		/// </summary>
		/// <returns>The contents of the text box.</returns>
		public string GetText()
		{
			// Control is null when the hosted control is not a TextBox. In that case the text
			// reads as empty and SetText does nothing.
			if (Control == null) return string.Empty;
			return Control.Text;
		}
		/// <summary>
		/// Sets the text for this element.
		/// </summary>
		/// <param name="value">The contents of the text box.</param>
		public void SetText(string value)
		{
			if (Control != null)
			Control.Text = value;
		}
		/// <summary>
		/// Gets the control which represents this element.
		/// </summary>
		/// <value>The control.</value>
		public TextBox Control
		{
			get
			{
				// The as-cast yields null rather than throwing when HostedControl holds another
				// control type.
				return HostedControl as TextBox;
			}
		}
		/// <summary>
		/// Implements drawing on a <b>Graphics</b> object given (device context).
		/// This is a low-level method that is not typically called by the user.
		/// </summary>
		/// <param name="g"><see cref="System.Drawing.Graphics"/> object to draw the screen with.</param>
		public override void OnPaint2(Graphics g)
		{
			if (IsArranged)
			{
				// resize to text's size if needed
				if (IsAutoSized)
				{
	                int maxLength = Control.MaxLength;
	                // A MaxLength outside 1..50 falls back to the current text length plus 2, with
	                // a minimum of 8. For example, a 20-character text gives 22.
	                if (maxLength <= 0 || maxLength > 50) maxLength = Math.Max(8, Control.Text.Length + 2);
	                TextStyle style = Container;

	                Rectangle rc = Rectangle.Empty;
					// Measures a run of '0' characters two longer than maxLength as a width
					// sample. For example, maxLength 8 measures ten zeros. rc is still empty here,
					// so the width passed is either -1 or 0.
					rc.Size = style.MeasureContent(this, g, new string('0', (maxLength + 2)), (IsAutoWidth ? -1 : rc.Width));
	                rc = style.GetOuterBounds(rc);
	                ApplyAutoSize(rc.Size);
				}
				// Arranged after the auto size is applied, so the layout uses the new size. The
				// control state and bounds below are refreshed even when the element is not
				// arranged.
				Arrange(false);
			}

			ApplyControlState();
			UpdateBounds();
		}
		/// <summary>
		/// Applies the style settings to the hosted text box.
		/// </summary>
		public override void ApplyControlState()
		{
			if (Control != null)
			{
				base.ApplyControlState();
				ApplyTextOptions();
			}
		}
		/// <summary>
		/// Creates a new text box used to represents this element.
		/// </summary>
		/// <returns></returns>
		protected virtual TextBox CreateEditor()
		{
			// Overridable. Key forwarding to this editor happens in EditorTextBox, so a
			// replacement box that does not derive from it will not call OnKeyDown2, OnKeyPress2
			// or OnKeyUp2.
			return new EditorTextBox();
		}
		/// <summary>
		/// You may override this function in derived classes to change control behaviors.
		/// </summary>
		protected virtual void ApplyTextOptions()
		{
			if (Control != null)
			{
				//
				// common properties
				//
				// horz align
				AlignContent();
				// multiline, word wrap
				Control.WordWrap = Container.WordWrap;
				// Multiline and AcceptsReturn follow WordWrap. This overrides the true values set
				// in the constructor every time the control state is applied.
				Control.Multiline = Container.WordWrap;
				Control.AcceptsReturn = Container.WordWrap;
			}
		}
        /// <summary>
        /// Realigns the text when the number of lines has changed.
        /// </summary>
        /// <param name="e"></param>
        public override void OnTextChanged(EventArgs e)
        {
            // A value of -1 turns the line-count check off. Otherwise typing that adds or removes
            // a line recomputes the vertical offset, because the estimated text height has
            // changed.
            if (_prevLineCount > -1 && _prevLineCount != GetLineCount())
            {
                AlignContent();
            }
            base.OnTextChanged(e);
        }

		/// <summary>
		/// Aligns text horizontally and vertically.
		/// </summary>
        protected void AlignContent()
        {
            // horz align
            SpacingMode align = Container.HorizontalAlignment;
            switch (align)
			{
                case SpacingMode.Center2:
                    Control.TextAlign = HorizontalAlignment.Center;
                    break;
                case SpacingMode.Trailing:
                    Control.TextAlign = HorizontalAlignment.Right;
                    break;
                default:
					Control.TextAlign = HorizontalAlignment.Left;
					break;
			}
            // vert align
            SpacingMode vAlign = Container.VerticalAlignment;
            if (vAlign == SpacingMode.Center2 || vAlign == SpacingMode.Trailing)
            {
                // Stored so OnTextChanged realigns only when the number of lines differs from the
                // count this alignment used.
                _prevLineCount = GetLineCount();
                Rectangle rc = Control.ClientRectangle;
                // Text height is estimated as lines times font height plus 2 pixels. For example,
                // 3 lines of a 15-pixel font in a 60-pixel client area give 47, so the offset is
                // 13. Trailing shifts by 13; Center2 shifts by 6, because integer division rounds
                // down.
                int textHeight = _prevLineCount * Control.Font.Height + 2;
                // Clamped at zero, so text taller than the box stays at the top instead of moving
                // above it.
                int baseOffset = Math.Max(0,rc.Height - textHeight);

                switch (vAlign)
                {
                    case SpacingMode.Trailing:
                        rc.Offset(0, baseOffset);
                        break;
                    case SpacingMode.Center2:
                        rc.Offset(0, baseOffset / 2);
                        break;
                    default:
                        _prevLineCount = -1;
                        break;
                }
                // The offset rectangle becomes the new formatting rectangle. Text then starts
                // lower while the control keeps its size, which gives vertical centering or bottom
                // alignment.
                SendMessage(this.HostedControl.Handle, EM_SETRECT, IntPtr.Zero, ref rc);
            }
		}

        int _prevLineCount;

		/// <summary>
		/// Gets number of lines in this element.
		/// </summary>
        protected int GetLineCount()
		{
			return SendMessage(this.HostedControl.Handle, EM_GETLINECOUNT, IntPtr.Zero, IntPtr.Zero);
		}

	    /// <summary>
	    /// Extends the System.Windows.Forms.TextBox.
	    /// </summary>
	    internal class EditorTextBox : TextBox
	    {
	        /// <summary>
	        /// Determines whether the specified key is a regular input key or a special key
	        /// that requires preprocessing.
	        /// </summary>
	        /// <param name="keyData"></param>
	        /// <returns></returns>
	        protected override bool IsInputKey(Keys keyData)
	        {
	            // Handle special keys required by the view.
	            XView view = this.Parent as XView;
	            // Keys get special handling only when the parent is an XView that handles element
	            // focus. Otherwise the standard TextBox rules apply.
	            if (view != null && view.HandleElementFocus)
	            {
	                switch (keyData)
	                {
	                    // tab navigation if accepts tab.
	                    case Keys.Tab:
	                    case Keys.Tab | Keys.Shift:
	                        if (!this.AcceptsTab)
	                        {
	                            // Tab and Shift+Tab are left to the view only when the box does
	                            // not consume tabs itself.
	                            return view.IsInputKey(this, keyData);
	                        }
	                        break;
	                    // new line if accepts return.
	                    case Keys.Enter:
	                        if (!this.AcceptsReturn)
	                        {
	                            return view.IsInputKey(this, keyData);
	                        }
	                        break;
	                    // accept ctrl+enter in multiline mode:
	                    case Keys.Enter | Keys.Control:
	                        if (this.Multiline)
	                        {
	                            // Ctrl+Enter is always claimed as input in multiline mode, so the
	                            // box receives it rather than the form.
	                            return true;
	                        }
	                        break;
	                    // Ensure that Escape gets handled by the view.
	                    case Keys.Escape:
	                        // Escape is always decided by the view, whatever the box's own
	                        // settings.
	                        return view.IsInputKey(this, keyData);
	                }
	            }
	            return base.IsInputKey(keyData);
	        }
	        /// <summary>
	        /// Raises the KeyDown event.
	        /// </summary>
	        /// <param name="e"></param>
	        protected override void OnKeyDown(KeyEventArgs e)
	        {
	            // Tag is expected to hold the owning TextEditor. Key events reach the editor
	            // before the base class raises them, so the editor handles keys first.
	            TextEditor editor = this.Tag as TextEditor;
	            if (editor != null)
	            {
	                editor.OnKeyDown2(e);
	            }
	            if (e.KeyData == Keys.Tab || e.KeyData == (Keys.Tab | Keys.Shift))
	            {
	                if (!this.AcceptsTab)
	                {
	                    // Stops a Tab character from being typed when the box does not accept
	                    // tabs.
	                    e.SuppressKeyPress = true;
	                }
	            }
	            base.OnKeyDown(e);
	        }
	        /// <summary>
	        /// Raises the KeyPress event.
	        /// </summary>
	        /// <param name="e"></param>
	        protected override void OnKeyPress(KeyPressEventArgs e)
	        {
	            TextEditor editor = this.Tag as TextEditor;
	            if (editor != null)
	            {
	                editor.OnKeyPress2(e);
	            }
	            base.OnKeyPress(e);
	        }

	        /// <summary>
	        /// Raises the KeyUp event.
	        /// </summary>
	        /// <param name="e"></param>
	        protected override void OnKeyUp(KeyEventArgs e)
	        {
	            TextEditor editor = this.Tag as TextEditor;
	            if (editor != null)
	            {
	                editor.OnKeyUp2(e);
	            }
	            base.OnKeyUp(e);
	        }
	    }
	}
}
