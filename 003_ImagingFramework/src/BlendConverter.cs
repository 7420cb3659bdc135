/*
 * Converts a GDI+ Blend to and from text of the form "position,factor;position,factor", and
 * handles only string values. ConvertTo writes every position and factor pair with the invariant
 * culture. ConvertFrom parses such text back, then checks range and order before it builds a new
 * Blend. Instance creation through the converter is turned off.
 */
namespace Imaging.Framework
{
    using System;
    using System.ComponentModel;
    using System.Drawing.Drawing2D;
    using System.Globalization;
    using System.Text;

    internal class BlendConverter : TypeConverter
    {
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
            Blend blend = value as Blend;
            if ((blend != null) && (destinationType == typeof(string)))
            {
                StringBuilder builder = new StringBuilder();
                // Pairs are written in index order, with ';' before every pair but the first, and
                // each number is rounded to at most two decimals. Positions {0, 0.5, 1} with
                // factors {0, 0.333, 1} give "0,0;0.5,0.33;1,1". The invariant culture keeps '.'
                // as the decimal mark, so it never collides with the ',' and ';' separators.
                for (int i = 0; i < blend.Factors.Length; i++)
                {
                    StringBuilder builder2 = builder;
                    CultureInfo invariantCulture = CultureInfo.InvariantCulture;
                    object[] objArray1 = new object[] { (i == 0) ? string.Empty : ";", blend.Positions[i], blend.Factors[i] };
                    builder2.AppendFormat(invariantCulture, "{0}{1:0.##},{2:0.##}", objArray1);
                }
                return builder.ToString();
            }
            return base.ConvertTo(context, culture, value, destinationType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            Blend blend = null;
            string s = value as string;
            // Null, empty or whitespace-only input falls through and returns null rather than
            // throwing.
            if (s != null)
            {
                s = s.Trim();
            }
            if (!string.IsNullOrEmpty(s))
            {
                string[] strArray = s.Split(new char[] { ';' });
                int length = strArray.Length;
                if (length > 0)
                {
                    NumberStyles any = NumberStyles.Any;
                    CultureInfo invariantCulture = CultureInfo.InvariantCulture;
                    float[] positions = new float[length];
                    float[] factors = new float[length];
                    for (int i = 0; i < length; i++)
                    {
                        // Each segment must split into exactly two parts, so a trailing ';' or a
                        // missing ',' throws. "0,0;1,1" parses to positions {0, 1} and factors {0,
                        // 1}.
                        string[] strArray2 = strArray[i].Split(new char[] { ',' });
                        if (strArray2.Length != 2)
                        {
                            throw new ArgumentException("Invalid Blend string: format is 'p1,f1;p2,f2;...' where p are positions and f are factors between 0 and 1.");
                        }
                        if (!float.TryParse(strArray2[0], any, invariantCulture, out positions[i]) || !float.TryParse(strArray2[1], any, invariantCulture, out factors[i]))
                        {
                            throw new ArgumentException("Invalid Blend string: can't parse float values.");
                        }
                    }
                    // Range and order are checked only after every pair has parsed, so a parse
                    // error is reported first. The endpoints must be exactly 0 and 1.
                    if ((positions[0] != 0f) || (positions[length - 1] != 1f))
                    {
                        throw new ArgumentException("Invalid Blend string: first position must be 0, last must be 1.");
                    }
                    // Every position and factor must lie within [0, 1], and a position lower than
                    // the one before it is rejected.
                    for (int j = 0; j < length; j++)
                    {
                        if (((factors[j] < 0f) || (factors[j] > 1f)) || ((positions[j] < 0f) || (positions[j] > 1f)))
                        {
                            throw new ArgumentException("Invalid Blend string: positions and factors must be between 0 and 1.");
                        }
                        if ((j > 0) && (positions[j] < positions[j - 1]))
                        {
                            throw new ArgumentException("Invalid Blend string: positions are not strictly ascending.");
                        }
                    }
                    // The Blend is sized to the pair count and then given the parsed arrays.
                    blend = new Blend(length);
                    blend.Positions = positions;
                    blend.Factors = factors;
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
