namespace Imaging.Framework
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;
	
	// Button element that shows text and/or an image and raises Click when pressed.
	internal class SplitButton : StackLayout, IToolTipProvider
	{
		#region Events

		private event EventHandler _click;

		#endregion Events

		#region Fields

		public string CaptionValue;

		#endregion Fields

		#region Object Model

		// Occurs when the user clicks the button.
		public event EventHandler Click
		{
			add { _click += value; }
			remove { _click -= value; }
		}

		public SplitButton(TextStyle owner, params object[] contents)
		{
			// The button must receive hit tests to get the mouse and key events handled below.
			this.SetHitTestable(true);
			this.SetHost(owner);
			this.Orientation = System.Windows.Forms.Orientation.Horizontal;

			if (contents != null)
				foreach (object content in contents)
				{
					Element item = content as Element;
					// Elements are added as they are; an Image becomes an image item, and any
					// other non-null object becomes text through ToString. Null entries are
					// skipped.
					if (item == null && content is Image) item = new ImageItem((Image)content);
					if (item == null && content != null) item = new TextElement(content.ToString());
					
					if (item != null)
						this.Children.Add(item);
				}
		}

		public SplitButton(TextStyle owner) : this(owner, (object[])null) { }

		public SplitButton(params object[] contents) : this((TextStyle)null, contents) { }

		public SplitButton() : this((TextStyle)null, (object[])null) { }

		// Gets or sets the text displayed in the button.
		public string ItemText
		{
			get { var t = this.FindOrAddTextItem(false); return t == null ? null : t.GetText(); }
			// Setting text creates a text item when none exists.
			set { var t = this.FindOrAddTextItem(true); t.SetText(value); }
		}

		// Gets or sets the image displayed in the button.
		public Image ItemImage
		{
			get { var i = this.FindOrAddImageItem(false); return i == null ? null : i.Image; }
			set { var i = this.FindOrAddImageItem(true); i.Image = value; }
		}

		// Gets the text item of this button.
		public TextElement GetTextItem()
		{
			return this.FindOrAddTextItem(false);
		}

		// Gets the text item of this button, optionally creating a new one.
		public TextElement FindOrAddTextItem(bool create)
		{
			// Only the first text child is used, so extra text children added through the
			// constructor are ignored.
			foreach (Element c in this.Children)
			{
				TextElement match = c as TextElement;
				if (match != null) return match;
			}
			if (create)
			{
				TextElement text = new TextElement();
				this.Children.Add(text);
				return text;
			}
			return null;
		}

		// Gets the image item of this button.
		public ImageItem GetImageItem()
		{
			return this.FindOrAddImageItem(false);
		}

		// Gets the image item of this button, optionally creating a new one.
		public ImageItem FindOrAddImageItem(bool create)
		{
			foreach (Element c in this.Children)
			{
				ImageItem match = c as ImageItem;
				if (match != null) return match;
			}
			if (create)
			{
				ImageItem image = new ImageItem();
				// A new image goes first among the children so it is laid out before the text.
				this.Children.Insert(0, image);
				return image;
			}
			return null;
		}

		// Gets or sets the caption of this button.
		public string Caption
		{
			get { return CaptionValue; }
			set { CaptionValue = value; }
		}

		string IToolTipProvider.ToolTipText { get { return this.Caption; } }

		public void Press()
		{
			this.OnClick();
		}

		public override void OnKeyDown2(KeyEventArgs e)
		{
			// Enter clicks immediately; Space only presses, and the click follows on key up.
			if (e.KeyCode == Keys.Return && !e.Handled)
			{
				this.OnClick();
				e.Handled = true;
			}
			if (e.KeyCode == Keys.Space && !e.Handled)
			{
				this.SetPressed(true);
				e.Handled = true;
			}
			base.OnKeyDown2(e);
		}

		public override void OnKeyUp2(KeyEventArgs e)
		{
			// The click fires only if the button is still pressed, so Escape between the Space
			// down and up cancels it.
			if (e.KeyCode == Keys.Space && !e.Handled && this.IsPressed)
			{
				this.OnClick();
				this.SetPressed(false);
				e.Handled = true;
			}
			if (e.KeyCode == Keys.Escape && !e.Handled)
			{
				this.SetPressed(false);
				e.Handled = true;
			}
			base.OnKeyUp2(e);
		}

		// Called when the mouse button is being released.
		public override void OnMouseUp2(MouseEventArgs e)
		{
			// A left release clicks only while pressed; releasing without a press or with another
			// button does nothing.
			if (this.IsPressed && e.Button == MouseButtons.Left)
			{
				this.OnClick();
				this.SetPressed(false);
			}
		}

		// Called when the button was clicked.
		protected virtual void OnClick()
		{
			if (_click != null)
				_click(this, EventArgs.Empty);
		}

		#endregion
	}
}
