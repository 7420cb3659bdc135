/*
 * Sits between the HTML tokenizer and the element builder. ReadNextElement moves the tokenizer
 * forward and handles style, link, script, title, comment and meta tokens itself, so callers see
 * only content tags and text. Style sheets met along the way are added to an HtmlHelper, which the
 * Apply methods later query by tag name, class and id. Each Apply method gathers values into a
 * table keyed by HtmlHelper.Key, and HtmlHelper.ApplyInfo derives a new TextStyle from the
 * inherited one; most return the inherited style when there is nothing to apply. Attribute reads
 * always refer to the token read last, so the Apply methods must run before the next
 * ReadNextElement.
 */
using System;
using System.Collections;
using System.Drawing;
using Imaging.Framework;
using System.Windows.Forms;


namespace Imaging.Framework.Html
{
    internal class HtmlTag
    {
        /// <summary>
        /// Collects CSS rules from style blocks and linked sheets as they are read. It is built
        /// from the element's Src() and LoadImages() values.
        /// </summary>
        private HtmlHelper _styleSheetInfo;
        private HtmlTokenizer _textLexer;
        /// <summary>
        /// Taken from the element at construction, passed to every ApplyInfo call, and changeable
        /// later through SetRightToLeft.
        /// </summary>
        private bool _rightToLeft;

        /// <summary>
        /// Each HtmlTag owns its own tokenizer over the element's Html() text, so reading starts at
        /// the beginning of that text.
        /// </summary>
        public HtmlTag(BodyElement setter)
        {
            _styleSheetInfo = new HtmlHelper(setter.Src(), setter.LoadImages());
            _textLexer = new HtmlTokenizer(setter.Html());
            _rightToLeft = setter.IsRightToLeft;
        }
        internal bool IsRightToLeft()
        {
            return _rightToLeft;
        }

        internal void SetRightToLeft(bool value)
        {
            _rightToLeft = value;
        }

        /// <summary>
        /// Maps HTML presentation attributes of the current tag to style keys. tagAttributes
        /// chooses which names count, and its order matters for the margin and spacing cases. The
        /// switch matches names by exact lowercase text, while the lookup in the tag's attributes
        /// ignores case.
        /// </summary>
        public TextStyle ApplyPresentationAttributes(TextStyle oldFont, Element owner, string[] tagAttributes)
        {
            Hashtable hash = new Hashtable(StringComparer.InvariantCultureIgnoreCase);

            bool first = true;
            int left = 0;
            int top = 0;
            // check attributes
            foreach (string att in tagAttributes)
            {
                string val = GetAttributes()[att] as string;
                // A bare 'border' attribute, as in <table border>, is stored by the tokenizer with
                // a null value. Its presence alone is read as a width of 1.
                if (val == null && att == "border")
                {
                    if (GetAttributes().Contains(att))
                    {
                        val = "1";
                    }
                }
                if (val != null)
                {
                    object att2;
                    switch (att)
                    {
                        case "bgcolor":
                            att2 = HtmlHelper.ToBrush(val);
                            hash[HtmlHelper.Key.BackColor] = att2;
                            break;
                        case "align":
                            att2 = HtmlHelper.ToAlignment(val);
                            hash[HtmlHelper.Key.ContentAlignment] = att2;
                            break;
                        case "border":
                            att2 = new Thickness(HtmlHelper.ToInt(val));
                            hash[HtmlHelper.Key.BorderThickness] = att2;
                            break;
                        case "bordercolor":
                            att2 = HtmlHelper.ToBrush(val);
                            hash[HtmlHelper.Key.BorderColor] = att2;
                            break;

                        case "width":
                            att2 = HtmlHelper.ToInt(val);
                            hash[HtmlHelper.Key.Width] = att2;
                            break;
                        case "height":
                            att2 = HtmlHelper.ToInt(val);
                            hash[HtmlHelper.Key.Height] = att2;
                            break;

                        case "leftmargin":
                        case "topmargin":
                        case "rightmargin":
                        case "bottommargin":
                            // HtmlHelper.ToThickness reads all four margin attributes from the tag
                            // at once. Only the first margin name with a value is handled;
                            // continue skips the others.
                            if (!first)
                            {
                                continue;
                            }
                            // The inherited padding is the starting thickness, or zero when there
                            // is no inherited style.
                            Thickness margin = oldFont != null ? oldFont.Padding : new Thickness(0);
                            hash[HtmlHelper.Key.Padding] = HtmlHelper.ToThickness(GetAttributes(), margin);
                            first = false;
                            break;
                        // hspace and vspace share left and top, so each writes a margin combining
                        // both values seen so far. With hspace=4 and vspace=2 the key ends as
                        // Thickness(4,2,4,2) in either order.
                        case "hspace":
                            left = HtmlHelper.ToInt(val);
                            hash[HtmlHelper.Key.Margin] = new Thickness(left, top, left, top);
                            break;
                        case "vspace":
                            top = HtmlHelper.ToInt(val);
                            hash[HtmlHelper.Key.Margin] = new Thickness(left, top, left, top);
                            break;
                    }
                }
            }

            if (hash.Count > 0)
            {
                return HtmlHelper.ApplyInfo(oldFont, owner, hash, _rightToLeft);

            }
            return oldFont;
        }
        public TextStyle ApplyTagStyles(TextStyle oldFont, Element owner)
        {
            return ApplyStyleRules(oldFont, owner, GetTagName());
        }

        /// <summary>
        /// Builds the cascade for the current tag. Rules for the tag name come first, then
        /// '.class', then '#id', then the inline style attribute. Each is merged over the previous
        /// one, so later sources win for the same key. For example, class="note" is looked up as
        /// '.note'.
        /// </summary>
        public TextStyle ApplyStyleRules(TextStyle oldFont, Element owner, string tagName)
        {
            // get styles from tag
           Hashtable hash = _styleSheetInfo.GetTagProperties(tagName);

            // get class and id
            string css = GetAttributes()["class"] as string;
            if (css != null && css.Length > 0)
            {
                Hashtable hashClass = _styleSheetInfo.GetTagProperties("." + css);
                if (hashClass != null && hashClass.Count > 0)
                {
                    hash = MergeHash(hash, hashClass);
                }
            }

            string id = GetAttributes()["id"] as string;
            if (id != null && id.Length > 0)
            {
                Hashtable hashId = _styleSheetInfo.GetTagProperties("#" + id);
                if (hashId != null && hashId.Count > 0)
                {
                    hash = MergeHash(hash, hashId);
                }
            }

            string style = GetAttributes()["style"] as string;
            if (style !=null && style.Length >0)
            {
                Hashtable att = HtmlHelper.ProcessAttribute(style);
                if (att != null && att.Count > 0)
                {
                    hash = MergeHash(hash, att);
                }

            }

            if (hash != null && hash.Count > 0)
            {
                return HtmlHelper.ApplyInfo(oldFont, owner, hash, _rightToLeft);
            }
            return oldFont;
        }

        /// <summary>
        /// Returns a copy, so the tables passed in, including the style sheet's own, stay
        /// unchanged. Keys from hashNew overwrite matching keys. Every key in hashNew must be an
        /// HtmlHelper.Key, or the foreach cast throws.
        /// </summary>
        private static Hashtable MergeHash(Hashtable hashOld, Hashtable hashNew)
        {
            hashOld = (hashOld != null) ? (Hashtable)hashOld.Clone() : new Hashtable(StringComparer.InvariantCultureIgnoreCase);

            foreach (HtmlHelper.Key key in hashNew.Keys)
            {
                hashOld[key] = hashNew[key];
            }
            return hashOld;
        }
        /// <summary>
        /// Handles the face, size and color attributes. If any of the three is present the style is
        /// rebuilt, even when every present value is empty; ApplyInfo then gets an empty table.
        /// </summary>
        public TextStyle ApplyFontAttributes(TextStyle oldFont, Element owner)
        {
            string face = GetAttributes()["face"] as string;
            string size = GetAttributes()["size"] as string;
            string color = GetAttributes()["color"] as string;
            if (face == null && size == null && color == null)
            {
                return oldFont;
            }
            Hashtable ht = new Hashtable(StringComparer.InvariantCultureIgnoreCase);

            // <basefont face="font.ttf">
            if (face != null && face.Length > 0)
            {
                ht[HtmlHelper.Key.FontFamily] = HtmlHelper.ToFontFamily(face);
            }

            // <basefont size="7"> //<basefont size="+7">
            if (size != null && size.Length > 0)
            {
                // A size that ToEm turns into zero or less is dropped, and the inherited font size
                // stays.
                float em = HtmlHelper.ToEm(size, oldFont, owner);
                if (em > 0)
                {
                    ht[HtmlHelper.Key.FontSize] = em;
                }
            }

            // <basefont color="#000007"> //<basefont color="red">
            if (color != null && color.Length > 0)
            {
                Brush brush = HtmlHelper.ToBrush(color);
                if (brush != null)
                {
                    ht[HtmlHelper.Key.ForeColor] = brush;
                }
            }

            return HtmlHelper.ApplyInfo(oldFont, owner, ht, _rightToLeft);
        }
        //------------------------------------------------------------------------------
        //
        //  BREAK
        //
        //------------------------------------------------------------------------------

        public bool IsVoidElement
        {
            get
            {
                // Text tokens have an empty tag name, so they count as void along with hr and br.
                return GetTagName() == string.Empty || GetTagName() == "hr" || GetTagName()=="br";
            }
        }

        public bool IsInlineTag
        {
            get
            {
                return ((IList)InlineElement.InlineTags).IndexOf(this.GetTagName()) >-1;
            }
        }
        internal bool IsBlockTag
        {
            get
            {
                return ((IList)BlockElement.BlockTags).IndexOf(this.GetTagName()) > -1;
            }
        }
        internal bool IsInlineEndTag
        {
            get
            {
                // End tags keep their slash in the name, such as '/b'. The slash is removed before
                // looking in the inline list.
                return this.GetTagName().StartsWith("/") && ((IList)InlineElement.InlineTags).IndexOf(this.GetTagName().Substring(1))>-1;
            }
        }

        public bool IsBlockEndTag
        {
            get
            {
                return this.GetTagName().StartsWith("/") && ((IList)BlockElement.BlockTags).IndexOf(this.GetTagName().Substring(1)) > -1;
            }
        }

        /// <summary>
        /// Reads the next token the caller should see and returns false at the end of the input. It
        /// recurses once per skipped token, so one call consumes a whole run of skipped elements.
        /// </summary>
        public bool ReadNextElement()
        {
            if (_textLexer.ReadNext())
            {
                if (_textLexer.GetTagName() == "style")
                {
                    // The token after <style> is its CSS text. The tokenizer then moves past
                    // '/style>' so the CSS is not read again as text.
                    _textLexer.ReadNext();
                    _styleSheetInfo.AddStyles(_textLexer.GetText());
                    _textLexer.SeekText("/style>");
                    SkipWhitespace();
                    return ReadNextElement();
                }
                if (_textLexer.GetTagName() == "link")
                {
                    // <link rel="stylesheet" href=" url" type="text/css">
                    string rel = GetAttributes()["rel"] as string;
                    // Loads only links with rel=stylesheet in any case and either no type or a
                    // type containing 'css'. The link tag itself is never returned to the caller.
                    if (rel != null && String.Compare(rel, "stylesheet", true)==0)
                    {

                        string type = GetAttributes()["type"] as string;
                        if (type == null || type.ToLower().IndexOf("css") > -1)
                        {
                            string href = GetAttributes()["href"] as string;
                            _styleSheetInfo.AddStylesFromLink(href);
                        }
                    }
                    return ReadNextElement();
                }
                else if (_textLexer.GetTagName() == "script" || _textLexer.GetTagName() == "title")
                {
                    // SkipEndTag jumps past '</script>' or '</title>', so their contents never
                    // reach the caller. If the end tag is missing, the position stays where it is
                    // and reading goes on after the opening tag.
                    _textLexer.SkipEndTag();
                    return ReadNextElement();
                }

                if (_textLexer.GetTagName() == "!--" || _textLexer.GetTagName() == "meta")
                {
                    // Drops whitespace after a comment or meta tag so it does not become a text
                    // token of its own.
                    SkipWhitespace();
                    return ReadNextElement();
                }

                return true;
            }
            return false;
        }

        public string GetTagName()
        {
            return _textLexer.GetTagName();
        }

        public Hashtable GetAttributes()
        {
            return _textLexer.GetAttributes();
        }

        public string GetText()
        {
            return _textLexer.GetText();
        }

        public string GetNormalizedText(bool ignoreWhiteSpace)
        {
            return _textLexer.GetNormalizedText(ignoreWhiteSpace);
        }

        public int GetPosition()
        {
            return _textLexer.GetPosition();
        }
        //------------------------------------------------------------------------------
        //
        //  NAVIGATION
        //
        //------------------------------------------------------------------------------

        public bool IsAtEnd()
        {
            return _textLexer.IsAtEnd();
        }

        /// <summary>
        /// Moves past '&lt;/name&gt;' for the current tag, matched without regard to case.
        /// </summary>
        public bool MatchEndTag()
        {
            return _textLexer.SeekText(null);
        }

        public bool MatchText(string tag)
        {
            return _textLexer.SeekText(tag);
        }

        public void SkipWhitespace()
        {
            _textLexer.SkipWhitespace();
        }

        public void OnText(string url)
        { 
        }

        public void OnComment(string script)
        { 
        }
    }
}
