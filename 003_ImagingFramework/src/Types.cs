using System;
using System.Windows.Forms;

namespace Imaging.Framework
{
	/// <summary>
	/// Placement of content along one axis. Two vocabularies name the same values: the layouts
	/// use Leading/Center2/Trailing, the split container Near/Center/Far. None (0) leaves the
	/// content where the layout put it; Distribute spreads or stretches it; Distribute2 is ignored
	/// by the layouts.
	/// </summary>
	internal enum SpacingMode
	{
		None = 0,
		Leading = 1,
		Near = 1,
		Center2 = 2,
		Center = 2,
		Trailing = 3,
		Far = 3,
		Distribute = 4,
		Distribute2 = 5,
	}

	/// <summary>Where an image sits inside its rectangle (the names of ContentAlignment).</summary>
	internal enum ImageAlignment
	{
		TopLeft,
		TopCenter,
		TopRight,
		MiddleLeft,
		MiddleCenter,
		MiddleRight,
		BottomLeft,
		BottomCenter,
		BottomRight,
	}

	/// <summary>
	/// How an image fills its rectangle. Clip (0) draws it at its own size; ImageOnly, the
	/// layout of inline images, does the same; Default, the background default, tiles as
	/// Windows Forms backgrounds do.
	/// </summary>
	internal enum BulletStyle
	{
		Clip = 0,
		ImageOnly = Clip,
		Hide,
		Stretch,
		Frame,
		FrameHorizontal,
		FrameVertical,
		Tile,
		Default = Tile,
		Scale,
	}

	/// <summary>Marker of the items of an HTML list.</summary>
	internal enum ListType
	{
		None,
		Disc,
		Circle,
		Square,
		Decimal,
		Alphabetic,
		AlphabeticCapital,
		Roman,
		RomanCapital,
	}

	/// <summary>Layout of a control's background image.</summary>
	internal enum BackgroundLayout
	{
		Default,
		None,
		Tile,
		Center,
		Stretch,
		Zoom,
	}

	/// <summary>Text output: GDI (TextRenderer, the default) or GDI+ (DrawString).</summary>
	internal enum TextRenderMode
	{
		Gdi = 0,
		GdiPlus,
		GdiPlusRotated,
	}

	/// <summary>How printed content is fitted to the page.</summary>
	internal enum PrintScaling
	{
		FitWidth,
		Reflow,
		ActualSize,
	}

	/// <summary>Which size of the root element follows the XView's client size.</summary>
	internal enum AutoSizeMode
	{
		None2 = 0,
		Width2,
		Height2,
		Fill2,
	}

	/// <summary>Direction of a gradient fill; None fills with the plain colour.</summary>
	internal enum FillMode
	{
		None = 0,
		Vertical,
		Horizontal,
		ForwardDiagonal,
		BackwardDiagonal,
		Radial,
	}

	/// <summary>An element that shows a tooltip while the mouse is over it.</summary>
	internal interface IToolTipProvider
	{
		string ToolTipText { get; }
	}

	/// <summary>An element that hosts a Windows Forms control, which XView keeps on its bounds.</summary>
	internal interface IHostedControl
	{
		Control GetControl();
		void UpdateBounds();
	}

	internal delegate void LinkClickHandler(object sender, LinkClickEventArgs e);

	/// <summary>Window style constants of the Windows API.</summary>
	internal static class NativeMethods
	{
		public const int WS_CLIPSIBLINGS = 0x04000000;
		public const int WS_CLIPCHILDREN = 0x02000000;
		public const int WS_BORDER = 0x00800000;
		public const int WS_EX_CLIENTEDGE = 0x00000200;
	}
}
