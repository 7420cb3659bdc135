using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

namespace Imaging.Framework
{
	/// <summary>
	/// Represents the style of a text.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	internal class TextStyle
	{
		#region predefined styles

		private static TextStyle _rootStyle;
		private static TextStyle _defaultStyle;

		static TextStyle()
		{
			_rootStyle = new TextStyle();
			_rootStyle.Font = new Font("Tahoma", 8f);
			_rootStyle.ForegroundBrush = SystemBrushes.WindowText;
			_rootStyle.Locked = true;

			_defaultStyle = _rootStyle.Clone();
			_defaultStyle.RightToLeft = true;
			_defaultStyle.Locked = true;
		}

		/// <summary>
		/// Gets the root style at the end of every style lookup.
		/// </summary>
		public static TextStyle RootStyle
		{
			get { return _rootStyle; }
		}

		/// <summary>
		/// Gets the default style.
		/// </summary>
		public static TextStyle DefaultStyle
		{
			get { return _defaultStyle; }
		}

		#endregion predefined styles

		#region object model

		internal const int ShadowLayers = 4;

		private string _name;
		private bool _locked;
		private Brush _foreBrush;
		private Brush _backBrush;
		private Thickness _margin;
		private Thickness _border;
		private Thickness _padding;
		private Font _font;
		private int _fontHeight;
		private bool _usePadding;
		private bool _rtl;
		private SpacingMode _halign;
		private SpacingMode _valign;
		private ImageAlignment _textImageAlign;
		private BulletStyle _textImageLayout;
		private string _formatString;
		private Image _image;
		private ImageAlignment _imageAlign;
		private BulletStyle _imageLayout;
		private Size _size;
		private int _maxLength;
		private bool _shadow;
		private int _startIndex = -1;
		private int _endIndex = -1;
		private Cursor _cursor;
		private StringFormat _sf;
		private TextFormatFlags _textFormatFlags;
		private Corners _cornerShape;
		private SideColors _decorator;
		private TextRenderMode _renderMode;
		private int _opacity;
		private GradientFill _fill = new GradientFill();
		private TextStyle _hoverStyle;
		private TextStyle _pressedStyle;
		private TextStyle _disabledStyle;
		private TextStyle _selectedStyle;

		/// <summary>
		/// Occurs when a property of the style changes.
		/// </summary>
		public event EventHandler Changed;

		/// <summary>
		/// Initializes a new instance of the TextStyle class.
		/// </summary>
		/// <param name="name">Style name.</param>
		public TextStyle(string name)
		{
			_name = name;
			_sf = new StringFormat(StringFormat.GenericTypographic);
			// The StringFormat starts from the typographic format with clipping and partial lines
			// enabled, and trailing spaces are measured.
			_sf.FormatFlags &= ~(StringFormatFlags.LineLimit | StringFormatFlags.NoClip);
			_sf.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces;
			BackgroundBrush = Brushes.Black;
			ImageLayout = BulletStyle.Frame;
			StartIndex = EndIndex = -1;
			Clipping = true;

			Margin = Border = Padding = Thickness.Empty;

			CornerShape = Corners.Empty;

			_decorator = new SideColors(this);

			_textFormatFlags = _TextFormatFlags(_sf, _usePadding);
		}

		/// <summary>
		/// Initializes a new instance of the TextStyle class.
		/// </summary>
		public TextStyle()
			: this(string.Empty)
		{
		}

		/// <summary>
		/// Gets/sets the name for the style.
		/// </summary>
		public string Text
		{
			get
			{
				return _name;
			}
			set
			{
				_name = value;
			}
		}


		/// <summary>
		/// Gets/sets whether prevent any changes of the style. 
		/// </summary>
		public bool Locked
		{
			get
			{
				return _locked;
			}
			set
			{
				_locked = value;

				if (HoverStyle != null) HoverStyle.Locked = value;
				if (PressedStyle != null) PressedStyle.Locked = value;
				if (SelectedStyle != null) SelectedStyle.Locked = value;
				if (DisabledStyle != null) DisabledStyle.Locked = value;
			}
		}


		/// <summary>
		/// Gets or sets the System.Drawing.Font for the text in the control.
		/// </summary>
		public Font Font
		{
			get
			{
				return _font;
			}
			set
			{
				if (_font != value)
				{
					_font = value;

					// Cached as font height times cell descent over em height, rounded. Example:
					// height 13 with descent 434 of em 2048 gives 3. Null gives 0.
					_fontHeight = 0;
					if (value != null)
					{
						FontStyle style = value.Style;
						FontFamily ff = value.FontFamily;
						float ratio = (float)ff.GetCellDescent(style) / ff.GetEmHeight(style);
						_fontHeight = (int)(value.Height * ratio + 0.5f);
					}

					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the brush of the fill.
		/// </summary>
		public Brush FillBrush
		{
			get
			{
				return _fill.Brush;
			}
			set
			{
				if (_fill.Brush != value)
				{
					_fill.Brush = value;
					NotifyChanged();
				}
			}
		}

   
		/// <summary>
		/// Gets or sets the image to display within the control.
		/// </summary>
		public Image Image
		{
			get
			{
				return _image;
			}
			set
			{
				if (_image != value)
				{
					_image = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the alignment of a control's image.
		/// </summary>
		public ImageAlignment ImageAlignment
		{
			get
			{
				return _imageAlign;
			}
			set
			{
				if (_imageAlign != value)
				{
					_imageAlign = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the layout of a control's image.
		/// </summary>
		public BulletStyle ImageLayout
		{
			get
			{
				return _imageLayout;
			}
			set
			{
				if (_imageLayout != value)
				{
					_imageLayout = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the foreground System.Drawing.Brush for the text in the control.
		/// </summary>
		public Brush ForegroundBrush
		{
			get
			{
				return _foreBrush;
			}
			set
			{
				if (_foreBrush != value)
				{
					_foreBrush = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the brush used to fill the border of the control.
		/// </summary>
		public Brush BackgroundBrush
		{
			get
			{
				return _backBrush;
			}
			set
			{
				if (_backBrush != value)
				{
					_backBrush = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the inner decoration of the control.
		/// </summary>
		public Thickness Padding  // (margin -> border -> padding)
		{
			get
			{
				return _padding;
			}
			set
			{
				if (_padding != value)
				{
					_padding = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets the padding, mirrored for right-to-left layout.
		/// </summary>
		internal Thickness TransformedPadding
		{
			get
			{
				Thickness r = _padding;

				if (_rtl)
				{
					r.SwapLeftRight();
				}

				return r;
			}
		}


		/// <summary>
		/// Gets or sets the border of the control.
		/// </summary>
		public Thickness Border  // (margin -> border -> padding)
		{
			get
			{
				return _border;
			}
			set
			{
				if (_border != value)
				{
					_border = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets a background System.Drawing.Color
		/// </summary>
		public Color BackgroundColor
		{
			get
			{
				return ToColor(BackgroundBrush);
			}
			set
			{
				BackgroundBrush = ToBrush(value);
			}
		}


		/// <summary>
		/// Gets or sets the side colors drawn on the border.
		/// </summary>
		public SideColors Decorator
		{
			get
			{
				return _decorator;
			}
			set
			{
				_decorator = value;

				if (_decorator != null)
				{
					_decorator.Owner = this;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the rounding of the corners.
		/// </summary>
		public Corners CornerShape
		{
			get
			{
				return _cornerShape;
			}
			set
			{
				if (_cornerShape != value)
				{
					_cornerShape = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the outer margin of the control.
		/// </summary>
		public Thickness Margin  // (margin -> border -> padding)
		{
			get
			{
				return _margin;
			}
			set
			{
				if (_margin != value)
				{
					_margin = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets the margin, mirrored for right-to-left layout.
		/// </summary>
		internal Thickness TransformedMargin
		{
			get
			{
				Thickness r = _margin;

				if (_rtl)
				{
					r.SwapLeftRight();
				}

				return r;
			}
		}


		/// <summary>
		/// Gets/sets whether text is clipped.
		/// </summary>
		public bool Clipping
		{
			get { return (_sf.FormatFlags & StringFormatFlags.NoClip) == 0; }
			set
			{
				if (Clipping != value)
				{
					_sf.FormatFlags = value ? _sf.FormatFlags & ~StringFormatFlags.NoClip : _sf.FormatFlags | StringFormatFlags.NoClip;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets/sets whether the text is measured and drawn with padding.
		/// </summary>
		public bool UsePadding
		{
			get
			{
				return _usePadding;
			}
			set
			{
				if (_usePadding != value)
				{
					_usePadding = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets a value indicating whether the text is aligned for right-to-left 
		/// (RTL) languages.
		/// </summary>
		public bool RightToLeft
		{
			get
			{
				return _rtl;
			}
			set
			{
				if (_rtl != value)
				{
					_rtl = value;

					if (_hoverStyle != null) _hoverStyle.RightToLeft = value;
					if (_pressedStyle != null) _pressedStyle.RightToLeft = value;
					if (_disabledStyle != null) _disabledStyle.RightToLeft = value;
					if (_selectedStyle != null) _selectedStyle.RightToLeft = value;
					
					if (value)
					{
						_sf.FormatFlags |= StringFormatFlags.DirectionRightToLeft;
					}
					else
					{
						_sf.FormatFlags &= ~StringFormatFlags.DirectionRightToLeft;
					}

					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the horizontal alignment of a text in a control.
		/// </summary>
		public SpacingMode HorizontalAlignment
		{
			get
			{
				return _halign;
			}
			set
			{
				if (_halign != value)
				{
					_halign = value;

					// Center2 and Distribute map to centered text, and Trailing maps to far. Every
					// other value maps to near.
					switch (value)
					{
						case SpacingMode.Trailing:
							_sf.Alignment = StringAlignment.Far;
							break;

						case SpacingMode.Center2:
						case SpacingMode.Distribute:
							_sf.Alignment = StringAlignment.Center;
							break;

						default:
							_sf.Alignment = StringAlignment.Near;
							break;
					}

					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets a vertical alignment for text.
		/// </summary>
		public SpacingMode VerticalAlignment
		{
			get { return _valign; }
			set
			{
				if (_valign != value)
				{
					_valign = value;

					switch (value)
					{
						case SpacingMode.Trailing:
							_sf.LineAlignment = StringAlignment.Far;
							break;

						case SpacingMode.Center2:
						case SpacingMode.Distribute:
							_sf.LineAlignment = StringAlignment.Center;
							break;

						default:
							_sf.LineAlignment = StringAlignment.Near;
							break;
					}

					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the alignment of an image shown as content.
		/// </summary>
		public ImageAlignment TextImageAlignment
		{
			get
			{
				return _textImageAlign;
			}
			set
			{
				if (_textImageAlign != value)
				{
					_textImageAlign = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the layout of an image shown as content.
		/// </summary>
		public BulletStyle TextImageLayout
		{
			get
			{
				return _textImageLayout;
			}
			set
			{
				if (_textImageLayout != value)
				{
					_textImageLayout = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets/sets whether text is wrapped.
		/// </summary>
		public bool WordWrap
		{
			get { return (_sf.FormatFlags & StringFormatFlags.NoWrap) == 0; }
			set
			{
				if (WordWrap != value)
				{
					_sf.FormatFlags = value ? _sf.FormatFlags & ~StringFormatFlags.NoWrap : _sf.FormatFlags | StringFormatFlags.NoWrap;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets/sets the text trimming.
		/// </summary>
		public StringTrimming Trimming
		{
			get { return _sf.Trimming; }
			set
			{
				if (_sf.Trimming != value)
				{
					_sf.Trimming = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the format string for formattable values.
		/// </summary>
		public string FormatString
		{
			get
			{
				if (_formatString == null)
				{
					return string.Empty;
				}

				return _formatString;
			}
			set
			{
				if (_formatString != value)
				{
					_formatString = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the maximum length.
		/// </summary>
		public int MaxLength
		{
			get
			{
				return _maxLength;
			}
			set
			{
				if (_maxLength != value)
				{
					_maxLength = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the fixed size.
		/// </summary>
		public Size FixedSize
		{
			get
			{
				return _size;
			}
			set
			{
				if (_size != value)
				{
					_size = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the start index.
		/// </summary>
		public int StartIndex
		{
			get
			{
				return _startIndex;
			}
			set
			{
				if (_startIndex != value)
				{
					_startIndex = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the end index.
		/// </summary>
		public int EndIndex
		{
			get
			{
				return _endIndex;
			}
			set
			{
				if (_endIndex != value)
				{
					_endIndex = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the cursor that is displayed when the mouse pointer is over the control.
		/// </summary>
		public Cursor Cursor
		{
			get
			{
				return _cursor;
			}
			set
			{
				if (_cursor != value)
				{
					_cursor = value;
					NotifyChanged();
				}
			}
		}


		public HotkeyPrefix HotkeyPrefix
		{
			get { return _sf.HotkeyPrefix; }
			set
			{
				_sf.HotkeyPrefix = value;
				NotifyChanged();
			}
		}


		/// <summary>
		/// Gets or sets how the text is rendered.
		/// </summary>
		public TextRenderMode RenderMode
		{
			get
			{
				return _renderMode;
			}
			set
			{
				if (value != _renderMode)
				{
					_renderMode = value;

					// Right-to-left direction follows the RightToLeft setting in every mode; only the
					// rotated GDI+ mode sets vertical direction.
					StringFormatFlags flags = StringFormatFlags.DirectionRightToLeft | StringFormatFlags.DirectionVertical;
					_sf.FormatFlags = _sf.FormatFlags & ~flags;
					if (_rtl)
						_sf.FormatFlags |= StringFormatFlags.DirectionRightToLeft;
					if (value == TextRenderMode.GdiPlusRotated)
						_sf.FormatFlags |= StringFormatFlags.DirectionVertical;

					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the style used while the mouse is over the control.
		/// </summary>
		public TextStyle HoverStyle
		{
			get
			{
				return _hoverStyle;
			}
			set
			{
				if (_hoverStyle != value)
				{
					_hoverStyle = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the style used while the control is pressed.
		/// </summary>
		public TextStyle PressedStyle
		{
			get
			{
				return _pressedStyle;
			}
			set
			{
				if (_pressedStyle != value)
				{
					_pressedStyle = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the style used while the control is disabled.
		/// </summary>
		public TextStyle DisabledStyle
		{
			get
			{
				return _disabledStyle;
			}
			set
			{
				if (_disabledStyle != value)
				{
					_disabledStyle = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the style used while the control is selected.
		/// </summary>
		public TextStyle SelectedStyle
		{
			get
			{
				return _selectedStyle;
			}
			set
			{
				if (_selectedStyle != value)
				{
					_selectedStyle = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets/sets whether a shadow is drawn.
		/// </summary>
		public bool HasShadow
		{
			get
			{
				return _shadow;
			}
			set
			{
				if (_shadow != value)
				{
					_shadow = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the opacity.
		/// </summary>
		public int Opacity
		{
			get
			{
				return _opacity;
			}
			set
			{
				if (value != _opacity)
				{
					_opacity = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the foreground color.
		/// </summary>
		public Color ForegroundColor
		{
			get
			{
				return ToColor(ForegroundBrush);
			}
			set
			{
				ForegroundBrush = ToBrush(value);
			}
		}


		/// <summary>
		/// Gets or sets the first color of the fill.
		/// </summary>
		public Color FillColor
		{
			get
			{
				return _fill.StartColor;
			}
			set
			{
				if (_fill.StartColor != value)
				{
					_fill.StartColor = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the fill mode.
		/// </summary>
		public FillMode FillMode
		{
			get
			{
				return _fill.FillStyle;
			}
			set
			{
				if (_fill.FillStyle != value)
				{
					_fill.FillStyle = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the blend of the fill.
		/// </summary>
		public Blend FillBlend
		{
			get
			{
				return _fill.Blend;
			}
			set
			{
				if (_fill.Blend != value)
				{
					_fill.Blend = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the color blend of the fill.
		/// </summary>
		public ColorBlend FillColorBlend
		{
			get
			{
				return _fill.InterpolationColors;
			}
			set
			{
				if (_fill.InterpolationColors != value)
				{
					_fill.InterpolationColors = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the origin of the fill.
		/// </summary>
		public Point FillOrigin
		{
			get
			{
				return _fill.CenterPoint;
			}
			set
			{
				if (_fill.CenterPoint != value)
				{
					_fill.CenterPoint = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the second color of the fill.
		/// </summary>
		public Color FillSecondaryColor
		{
			get
			{
				return _fill.EndColor;
			}
			set
			{
				if (_fill.EndColor != value)
				{
					_fill.EndColor = value;
					NotifyChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets whether gamma correction is applied to the fill.
		/// </summary>
		public bool FillEnabled
		{
			get
			{
				return _fill.GammaCorrection;
			}
			set
			{
				if (_fill.GammaCorrection != value)
				{
					_fill.GammaCorrection = value;
					NotifyChanged();
				}
			}
		}

		#endregion object model


		/// <summary>
		/// Applies padding, border and margin to a rectangle.
		/// </summary>
		public Rectangle GetOuterBounds(Rectangle r)
		{
			if (!_rtl)
			{
				r = _padding.Inflate(r);
				r = _border.Inflate(r);
				r = _margin.Inflate(r);
			}
			else
			{
				Thickness t = _padding;
				t.SwapLeftRight();
				r = t.Inflate(r);
				t = _border;
				t.SwapLeftRight();
				r = t.Inflate(r);
				t = _margin;
				t.SwapLeftRight();
				r = t.Inflate(r);
			}

			return r;
		}


		/// <summary>
		/// Removes padding, border and margin from a rectangle.
		/// </summary>
		public Rectangle GetInnerBounds(Rectangle r)
		{
			if (!_rtl)
			{
				r = _padding.Deflate(r);
				r = _border.Deflate(r);
				r = _margin.Deflate(r);
			}
			else
			{
				Thickness t = _padding;
				t.SwapLeftRight();
				r = t.Deflate(r);
				t = _border;
				t.SwapLeftRight();
				r = t.Deflate(r);
				t = _margin;
				t.SwapLeftRight();
				r = t.Deflate(r);
			}

			return r;
		}


		/// <summary>
		/// Clones the style object.
		/// </summary>
		/// <returns></returns>
		public TextStyle Clone()
		{
			TextStyle newStyle = (TextStyle)MemberwiseClone();

			newStyle._fill = _fill.Clone();
			newStyle._sf = new StringFormat(_sf);
			newStyle._decorator = _decorator.Clone();

			// Unlocking must come before the state styles are replaced, because their setters call
			// NotifyChanged, which throws on a locked style.
			newStyle.Locked = false;

			if (newStyle.HoverStyle != null)
			{
				newStyle.HoverStyle = newStyle.HoverStyle.Clone();
			}

			if (newStyle.PressedStyle != null)
			{
				newStyle.PressedStyle = newStyle.PressedStyle.Clone();
			}

			if (newStyle.DisabledStyle != null)
			{
				newStyle.DisabledStyle = newStyle.DisabledStyle.Clone();
			}

			if (newStyle.SelectedStyle != null)
			{
				newStyle.SelectedStyle = newStyle.SelectedStyle.Clone();
			}

			return newStyle;
		}


		/// <summary>
		/// Copies all properties from another style.
		/// </summary>
		/// <param name="source"></param>
		public void CopyFrom(TextStyle source)
		{
			Assign(source, false);
		}


		/// <summary>
		/// Copies the properties that differ from their default values from another style.
		/// </summary>
		/// <param name="source"></param>
		public void CopyNonDefaultFrom(TextStyle source)
		{
			Assign(source, true);
		}


		protected virtual void OnChanged(EventArgs e)
		{
			EventHandler handler = Changed;

			if (handler != null)
			{
				handler(this, e);
			}
		}


		/// <summary>
		/// Paints the style and the value into a rectangle.
		/// </summary>
		internal void Paint(Graphics g, Element element, object value, Rectangle r)
		{
			// Layout runs outside in: margin, then shadow and border frame, then fill and image
			// inside the border, then padding around the content. Each band is mirrored left-right
			// for right-to-left.
			Thickness margin = _margin;

			if (_rtl)
			{
				margin.SwapLeftRight();
			}

			r = margin.Deflate(r);

			if (_shadow)
			{
				using (GraphicsPath gp3 = CreateOutlinePath(r))
				{
					// Four offset copies of the outline, one to four pixels down-right, with alpha
					// 110, 80, 50, 20. The outline itself is excluded so the shadow shows only
					// outside the shape.
					for (int r2 = 1; r2 <= 4; r2++)
					{
						Rectangle r1 = r;
						r1.Offset(r2, r2);

						using (GraphicsPath gp2 = CreateOutlinePath(r1))
						using (Region shadowReg = new Region(gp2))
						using (Brush shadowBrush = new SolidBrush(Color.FromArgb(140 - 30 * r2, Color.Black)))
						{
							shadowReg.Exclude(gp3);
							g.FillRegion(shadowBrush, shadowReg);
						}
					}
				}
			}
			
			// The background brush paints only the border frame, so with an empty border it is
			// never used.
			if (!_border.IsEmpty)
			{
				if (_backBrush != null)
				{
					using (GraphicsPath gp = GetBorderFramePath(r))
					{
						g.FillPath(_backBrush, gp);
					}
				}

				Thickness border = _border;

				if (_rtl)
				{
					border.SwapLeftRight();
				}

				if (!_decorator.IsEmpty)
				{
					_decorator.Draw(g, r, _cornerShape, border);
				}

				r = border.Deflate(r);
			}

			// Borders or padding wider than the rectangle leave a zero or negative size, and then
			// nothing more is drawn.
			if (r.Width > 0 && r.Height > 0)
			{
				Brush fillBrush = _fill.GetBrush(r);

				if (fillBrush != null)
				{
					using (GraphicsPath gp = GetBorderPath(r))
					{
						g.FillPath(fillBrush, gp);
					}
				}
				
				if (_image != null)
				{
					if (_cornerShape.IsEmpty)
					{
						DrawImage(g, _image, r, _imageLayout, _imageAlign, _rtl);
					}
					else
					{
						// The image is clipped to the rounded path, and the caller's clip is put
						// back afterwards.
						Region region = g.Clip;

						using (GraphicsPath gp = GetBorderPath(r))
						using (Region reg = new Region(gp))
						{
							g.IntersectClip(reg);
							DrawImage(g, _image, r, _imageLayout, _imageAlign, _rtl);
							g.Clip = region;
						}
					}
				}

				Thickness padding = _padding;

				if (_rtl)
				{
					padding.SwapLeftRight();
				}

				r = padding.Deflate(r);

				if (r.Width > 0 && r.Height > 0 && value != null)
				{
					DrawContent(g, element, value, r);
				}
			}
		}


		internal static void DrawImage(Graphics g, Image image, Rectangle r, BulletStyle layout, ImageAlignment alignment, bool rightToLeft)
		{
			if (layout == BulletStyle.Hide)
			{
				return;
			}

			float hRatio = 1.0f;
			float vRatio = 1.0f;

			bool imageDisposable = false;

			// Right-to-left mirrors a copy of the image, so the caller's image is not modified.
			// The copy is disposed at the end.
			if (rightToLeft)
			{
				image = new Bitmap(image);
				image.RotateFlip(RotateFlipType.RotateNoneFlipX);
				imageDisposable = true;
			}

			switch (layout)
			{
				case BulletStyle.Stretch:
					g.DrawImage(image, r);
					break;

				case BulletStyle.Frame:
				case BulletStyle.FrameHorizontal:
				case BulletStyle.FrameVertical:
					DrawImageComplex(g, image, r, layout);
					break;

				case BulletStyle.Tile:
					using (TextureBrush b = new TextureBrush(image, WrapMode.Tile))
					{
						b.TranslateTransform(r.X, r.Y);
						g.FillRectangle(b, r);
					}

					break;

				case BulletStyle.Scale:
				case BulletStyle.Clip:
					if (layout == BulletStyle.Scale)
					{
						Size size = image.Size;

						if (size.Width > 0 && size.Height > 0)
						{
							float bestFitRatio = Math.Min((float)r.Width / (float)size.Width,
								(float)r.Height / (float)size.Height);
							hRatio = vRatio = bestFitRatio;
						}
					}

					// Width and height round to the nearest pixel. Example: a 100x50 image in an
					// 80x80 rectangle scales by 0.8 to 80x40.
					Rectangle rr = r;
					rr.Width = (int)((float)image.Width * hRatio + 0.5F);
					rr.Height = (int)((float)image.Height * vRatio + 0.5F);

					// Left and right alignments swap for right-to-left. Center alignments stay as
					// they are.
					if (rightToLeft)
					{
						switch (alignment)
						{
							case ImageAlignment.TopLeft:
								alignment = ImageAlignment.TopRight;
								break;

							case ImageAlignment.TopRight:
								alignment = ImageAlignment.TopLeft;
								break;

							case ImageAlignment.MiddleLeft:
								alignment = ImageAlignment.MiddleRight;
								break;

							case ImageAlignment.MiddleRight:
								alignment = ImageAlignment.MiddleLeft;
								break;

							case ImageAlignment.BottomLeft:
								alignment = ImageAlignment.BottomRight;
								break;

							case ImageAlignment.BottomRight:
								alignment = ImageAlignment.BottomLeft;
								break;
						}
					}

					rr = Alignment(r, rr, alignment);

					// An image that overflows the rectangle is drawn under a clip that is restored
					// afterwards. A metafile is converted to a bitmap first.
					if (r.Contains(rr))
					{
						g.DrawImage(image, rr);
					}
					else
					{
						if (image is Metafile)
						{
							image = new Bitmap(image);
							imageDisposable = true;
						}

						Region region = g.Clip;
						g.IntersectClip(r);
						g.DrawImage(image, rr);
						g.Clip = region;
					}

					break;
			}

			if (imageDisposable)
			{
				image.Dispose();
			}
		}


		/// <summary>
		/// Measures the value drawn with this style.
		/// </summary>
		internal Size MeasureContent(Element element, Graphics g, object value)
		{
			return MeasureContent(element, g, value, -1);
		}


		/// <summary>
		/// Measures the value drawn with this style within a maximum width.
		/// </summary>
		internal Size MeasureContent(Element element, Graphics g, object value, int maxWidth)
		{
			Image img = value as Image;

			if (img != null)
			{
				return img.Size;
			}

			byte[] bytes = value as byte[];

			if (bytes != null)
			{
				img = _ImageFromRawFormat(bytes);

				if (img != null)
				{
					Size imgSize = img.Size;
					img.Dispose();
					return imgSize;
				}
			}

			Font font = ResolveFont(element);
			string s = _ToString(value);
			bool empty = false;

			// Empty text is measured as "0" so the height is one line, and the width is then
			// reported as zero.
			if (s == null || s.Length == 0)
			{
				s = "0";
				empty = true;
				maxWidth = -1;
			}

			if (maxWidth < 0)
			{
				maxWidth = int.MaxValue;
			}

			Size size;

			// Outside GDI mode, MeasureTrailingSpaces is set only while measuring and then
			// cleared. After that the shared StringFormat is left without the flag.
			if (RenderMode != TextRenderMode.Gdi)
			{
				_sf.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces;
				SizeF sizeF = g.MeasureString(s, font, maxWidth, _sf);
				_sf.FormatFlags &= ~StringFormatFlags.MeasureTrailingSpaces;
				size = Size.Ceiling(sizeF);
			}
			else
			{
				size = TextRenderer.MeasureText(g, s, font, new Size(maxWidth, 0), _textFormatFlags);
			}

			if (empty)
			{
				size.Width = 0;
			}

			return size;
		}


		/// <summary>
		/// Gets whether this style or one of its state styles draws a shadow.
		/// </summary>
		internal bool HasShadowInTree()
		{
			return HasShadow
				|| (HoverStyle != null && HoverStyle.HasShadow)
				|| (PressedStyle != null && PressedStyle.HasShadow)
				|| (DisabledStyle != null && DisabledStyle.HasShadow)
				|| (SelectedStyle != null && SelectedStyle.HasShadow);
		}


		/// <summary>
		/// Gets the font.
		/// </summary>
		/// <remarks>
		/// Expensive. Looks up through the hierachy. Better look up once and store it in a local variable.
		/// </remarks>
		internal static Font ResolveFont(Element element)
		{
			for (Element e = element; e != null; e = e.Parent)
			{
				TextStyle style = e.ResolveHost();

				if (style != null && style._font != null)
				{
					return style._font;
				}
			}

			return RootStyle._font;
		}


		/// <summary>
		/// Gets the font height in pixels.
		/// </summary>
		/// <remarks>
		/// Expensive. Looks up through the hierachy. Better look up once and store it in a local variable.
		/// </remarks>
		internal static int ResolveFontHeight(Element element)
		{
			for (; element != null; element = element.Parent)
			{
				TextStyle style = element.ResolveHost();

				if (style != null && style._font != null)
				{
					return style._fontHeight;
				}
			}

			return RootStyle._fontHeight;
		}


		/// <summary>
		/// Gets the foreground brush. 
		/// </summary>
		/// <remarks>
		/// Expensive. Looks up through the hierachy. Better look up once and store it in a local variable.
		/// </remarks>
		internal static Brush ResolveForegroundBrush(Element element)
		{
			// Disabled elements draw gray only when the brush comes from the element's own host
			// style. A brush inherited from a parent is returned as it is.
			bool enabled = element.IsShown;

			for (; element != null; element = element.Parent)
			{
				TextStyle style = element.ResolveHost();

				if (style != null && style._foreBrush != null)
				{
					if (!enabled && ReferenceEquals(style, element.Host))
					{
						return SystemBrushes.GrayText;
					}

					return style._foreBrush;
				}
			}

			if (!enabled)
			{
				return SystemBrushes.GrayText;
			}

			return RootStyle._foreBrush;
		}


		/// <summary>
		/// Gets the foreground color. 
		/// </summary>
		/// <remarks>
		/// Expensive. Looks up through the hierachy. Better look up once and store it in a local variable.
		/// </remarks>
		internal static Color ResolveForegroundColor(Element element)
		{
			bool enabled = element.IsShown;

			for (; element != null; element = element.Parent)
			{
				TextStyle style = element.ResolveHost();

				if (style != null && style._foreBrush != null)
				{
					if (!enabled && ReferenceEquals(style, element.Host))
					{
						return SystemColors.GrayText;
					}

					return style.ForegroundColor;
				}
			}

			if (!enabled)
			{
				return SystemColors.GrayText;
			}

			return RootStyle.ForegroundColor;
		}
			

		/// <summary>
		/// Gets the fill color. 
		/// </summary>
		/// <remarks>
		/// Expensive. Looks up through the hierachy. Better look up once and store it in a local variable.
		/// </remarks>
		internal static Color ResolveFillColor(Element element)
		{
			for (; element != null; element = element.Parent)
			{
				TextStyle style = element.ResolveHost();

				// Colors with zero alpha count as unset, so the lookup continues to the parent.
				if (style != null && style.FillColor.A > 0)
				{
					return style.FillColor;
				}
			}

			return RootStyle.FillColor;
		}


		/// <summary>
		/// Every setter ends here. Throwing on a locked style keeps the shared root and default
		/// styles unchanged. The GDI flags are rebuilt from the StringFormat after each change.
		/// </summary>
		internal void NotifyChanged()
		{
			if (_locked)
			{
				throw new Exception("Cannot change locked style.");
			}

			// update the dependecies
			_textFormatFlags = _TextFormatFlags(_sf, _usePadding);
			OnChanged(EventArgs.Empty);
		}


		void DrawContent(Graphics g, Element element, object value, Rectangle r)
		{
			string s = value as string;

			if (s != null)
			{
				switch (_renderMode)
				{
					case TextRenderMode.Gdi:
						TextRenderer.DrawText(g, s, ResolveFont(element), r, ResolveForegroundColor(element), _textFormatFlags);
						return;

					case TextRenderMode.GdiPlusRotated:
						using (Matrix m = new Matrix())
						{
							Matrix save = g.Transform;

							// The text is rotated 180 degrees about the center of the rectangle.
							// The previous transform is put back afterwards.
							m.RotateAt(180f, new Point(r.X + r.Width / 2, r.Y + r.Height / 2));
							g.Transform = m;
							g.DrawString(s, ResolveFont(element), ResolveForegroundBrush(element), r, _sf);
							g.Transform = save;
						}

						break;

					case TextRenderMode.GdiPlus:
						g.DrawString(s, ResolveFont(element), ResolveForegroundBrush(element), r, _sf);
						break;
				}

				return;
			}

			Image img = value as Image;
			bool ownsImage = false;

			if (img == null)
			{
				byte[] bytes = value as byte[];

				if (bytes != null)
				{
					img = _ImageFromRawFormat(bytes);
					ownsImage = img != null;
				}
			}

			if (img != null)
			{
				// Images for hidden elements are drawn through a grayed copy.
				if (!element.IsShown)
				{
					Image disabled = _Disabled(img);

					if (ownsImage)
					{
						img.Dispose();
					}

					img = disabled;
					ownsImage = true;
				}

				DrawImage(g, img, r, TextImageLayout, TextImageAlignment, false);

				if (ownsImage)
				{
					img.Dispose();
				}

				return;
			}

			s = _ToString(value);
			TextRenderer.DrawText(g, s, ResolveFont(element), r, ResolveForegroundColor(element), _textFormatFlags);
		}


		string _ToString(object value)
		{
			if (value is string)
			{
				return (string)value;
			}
			else if (value is IFormattable && FormatString.Length > 0)
			{
				return ((IFormattable)value).ToString(FormatString, CultureInfo.CurrentCulture);
			}
			else
			{
				return (value == null) ? string.Empty : value.ToString();
			}
		}


		#region supplementary implementation

		/// <summary>
		/// Gets the outline path of a rectangle with the style's corners.
		/// </summary>
		/// <param name="r">The band to paint.</param>
		/// <returns>The outline path.</returns>
		internal GraphicsPath CreateOutlinePath(Rectangle r)
		{
			GraphicsPath gp = new GraphicsPath();

			StyleRectangle(gp, r, Thickness.Empty);

			return gp;
		}


		/// <summary>
		/// Gets the path inside the border.
		/// </summary>
		/// <param name="r">The band to paint.</param>
		/// <returns>The path with corners reduced by the border.</returns>
		GraphicsPath GetBorderPath(Rectangle r)
		{
			GraphicsPath gp = new GraphicsPath();

			Thickness b = _border;

			if (_rtl)
			{
				b.SwapLeftRight();
			}

			StyleRectangle(gp, r, b);

			return gp;
		}


		/// <summary>
		/// Gets the path of the border frame.
		/// </summary>
		/// <param name="r">The band to paint.</param>
		/// <returns>The path between the outline and the inner edge of the border.</returns>
		GraphicsPath GetBorderFramePath(Rectangle r)
		{
			GraphicsPath gp = CreateOutlinePath(r);
			Thickness b = _border;

			if (_rtl)
			{
				b.SwapLeftRight();
			}

			r = b.Deflate(r);

			if (r.Width > 0 && r.Height > 0)
			{
				gp.CloseFigure();
				StyleRectangle(gp, r, b);
			}

			return gp;
		}


		/// <summary>
		/// Traces a rounded rectangle clockwise from the top edge, inset corner radii by the border
		/// so inner arcs stay concentric with the outer ones. Corners are flipped for right-to-left
		/// so the left radii land on the right.
		/// </summary>
		private void StyleRectangle(GraphicsPath path, Rectangle r, Thickness inset)
		{
			Corners corners = _cornerShape;

			if (_rtl)
			{
				corners.FlipHorizontal();
			}

			// Each corner box is twice the radius minus the inset on that side, capped at half the
			// rectangle. Example: radius 6, border 2, r 40x20 gives a 8x8 box; radius 20 gives
			// 20x10.
			Rectangle topLeft = GetCornerRect(r, corners.LeftTop - inset.Left, corners.LeftTop - inset.Top);
			Rectangle topRight = GetCornerRect(r, corners.RightTop - inset.Right, corners.RightTop - inset.Top);
			Rectangle bottomLeft = GetCornerRect(r, corners.LeftBottom - inset.Left, corners.LeftBottom - inset.Bottom);
			Rectangle bottomRight = GetCornerRect(r, corners.RightBottom - inset.Right, corners.RightBottom - inset.Bottom);

			// Right and bottom corner boxes are moved flush to the far edges so each arc ends on
			// the rectangle's border.
			topRight.X = r.Right - topRight.Width;
			bottomRight.X = r.Right - bottomRight.Width;
			bottomLeft.Y = r.Bottom - bottomLeft.Height;
			bottomRight.Y = r.Bottom - bottomRight.Height;

			path.AddLine(topLeft.X + topLeft.Width / 2, topLeft.Y, topRight.X + topRight.Width / 2, topRight.Y);

			// Right-side arcs are one pixel narrower and bottom arcs one pixel shorter, so they
			// must be at least two pixels in that direction to be added.
			if (topRight.Width > 1 && topRight.Height > 0)
			{
				path.AddArc(topRight.X, topRight.Y, topRight.Width - 1, topRight.Height, 270f, 90f);
			}

			path.AddLine(topRight.Right, topRight.Y + topRight.Height / 2, bottomRight.Right, bottomRight.Bottom - bottomRight.Height / 2);

			if (bottomRight.Width > 1 && bottomRight.Height > 1)
			{
				path.AddArc(bottomRight.X, bottomRight.Y, bottomRight.Width - 1, bottomRight.Height - 1, 0f, 90f);
			}

			path.AddLine(bottomRight.Right - bottomRight.Width / 2, bottomRight.Bottom, bottomLeft.X + bottomLeft.Width / 2, bottomLeft.Bottom);

			if (bottomLeft.Width > 0 && bottomLeft.Height > 1)
			{
				path.AddArc(bottomLeft.X, bottomLeft.Y, bottomLeft.Width, bottomLeft.Height - 1, 90f, 90f);
			}

			path.AddLine(bottomLeft.X, bottomLeft.Bottom - bottomLeft.Height / 2, topLeft.X, topLeft.Y + topLeft.Height / 2);

			if (topLeft.Width > 0 && topLeft.Height > 0)
			{
				path.AddArc(topLeft.X, topLeft.Y, topLeft.Width, topLeft.Height, 180f, 90f);
			}
		}


		private Rectangle GetCornerRect(Rectangle r, int radiusX, int radiusY)
		{
			// Radii smaller than the inset yield negative sizes, clamped to zero here, which makes
			// the corner square.
			r.Width = Math.Max(0, Math.Min(r.Width / 2, 2 * radiusX));
			r.Height = Math.Max(0, Math.Min(r.Height / 2, 2 * radiusY));
			return r;
		}


		private static TextFormatFlags _TextFormatFlags(StringFormat sf, bool textBoxControl)
		{
			TextFormatFlags flags = TextFormatFlags.TextBoxControl
					| TextFormatFlags.PreserveGraphicsClipping
					| TextFormatFlags.PreserveGraphicsTranslateTransform;

			// The GDI flags mirror the StringFormat: NoPadding unless UsePadding is set, and
			// WordBreak unless NoWrap is set. Any trimming forces a single line.
			if ((sf.FormatFlags & StringFormatFlags.NoClip) != 0)
			{
				flags |= TextFormatFlags.NoClipping;
			}

			if ((sf.FormatFlags & StringFormatFlags.DirectionRightToLeft) != 0)
			{
				flags |= TextFormatFlags.RightToLeft;
			}

			if (!textBoxControl)
			{
				flags |= TextFormatFlags.NoPadding;
			}

			if ((sf.FormatFlags & StringFormatFlags.NoWrap) == 0)
			{
				flags |= TextFormatFlags.WordBreak;
			}

			switch (sf.Trimming)
			{
				case StringTrimming.Character:
				case StringTrimming.Word:
					{
						flags |= TextFormatFlags.SingleLine;
						flags |= TextFormatFlags.WordBreak;
						break;
					}

				case StringTrimming.EllipsisPath:
					{
						flags |= TextFormatFlags.SingleLine;
						flags |= TextFormatFlags.PathEllipsis;
						break;
					}

				case StringTrimming.EllipsisCharacter:
				case StringTrimming.EllipsisWord:
					{
						flags |= TextFormatFlags.SingleLine;
						flags |= TextFormatFlags.WordEllipsis;
						break;
					}
			}

			switch (sf.Alignment)
			{
				case StringAlignment.Center:
					flags |= TextFormatFlags.HorizontalCenter;
					break;

				case StringAlignment.Far:
					flags |= TextFormatFlags.Right;
					break;
			}

			switch (sf.LineAlignment)
			{
				case StringAlignment.Center:
					flags |= TextFormatFlags.VerticalCenter;
					break;

				case StringAlignment.Far:
					flags |= TextFormatFlags.Bottom;
					break;
			}

			switch (sf.HotkeyPrefix)
			{
				case HotkeyPrefix.None:
					flags |= TextFormatFlags.NoPrefix;
					break;

				case HotkeyPrefix.Hide:
					flags |= TextFormatFlags.HidePrefix;
					break;
			}

			return flags;
		}

		#endregion

		#region desinger support

		/// <summary>
		/// Assigns to a style.
		/// </summary>
		/// <param name="source"></param>
		/// <param name="onlyDefault"></param>
		private void Assign(TextStyle source, bool onlyDefault)
		{
			// Copies every public read-write property except Locked, the color forms of the
			// brushes and those hidden from designer serialization. In default-only mode, a value
			// equal to its DefaultValue attribute is skipped, and a property without that
			// attribute is skipped only when its value is null. Cloneable reference values are
			// cloned before assignment.
			object[] args = new object[] { };

			foreach (PropertyInfo pi in typeof(TextStyle).GetProperties(BindingFlags.Public | BindingFlags.Instance))
			{
				if (pi.Name == "Name" || pi.Name == "Locked" || pi.Name == "ForegroundColor" || pi.Name == "BackgroundColor")
				{
					continue;
				}

				if (!HasDesignerVisibility(pi))
				{
					continue;
				}

				object val = pi.GetValue(source, args);
				
				if (onlyDefault)
				{
					object defVal = null;

					object[] attrs = pi.GetCustomAttributes(typeof(DefaultValueAttribute), true);
					
					if (attrs.Length > 0)
					{
						defVal = ((DefaultValueAttribute)attrs[0]).Value;
					}

					if (object.Equals(defVal, val))
					{
						continue;
					}
				}
				
				if (pi.PropertyType.IsClass && val != null)
				{
					ICloneable cln = val as ICloneable;

					if (cln != null)
					{
						val = cln.Clone();
					}
				}

				pi.SetValue(this, val, args);
			}
		}


		private static bool HasDesignerVisibility(PropertyInfo pi)
		{
			if (!pi.CanRead || !pi.CanWrite)
			{
				return false;
			}

			object[] attrs = pi.GetCustomAttributes(typeof(DesignerSerializationVisibilityAttribute), true);

			if (attrs.Length > 0 && ((DesignerSerializationVisibilityAttribute)attrs[0]).Visibility == DesignerSerializationVisibility.Hidden)
			{
				return false;
			}

			return true;
		}

		#endregion


		static Image _ImageFromRawFormat(byte[] bytes)
		{
			if (bytes == null)
			{
				return null;
			}

			int offset = 0;

			// Data with the two marker bytes at the start carries a header before a bitmap. The
			// bitmap is expected at offset 78. If it is not there, a "BM" signature is searched
			// for from an offset taken from header bytes 2 and 14. If no signature is found, null
			// is returned.
			if (bytes.Length >= 80 && bytes[0] == 0x15 && bytes[1] == 0x1C)
			{
				offset = 78;

				if (bytes[offset] != 'B' || bytes[offset + 1] != 'M')
				{
					offset = bytes[2] + bytes[14];
					while (offset < bytes.Length - 1)
					{
						if (bytes[offset] == 'B' && bytes[offset + 1] == 'M')
						{
							break;
						}

						offset++;
					}
				}

				if (offset + 1 >= bytes.Length || bytes[offset] != 'B' || bytes[offset + 1] != 'M')
				{
					return null;
				}
			}

			// Bytes that cannot be decoded give null instead of an exception.
			try
			{
				MemoryStream ms = new MemoryStream(bytes, offset, bytes.Length - offset);

				return Image.FromStream(ms);
			}
			catch
			{
			}

			return null;
		}


		static Rectangle Alignment(Rectangle rez, Rectangle size, ImageAlignment alignment)
		{
			// Offsets are the free space or half of it. An image larger than the rectangle gets a
			// negative offset and is placed outside the rectangle.
			int nw = rez.Width - size.Width;
			int nh = rez.Height - size.Height;

			switch (alignment)
			{
				case ImageAlignment.TopRight:
					size.Offset(nw, 0);
					break;

				case ImageAlignment.TopCenter:
					size.Offset(nw / 2, 0);
					break;

				case ImageAlignment.MiddleLeft:
					size.Offset(0, nh / 2);
					break;

				case ImageAlignment.MiddleRight:
					size.Offset(nw, nh / 2);
					break;

				case ImageAlignment.MiddleCenter:
					size.Offset(nw / 2, nh / 2);
					break;

				case ImageAlignment.BottomLeft:
					size.Offset(0, nh);
					break;

				case ImageAlignment.BottomRight:
					size.Offset(nw, nh);
					break;

				case ImageAlignment.BottomCenter:
					size.Offset(nw / 2, nh);
					break;

				case ImageAlignment.TopLeft:
					break;
			}

			return size;
		}


		static void DrawImageComplex(Graphics g, Image _image, Rectangle r, BulletStyle layout)
		{
			// Each corner tile is a third of the smaller of the image and the target, and at least
			// one pixel. Example: a 30x30 image in a 90x60 rectangle gives 10x10 corners.
			// Horizontal layout zeroes the height and vertical layout zeroes the width, so only
			// the side strips and center stretch.
			Size cornerSize = new Size(Math.Max(1, Math.Min(_image.Width / 3, r.Width / 3)), Math.Max(1, Math.Min(_image.Height / 3, r.Height / 3)));

			switch (layout)
			{
				case BulletStyle.FrameHorizontal:
					cornerSize.Height = 0;
					break;

				case BulletStyle.FrameVertical:
					cornerSize.Width = 0;
					break;
			}

			if (cornerSize.Height > 0 && cornerSize.Width > 0)
			{
				Rectangle drawRect = new Rectangle(r.Location, cornerSize);
				Rectangle sourceRect = new Rectangle(System.Drawing.Point.Empty, cornerSize);

				// NW
				g.DrawImage(_image, drawRect, sourceRect, GraphicsUnit.Pixel);

				// NE
				drawRect.X = r.Right - cornerSize.Width;
				sourceRect.X = _image.Width - cornerSize.Width;
				g.DrawImage(_image, drawRect, sourceRect, GraphicsUnit.Pixel);

				// SW
				drawRect = new Rectangle(new System.Drawing.Point(r.X, r.Bottom - cornerSize.Height), cornerSize);
				sourceRect = new Rectangle(new System.Drawing.Point(0, _image.Height - cornerSize.Height), cornerSize);
				g.DrawImage(_image, drawRect, sourceRect, GraphicsUnit.Pixel);

				// SE
				drawRect.X = r.Right - cornerSize.Width;
				sourceRect.X = _image.Width - cornerSize.Width;
				g.DrawImage(_image, drawRect, sourceRect, GraphicsUnit.Pixel);
			}

			if (cornerSize.Height > 0)
			{
				// N
				Rectangle drawRect = new Rectangle(r.X + cornerSize.Width, r.Y, r.Width - 2 * cornerSize.Width, cornerSize.Height);
				Rectangle sourceRect = new Rectangle(cornerSize.Width, 0, _image.Width - 2 * cornerSize.Width, cornerSize.Height);
				g.DrawImage(_image, drawRect, sourceRect, GraphicsUnit.Pixel);

				// S
				drawRect.Y = r.Bottom - cornerSize.Height;
				sourceRect.Y = _image.Height - cornerSize.Height;
				g.DrawImage(_image, drawRect, sourceRect, GraphicsUnit.Pixel);
			}

			if (cornerSize.Width > 0)
			{
				// W
				Rectangle drawRect = new Rectangle(r.X, r.Y + cornerSize.Height, cornerSize.Width, r.Height - 2 * cornerSize.Height);
				Rectangle sourceRect = new Rectangle(0, cornerSize.Height, cornerSize.Width, _image.Height - 2 * cornerSize.Height);
				g.DrawImage(_image, drawRect, sourceRect, GraphicsUnit.Pixel);

				// E
				drawRect.X = r.Right - cornerSize.Width;
				sourceRect.X = _image.Width - cornerSize.Width;
				g.DrawImage(_image, drawRect, sourceRect, GraphicsUnit.Pixel);
			}

			// Center
			Rectangle drawRect2 = new Rectangle(r.X + cornerSize.Width, r.Y + cornerSize.Height, r.Width - 2 * cornerSize.Width, r.Height - 2 * cornerSize.Height);
			Rectangle sourceRect2 = new Rectangle(cornerSize.Width,cornerSize.Height, _image.Width - 2 * cornerSize.Width, _image.Height - 2 * cornerSize.Height);
			g.DrawImage(_image, drawRect2, sourceRect2, GraphicsUnit.Pixel);
		}


		static internal Color ToColor(Brush b)
		{
			SolidBrush sb = b as SolidBrush;

			if (sb != null)
			{
				return sb.Color;
			}
			else
			{
				return Color.Transparent;
			}
		}


		static internal Brush ToBrush(Color c)
		{
			// Transparent maps to a null brush. ToColor maps any non-solid or null brush back to
			// Transparent.
			if (!c.Equals(Color.Transparent))
			{
				return new SolidBrush(c);
			}
			else
			{
				return null;
			}
		}


		static Image _Disabled(Image img)
		{
			Bitmap disabled = new Bitmap(img);

			using (Graphics g = Graphics.FromImage(disabled))
			{
				ControlPaint.DrawImageDisabled(g, img, 0, 0, Color.Transparent);
			}

			return disabled;
		}
	}
}
