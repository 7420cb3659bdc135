namespace Imaging.Framework
{
	using System;
	using System.Collections;
	using System.ComponentModel;
	using System.ComponentModel.Design.Serialization;
	using System.Drawing;

	// Represents the colors applied to each side of a rectangle.
	[TypeConverter(typeof(SideColorsConverter))]
	internal class SideColors
	{
		#region Fields

		TextStyle _owner;

		/// <summary>
		/// Each side is stored as a brush; null means nothing is drawn on that side, and IsEmpty
		/// and Draw test these fields rather than the colors.
		/// </summary>
		Brush _clrLeft;
		Brush _clrRight;
		Brush _clrTop;
		Brush _clrBottom;

		#endregion

		#region Object Model

		public SideColors(TextStyle owner)
		{
			_owner = owner;
		}
		public SideColors()
			: this(null)
		{
		}

		// Determines the color applied on the left side of the element.
		public Color Left
		{
			get { return TextStyle.ToColor(_clrLeft); }
			set
			{
				// Comparing against the current color skips the brush rebuild and the owner
				// notification when the value is unchanged.
				if (value != Left)
				{
					_clrLeft = TextStyle.ToBrush(value);
					OnChanged();
				}
			}
		}

		// Determines the color applied on the top side of the element.
		public Color Top
		{
			get { return TextStyle.ToColor(_clrTop); }
			set
			{
				if (value != Top)
				{
					_clrTop = TextStyle.ToBrush(value);
					OnChanged();
				}
			}
		}

		// Determines the color applied on the right side of the element.
		public Color Right
		{
			get { return TextStyle.ToColor(_clrRight); }
			set
			{
				if (value != Right)
				{
					_clrRight = TextStyle.ToBrush(value);
					OnChanged();
				}
			}
		}

		// Determines the color applied on the bottom side of the element.
		public Color Bottom
		{
			get { return TextStyle.ToColor(_clrBottom); }
			set
			{
				if (value != Bottom)
				{
					_clrBottom = TextStyle.ToBrush(value);
					OnChanged();
				}
			}
		}

		// Determines if all sides are transparent.
		public bool IsEmpty
		{
			get { return _clrLeft == null && _clrRight == null && _clrTop == null && _clrBottom == null; }
		}

		// Gets a completely independent copy of this object.
		public SideColors Clone()
		{
			// MemberwiseClone shares the same brush instances with the source; only the owner link
			// is cleared so edits to the copy do not notify the original style.
			SideColors result = (SideColors)this.MemberwiseClone();
			result.Owner = null;
			return result;
		}

		// Determines whether the specified Object is equal to the current Object.
		public override Boolean Equals(object obj)
		{
			SideColors colors = obj as SideColors;
			if (colors == null) return false;
			if (this.Left.Equals(colors.Left))
				if (this.Top.Equals(colors.Top))
					if (this.Right.Equals(colors.Right))
						return this.Bottom.Equals(colors.Bottom);
			return false;
		}

		// Serves as a hash function for a particular type, suitable for use in hashing algorithms and data structures like a hash table.
		public override int GetHashCode()
		{
			// Equals compares the four colors, but this hash is the reference hash, so two equal
			// instances can hash differently.
			return base.GetHashCode();
		}

		#endregion

		// Paints the sides of the specified bounds.
		internal void Draw(Graphics graphics, Rectangle bounds, Corners corners, Thickness thickness)
		{
			// Each side is filled as a trapezoid between the outer bounds and this inner
			// rectangle, so adjacent sides meet on a diagonal at the corners. Example: bounds
			// 0,0,100,50 with thickness 2 gives inner 2,2,96,46.
			Rectangle innerRect = thickness.Deflate(bounds);

			// Left.
			if (_clrLeft != null && thickness.Left > 0 && corners.LeftTop == 0 && corners.LeftBottom == 0)
				graphics.FillPolygon(_clrLeft, new Point[] { bounds.Location, innerRect.Location, new Point(innerRect.X, innerRect.Bottom), new Point(bounds.X, bounds.Bottom) });

			// Top.
			if (_clrTop != null && thickness.Top > 0 && corners.LeftTop == 0 && corners.RightTop == 0)
				graphics.FillPolygon(_clrTop, new Point[] { bounds.Location, new Point(bounds.Right, bounds.Y), new Point(innerRect.Right, innerRect.Y), innerRect.Location });

			// Right.
			if (_clrRight != null && thickness.Right > 0 && corners.RightTop == 0 && corners.RightBottom == 0)
				graphics.FillPolygon(_clrRight, new Point[] { new Point(innerRect.Right, innerRect.Y), new Point(bounds.Right, bounds.Y), new Point(bounds.Right, bounds.Bottom), new Point(innerRect.Right, innerRect.Bottom) });

			// Bottom.
			if (_clrBottom != null && thickness.Bottom > 0 && corners.LeftBottom == 0 && corners.RightBottom == 0)
				graphics.FillPolygon(_clrBottom, new Point[] { new Point(innerRect.X, innerRect.Bottom), new Point(innerRect.Right, innerRect.Bottom), new Point(bounds.Right, bounds.Bottom), new Point(bounds.X, bounds.Bottom) });
		}

		// Gets or sets the style that owns this object.
		internal TextStyle Owner
		{
			get { return _owner; }
			set { _owner = value; }
		}

		/// <summary>
		/// With no owner, as after Clone or the parameterless constructor, changes raise nothing.
		/// </summary>
		private void OnChanged()
		{
			if (_owner != null)
				_owner.NotifyChanged();
		}
	}

	// Provides a type converter to convert SideColors instances.
	internal class SideColorsConverter : ExpandableObjectConverter
	{ 
		// Returns whether this converter can convert a value from one type.
		public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
		{
			return sourceType == typeof(string);
		}

		// Returns whether this converter can convert a value one type to another.
		public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
		{
			return destinationType == typeof(string);
		}

		// Converts a SideColors object to another type.
		public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destinationType)
		{
			SideColors s = value as SideColors;
			if (s != null && destinationType == typeof(String))
			{
				// An all-transparent value is shown as "(Empty)"; ConvertFrom does not split this
				// text into four parts, so it reads back as a new empty instance.
				string result = "(Empty)";
				if (!s.IsEmpty)
				{
					ColorConverter cc = new ColorConverter();
					// The invariant format keeps the text the same across cultures; the four parts
					// are in the order left;top;right;bottom, which ConvertFrom expects.
					result = string.Format("{0};{1};{2};{3}", cc.ConvertToInvariantString(s.Left), cc.ConvertToInvariantString(s.Top), cc.ConvertToInvariantString(s.Right), cc.ConvertToInvariantString(s.Bottom));
				}
				return result;
			}
			return base.ConvertTo(context, culture, value, destinationType);
		}

		// Converts a value to a SideColors object.
		public override object ConvertFrom(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
		{
			// Any text without exactly four parts yields an empty SideColors instead of throwing;
			// a part the color converter cannot parse still throws.
			SideColors s = new SideColors();
			string text = value as string;
			if (text != null) text = text.Trim();
			
			if (!string.IsNullOrEmpty(text))
			{
				string[] tok = text.Split(';');
				if (tok.Length == 4)
				{
					ColorConverter cc = new ColorConverter();
					s.Left = (Color)cc.ConvertFromInvariantString(tok[0]);
					s.Top = (Color)cc.ConvertFromInvariantString(tok[1]);
					s.Right = (Color)cc.ConvertFromInvariantString(tok[2]);
					s.Bottom = (Color)cc.ConvertFromInvariantString(tok[3]);
				}
			}
			return s;
		}
	}

	// Describes the radii of the corners of a rectangle.
	[TypeConverter(typeof(CornersConverter))]
	internal struct Corners
	{
		/// <summary>
		/// The default struct has all radii zero, so Empty is the all-zero value.
		/// </summary>
		static Corners _empty = new Corners();

		#region Object Model

		public Corners(int leftTop, int rightTop, int leftBottom, int rightBottom)
			: this()
		{
			this.LeftTop = leftTop;
			this.RightTop = rightTop;
			this.LeftBottom = leftBottom;
			this.RightBottom = rightBottom;
		}

		public Corners(int leftTopRightTopBottomLeftRight) : this(leftTopRightTopBottomLeftRight, leftTopRightTopBottomLeftRight, leftTopRightTopBottomLeftRight, leftTopRightTopBottomLeftRight) { }

		// Gets a Corners which regions are all equal to zero.
		public static Corners Empty
		{ get { return _empty; } }

		// Gets or sets the radius of the left top corner.
		public int LeftTop { get; set; }

		// Gets or sets the radius of the right top corner.
		public int RightTop { get; set; }

		// Gets or sets the radius of the left bottom corner.
		public int LeftBottom { get; set; }

		// Gets or sets the radius of the right bottom corner.
		public int RightBottom { get; set; }

		// Determines whether regions of this instance are all zeros.
		public bool IsEmpty
		{ get { return LeftTop <= 0 && RightTop <= 0 && LeftBottom <= 0 && RightBottom <= 0; } }

		public static Corners FromUniform(int value)
		{ return new Corners(value); }

		/// <summary>
		/// Mirrors left and right for both rows; the top and bottom rows stay in place.
		/// </summary>
		public void FlipHorizontal()
		{
			int temp = LeftTop;
			LeftTop = RightTop;
			RightTop = temp;
			temp = LeftBottom;
			LeftBottom = RightBottom;
			RightBottom = temp;
		}

		public override int GetHashCode()
		{ return LeftTop ^ (RightTop << 13 | RightTop >> 19) ^ (LeftBottom << 26 | LeftBottom >> 6) ^ (RightBottom << 7 | RightBottom >> 25); }

		public override bool Equals(object o)
		{
			if (o is Corners)
			{
				Corners s = (Corners)o;
				return s.LeftTop == LeftTop && s.RightTop == RightTop && s.LeftBottom == LeftBottom && s.RightBottom == RightBottom;
			}
			return false;
		}

		public static bool operator ==(Corners x, Corners y)
		{
			return x.Equals(y);
		}

		public static bool operator !=(Corners x, Corners y)
		{
			return !x.Equals(y);
		}

		#endregion
	}

	internal class CornersConverter : TypeConverter
	{
		public CornersConverter()
		{
		}

		// Returns a value indicating whether this converter can convert an object from a given type to the type of Corners.
		public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
		{
			return (sourceType == typeof(string)) || base.CanConvertFrom(context, sourceType);
		}

		// Returns a value indicating whether this converter can convert an object from the type of Corners to the specified type.
		public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
		{
			// Conversion to string is granted by the base class; ConvertTo below handles the
			// string case.
			return (destinationType == typeof(InstanceDescriptor)) || base.CanConvertTo(context, destinationType);
		}

		// Converts an object to the type of this converter.
		public override object ConvertFrom(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
		{
			string text = value as string;
			if (text != null)
				text = text.Trim();

			if (string.IsNullOrEmpty(text)) return base.ConvertFrom(context, culture, value);

			if (culture == null) culture = System.Globalization.CultureInfo.CurrentCulture;

			// Only the first character of the culture list separator is used for splitting, while
			// ConvertTo joins with the full separator plus a space; Trim-free tokens still parse
			// because the int converter accepts surrounding spaces.
			string[] tokens = text.Split(new char[1] { culture.TextInfo.ListSeparator[0] });
			int[] vals = new int[tokens.Length];

			TypeConverter intConverter = TypeDescriptor.GetConverter(typeof(int));
			for (int i = 0; i < vals.Length; i++)
				vals[i] = (int)intConverter.ConvertFromString(context, culture, tokens[i]);

			// One value sets all four radii; two values set the top pair and then the bottom pair;
			// any other count throws below. Example: "4, 8" gives LeftTop 4, RightTop 4,
			// LeftBottom 8, RightBottom 8.
			switch (vals.Length)
			{
				case 1: return new Corners(vals[0]);
				case 2: return new Corners(vals[0], vals[0], vals[1], vals[1]);
				case 4: return new Corners(vals[0], vals[1], vals[2], vals[3]);
			}

			throw new ArgumentException("Cannot parse string value into Corners.");
		}

		// Converts an object to the type of this converter.
		public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destinationType)
		{
			if (destinationType == null) throw new ArgumentNullException("Missing destinationType.");

			if (destinationType == typeof(InstanceDescriptor))
			{
				System.Reflection.ConstructorInfo ci = typeof(Corners).GetConstructor(new Type[4] { typeof(int), typeof(int), typeof(int), typeof(int) });
				if (ci != null)
				{
					// Values are read by property name in the order of Prop, which must match the
					// parameter order of the four-int constructor.
					object[] pos = ThicknessConverter.GetPropertyValues(value, Prop);
					if (pos != null)
						return new InstanceDescriptor(ci, pos);
				}
			}

			if (value is Corners)
			{
				Corners rect = (Corners)value;

				if (destinationType == typeof(string))
				{
					TypeConverter intConverter = TypeDescriptor.GetConverter(typeof(int));
					if (culture == null) culture = System.Globalization.CultureInfo.CurrentCulture;
					string separator = culture.TextInfo.ListSeparator + " ";
					string[] strings;

					// A uniform value is written as a single number so it reads back through the
					// one-value form; everything else writes all four, never the two-value form.
					if (rect.LeftTop == rect.RightTop && rect.LeftTop == rect.LeftBottom && rect.LeftTop == rect.RightBottom)
					{
						strings = new string[1];
						strings[0] = intConverter.ConvertToString(context, culture, rect.LeftTop);
					}
					else
					{
						strings = new string[4];
						strings[0] = intConverter.ConvertToString(context, culture, rect.LeftTop);
						strings[1] = intConverter.ConvertToString(context, culture, rect.RightTop);
						strings[2] = intConverter.ConvertToString(context, culture, rect.LeftBottom);
						strings[3] = intConverter.ConvertToString(context, culture, rect.RightBottom);
					}

					return string.Join(separator, strings);
				}

				if (destinationType == typeof(InstanceDescriptor))
				{
					System.Reflection.ConstructorInfo ci = typeof(Corners).GetConstructor(new Type[4] { typeof(int), typeof(int), typeof(int), typeof(int) });
					if (ci != null)
						return new InstanceDescriptor(ci, new object[4] { rect.LeftTop, rect.RightTop, rect.LeftBottom, rect.RightBottom });
				}
			}

			return base.ConvertTo(context, culture, value, destinationType);
		}

		// Overridden. Returns whether changing a value on this object should require a call to CreateInstance to create a new value.
		public override bool GetCreateInstanceSupported(ITypeDescriptorContext context)
		{
			return true;
		}

		// Overridden. Creates an instance of Corners using a PropertyDescriptorCollection.
		public override object CreateInstance(ITypeDescriptorContext context, IDictionary propertyValues)
		{
			if (propertyValues == null) throw new ArgumentNullException("Missing propertyValues.");

			object leftTopVal = propertyValues["LeftTop"];
			// Missing or non-int entries throw here, unlike the Thickness converter, which returns
			// null for the same input.
			if (leftTopVal == null || !(leftTopVal is int)) throw new ArgumentException("Invalid property value."); 
			object rightTopVal = propertyValues["RightTop"];
			if (rightTopVal == null || !(rightTopVal is int)) throw new ArgumentException("Invalid property value."); 		
			object leftBottomVal = propertyValues["LeftBottom"];
			if (leftBottomVal == null || !(leftBottomVal is int)) throw new ArgumentException("Invalid property value."); 
			object rightBottomVal = propertyValues["RightBottom"];
			if (rightBottomVal == null || !(rightBottomVal is int)) throw new ArgumentException("Invalid property value."); 
			return new Corners((int)leftTopVal, (int)rightTopVal, (int)leftBottomVal, (int)rightBottomVal);
		}

		private static string[] Prop = new string[4] { "LeftTop", "RightTop", "LeftBottom", "RightBottom" };

		// Overridden. Returns whether this object supports properties.
		public override bool GetPropertiesSupported(ITypeDescriptorContext context)
		{
			return true;
		}

		// Overridden. Returns a collection of properties for the type of array specified by the value parameter using the specified context and attributes.
		public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context, object value, Attribute[] attributes)
		{
			PropertyDescriptorCollection props = TypeDescriptor.GetProperties(typeof(Corners), attributes);
			// Sorting by Prop makes the property grid list the radii in constructor order rather
			// than alphabetically.
			return props.Sort(Prop);
		}
	}

	// Describes the thickness of each side of a rectangle.
	[TypeConverter(typeof(ThicknessConverter))]
	internal struct Thickness
	{ 
		#region Fields

		static Thickness _empty = new Thickness();

		#endregion

		#region object model

		public Thickness(int left, int top, int right, int bottom)
			: this()
		{
			this.Left = left;
			this.Top = top;
			this.Right = right;
			this.Bottom = bottom;
		}

		/// <summary>
		/// Two values mean horizontal then vertical: left and right get the first, top and bottom
		/// the second.
		/// </summary>
		public Thickness(int leftRight, int topBottom) : this(leftRight, topBottom, leftRight, topBottom) { }

		public Thickness(int leftTopRightBottom) : this(leftTopRightBottom, leftTopRightBottom, leftTopRightBottom, leftTopRightBottom) { }

		// Gets a Thickness which regions are all equal to zero.
		public static Thickness Empty
		{ get { return _empty; } }

		// Gets or sets the length, or thickness, of left side of the rectangle.
		public int Left { get; set; }

		// Gets or sets the width, or thickness, of top side of the rectangle.
		public int Top { get; set; }

		// Gets or sets the length, or thickness, of right side of the rectangle.
		public int Right { get; set; }

		// Gets or sets the length, or thickness, of bottom side of the rectangle.
		public int Bottom { get; set; }

		// Determines whether regions of this instance are all zeros.
		public bool IsEmpty
		{ get { return Left <= 0 && Top <= 0 && Right <= 0 && Bottom <= 0; } }

		/// <summary>
		/// Sum of left and right, the width the border removes from a rectangle.
		/// </summary>
		public int DoubleHorizontal
		{ get { return Left + Right; } }

		public int Vertical
		{ get { return Top + Bottom; } }

		#endregion

		// Creates a New Thickness using specified values as both horizontal and vertical values.
		public Thickness Offset(int horizontal, int vertical)
		{ return new Thickness(this.Left + horizontal, this.Top + vertical, this.Right + horizontal, this.Bottom + vertical); }

		// Creates a New Thickness using specified value for its all its values.
		public Thickness OffsetAll(int by)
		{ return Offset(by, by); }

		// Stretches specified Rectangle by the thickness in all directions.
		public Rectangle Inflate(Rectangle bounds)
		{
			bounds.X -= this.Left;
			bounds.Y -= this.Top;
			// Width grows by both sides because X also moves left. Example: 10,10,80,40 with
			// thickness 2 gives 8,8,84,44.
			bounds.Width += this.Left + this.Right;
			bounds.Height += this.Top + this.Bottom;
			return bounds;
		}

		// Reduces specified Rectangle by the thickness in all directions.
		public Rectangle Deflate(Rectangle bounds)
		{
			bounds.X += this.Left;
			bounds.Y += this.Top;
			// Nothing stops the size from going negative when the thickness exceeds the rectangle.
			bounds.Width -= this.Left + this.Right;
			bounds.Height -= this.Top + this.Bottom;
			return bounds;
		}

		public static Thickness FromUniform(int value)
		{ return new Thickness(value); }

		public void SwapLeftRight()
		{
			int temp = Left;
			Left = Right;
			Right = temp;
		}

		public override int GetHashCode()
		{ return Left ^ (Top << 13 | Top >> 19) ^ (Right << 26 | Right >> 6) ^ (Bottom << 7 | Bottom >> 25); }

		public override bool Equals(object o)
		{
			if (o is Thickness)
			{
				Thickness s = (Thickness)o;
				return s.Left == Left && s.Top == Top && s.Right == Right && s.Bottom == Bottom;
			}
			return false;
		}

		public static bool operator ==(Thickness x, Thickness y)
		{
			return x.Equals(y);
		}

		public static bool operator !=(Thickness x, Thickness y)
		{
			return !x.Equals(y);
		}
	}

	internal class ThicknessConverter : TypeConverter
	{
		/// <summary>
		/// Converts a array of object into an object with the specified properties.
		/// </summary>
		/// <param name="value">A instance object or null.</param>
		/// <param name="properties">A arrays of property names to return values for.</param>
		/// <returns>A array of objects that contains the property values of value.</returns>
		static internal object[] GetPropertyValues(object value, params string[] properties)
		{
			// Throws when value is null; returns null if any named property is missing, which
			// makes the callers skip the InstanceDescriptor.
			Type t = value.GetType();
			object[] pos = new object[properties.Length];
			for (int i = 0; i < properties.Length; i++)
			{
				System.Reflection.PropertyInfo info = t.GetProperty(properties[i]);
				if (info == null) return null;
				pos[i] = info.GetValue(value, null);
			}
			return pos;
		}

		public ThicknessConverter()
		{
		}

		// Returns a value indicating whether this converter can convert an object from a given type to the type of Thickness.
		public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
		{
			return (sourceType == typeof(string)) || base.CanConvertFrom(context, sourceType);
		}

		// Returns a value indicating whether this converter can convert an object from the type of Thickness to the specified type.
		public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
		{
			return (destinationType == typeof(InstanceDescriptor)) || base.CanConvertTo(context, destinationType);
		}

		// Converts an object to the type of this converter.
		public override object ConvertFrom(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
		{
			string text = value as string;
			if (text != null)
				text = text.Trim();

			if (string.IsNullOrEmpty(text)) return base.ConvertFrom(context, culture, value);

			if (culture == null) culture = System.Globalization.CultureInfo.CurrentCulture;

			string[] tokens = text.Split(new char[1] { culture.TextInfo.ListSeparator[0] });
			int[] vals = new int[tokens.Length];

			TypeConverter intConverter = TypeDescriptor.GetConverter(typeof(int));
			for (int i = 0; i < vals.Length; i++)
				vals[i] = (int)intConverter.ConvertFromString(context, culture, tokens[i]);

			switch (vals.Length)
			{
				case 1: return new Thickness(vals[0]);
				// Two values map to horizontal then vertical, matching the two-argument
				// constructor and the two-value output of ConvertTo.
				case 2: return new Thickness(vals[0], vals[1]);
				case 4: return new Thickness(vals[0], vals[1], vals[2], vals[3]);
			}

			throw new ArgumentException("Cannot parse string value into Thickness.");
		}

		// Converts an object to the type of this converter.
		public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destinationType)
		{
			if (destinationType == null) throw new ArgumentNullException("Missing destinationType.");

			if (destinationType == typeof(InstanceDescriptor))
			{
				System.Reflection.ConstructorInfo ci = typeof(Thickness).GetConstructor(new Type[4] { typeof(int), typeof(int), typeof(int), typeof(int) });
				if (ci != null)
				{
					object[] pos = GetPropertyValues(value, Prop);
					if (pos != null)
						return new InstanceDescriptor(ci, pos);
				}
			}

			if (value is Thickness)
			{
				Thickness rect = (Thickness)value;

				if (destinationType == typeof(string))
				{
					TypeConverter intConverter = TypeDescriptor.GetConverter(typeof(int));
					if (culture == null) culture = System.Globalization.CultureInfo.CurrentCulture;
					string separator = culture.TextInfo.ListSeparator + " ";
					string[] strings;

					if (rect.Left == rect.Right && rect.Left == rect.Top && rect.Left == rect.Bottom)
					{
						strings = new string[1];
						strings[0] = intConverter.ConvertToString(context, culture, rect.Left);
					}
					else if (rect.Left == rect.Right && rect.Top == rect.Bottom)
					{
						strings = new string[2];
						strings[0] = intConverter.ConvertToString(context, culture, rect.Left);
						strings[1] = intConverter.ConvertToString(context, culture, rect.Top);
					}
					else
					{
						strings = new string[4];
						strings[0] = intConverter.ConvertToString(context, culture, rect.Left);
						strings[1] = intConverter.ConvertToString(context, culture, rect.Top);
						strings[2] = intConverter.ConvertToString(context, culture, rect.Right);
						strings[3] = intConverter.ConvertToString(context, culture, rect.Bottom);
					}

					return string.Join(separator, strings);
				}

				if (destinationType == typeof(InstanceDescriptor))
				{
					System.Reflection.ConstructorInfo ci = typeof(Thickness).GetConstructor(new Type[4] { typeof(int), typeof(int), typeof(int), typeof(int) });
					if (ci != null)
						return new InstanceDescriptor(ci, new object[4] { rect.Left, rect.Top, rect.Right, rect.Bottom });
				}
			}

			return base.ConvertTo(context, culture, value, destinationType);
		}

		// Overridden. Returns whether changing a value on this object should require a call to CreateInstance to create a new value.
		public override bool GetCreateInstanceSupported(ITypeDescriptorContext context)
		{
			return true;
		}

		// Overridden. Creates an instance of Thickness using a PropertyDescriptorCollection.
		public override object CreateInstance(ITypeDescriptorContext context, IDictionary propertyValues)
		{
			// Null or non-int entries return null instead of throwing.
			if (propertyValues == null)  return null;

			object[] pos = new object[Prop.Length];
			for (int i = 0; i < pos.Length; i++)
			{
				pos[i] = propertyValues[Prop[i]];
				if (pos[i] == null || !(pos[i] is int)) return null;
			}
			return new Thickness((int)pos[0], (int)pos[1], (int)pos[2], (int)pos[3]);
		}

		private static string[] Prop = new string[4] { "Left", "Top", "Right", "Bottom" };

		// Overridden. Returns whether this object supports properties.
		public override bool GetPropertiesSupported(ITypeDescriptorContext context)
		{
			return true;
		}

		// Overridden. Returns a collection of properties for the type of array specified by the value parameter using the specified context and attributes.
		public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context, object value, Attribute[] attributes)
		{
			PropertyDescriptorCollection props = TypeDescriptor.GetProperties(typeof(Thickness), attributes);
			return props.Sort(Prop);
		}
	}
}
