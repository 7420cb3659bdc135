/*
 * Lays out an HTML list and draws a marker beside each item. The markers are kept as extra
 * ListMarker children next to the ListItem children. CountBullets rebuilds the markers whenever
 * their count or the list type no longer matches. OnPaint2 then pairs the n-th marker with the
 * n-th item and places it at the item's left edge, or at its right edge for right-to-left text.
 * Marker text comes from the list type and start number, using ToRomanNumeral and a static digit
 * table for Roman types.
 */
using System;
using System.Text;
using System.Drawing;
using Imaging.Framework;

namespace Imaging.Framework.Html
{
    //------------------------------------------------------------------------------
    internal class ListBlock : BlockElement
    {
        /// <summary>
        /// Gap between a marker and its item, in the same units as item.X.
        /// </summary>
        private const int _myIndent = 8;
        /// <summary>
        /// Left margin given to Roman lists of 18 or more items whose margin is smaller.
        /// </summary>
        private const int _maxIndent = 60;

        private static string[,] _romanValues;

        private ListType _type = ListType.Square;
        private int _startNumber = 1;
        /// <summary>
        /// Type the current markers were built for. It is null until the first build, so the first
        /// CountBullets always builds markers.
        /// </summary>
        private ListType? _builtType;
        
        public ListBlock(ListType listType)
        {
            _type = listType;
        }
        public ListBlock()
            : this(ListType.Disc)
        {
        }
        public ListType GetMarkerStyle()
        {
            return _type;
        }
        /// <summary>
        /// Requests a new layout only on a real change. The markers are rebuilt in the next
        /// CountBullets because _builtType no longer matches.
        /// </summary>
        public void SetMarkerStyle(ListType value)
        {
            if (_type != value)
            {
                _type = value;
                RequestLayout();
            }
        }
        public override void OnPaint2(Graphics graphics)
        {
            // Brings the markers in line with the items before the base layout runs.
            int count = CountBullets();
            if (Host != null)
            {
                // Roman lists of 18 or more items get at least _maxIndent of left margin, since
                // numerals such as 'XVIII.' are wide. The margin is changed on a copy and assigned
                // back to Host.
                if (Host.Margin.Left < _maxIndent && count >= 18)
                {
                    if (_type == ListType.RomanCapital || _type == ListType.Roman)
                    {
                        Thickness margin = Host.Margin;
                        margin.Left = _maxIndent;
                        Host.Margin = margin;
                    }
                }
            }

            base.OnPaint2(graphics);

            // layout bullets
            for (int i = 0; i < count; i++)
            {
                ListItem item = GetItem(i);
                ListMarker bullet = GetBullet(i);

                bullet.OnPaint2(graphics);

                // Right-to-left: the marker goes _myIndent past the item's right edge.
                // Left-to-right: the marker's width reaches to _myIndent before the item, and its
                // far-aligned style puts the text against that end. For example, an item at X 40
                // gives a marker at least 32 wide.
                if (this.IsRightToLeft)
                {
                    bullet.SetX(item.X + item.Width + _myIndent);
                }
                else
                {
                    bullet.SetWidth(Math.Max(bullet.Width, item.X - _myIndent));
                }
                bullet.SetY(item.Y);

                // FixedWidth is set before Arrange and cleared again by CountBullets at the start
                // of the next pass, so every pass begins with unfixed markers.
                bullet.SetFlag(ElementFlags.FixedWidth, true);
                bullet.SetEnabled(true);
                bullet.Arrange(false);
            }
            Arrange(false);
        }
        /// <summary>
        /// Paints only enabled children whose bounds, shifted by the parent's location, are
        /// visible, all clipped to parent. The earlier clip is restored afterwards so later
        /// painting is not limited to this list.
        /// </summary>
        public override void PaintChildren(Graphics graphics, Rectangle parent)
        {
            if (HasChildren)
            {
                Region oldClip = graphics.Clip;
                
                graphics.IntersectClip(parent);

                for (int i=0; i<this.Children.Count; i++)
                {
                    Element item = this.Children.GetElement(i);

                    if (item.IsEnabled)
                    {
                        Rectangle rcBackground = item.Bounds;
                        rcBackground.Offset(parent.Location);
                        if (graphics.IsVisible(rcBackground))
                        {
                            item.Paint(graphics, rcBackground);
                        }
                    }
                }
                
                graphics.Clip = oldClip;
            }
        }
        protected override void ApplyAttributes(HtmlTag info)
        {
            base.ApplyAttributes(info);

            // An ol tag defaults to decimal and any other tag to disc before the type attribute is
            // read. An unknown type value keeps that default.
            this._type = (info.GetTagName() == "ol") ? ListType.Decimal : ListType.Disc;
            string type = info.GetAttributes()["type"] as string;
            if (type != null )
            {
                // Symbol names are compared ignoring case. The numbering codes are compared on the
                // original text, so 'A' and 'a', and 'I' and 'i', stay distinct.
                string t = type.ToLower();
                if (t == "circle")
                    _type = ListType.Circle;
                else if (t == "square")
                    _type = ListType.Square;
                else if (t == "disc")
                    _type = ListType.Disc;
                else if (type == "1")
                    _type = ListType.Decimal;
                else if (type == "A")
                    _type = ListType.AlphabeticCapital;
                else if (type == "a")
                    _type = ListType.Alphabetic;
                else if (type == "I")
                    _type = ListType.RomanCapital;
                else if (type == "i")
                    _type = ListType.Roman;
            }

            string start = info.GetAttributes()["start"] as string;
            // start must begin with a digit, so negative values are ignored. A value that
            // int.Parse rejects, such as '5x' or a number too large for int, is swallowed and the
            // previous start number is kept.
            if (start != null && start.Length > 0 && char.IsDigit(start, 0))
            {
                try
                {
                    _startNumber = int.Parse(start);
                }
                catch
                {
                }
            }
        }
        /// <summary>
        /// Returns the number of ListItem children. Every existing marker first has FixedWidth
        /// cleared. If the marker count differs from the item count, or the type has changed, all
        /// markers are removed and recreated from _startNumber; for example, start 5 with three
        /// items gives 5, 6 and 7.
        /// </summary>
        private int CountBullets()
        {
            int count = 0;
            int countStales = 0;
            foreach (Element item in Children)
            {
                if (item is ListMarker)
                {
                    item.SetFlag(ElementFlags.FixedWidth, false);
                    ++countStales;
                }
                else if (item is ListItem)
                {
                    ++count;
                }
            }
            if (countStales != count || _builtType != _type)
            {
                _builtType = _type;
                // removes all of the previously added bullet items
                for (int i = 0; i < Children.Count && countStales > 0; i++)
                {
                    if (Children.GetElement(i) is ListMarker)
                    {
                        Children.RemoveAt(i);
                        // Steps back after RemoveAt because the next child has moved into index i.
                        --i;
                        --countStales;
                    }
                }
                for (int i = 0; i < count; i++)
                {
                    // adds new bullets
                    ListMarker bullet = new ListMarker(this, _startNumber + i);
                    bullet.SetFlag(ElementFlags.FixedWidth, false);
                    // New markers are added after the items, so GetBullet(n) and GetItem(n) pair
                    // up by order.
                    Children.Add(bullet);
                }
            }

            return count;
        }
        /// <summary>
        /// Returns the index-th ListItem among the children, skipping other kinds, or null when
        /// there are fewer.
        /// </summary>
        private ListItem GetItem(int index)
        {
            for (int i = 0; i < Children.Count; i++)
            {
                ListItem item = Children.GetElement(i) as ListItem;
                if (item != null)
                {
                    if (index == 0)
                    {
                        return item;
                    }
                    index--;
                }
            }
            return null;

        }
        /// <summary>
        /// Returns the index-th ListMarker among the children, or null when there are fewer.
        /// </summary>
        private ListMarker GetBullet(int index)
        {
            for (int i = 0; i < Children.Count; i++)
            {
                Element item = Children.GetElement(i);
                if (item is ListMarker)
                {
                    if (index == 0)
                    {
                        return (ListMarker)item;
                    }
                    index--;
                }
            }
            return null;
        }
        /// <summary>
        /// Builds the numeral one decimal digit at a time, from thousands down, taking each digit's
        /// text from _romanValues. For example, 1994 gives 'M', 'CM', 'XC' and 'IV', which make
        /// 'MCMXCIV'. Values outside 1 to 5999 come back as plain decimal.
        /// </summary>
        private static string ToRomanNumeral(int number)
        {
            if (number < 1 || number >= 6000)
            {
                // no Roman notation for numbers less than 1 and larger than 5,999
                return number.ToString();
            }

            StringBuilder converted = new StringBuilder(15);

            // one digit per power of ten, from the thousands down to the units
            for (int i = 0; i < 4; i++)
            {
                int pow = (int)Math.Pow(10, 3 - i);

                // current digit
                int num = number / pow;
                number = number - (num * pow);

                if (num > 0)
                {
                    // -1 because digits are 1 based, but the table rows are 0 based
                    converted.Append(_romanValues[num - 1, i]);
                }
            }

            return converted.ToString();
        }
        /// <summary>
        /// In the thousands column only rows 0 to 4 are filled, since 5999 is the largest value
        /// converted. Rows 5 to 8 of that column stay null and are never read.
        /// </summary>
        static ListBlock()
        {
            // lookup table: a row per digit, columns for thousands, hundreds, tens and units
            string[,] romanValues = new string[9, 4];
            romanValues[0, 0] = "M";
            romanValues[0, 1] = "C";
            romanValues[0, 2] = "X";
            romanValues[0, 3] = "I";

            romanValues[1, 0] = "MM";
            romanValues[1, 1] = "CC";
            romanValues[1, 2] = "XX";
            romanValues[1, 3] = "II";

            romanValues[2, 0] = "MMM";
            romanValues[2, 1] = "CCC";
            romanValues[2, 2] = "XXX";
            romanValues[2, 3] = "III";

            romanValues[3, 0] = "MMMM";
            romanValues[3, 1] = "CD";
            romanValues[3, 2] = "XL";
            romanValues[3, 3] = "IV";

            romanValues[4, 0] = "MMMMM";
            romanValues[4, 1] = "D";
            romanValues[4, 2] = "L";
            romanValues[4, 3] = "V";

            romanValues[5, 1] = "DC";
            romanValues[5, 2] = "LX";
            romanValues[5, 3] = "VI";

            romanValues[6, 1] = "DCC";
            romanValues[6, 2] = "LXX";
            romanValues[6, 3] = "VII";

            romanValues[7, 1] = "DCCC";
            romanValues[7, 2] = "LXXX";
            romanValues[7, 3] = "VIII";

            romanValues[8, 1] = "CM";
            romanValues[8, 2] = "XC";
            romanValues[8, 3] = "IX";

            _romanValues = romanValues;
        }


        /// <summary>
        /// Text element showing one list marker. Its text and style are fixed at creation from the
        /// list's current type and the item's number.
        /// </summary>
        private class ListMarker : TextElement
        {
            private const string _discString = "l";
            private const string _squareString = "n";
            private const string _circleString = "¡";

            /// <summary>
            /// Shared by every left-to-right marker. Right-to-left markers get clones, so setting
            /// RightToLeft leaves the shared styles unchanged.
            /// </summary>
            private static TextStyle _bulletSet, _spanSet;

            /// <summary>
            /// Both styles align text to the far side horizontally. The symbol style also aligns
            /// far vertically and uses a 6-point Wingdings font, in which the symbol strings are
            /// drawn.
            /// </summary>
            static ListMarker()
            {
                _spanSet = HtmlHelper.CreateStyle();
                _spanSet.HorizontalAlignment = SpacingMode.Far;

                _bulletSet = _spanSet.Clone();
                _bulletSet.Font = new System.Drawing.Font("Wingdings", 6);
                _bulletSet.VerticalAlignment = SpacingMode.Far;
            }
            public ListMarker(ListBlock info, int aItemNumber)
            {
                bool symbol = false;
                switch (info.GetMarkerStyle())
                {
                    case ListType.None:
                        SetText(null);
                        break;
                    case ListType.Square:
                        symbol = true;
                        SetText(_squareString);
                        break;
                    case ListType.Circle:
                        symbol = true;
                        SetText(_circleString);
                        break;
                    case ListType.Disc:
                        symbol = true;
                        SetText(_discString);
                        break;
                    case ListType.Decimal:
                        SetText(aItemNumber.ToString() + ".");
                        break;
                    case ListType.Alphabetic:
                        // The letter counts from 'a', so item 1 gives 'a.' and item 3 gives 'c.'.
                        SetText(((char)(aItemNumber + 'a' - 1)).ToString() + ".");
                        break;
                    case ListType.AlphabeticCapital:
                        SetText(((char)(aItemNumber + 'A' - 1)).ToString() + ".");
                        break;
                    case ListType.Roman:
                        // Lowercase Roman is the capital numeral lowercased, so 4 gives 'iv.'.
                        SetText(ListBlock.ToRomanNumeral(aItemNumber).ToLower() + ".");
                        break;
                    case ListType.RomanCapital:
                        SetText(ListBlock.ToRomanNumeral(aItemNumber) + ".");
                        break;
                }

                if (symbol)
                {
                    // adjust line height
                    SetHeight(TextStyle.ResolveFont(info).Height - 2);

                    if (info.IsRightToLeft)
                    {
                        SetHost(_bulletSet.Clone());
                        Host.RightToLeft = true;
                    }
                    else
                    { 
                        SetHost(_bulletSet);
                    }
                }
                else
                {
                    if (info.IsRightToLeft)
                    {
                        SetHost(_spanSet.Clone());
                        Host.RightToLeft = true;
                    }
                    else
                    { 
                        SetHost(_spanSet);
                    }
                }
            }

        }
    }
}	
