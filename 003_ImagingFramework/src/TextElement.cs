using System;

namespace Imaging.Framework
{
    #region TextElement
    /// <summary>
    /// Element that displays a string.
    /// </summary>
    internal class TextElement : ValueElement
    {
        #region Fields

        private string _text;

        #endregion

        #region Constructors

        /// <summary>
        /// The text goes through SetText, so construction gets the same layout request or
        /// invalidation as a later text change.
        /// </summary>
        public TextElement(TextStyle style, string text)
        {
            this.SetHost(style);
            this.SetText(text);
        }
        public TextElement(TextStyle style) : this(style, null)
        {
        }
        public TextElement(string text) : this(null, text)
        {
        }
        public TextElement() : this(null, null)
        {
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Gets the text of the element.
        /// </summary>
        public string GetText()
        {
            // A null text reads as empty, so callers and GetValue never see null.
            if (_text == null)
                return string.Empty;

            return _text;
        }

        /// <summary>
        /// Sets the text of the element.
        /// </summary>
        public void SetText(string text)
        {
            // Setting the same string again is a no-op, so nothing is laid out or repainted.
            if (_text != text)
            {
                _text = text;

                // An auto-sized element may change size with its text, so it needs a new layout,
                // not just a repaint.
                if (IsAutoSized)
                {
                    RequestLayout();
                    return;
                }

                // Repaints only when every ancestor is enabled; otherwise nothing is invalidated.
                if (AreAncestorsEnabled)
                    Invalidate2();
            }
        }

        public override object GetValue()
        {
            return GetText();
        }

        public override LayoutKind GetLayoutKind()
        {
            // Text ending in a newline lays out vertically, so the next element starts on a new
            // line.
            if (!GetText().EndsWith("\n"))
                return LayoutKind.None;

            return LayoutKind.Vertical;
        }

        #endregion
    }
    #endregion
}
