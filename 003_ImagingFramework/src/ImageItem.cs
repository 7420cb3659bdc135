using System.Drawing;

namespace Imaging.Framework
{
	/// <summary>
	/// Element that displays an image; its value is the image, which the style draws and measures.
	/// </summary>
	internal class ImageItem : ValueElement
	{
		private Image _image;

		public ImageItem(Image image)
		{
			this.Image = image;
		}

		public ImageItem() : this(null)
		{
		}

		public Image Image
		{
			get { return _image; }
			set
			{
				if (_image == value)
					return;
				_image = value;
				// As with text, an auto-sized element may change size with its image.
				if (IsAutoSized)
					RequestLayout();
				else if (AreAncestorsEnabled)
					Invalidate2();
			}
		}

		public override object GetValue()
		{
			return _image;
		}
	}
}
