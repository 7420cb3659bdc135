/*
 * Converts a GDI+ ColorBlend to and from text of the form "position,color;position,color", and
 * handles only string values. Colors are turned to and from text by the framework's Color
 * TypeConverter, which is fetched once in the static constructor and always called with the
 * invariant culture. ConvertTo writes each position with its color. ConvertFrom parses the text,
 * checks positions and colors, and builds a new ColorBlend. Instance creation through the
 * converter is turned off.
 */
namespace Imaging.Framework
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Globalization;
    using System.Text;

    internal class ColorBlendConverter : TypeConverter
    {
        /// <summary>
        /// Shared by ColorToString and StringToColor, and set once when the type is first used.
        /// </summary>
        private static TypeConverter converter;

        static ColorBlendConverter()
        {
            ColorBlendConverter.converter = TypeDescriptor.GetConverter(typeof(Color));
        }

        private static string ColorToString(Color value)
        {
            return ColorBlendConverter.converter.ConvertToString(null, CultureInfo.InvariantCulture, value);
        }

        private static Color StringToColor(string value)
        {
            return (Color)ColorBlendConverter.converter.ConvertFromString(null, CultureInfo.InvariantCulture, value);
        }

        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            return (sourceType == typeof(string));
        }

        public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
        {
            return (destinationType == typeof(string));
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            ColorBlend blend = value as ColorBlend;
            if ((blend != null) && (destinationType == typeof(string)))
            {
                StringBuilder builder = new StringBuilder();
                // Each entry becomes the position rounded to two decimals, a ',' and the color
                // text, with ';' between entries. The invariant culture keeps the decimal mark as
                // '.' so it cannot be taken for a separator.
                for (int i = 0; i < blend.Positions.Length; i++)
                {
                    StringBuilder builder2 = builder;
                    CultureInfo invariantCulture = CultureInfo.InvariantCulture;
                    object[] objArray1 = new object[] { (i == 0) ? string.Empty : ";", blend.Positions[i], ColorToString(blend.Colors[i]) };
                    builder2.AppendFormat(invariantCulture, "{0}{1:0.##},{2}", objArray1);
                }
                return builder.ToString();
            }
            return base.ConvertTo(context, culture, value, destinationType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            ColorBlend blend = null;
            string s = value as string;
            if (s != null)
            {
                s = s.Trim();
            }
            // Null, empty or whitespace-only text returns null instead of throwing.
            if (!string.IsNullOrEmpty(s))
            {
                string[] strArray = s.Split(new char[] { ';' });
                int length = strArray.Length;
                if (length > 0)
                {
                    NumberStyles any = NumberStyles.Any;
                    CultureInfo invariantCulture = CultureInfo.InvariantCulture;
                    float[] positions = new float[length];
                    Color[] colors = new Color[length];
                    for (int i = 0; i < length; i++)
                    {
                        // The color part goes to StringToColor as it is, so it must hold no ',' of
                        // its own. Otherwise the segment yields more than two parts and is
                        // rejected.
                        string[] strArray2 = strArray[i].Split(new char[] { ',' });
                        if (strArray2.Length != 2)
                        {
                            throw new ArgumentException("Invalid ColorBlend string: format is 'p1,c1;p2,c2;...' where p are positions between 0 and 1 and c are colors.");
                        }
                        if (!float.TryParse(strArray2[0], any, invariantCulture, out positions[i]))
                        {
                            throw new ArgumentException("Invalid ColorBlend string: can't parse float position value.");
                        }
                        colors[i] = StringToColor(strArray2[1]);
                    }
                    // The first position must be exactly 0 and the last exactly 1, so
                    // "0,Red;1,Blue" passes while "0.1,Red;1,Blue" throws.
                    if ((positions[0] != 0f) || (positions[length - 1] != 1f))
                    {
                        throw new ArgumentException("Invalid ColorBlend string: first position must be 0, last must be 1.");
                    }
                    // Each position must lie in [0, 1], and none may be lower than the one before
                    // it. Text that the Color converter turns into an empty color is refused.
                    for (int j = 0; j < length; j++)
                    {
                        if ((positions[j] < 0f) || (positions[j] > 1f))
                        {
                            throw new ArgumentException("Invalid ColorBlend string: positions must be between 0 and 1.");
                        }
                        if ((j > 0) && (positions[j] < positions[j - 1]))
                        {
                            throw new ArgumentException("Invalid ColorBlend string: positions are not strictly ascending.");
                        }
                        if (colors[j].IsEmpty)
                        {
                            throw new ArgumentException("Invalid ColorBlend string: empty colors are not allowed.");
                        }
                    }
                    // The entry count sizes the ColorBlend before the parsed arrays replace its
                    // own.
                    blend = new ColorBlend(length);
                    blend.Positions = positions;
                    blend.Colors = colors;
                }
            }
            return blend;
        }

        public override bool GetCreateInstanceSupported(ITypeDescriptorContext context)
        {
            return false;
        }
    }
}
