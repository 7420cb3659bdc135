using System;
using System.Collections;
using System.Drawing;
using System.Globalization;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace Imaging.Framework.Html
{
	/// <summary>
	/// The style engine of the HTML reader: a style sheet (built-in tag styles, then the document's
	/// &lt;style&gt; blocks and linked sheets) giving the properties of a selector (tag, .class,
	/// #id), the parsers of CSS declarations and HTML attribute values, and ApplyInfo, which turns
	/// those properties into a new TextStyle.
	/// </summary>
	internal class HtmlHelper
	{
		/// <summary>The properties a style sheet or attribute can set.</summary>
		public enum Key
		{
			BackColor, ForeColor, ContentAlignment, BorderThickness, BorderColor, Width, Height,
			Padding, Margin, FontFamily, FontSize, FontScale, FontBold, FontItalic, FontUnderline,
			FontStrikeout, Cursor, WordWrap,
		}

		// Points of the HTML font sizes 1 to 7.
		private static readonly float[] FontSizes = { 7.5f, 10f, 12f, 13.5f, 18f, 24f, 36f };

		private const string DefaultSheet =
			"b, strong { font-weight: bold } i, em, cite, dfn, var, address { font-style: italic } " +
			"u, ins { text-decoration: underline } s, strike, del { text-decoration: line-through } " +
			"code, tt, kbd, samp, pre { font-family: Courier New } pre { white-space: pre } " +
			"h1 { font-size: 2em; font-weight: bold } h2 { font-size: 1.5em; font-weight: bold } " +
			"h3 { font-size: 1.17em; font-weight: bold } h4 { font-weight: bold } " +
			"h5 { font-size: 0.83em; font-weight: bold } h6 { font-size: 0.67em; font-weight: bold } " +
			"center { text-align: center } small { font-size: smaller } big { font-size: larger } " +
			"a { color: blue; text-decoration: underline; cursor: hand } " +
			"blockquote { margin: 0 40px }";

		private static readonly Hashtable s_defaultRules = ParseSheet(DefaultSheet);

		private readonly string _baseUrl;
		private readonly bool _loadImages;
		private readonly Hashtable _rules;

		public HtmlHelper(string baseUrl, bool loadImages)
		{
			_baseUrl = baseUrl ?? string.Empty;
			_loadImages = loadImages;
			_rules = new Hashtable(s_defaultRules);
		}

		/// <summary>Returns the properties of a selector ("p", ".note", "#top"), or null.</summary>
		public Hashtable GetTagProperties(string selector)
		{
			return selector == null ? null : _rules[selector.ToLowerInvariant()] as Hashtable;
		}

		/// <summary>Adds the rules of a style sheet; later rules override earlier properties.</summary>
		public void AddStyles(string css)
		{
			AddStyles(_rules, css);
		}

		public void AddStylesFromLink(string href)
		{
			if (href == null || href.Length == 0)
				return;
			string css = ContentLoader.ReadTextFrom(_baseUrl, href, false);
			if (css != null)
				this.AddStyles(css);
		}

		private static Hashtable ParseSheet(string css)
		{
			Hashtable rules = new Hashtable();
			AddStyles(rules, css);
			return rules;
		}

		private static void AddStyles(Hashtable rules, string css)
		{
			if (css == null)
				return;
			css = Regex.Replace(css, @"/\*.*?\*/|<!--|-->", " ", RegexOptions.Singleline);
			foreach (Match m in Regex.Matches(css, @"([^{}]+)\{([^}]*)\}"))
			{
				Hashtable props = ProcessAttribute(m.Groups[2].Value);
				foreach (string sel in m.Groups[1].Value.Split(','))
				{
					string key = sel.Trim().ToLowerInvariant();
					if (key.Length == 0)
						continue;
					Hashtable merged = rules[key] is Hashtable ? (Hashtable)((Hashtable)rules[key]).Clone() : new Hashtable();
					foreach (DictionaryEntry p in props)
						merged[p.Key] = p.Value;
					rules[key] = merged;
				}
			}
		}

		/// <summary>Parses CSS declarations ("color: red; font-weight: bold") into properties.</summary>
		public static Hashtable ProcessAttribute(string css)
		{
			Hashtable hash = new Hashtable();
			if (css == null)
				return hash;
			Thickness padding = Thickness.Empty, margin = Thickness.Empty;
			foreach (string decl in css.Split(';'))
			{
				int colon = decl.IndexOf(':');
				if (colon < 0)
					continue;
				string name = decl.Substring(0, colon).Trim().ToLowerInvariant();
				string value = decl.Substring(colon + 1).Trim();
				string lower = value.ToLowerInvariant();
				switch (name)
				{
					case "color": hash[Key.ForeColor] = ToBrush(value); break;
					case "background":
					case "background-color": hash[Key.BackColor] = ToBrush(value); break;
					case "text-align": hash[Key.ContentAlignment] = ToAlignment(value); break;
					case "font-family": hash[Key.FontFamily] = ToFontFamily(value); break;
					case "font-weight": hash[Key.FontBold] = lower.StartsWith("bold") || ToInt(lower) >= 600; break;
					case "font-style": hash[Key.FontItalic] = lower == "italic" || lower == "oblique"; break;
					case "text-decoration":
						hash[Key.FontUnderline] = lower.Contains("underline");
						hash[Key.FontStrikeout] = lower.Contains("line-through");
						break;
					case "font-size":
						if (lower == "smaller" || lower == "larger")
							hash[Key.FontScale] = lower == "smaller" ? 0.83f : 1.2f;
						else if (lower.EndsWith("em") || lower.EndsWith("%"))
							hash[Key.FontScale] = ToFloat(lower) / (lower.EndsWith("%") ? 100f : 1f);
						else if (ToFloat(lower) > 0)
							hash[Key.FontSize] = lower.EndsWith("px") ? ToFloat(lower) * 72f / 96f : ToFloat(lower);
						break;
					case "width": hash[Key.Width] = ToInt(value); break;
					case "height": hash[Key.Height] = ToInt(value); break;
					case "padding": hash[Key.Padding] = padding = ToSides(value); break;
					case "margin": hash[Key.Margin] = margin = ToSides(value); break;
					case "padding-left": padding.Left = ToInt(value); hash[Key.Padding] = padding; break;
					case "padding-top": padding.Top = ToInt(value); hash[Key.Padding] = padding; break;
					case "padding-right": padding.Right = ToInt(value); hash[Key.Padding] = padding; break;
					case "padding-bottom": padding.Bottom = ToInt(value); hash[Key.Padding] = padding; break;
					case "margin-left": margin.Left = ToInt(value); hash[Key.Margin] = margin; break;
					case "margin-top": margin.Top = ToInt(value); hash[Key.Margin] = margin; break;
					case "margin-right": margin.Right = ToInt(value); hash[Key.Margin] = margin; break;
					case "margin-bottom": margin.Bottom = ToInt(value); hash[Key.Margin] = margin; break;
					case "border-width": hash[Key.BorderThickness] = ToSides(value); break;
					case "border-color": hash[Key.BorderColor] = ToBrush(value); break;
					case "border":
						foreach (string part in value.Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
						{
							if (char.IsDigit(part[0]))
								hash[Key.BorderThickness] = new Thickness(ToInt(part));
							else if (ToColor(part) != Color.Empty)
								hash[Key.BorderColor] = ToBrush(part);
						}
						break;
					case "cursor": hash[Key.Cursor] = lower == "hand" || lower == "pointer" ? Cursors.Hand : lower == "text" ? Cursors.IBeam : Cursors.Default; break;
					case "white-space": hash[Key.WordWrap] = lower != "pre" && lower != "nowrap"; break;
				}
			}
			return hash;
		}

		/// <summary>
		/// Returns a copy of style (or a new style) with the properties applied; the font is derived
		/// from the style's own font or the one the owner inherits.
		/// </summary>
		public static TextStyle ApplyInfo(TextStyle style, Element owner, Hashtable hash, bool rtl)
		{
			TextStyle result = style != null ? style.Clone() : CreateStyle();
			result.RightToLeft = rtl;
			Font font = result.Font ?? (owner != null ? TextStyle.ResolveFont(owner) : TextStyle.RootStyle.Font);
			string family = font.FontFamily.Name;
			float size = font.SizeInPoints;
			FontStyle fontStyle = font.Style;
			bool fontChanged = false;
			foreach (DictionaryEntry e in hash)
			{
				if (e.Value == null)
					continue;
				switch ((Key)e.Key)
				{
					case Key.BackColor: result.FillBrush = (Brush)e.Value; break;
					case Key.ForeColor: result.ForegroundBrush = (Brush)e.Value; break;
					case Key.ContentAlignment: result.HorizontalAlignment = (SpacingMode)e.Value; break;
					case Key.BorderThickness: result.Border = (Thickness)e.Value; break;
					case Key.BorderColor: result.BackgroundBrush = (Brush)e.Value; break;
					case Key.Width: result.StartIndex = (int)e.Value; break;
					case Key.Height: result.EndIndex = (int)e.Value; break;
					case Key.Padding: result.Padding = (Thickness)e.Value; break;
					case Key.Margin: result.Margin = (Thickness)e.Value; break;
					case Key.Cursor: result.Cursor = (Cursor)e.Value; break;
					case Key.WordWrap: result.WordWrap = (bool)e.Value; break;
					case Key.FontFamily: family = (string)e.Value; fontChanged = true; break;
					case Key.FontSize: size = (float)e.Value; fontChanged = true; break;
					case Key.FontScale: size = font.SizeInPoints * (float)e.Value; fontChanged = true; break;
					case Key.FontBold: fontStyle = SetStyle(fontStyle, FontStyle.Bold, (bool)e.Value); fontChanged = true; break;
					case Key.FontItalic: fontStyle = SetStyle(fontStyle, FontStyle.Italic, (bool)e.Value); fontChanged = true; break;
					case Key.FontUnderline: fontStyle = SetStyle(fontStyle, FontStyle.Underline, (bool)e.Value); fontChanged = true; break;
					case Key.FontStrikeout: fontStyle = SetStyle(fontStyle, FontStyle.Strikeout, (bool)e.Value); fontChanged = true; break;
				}
			}
			if (fontChanged && size > 0)
				result.Font = new Font(family, size, fontStyle, GraphicsUnit.Point);
			return result;
		}

		private static FontStyle SetStyle(FontStyle style, FontStyle flag, bool on)
		{
			return on ? style | flag : style & ~flag;
		}

		/// <summary>A new, empty style for an HTML element.</summary>
		public static TextStyle CreateStyle()
		{
			return new TextStyle();
		}

		/// <summary>Parses a colour: #rgb, #rrggbb, rgb(r, g, b) or a colour name; Color.Empty if none.</summary>
		public static Color ToColor(string value)
		{
			string s = (value ?? string.Empty).Trim();
			try
			{
				if (s.StartsWith("#") && s.Length == 4)
					s = "#" + s[1] + s[1] + s[2] + s[2] + s[3] + s[3];
				if (s.StartsWith("#") && s.Length == 7)
					return Color.FromArgb(int.Parse(s.Substring(1), NumberStyles.HexNumber) | unchecked((int)0xFF000000));
				Match m = Regex.Match(s, @"^rgb\s*\(\s*(\d+)\s*,\s*(\d+)\s*,\s*(\d+)\s*\)$", RegexOptions.IgnoreCase);
				if (m.Success)
					return Color.FromArgb(Math.Min(255, int.Parse(m.Groups[1].Value)), Math.Min(255, int.Parse(m.Groups[2].Value)), Math.Min(255, int.Parse(m.Groups[3].Value)));
			}
			catch (FormatException)
			{
				return Color.Empty;
			}
			Color named = Color.FromName(s);
			return named.IsKnownColor ? named : Color.Empty;
		}

		/// <summary>A solid brush of the colour value, or null when it names no colour.</summary>
		public static Brush ToBrush(string value)
		{
			Color c = ToColor(value);
			return c.IsEmpty ? null : new SolidBrush(c);
		}

		/// <summary>left, center, right, justify as a boxed SpacingMode; null for anything else.</summary>
		public static object ToAlignment(string value)
		{
			switch ((value ?? string.Empty).Trim().ToLowerInvariant())
			{
				case "left": return SpacingMode.Leading;
				case "center":
				case "middle": return SpacingMode.Center2;
				case "right": return SpacingMode.Trailing;
				case "justify": return SpacingMode.Distribute;
			}
			return null;
		}

		/// <summary>The leading whole number of a value ("12px" gives 12, "-3" gives -3); 0 if none.</summary>
		public static int ToInt(string value)
		{
			return (int)ToFloat(value);
		}

		private static float ToFloat(string value)
		{
			Match m = Regex.Match(value ?? string.Empty, @"^\s*([+-]?\d*\.?\d+)");
			return m.Success ? float.Parse(m.Groups[1].Value, CultureInfo.InvariantCulture) : 0f;
		}

		/// <summary>The page margins of leftmargin, topmargin, rightmargin, bottommargin; unset sides keep def.</summary>
		public static object ToThickness(IDictionary attrs, Thickness def)
		{
			Thickness t = def;
			if (attrs["leftmargin"] is string) t.Left = ToInt((string)attrs["leftmargin"]);
			if (attrs["topmargin"] is string) t.Top = ToInt((string)attrs["topmargin"]);
			if (attrs["rightmargin"] is string) t.Right = ToInt((string)attrs["rightmargin"]);
			if (attrs["bottommargin"] is string) t.Bottom = ToInt((string)attrs["bottommargin"]);
			return t;
		}

		// CSS sides: one value for all, two for vertical and horizontal, four clockwise from top.
		private static Thickness ToSides(string value)
		{
			string[] p = value.Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
			int top = p.Length > 0 ? ToInt(p[0]) : 0;
			int right = p.Length > 1 ? ToInt(p[1]) : top;
			int bottom = p.Length > 2 ? ToInt(p[2]) : top;
			int left = p.Length > 3 ? ToInt(p[3]) : right;
			return new Thickness(left, top, right, bottom);
		}

		/// <summary>The first family of a list ("Verdana, Arial") that is installed, else the first named.</summary>
		public static object ToFontFamily(string value)
		{
			string first = null;
			foreach (string part in value.Split(','))
			{
				string name = part.Trim().Trim('"', '\'');
				if (name.Length == 0)
					continue;
				if (first == null)
					first = name;
				foreach (FontFamily f in FontFamily.Families)
					if (string.Compare(f.Name, name, true) == 0)
						return f.Name;
			}
			return first;
		}

		/// <summary>
		/// The point size of an HTML font size: 1 to 7, or +n / -n relative to the size of the
		/// owner's current font. Returns 0 for a value that is no size.
		/// </summary>
		public static float ToEm(string value, TextStyle style, Element owner)
		{
			int n = ToInt(value);
			string s = value.Trim();
			if (s.StartsWith("+") || s.StartsWith("-"))
			{
				Font font = style != null && style.Font != null ? style.Font : owner != null ? TextStyle.ResolveFont(owner) : null;
				int current = 3;
				if (font != null)
					for (current = 1; current < FontSizes.Length && FontSizes[current - 1] < font.SizeInPoints; current++) ;
				n += current;
			}
			else if (n <= 0)
				return 0f;
			return FontSizes[Math.Max(1, Math.Min(7, n)) - 1];
		}
	}
}
