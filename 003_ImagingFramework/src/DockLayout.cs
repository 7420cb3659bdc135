using System;
using System.Collections;
using System.Windows.Forms;
using System.Drawing;

namespace Imaging.Framework
{
    #region DockLayout
    /// <summary>
    /// Lays out child elements by docking them to the edges of the available area.
    /// </summary>
    internal class DockLayout : PanelElement
    {
        #region Fields

        /// <summary>Element docking mode.</summary>
        protected Hashtable dockStyles = new Hashtable();

        #endregion

        #region Constructors

        public DockLayout(TextStyle style) : base(style)
        {
        }
        public DockLayout() : this(null)
        {
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Adds an element to the <b>DockLayout</b>.
        /// </summary>
        /// <param name="e">Element to add.</param>
        /// <param name="dock">Docking type.</param>
        public void AddElement(Element e, DockStyle dock)
        {
            this.Children.Add(e);
            this.SetElementDock(e, dock);
        }

        /// <summary>
        /// Sets the dock type for an element.
        /// </summary>
        /// <param name="e">Element to dock.</param>
        /// <param name="dock">Dock type to apply to element.</param>
        public void SetElementDock(Element e, DockStyle dock)
        {
            // check context.
            if (e.Parent != this)
                throw new ArgumentException("Element is not a child of this DockPanel.");

            // do the docking.
            if (dock == DockStyle.Fill)
            {
                // Fill is the default dock, so Fill is stored by dropping the entry rather than
                // keeping one; the table then holds only Top, Bottom, Left and Right.
                if (dockStyles.ContainsKey(e))
                    dockStyles.Remove(e);
            }
            else
            {
                dockStyles[e] = dock;
            }

            // request a new layout.
            RequestLayout();
        }

        /// <summary>
        /// Gets the dock type for an element.
        /// </summary>
        /// <param name="e">Element to query.</param>
        /// <returns>The dock type of the element.</returns>
        public DockStyle GetElementDock(Element e)
        {
            // query the table.
            object obj = dockStyles[e];
            // A missing entry means the element was never docked or was set to Fill, so both cases
            // read back as Fill.
            if (obj != null)
                return (DockStyle)obj;

            // assume Fill dock.
            return DockStyle.Fill;
        }

        public override Element Clone()
        {
            // clone the main item.
            DockLayout clone = (DockLayout)base.Clone();

            // clone the dock table.
            clone.dockStyles = new Hashtable();

            // Children are matched by index, so this assumes the cloned parent holds its cloned
            // children in the same order as this one.
            for (int i = 0; i < Children.Count; i++)
            {                
                DockStyle style = GetElementDock(Children[i]);

                // SetElementDock throws unless the clone child's Parent is the clone, so the base
                // clone must have reparented its children before this loop.
                clone.SetElementDock(clone.Children[i], style);
            }

            return clone;
        }

        #endregion
        
        #region Public Method Overrides

        public override void OnPaint2(Graphics dc)
        {
            if (IsArranged)
            {
                // fit to the parent.
                ResizeToParent();

                // align the elements.
                RenderChildren(dc);

                // mark as arranged.
                Arrange(false);
            }
        }
        #endregion

        #region Protected Method Overrides

        /// <summary>
        /// Two passes: the first sums child sizes into the content size, the second carves the
        /// visible bounds edge by edge in child order, and Fill children take whatever is left at
        /// the end.
        /// </summary>
        protected override void RenderChildren(Graphics dc)
        {
            // Example: a 20-high Top child, a 30-high Bottom child and a 50-wide Left child give a
            // content size 50 wide and 50 high, assuming the Left child is no taller than 50.
            Size size = Size.Empty;

            // measure the remaining elements.
            for (int i = Children.Count - 1; i >= 0; i--)
            {
                // get the child element.
                Element child = Children[i];

                // check for visibility.
                if (child.IsEnabled)
                {
                    // Auto-sized children are re-measured on every pass, so a text change shows up
                    // in their Height and Width before they are summed.
                    if (child.IsAutoSized)
                        child.RequestLayout();

                    if (child.IsArranged)
                        child.OnPaint2(dc);

                    DockStyle dock = GetElementDock(child);

                    switch (dock)
                    {
                        case DockStyle.Top:
                        case DockStyle.Bottom:
                            // Stacked edges add up along the axis they consume and take the widest
                            // child across the other axis.
                            size.Height += child.Height;
                            size.Width = Math.Max(size.Width, child.Width);
                            break;

                        case DockStyle.Left:
                        case DockStyle.Right:
                            size.Width += child.Width;
                            size.Height = Math.Max(size.Height, child.Height);
                            break;

                        // Fill adds nothing along either axis; it only makes the content at least
                        // as large as the largest filled child.
                        case DockStyle.Fill:
                            size.Width = Math.Max(size.Width, child.Width);
                            size.Height = Math.Max(size.Height, child.Height);
                            break;
                    }
                }
            }

            SetContentSize(size);

            // start with the available bounds.
            Rectangle bounds = GetVisibleBounds();

            // arrange the elements.
            foreach (Element child in Children) 
            {
                // check for visibility.
                if (child.IsEnabled)
                {
                    // set region.
                    Rectangle r = bounds;

                    // default size for fill.
                    int height = Math.Min(child.Height, bounds.Height);
                    // Edge children are clamped to what is left, so the remaining bounds never go
                    // negative even when children overflow.
                    int width = Math.Min(child.Width, bounds.Width);

                    DockStyle dock = GetElementDock(child);

                    // rtl.
                    if (this.IsRightToLeft)
                    {
                        // When IsRightToLeft is set, Left and Right swap sides; Top, Bottom and
                        // Fill stay the same.
                        if (dock == DockStyle.Left)
                            dock = DockStyle.Right;
                        else if (dock == DockStyle.Right)
                            dock = DockStyle.Left;
                    }

                    // position the element.
                    switch (dock)
                    {
                        case DockStyle.Top:
                            r.Height = height;
                            bounds.Y += height;
                            bounds.Height -= height;
                            break;

                        case DockStyle.Bottom:
                            // Bottom and Right keep the remaining origin and just shrink it, so
                            // later children fill in from the opposite edge.
                            r.Y = bounds.Bottom - height;
                            r.Height = height;
                            bounds.Height -= height;
                            break;

                        case DockStyle.Left:
                            r.Width = width;
                            bounds.X += width;
                            bounds.Width -= width;
                            break;

                        case DockStyle.Right:
                            r.X = bounds.Right - width;
                            r.Width = width;
                            bounds.Width -= width;
                            break;
                    }

                    // set the arrange bounds.
                    child.ApplyBounds(dc, r);
                }
            }

            // do the Fill last.
            foreach (Element child in Children)
            {
                // Every Fill child gets the same leftover rectangle, so several Fill children
                // overlap.
                if (child.IsEnabled && GetElementDock(child) == DockStyle.Fill)
                    child.ApplyBounds(dc, bounds);
            }
        }
        #endregion
    }
    #endregion
}
