using System;
using System.Drawing;

namespace Imaging.Framework
{
    /// <summary>
    /// Used internally to embed elements in containers.
    /// </summary>
    internal class PanelElement : Element
    {
        #region Fields

        /// <summary>
        /// The child element collection.
        /// </summary>
        protected ElementCollection children;

        #endregion

        #region Constructors

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="style">Style that hosts this element.</param>
        public PanelElement(TextStyle style)
        {
            // The panel is not hit-testable itself, so hit tests fall through to its children.
            SetHost(style);
            SetHitTestable(false);
            // The collection is owned by this panel; SetChildren only accepts collections whose
            // Owner is this instance.
            children = new ElementCollection(this);
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        public PanelElement() : this((TextStyle)null)
        {
        }

        #endregion

        #region Behavior

        /// <summary>
        /// Gets the <see cref="ElementCollection"/> for this element.
        /// </summary>
        public override ElementCollection Children
        {
            get { return children; }
        }

        /// <summary>
        /// Sets the <see cref="ElementCollection"/> for this element.
        /// </summary>
        /// <exception cref="ArgumentException"><paramref name="value"/> is null or
        /// has a wrong owner element.</exception>
        public override void SetChildren(ElementCollection value)
        {
            // Assigning the current collection again is a no-op and does not request a new layout.
            if (value != Children)
            {
                if (value == null)
                    throw new ArgumentException("ElementList cannot be null.");
                // A collection owned by another element is rejected, so Children and Owner always
                // point back to each other.
                if (value.Owner != this)
                    throw new ArgumentException("ElementList has invalid owner Element.");
                children = value;
                // Swapping the collection changes the content, so layout has to run again.
                RequestLayout();
            }
        }

        /// <summary>
        /// Renders the element into the specified graphics context.
        /// </summary>
        /// <param name="g">Graphics context to render into.</param>	
        public override void OnPaint2(Graphics g)
        {
            // Work is done only while the arranged flag is set. The flag is cleared at the end, so
            // a second paint without a new arrange does nothing.
            if (IsArranged)
            {
                // Children are painted first, so their Bounds are current when MeasureChildren
                // reads them. The overlay is drawn last, on top of the children.
                RenderChildren(g);
                MeasureChildren();
                RenderOverlay(g);

                // Clear the arranged flag
                Arrange(false);
            }
        }

        /// <summary>
        /// Takes over the width and/or height of the parent element.
        /// </summary>
        protected virtual void ResizeToParent()
        {
            // Runs only for auto-sized panels that have a parent. Each axis is copied from the
            // parent's visible bounds on its own, so a panel can follow only the width or only the
            // height.
            if (IsAutoSized && Parent != null)
            {
                Rectangle parentBounds = Parent.GetVisibleBounds();
                if (IsAutoWidth)
                {
                    BoundsRect.Width = parentBounds.Width;
                }
                if (IsAutoHeight)
                {
                    BoundsRect.Height = parentBounds.Height;
                }
            }
        }

        /// <summary>
        /// Renders the children elements into the specified graphics context.
        /// </summary>
        /// <param name="g">Graphics context to render into.</param>
        protected virtual void RenderChildren(Graphics g)
        {
            foreach (Element element in Children)
            {
                if (element.IsEnabled)
                {
                    element.OnPaint2(g);
                }
            }
        }

        /// <summary>
        /// Determines the size of all the child elements.
        /// </summary>
        protected virtual void MeasureChildren()
        {
            // Only auto-sized panels resize to their content. The size is the furthest Right and
            // Bottom reached by any enabled child, less the panel's own visible origin. Example:
            // children reaching Right 120 and Bottom 40 inside an origin of (10, 5) give a content
            // size of 110 x 35.
            if (IsAutoSized)
            {
                Size size = Size.Empty;
                if (Children != null)
                {
                    bool any = false;
                    foreach (Element element in Children)
                    {
                        if (element.IsEnabled)
                        {
                            Rectangle rc = element.Bounds;
                            size.Width = Math.Max(size.Width, rc.Right);
                            size.Height = Math.Max(size.Height, rc.Bottom);
                            any = true;
                        }
                    }

                    // if any children element adjust the origin
                    if (any)
                    {
                        // The origin is subtracted only when at least one enabled child was
                        // measured. With no enabled children the size stays 0 x 0 and is never
                        // made negative.
                        Rectangle origin = GetVisibleBounds();
                        size.Width -= origin.X;
                        size.Height -= origin.Y;
                    }
                }
                // Reached even when Children is null, in which case an empty size is applied.
                SetContentSize(size);
            }
        }

        /// <summary>
        /// Adjusts (if needed) the size of this element based on the passed in size.
        /// </summary>
        /// <param name="size">The content size.</param>
        protected void SetContentSize(Size size)
        {
            // The content size is placed at (0, 0) and passed through the container's
            // GetOuterBounds before it is applied as the auto size.
            if (IsAutoSized)
            {
                Rectangle rect = new Rectangle(Point.Empty, size);
                rect = Container.GetOuterBounds(rect);
                ApplyAutoSize(rect.Size);
            }
        }

        /// <summary>
        /// Renders content over the children into the specified graphics context.
        /// </summary>
        /// <param name="g">Graphics context to render into.</param>
        protected virtual void RenderOverlay(Graphics g)
        {
        }

        /// <summary>
        /// Changes the horizontal alignment of a range of child elements.
        /// </summary>
        /// <param name="elementRect">Parent client rectangle.</param>
        /// <param name="alignment">New alignment for the elements.</param>
        /// <param name="index">Index of the first element to align.</param>
        /// <param name="count">How many elements are to be aligned.</param>
        protected void DistributeHorizontal(Rectangle elementRect, SpacingMode alignment, int index, int count)
        {
            // Disabled children are skipped at both ends of the range, so the span runs from the
            // first enabled child to the last one. The free space is the parent width minus that
            // span, clamped at 0.
            if (Children.Count > 0)
            {
                // move to the first visible element
                while (count > 0 && !Children[index].IsEnabled)
                {
                    ++index;
                    --count;
                }

                // If the range holds no enabled child, nothing moves.
                if (count > 0)
                {
                    // move to last visible element
                    while (!Children[index + count - 1].IsEnabled)
                    {
                        // This loop stops at the latest on the first element, because that one is
                        // known to be enabled.
                        --count;
                    }

                    // count the visible elements
                    int countVisibleElements = 1;
                    int j;
                    for (j = 1; j < count; ++j)
                    {
                        if (Children[index + j].IsEnabled)
                        {
                            ++countVisibleElements;
                        }
                    }

                    Element e1 = Children[index];
                    Element e2 = Children[index + count - 1];
                    // The union of the first and last enabled child bounds is taken as the
                    // occupied width of the whole range.
                    Rectangle cellRect = Rectangle.Union(e1.Bounds, e2.Bounds);

                    // Example: a parent width of 200 and a span of 140 leave 60 free. Trailing
                    // moves the range by 60, Center2 by 30, and Distribute moves the child at
                    // offset j by 60 * j / (visible - 1).
                    int free = Math.Max(0, elementRect.Width - cellRect.Width);
                    // When LayoutPending is set, the same offsets are applied with the opposite
                    // sign, which takes back a shift applied earlier.
                    if (!HasFlag(ElementFlags.LayoutPending))
                    {
                        switch (alignment)
                        {
                            case SpacingMode.Trailing:
                                Children.Move(free, 0, index, count);
                                break;

                            case SpacingMode.Center2:
                                Children.Move(free / 2, 0, index, count);
                                break;

                            case SpacingMode.Distribute:
                                // Distribute starts at j = 1, so the first child stays in place.
                                // When count > 1, both ends are enabled, so the divisor (visible -
                                // 1) is at least 1.
                                for (j = 1; j < count; j++)
                                {
                                    Element e = Children[index + j];
                                    if (e.IsEnabled)
                                    {
                                        e.Offset(free * j / (countVisibleElements - 1), 0);
                                    }
                                }
                                break;
                        }
                    }
                    else
                    {
                        switch (alignment)
                        {
                            case SpacingMode.Trailing:
                                Children.Move(-free, 0, index, count);
                                break;

                            case SpacingMode.Center2:
                                Children.Move(-(free / 2), 0, index, count);
                                break;

                            case SpacingMode.Distribute:
                                for (j = 1; j < count; j++)
                                {
                                    Element e = Children[index + j];
                                    if (e.IsEnabled)
                                    {
                                        e.Offset(-(free * j / (countVisibleElements - 1)), 0);
                                    }
                                }
                                break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Changes the vertical alignment of a range of child elements.
        /// </summary>
        /// <param name="elementRect">Parent client rectangle.</param>
        /// <param name="alignment">Alignment for the elements to align.</param>
        /// <param name="index">Index of the first element to align.</param>
        /// <param name="count">How many elements are to be aligned.</param>
        protected void DistributeVertical(Rectangle elementRect, SpacingMode alignment, int index, int count)
        {
            // This is the vertical counterpart of DistributeHorizontal, using Height. It has no
            // LayoutPending branch, so offsets are always applied forwards.
            if (Children.Count > 0)
            {
                // move to the first visible element
                while (count > 0 && !Children[index].IsEnabled)
                {
                    ++index;
                    --count;
                }

                if (count > 0)
                {
                    // move to last visible element
                    while (!Children[index + count - 1].IsEnabled)
                    {
                        --count;
                    }

                    // count the visible elements
                    int countVisibleElements = 1;
                    int j;
                    for (j = 1; j < count; ++j)
                    {
                        if (Children[index + j].IsEnabled)
                        {
                            ++countVisibleElements;
                        }
                    }

                    Element e1 = Children[index];
                    Element e2 = Children[index + count - 1];
                    Rectangle cellRect = Rectangle.Union(e1.Bounds, e2.Bounds);

                    // Example: a parent height of 100 and a span of 70 give 30 free, so Center2
                    // moves the range down by 15.
                    int free = Math.Max(0, elementRect.Height - cellRect.Height);
                    switch (alignment)
                    {
                        case SpacingMode.Trailing:
                            Children.Move(0, free, index, count);
                            break;

                        case SpacingMode.Center2:
                            Children.Move(0, free / 2, index, count);
                            break;

                        case SpacingMode.Distribute:
                            for (j = 1; j < count; j++)
                            {
                                Element e = Children[index + j];
                                if (e.IsEnabled)
                                {
                                    // The divisor is at least 1 here, because count > 1 means both
                                    // ends of the range are enabled.
                                    e.Offset(0, free * j / (countVisibleElements - 1));
                                }
                            }
                            break;
                    }
                }
            }
        }

        #endregion
    }
}
