using System.Drawing;

namespace Imaging.Framework
{
    #region ValueElement
    /// <summary>
    /// Serves as the base class for elements that display a value.
    /// </summary>
    internal abstract class ValueElement : Element
    {
        #region Constructors

        public ValueElement(TextStyle style) : base(style)
        {
        }
        public ValueElement() : this(null)
        {
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Gets the value displayed by the element.
        /// </summary>
        public abstract object GetValue();

        public override void PaintSelf(Graphics dc, Rectangle bounds)
        {
            this.Container.Paint(dc, this, this.GetValue(), bounds);
        }

        /// <summary>
        /// Only auto-sized elements re-measure here; others keep the size they were given and just
        /// clear the arranged flag.
        /// </summary>
        public override void OnPaint2(Graphics dc)
        {
            if (IsArranged)
            {
                if (IsAutoSized)
                {
                    // measure the value.
                    TextStyle style = this.Container;
                    Rectangle bounds = GetVisibleBounds();
                    // An auto width measures without a wrap limit (-1); otherwise the content
                    // wraps to the current visible width.
                    bounds.Size = style.MeasureContent(this, dc, this.GetValue(), IsAutoWidth ? -1 : bounds.Width);
                    // The measured content is turned into outer bounds before being applied as the
                    // auto size.
                    bounds = style.GetOuterBounds(bounds);
                    ApplyAutoSize(bounds.Size);
                }

                Arrange(false);
            }
        }

        public override string ToString()
        {
            return string.Format("{0}: [{1}]", GetType(), this.GetValue());
        }

        #endregion
    }
    #endregion
}
