/*
 * Turns an img tag into an image item in the owner block, styled from presentation attributes and
 * tag styles. RequestImage first looks the source up in the enclosing body's attribute table.
 * Failing that, it loads through ContentLoader, either at once or, when delayed loading applies,
 * on a background thread while a placeholder is shown. Every path that finds an image ends in
 * SetImage, which stores the picture and switches the host layout to image only.
 */
namespace Imaging.Framework.Html
{
	using System;

	internal class ImageElement : InlineElement
	{
		private ImageItem imageSource;
		/// <summary>
		/// Placeholder shared by all instances, shown while a background load is pending.
		/// </summary>
		private static System.Drawing.Image loadingImage = ResourceLoader.DecodeImage("iVBORw0KGgoAAAANSUhEUgAAABwAAAAeCAMAAAAIG46tAAAAAXNSR0IArs4c6QAAAARnQU1BAACxjwv8YQUAAAAgY0hSTQAAeiYAAICEAAD6AAAAgOgAAHUwAADqYAAAOpgAABdwnLpRPAAAAwBQTFRFAAAAMwAAZgAAmQAAzAAA/wAAADMAMzMAZjMAmTMAzDMA/zMAAGYAM2YAZmYAmWYAzGYA/2YAAJkAM5kAZpkAmZkAzJkA/5kAAMwAM8wAZswAmcwAzMwA/8wAAP8AM/8AZv8Amf8AzP8A//8AAAAzMwAzZgAzmQAzzAAz/wAzADMzMzMzZjMzmTMzzDMz/zMzAGYzM2YzZmYzmWYzzGYz/2YzAJkzM5kzZpkzmZkzzJkz/5kzAMwzM8wzZswzmcwzzMwz/8wzAP8zM/8zZv8zmf8zzP8z//8zAABmMwBmZgBmmQBmzABm/wBmADNmMzNmZjNmmTNmzDNm/zNmAGZmM2ZmZmZmmWZmzGZm/2ZmAJlmM5lmZplmmZlmzJlm/5lmAMxmM8xmZsxmmcxmzMxm/8xmAP9mM/9mZv9mmf9mzP9m//9mAACZMwCZZgCZmQCZzACZ/wCZADOZMzOZZjOZmTOZzDOZ/zOZAGaZM2aZZmaZmWaZzGaZ/2aZAJmZM5mZZpmZmZmZzJmZ/5mZAMyZM8yZZsyZmcyZzMyZ/8yZAP+ZM/+ZZv+Zmf+ZzP+Z//+ZAADMMwDMZgDMmQDMzADM/wDMADPMMzPMZjPMmTPMzDPM/zPMAGbMM2bMZmbMmWbMzGbM/2bMAJnMM5nMZpnMmZnMzJnM/5nMAMzMM8zMZszMmczMzMzM/8zMAP/MM//MZv/Mmf/MzP/M///MAAD/MwD/ZgD/mQD/zAD//wD/ADP/MzP/ZjP/mTP/zDP//zP/AGb/M2b/Zmb/mWb/zGb//2b/AJn/M5n/Zpn/mZn/zJn//5n/AMz/M8z/Zsz/mcz/zMz//8z/AP//M///Zv//mf//zP//////AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA3jnFswAAAFJJREFUOE9jaMQN1jA0XscJBq8kqocgHoC7FtlHaxjoJ8nKev06CGO3kxUIwK7E6iCwHBk68dsJjVm6BcIaJIDuTwYUgBYI2JLgYEx9yB5EYwMAMKpxfJ5EspMAAAAASUVORK5CYII=");
		/// <summary>
		/// Only these attributes are passed to ApplyPresentationAttributes.
		/// </summary>
		private static string[] presentationAttributes = new string[]
		{
			"border",
			"width",
			"height",
			"hspace",
			"vspace"
		};

		public ImageElement(BlockElement owner, TextStyle style) 
			: base(owner, style)
		{
		}

		public override void ParseInline(HtmlTag context)
		{
			context.OnText("img");
			this.imageSource = new ImageItem();
			// The item is added before styling, so it sits after the inline content already
			// parsed.
			this.owner.Children.Add(this.imageSource);
			TextStyle attr = HtmlHelper.CreateStyle();
			attr = context.ApplyPresentationAttributes(attr, this.owner, ImageElement.presentationAttributes);
			attr = context.ApplyTagStyles(attr, this.owner);
			attr.RightToLeft = context.IsRightToLeft();
			this.imageSource.SetHost(attr);
			// Host StartIndex and EndIndex set width and height; zero or negative leaves that size
			// unset.
			if (this.imageSource.Host.StartIndex > 0)
			{
				this.imageSource.SetWidth(this.imageSource.Host.StartIndex);
			}
			if (this.imageSource.Host.EndIndex > 0)
			{
				this.imageSource.SetHeight(this.imageSource.Host.EndIndex);
			}
			string src;
			// A missing, non-string or empty src skips loading and leaves the item without an
			// image.
			if ((src = (context.GetAttributes()["src"] as string)) != null && src.Length > 0)
			{
				this.RequestImage(context, src);
			}
			context.ReadNextElement();
			context.OnComment("img");
		}

		private void RequestImage(HtmlTag context, string src)
		{
			BodyElement body = this.owner.FindAncestor(typeof(BodyElement)) as BodyElement;
			if (body != null && body.Attributes() != null)
			{
				string name = src.StartsWith("res://") ? src.Substring(6) : src;
				System.Drawing.Image img = body.Attributes()[name] as System.Drawing.Image;
				if (img != null)
				{
					this.SetImage(img);
					return;
				}
			}
			// Without a body the base URL is empty and the load is synchronous.
			string URL = body != null ? body.Src() : string.Empty;
			bool asynightLoad = body != null ? body.LoadImages() : false;
			// Loads at once when the body flag is off or ContentLoader reports the content
			// available; otherwise it falls through to the background path.
			if (!asynightLoad || ContentLoader.IsAvailable(URL, src))
			{
				try
				{
					this.SetImage(ContentLoader.LoadImageFrom(URL, src, asynightLoad));
				}
				catch (System.Exception)
				{
				}
			}
			else
			{
				// Indicator of downloading
				this.imageSource.Image = ImageElement.loadingImage;
				// The loader keeps this element, so SetImage later updates this same image item.
				ImageElement.AsyncImageLoader y = new ImageElement.AsyncImageLoader(this, src, URL);
				y.Start();
			}
		}

		internal void SetImage(System.Drawing.Image image)
		{
			this.imageSource.Image = image;
			this.imageSource.Host.TextImageLayout = BulletStyle.ImageOnly;
		}

		private class AsyncImageLoader
		{
			private ImageElement element;
			private string source;
			private string baseUrl;
			private System.Threading.SynchronizationContext context;

			public AsyncImageLoader(ImageElement element, string source, string baseUrl)
			{
				this.element = element;
				this.source = source;
				this.baseUrl = baseUrl;
			}

			public void Start()
			{
				// Captured on the calling thread before the worker starts, so Run can hand the
				// result back to it.
				this.context = System.Threading.SynchronizationContext.Current;
				System.Threading.Thread t = new System.Threading.Thread(new System.Threading.ThreadStart(this.Run));
				t.Start();
			}

			private void Run()
			{
				try
				{
					System.Drawing.Image image = ContentLoader.LoadImageFrom(this.baseUrl, source, true);
					if (this.context != null)
					{
						// Post runs SetImage on the captured context, such as a UI thread; with no
						// context it runs directly on the worker thread.
						this.context.Post(new System.Threading.SendOrPostCallback(delegate(object state) { element.SetImage(image); }), null);
					}
					else
					{
						element.SetImage(image);
					}
				}
				catch (System.Exception)
				{
				}
			}
		}
	}
}
