/*
 * Splits an HTML string into tokens using one cursor, _tokenPointer. Each ReadNext yields either a
 * tag, whose lowercased name and attributes replace the previous ones, or a run of text. Comments
 * become a '!--' tag that carries the comment as text. Only the latest token is kept, and
 * GetAttributes returns one table that is cleared for every token, so callers must read a token
 * before the next ReadNext. SeekText and SkipWhitespace move the cursor without making a token. At
 * the end of the input the cursor is set to int.MaxValue, which is what IsAtEnd tests.
 */
using System;
using System.Collections;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;

namespace Imaging.Framework.Html
{
    internal class HtmlTokenizer
    {
        /// <summary>
        /// Splits tag text at the first whitespace run: group 1 is the name and group 2 is the
        /// rest. Singleline lets the rest run across line breaks.
        /// </summary>
        private static readonly Regex _tagMatch = new Regex(@"(\S+)\s+(.*)$", RegexOptions.Compiled | RegexOptions.Singleline);
        /// <summary>
        /// Matches each whitespace run, including line breaks, so it can be collapsed to one space.
        /// </summary>
        private static readonly Regex _ignoreMatch = new Regex(@"\s+", RegexOptions.Compiled | RegexOptions.Singleline);
        private static readonly Regex[] _matches ;

        string _tokenStream;
        string _tagName;
        string _textLine;
        int _tokenPointer;
        Hashtable _attributes ;

        //------------------------------------------------------------------------------
        //
        //  CONSTRUCTORS
        //
        //------------------------------------------------------------------------------
        static HtmlTokenizer()
        {
            _matches = new Regex[] { 
                    new Regex(@"(\S+)\s*=\s*([^'"" ]+)", RegexOptions.Compiled)
                ,   new Regex(@"(\S+)\s*=\s*'([^']*)'", RegexOptions.Compiled)
                ,   new Regex(@"(\S+)\s*=\s*\""([^""]*)\""", RegexOptions.Compiled)
           };
          
        }

        public HtmlTokenizer(string tokenStr)
        {
            _tokenStream = tokenStr;
            _tokenPointer = 0;
            _attributes = new Hashtable(StringComparer.InvariantCultureIgnoreCase);
            SetTagAndText(string.Empty);
        }

        //------------------------------------------------------------------------------
        //
        //  PUBLIC
        //
        //------------------------------------------------------------------------------
        public bool ReadNext()
        {
            // Clears the previous token first, so a text token never keeps an old tag name or old
            // attributes.
            _textLine = string.Empty;
            SetTagAndText(string.Empty);

            if (_tokenPointer >= _tokenStream.Length)
            {
                _tokenPointer = int.MaxValue;
                return false;
            }
            if (_tokenStream[_tokenPointer] == '<')
            {
                // A comment is recognised by the three characters after '<'. pos is moved onto the
                // '>' of '-->', so the code below treats it like any tag. For example, '<!--hi-->'
                // at 0 gives pos 8, tag '!--hi--' and comment text 'hi'.
                bool isComment = (_tokenPointer + 3 < _tokenStream.Length) && (_tokenStream.Substring(_tokenPointer + 1, 3) == "!--");
                // For other tags, the closing '>' is searched for outside quotes, so '<a
                // title="x>y">' ends at the last '>'.
                int pos = isComment ? _tokenStream.IndexOf("-->", _tokenPointer + 1) + 2 : IndexOfMatchingQuote(_tokenStream, '>', _tokenPointer + 1);
                // If no '>' is found, the '<' is not a tag and falls through to be read as text.
                if (pos > _tokenPointer)
                {
                    string tag = _tokenStream.Substring(_tokenPointer + 1, pos - _tokenPointer - 1);
                    if (isComment && tag.Length >= 5)
                    {
                        string commentText = tag.Substring(3, tag.Length - 5);
                        SetText(commentText);
                        tag = "!--";
                    }

                    // SetTagAndText does not touch _textLine, so a comment keeps its text
                    // alongside the '!--' name.
                    SetTagAndText(tag);

                    _tokenPointer = pos + 1;
                    return true;
                }
            }
            // The search starts one past the cursor, so a '<' that did not form a tag belongs to
            // this text run instead of being found again.
            int pos2 = _tokenStream.IndexOf('<', _tokenPointer+1);
            if (pos2 < 0)
            {
                pos2 = _tokenStream.Length;
            }
            SetText(_tokenStream.Substring(_tokenPointer, pos2 - _tokenPointer));
            _tokenPointer = pos2;

            // An empty run produces no token, and the next token is read instead.
            return (_textLine.Length > 0) || ReadNext();
        }

        public string GetTagName()
        {
            return _tagName;
        }

        public Hashtable GetAttributes()
        {
            return _attributes;
        }

        public string GetText()
        {
            return _textLine;
        }

        public int GetPosition()
        {
            return _tokenPointer;
        }

        public bool IsAtEnd()
        {
            return _tokenPointer == int.MaxValue;
        }

        public bool SkipEndTag()
        {
            return SeekText(null);
        }

        /// <summary>
        /// Moves the cursor just past the first match of tag at or after it, comparing
        /// case-insensitively with the current culture. With null, the end tag '&lt;/name&gt;' of
        /// the current token is sought. With no match the cursor stays put and false is returned.
        /// </summary>
        public bool SeekText(string tag)
        {
            if (tag == null)
            {
                tag = string.Format("</{0}>", GetTagName());

            }
            int tagLen = tag.Length;
            for (int i = _tokenPointer; i < _tokenStream.Length; i++)
            {
                if (string.Compare(tag, 0, _tokenStream, i, tagLen, true) == 0)
                {
                    _tokenPointer = i + tagLen;
                    return true;
                }
            }

            return false;
        }

        public void SkipWhitespace()
        {
            while (_tokenPointer < _tokenStream.Length && char.IsWhiteSpace(_tokenStream, _tokenPointer)) 
            {
                _tokenPointer++;
            }
        }

        /// <summary>
        /// With ignoreWhiteSpace false, each whitespace run, line breaks included, becomes one
        /// space. With true, whitespace is kept and tabs are expanded. HTML entities such as
        /// '&amp;amp;' are decoded afterwards in both cases. Tag tokens have no text and return an
        /// empty string.
        /// </summary>
        public string GetNormalizedText(bool ignoreWhiteSpace)
        {
            string text = string.Empty;

            if (_textLine.Length > 0)
            {
                // text
                text = _textLine;
                if (!ignoreWhiteSpace)
                {
                    text = _ignoreMatch.Replace(text, " ");
                }
                else
                {
                    // replace tabs with spaces
                    text = ProcessTabs(text, 8);
                }
                text = WebUtility.HtmlDecode(text);
            }

            return text;
        }
        //------------------------------------------------------------------------------
        //
        //  HELPER
        //
        //------------------------------------------------------------------------------
        private string ProcessTabs(string text, int tabWidth)
        {
            const char TAB = '\t';
            const char NL = '\n';
            const char CR = '\r';
            const char SPACE = ' ';

            // Text without tabs is returned unchanged. Columns restart after every '\n' or '\r'. A
            // tab writes one space and then pads to the next multiple of tabWidth, so 'ab\tc' with
            // width 8 becomes 'ab', six spaces, then 'c'.
            if (text.IndexOf(TAB) > -1)
            {
                // Decoding first makes an entity such as '&lt;' count as one column.
                text = WebUtility.HtmlDecode(text);
                StringBuilder sb = new StringBuilder();
                int lineWidth = 0;
                foreach (char c in text)
                {
                    switch (c)
                    {
                        case TAB:
                            sb.Append(SPACE);
                            lineWidth++;
                            for (; (lineWidth % tabWidth) != 0; lineWidth++)
                            {
                                sb.Append(SPACE);
                            }
                            break;
                        case NL:
                        case CR:
                            sb.Append(c);
                            lineWidth = 0;
                            break;
                        default:
                            sb.Append(c);
                            lineWidth++;
                            break;

                    }
                }
                text = sb.ToString();
            }
            return text;
        }

        private void SetText(string text)
        {
            _textLine = text;
        }

        /// <summary>
        /// Splits tag text into name and attributes: 'a href=x' gives name 'a' and attribute href.
        /// Text with no whitespace, such as 'br/', becomes the whole name lowercased with trailing
        /// slashes trimmed, here 'br'. End tags keep their slash, as in '/p'.
        /// </summary>
        private void SetTagAndText(string info)
        {
            _tagName = string.Empty;
            _attributes.Clear();
            if(info.Length > 0)
            {
                Match mt = _tagMatch.Match(info);

                // get tag
                _tagName = mt.Success ? mt.Groups[1].Value.ToLower() : info.ToLower().TrimEnd('/');
                
                // get attributes
                if (mt.Success && mt.Groups.Count > 2)
                {
                    string attributes = mt.Groups[2].Value.Trim();
                    GetAttributes(attributes);
                }
            }
        }


        /// <summary>
        /// Returns the index of the first chr at or after startPos that lies outside single and
        /// double quotes, or -1 if there is none.
        /// </summary>
        private static int IndexOfMatchingQuote(string str, char chr, int startPos)
        {
            bool quote2 = false, quote3 = false;
            for (int i = startPos; i < str.Length; i++)
            {
                if (str[i] == chr)
                {
                    if (!quote2 && !(quote3))
                    {
                        return i;
                    }
                }
                else if (str[i] == '\'')
                {
                    quote2 = !quote2;
                }
                else if (str[i] == '\"')
                {
                    quote3 = !(quote3);
                }
            }
            return -1;
        }
        private static int IndexOfMatchingQuote(string str, char chr)
        {
            return IndexOfMatchingQuote(str, chr, 0);
        }

        /// <summary>
        /// Reads name[=value] pairs from left to right into _attributes, and a later duplicate name
        /// overwrites an earlier one. For example, 'href="a b" checked' stores href as 'a b' and
        /// checked as null; HtmlTag relies on that null to detect a bare border attribute.
        /// </summary>
        private void GetAttributes(string attributes)
        {
            char[] Delims = " \t\n\r".ToCharArray();
            char[] Delims2 = " \t\n\r=".ToCharArray();

            int strPos = 0;

            while (strPos < attributes.Length)
            {
                // 2. find attribute identifier
                while (strPos < attributes.Length - 1 && Char.IsWhiteSpace(attributes, strPos))
                {
                    // skip leading spaces
                    strPos++;
                }
                int opos = attributes.IndexOfAny(Delims2, strPos);
                if (opos < 0)
                {
                    opos = attributes.Length;
                }
                // A name ends at whitespace or '=', and a trailing '/' is dropped, so 'checked/'
                // is stored as 'checked'.
                string ID = attributes.Substring(strPos, opos - strPos).TrimEnd('/');
                strPos = opos;
                for (; strPos < attributes.Length - 1; strPos++)
                {
                    if (!Char.IsWhiteSpace(attributes, strPos))
                    {
                        break;
                    }
                }
                string value = null;
                if (strPos < attributes.Length && attributes[strPos] == '=')
                {
                    //
                    // 3. now, find the attribute value
                    //
                    strPos++;

                    for (; strPos < attributes.Length - 1; strPos++)
                    {
                        if (!Char.IsWhiteSpace(attributes, strPos))
                        {
                            break;
                        }
                    }
                    if (strPos < attributes.Length)
                    {
                        int pos;
                        char ch = attributes[strPos];
                        // A quoted value runs to the matching quote, or to the end of the text if
                        // that quote is missing. An unquoted value ends at whitespace. In both
                        // cases a trailing '/' is cut, so src=a.png/ gives 'a.png'.
                        if (ch == '\'' || ch == '\"')
                        {
                            pos = attributes.IndexOf(ch, strPos + 1);
                            if (pos < 0)
                            {
                                pos = attributes.Length;
                            }
                            value = attributes.Substring(strPos + 1, pos - strPos - 1);
                        }
                        else
                        {
                            pos = attributes.IndexOfAny(Delims, strPos + 1);
                            if (pos < 0)
                            {
                                pos = attributes.Length;
                            }
                            value = attributes.Substring(strPos, pos - strPos);
                        }
                        value = value.TrimEnd('/');
                        // Steps over the closing quote or the delimiter that ended the value.
                        strPos = pos + 1;
                    }
                }
                _attributes[ID] = value;
            }
        }
    }
}
