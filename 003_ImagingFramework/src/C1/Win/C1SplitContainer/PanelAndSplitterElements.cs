/*
 * Builds and drives the layout elements that draw one splitter panel inside the split container. A
 * host layer docks the panel's splitter area on the side facing its neighbour and fills the rest
 * with a bordered outer layout; a header layer goes at the top of that layout when the panel has a
 * caption. Header text is drawn by an ellipsis painter that shortens it to fit and hands the full
 * text back to the header, which serves it as tooltip text. Splitter handles turn a left-button
 * drag into new panel sizes. CanStartDrag must succeed before StartDrag, because it records the
 * start size, the size limit and a snapshot of the following panels that the later drag steps
 * read.
 */
namespace C1.Win.C1SplitContainer
{
    using Imaging.Framework;
    using System;
    using System.ComponentModel;
    using System.ComponentModel.Design;
    using System.Drawing;
    using System.Text;
    using System.Windows.Forms;

    /// <summary>
    /// Thin filled strip whose thickness along one axis comes from the container's FixedLineWidth;
    /// the other axis is left to the parent layout.
    /// </summary>
    internal class FixedLinePainter : StackLayout
    {
        private C1SplitterPanel panel;
        private bool isVertical;

        internal FixedLinePainter(C1SplitterPanel panel, bool isVertical) : base((TextStyle) null)
        {
            this.panel = panel;
            this.isVertical = isVertical;
        }

        internal C1SplitterPanel OwnerPanel()
        {
            return this.panel;
        }

        /// <summary>
        /// Clones the shared fixed-line style before setting its colour, so other users of the
        /// StyleSet entry keep the original fill. Call it again whenever the container's line
        /// colour or width changes, because nothing here tracks them.
        /// </summary>
        internal void PaintFixedLine(StyleSet styles)
        {
            C1SplitContainer splitContainer = this.panel.SplitContainer;
            TextStyle style = styles.GetStyle(ScStyles.FixedLine).Clone();
            style.FillColor = splitContainer.FixedLineColor;
            // A vertical line needs a fixed width and a horizontal one a fixed height; the other
            // dimension is stretched by the stack it sits in.
            if (this.isVertical)
            {
                this.SetWidth(splitContainer.FixedLineWidth);
            }
            else
            {
                this.SetHeight(splitContainer.FixedLineWidth);
            }
            this.SetHost(style);
        }
    }

    /// <summary>
    /// Caption band of a panel: a header painter holding the ellipsis text, stacked above an
    /// optional horizontal fixed line. It also stores the text that was cut off, for use as a
    /// tooltip.
    /// </summary>
    internal class PanelHeaderLayer : VerticalStackLayout, IEllipsisTextOwner, IToolTipProvider
    {
        private C1SplitterPanel panel;
        private EllipsisTextPainter textPainter;
        private StackLayout headerPainter;
        /// <summary>
        /// Holds the full caption while the painted text is shortened, and the empty string once it
        /// fits again (see SetFullText).
        /// </summary>
        private string toolTipText;
        private FixedLinePainter fixedLine;

        /// <summary>
        /// The layer is hit-testable so it receives click events but is not selectable. The fixed
        /// line is added here, and LayoutHeader later removes it or adds it back to match
        /// LineBelowHeader.
        /// </summary>
        internal PanelHeaderLayer(C1SplitterPanel panel)
        {
            this.toolTipText = string.Empty;
            this.panel = panel;
            this.SetSelectable(false);
            this.SetHitTestable(true);
            this.headerPainter = new HeaderPainter(panel);
            this.textPainter = new EllipsisTextPainter(this);
            this.fixedLine = new FixedLinePainter(panel, false);
            this.headerPainter.Children.Add(this.textPainter);
            this.Children.Add(this.headerPainter);
            this.Children.Add(this.fixedLine);
        }

        /// <summary>
        /// Rebuilds the three header styles (the band, the text and the text cell) from the
        /// StyleSet and the panel's and container's current settings. It has to run again after any
        /// caption, colour, font or alignment change.
        /// </summary>
        internal void LayoutHeader(StyleSet styles)
        {
            this.textPainter.SetText(this.panel.Text);
            this.SetHost(styles.GetStyle(ScStyles.PanelHeader));
            // The text painter still holds the cloned style from the previous layout. Disposing
            // its font releases any bold font created last time before a new one may be made
            // below, and the selected-state reference is cleared because it shared that same font
            // object.
            TextStyle style = this.textPainter.Host;
            if ((style != null) && (style.Font != null))
            {
                style.Font.Dispose();
                style.Font = null;
                if (style.SelectedStyle != null)
                {
                    style.SelectedStyle.Font = null;
                }
            }
            PanelTextAlign headerTextAlign = this.panel.HeaderTextAlign;
            style = styles.GetStyle(ScStyles.PanelHeaderText).Clone();
            // In right-to-left mode Left and Right trade places so the text keeps to the same
            // logical side; Center is unchanged. The swapped value is also used below to pick the
            // padding.
            if (this.panel.Rtl)
            {
                style.RightToLeft = true;
                if (headerTextAlign == PanelTextAlign.Left)
                {
                    headerTextAlign = PanelTextAlign.Right;
                }
                else if (headerTextAlign == PanelTextAlign.Right)
                {
                    headerTextAlign = PanelTextAlign.Left;
                }
            }
            switch (headerTextAlign)
            {
                case PanelTextAlign.Left:
                    style.HorizontalAlignment = SpacingMode.Near;
                    break;

                case PanelTextAlign.Right:
                    style.HorizontalAlignment = SpacingMode.Far;
                    break;

                case PanelTextAlign.Center:
                    style.HorizontalAlignment = SpacingMode.Center;
                    break;
            }
            C1SplitContainer splitContainer = this.panel.SplitContainer;
            // An empty header fore colour means "not set", so the container's ForeColor is used
            // instead.
            Color color = this.panel.GetHeaderForeColor();
            if (color.IsEmpty)
            {
                color = splitContainer.ForeColor;
            }
            style.ForegroundColor = color;
            // Builds a new bold font from the container font and keeps its other style flags, for
            // example Italic becomes Italic|Bold. The selected state shares the same font object,
            // and that object is disposed at the start of the next layout.
            if (splitContainer.BoldHeaderFont)
            {
                style.Font = new Font(splitContainer.Font, splitContainer.Font.Style | FontStyle.Bold);
                style.SelectedStyle.Font = style.Font;
            }
            this.textPainter.SetHost(style);
            // HeaderTextOffset indents the text on the side it is aligned to and the opposite side
            // gets 3 pixels. For example, with an offset of 8 and Left alignment the padding is
            // (8, 0, 3, 0); centred text gets 3 on both sides.
            style = styles.GetStyle(ScStyles.PanelTextCell).Clone();
            switch (headerTextAlign)
            {
                case PanelTextAlign.Left:
                    style.Padding = new Thickness(splitContainer.HeaderTextOffset, 0, 3, 0);
                    break;

                case PanelTextAlign.Right:
                    style.Padding = new Thickness(3, 0, splitContainer.HeaderTextOffset, 0);
                    break;

                case PanelTextAlign.Center:
                    style.Padding = new Thickness(3, 0, 3, 0);
                    break;
            }
            // An empty header back colour leaves the band transparent, so whatever is painted
            // beneath it shows through.
            color = this.panel.GetHeaderBackColor();
            if (color.IsEmpty)
            {
                color = Color.Transparent;
            }
            style.FillColor = color;
            this.headerPainter.SetHost(style);
            // The header band and the line together take up HeaderHeight. For example, a
            // HeaderHeight of 24 and a line width of 1 give a 23-pixel band, and Math.Max keeps
            // the band at 0 when the line is wider than the whole header.
            if (splitContainer.LineBelowHeader)
            {
                int lineWidth = splitContainer.HeaderLineWidth;
                // A HeaderLineWidth of zero means "use the container's FixedLineWidth".
                if (lineWidth == 0)
                {
                    lineWidth = splitContainer.FixedLineWidth;
                }
                this.headerPainter.SetHeight(Math.Max(0, splitContainer.HeaderHeight - lineWidth));
                style = styles.GetStyle(ScStyles.FixedLine).Clone();
                style.FillColor = this.panel.GetFixedLineColor();
                this.fixedLine.SetHeight(lineWidth);
                this.fixedLine.SetHost(style);
                // The line may have been removed by an earlier layout that had LineBelowHeader
                // off, so it is added back only when it has no parent, which avoids adding it
                // twice.
                if (this.fixedLine.Parent == null)
                {
                    this.Children.Add(this.fixedLine);
                }
            }
            else
            {
                this.headerPainter.SetHeight(splitContainer.HeaderHeight);
                // Without a line the band takes the full HeaderHeight and the line element is
                // detached from this layer.
                if (this.fixedLine.Parent != null)
                {
                    this.Children.Remove(this.fixedLine);
                }
            }
        }

        /// <summary>
        /// At design time a click selects the panel in the designer through ISelectionService when
        /// the panel is sited. At run time it raises the panel's header click, but only when the
        /// panel is enabled.
        /// </summary>
        public override void OnClick2(EventArgs e)
        {
            base.OnClick2(e);
            if (this.panel.InDesignMode)
            {
                if (this.panel.Site != null)
                {
                    ISelectionService service = (ISelectionService) this.panel.Site.GetService(typeof(ISelectionService));
                    if (service != null)
                    {
                        service.SetSelectedComponents(new IComponent[] { this.panel }, SelectionTypes.Auto);
                    }
                }
            }
            else if (this.panel.Enabled)
            {
                this.panel.PerformHeaderClick();
            }
        }

        /// <summary>
        /// Double clicks are ignored at design time. At run time they reach the panel only when it
        /// is enabled.
        /// </summary>
        public override void OnDoubleClick2(EventArgs e)
        {
            base.OnDoubleClick2(e);
            if (this.panel.InDesignMode)
            {
                return;
            }
            if (this.panel.Enabled)
            {
                this.panel.PerformHeaderDoubleClick();
            }
        }

        /// <summary>
        /// The header always asks its text painter to shorten text that does not fit.
        /// </summary>
        bool IEllipsisTextOwner.ShortensText()
        {
            return true;
        }

        /// <summary>
        /// Called by the text painter with the full caption when it truncates and with the empty
        /// string when the text fits, so the tooltip appears only for shortened captions.
        /// </summary>
        void IEllipsisTextOwner.SetFullText(string text)
        {
            this.toolTipText = text;
        }

        string IToolTipProvider.ToolTipText
        {
            get { return this.toolTipText; }
        }

        public C1SplitterPanel OwnerPanel()
        {
            return this.panel;
        }

        /// <summary>
        /// Paints the header band and lets the panel's draw-header handler draw over it. If the
        /// handler reports it is finished, the default caption children are not painted.
        /// </summary>
        private class HeaderPainter : StackLayout
        {
            private C1SplitterPanel panel;
            /// <summary>
            /// Result of the last PaintSelf call, read by the PaintChildren call that follows it in
            /// the same paint pass.
            /// </summary>
            private bool finished;

            internal HeaderPainter(C1SplitterPanel panel)
            {
                this.panel = panel;
            }

            /// <summary>
            /// The clip is narrowed to this element's bounds so the handler cannot draw outside the
            /// band, and the earlier clip is put back afterwards so sibling elements paint
            /// normally.
            /// </summary>
            public override void PaintSelf(Graphics g, Rectangle bounds)
            {
                base.PaintSelf(g, bounds);
                Region clip = g.Clip;
                g.IntersectClip(bounds);
                DrawHeaderEventArgs e = new DrawHeaderEventArgs(g, bounds);
                this.panel.OnDrawHeader(e);
                this.finished = e.Finished;
                g.Clip = clip;
            }

            /// <summary>
            /// Skips the ellipsis text child when the owner-drawn header has marked itself
            /// finished.
            /// </summary>
            public override void PaintChildren(Graphics g, Rectangle bounds)
            {
                if (!this.finished)
                {
                    base.PaintChildren(g, bounds);
                }
            }
        }
    }

    /// <summary>
    /// Top-level element of a panel. It docks the splitter area on one side and fills the rest with
    /// the outer bordered layout that holds the header.
    /// </summary>
    internal class PanelHostLayer : DockLayout
    {
        private C1SplitterPanel panel;
        private DockLayout outerLayout;
        private SplitterArea splitterArea;
        private PanelHeaderLayer header;

        internal PanelHostLayer(C1SplitterPanel panel)
        {
            this.panel = panel;
            this.outerLayout = new DockLayout();
            this.splitterArea = new SplitterArea(panel);
            this.header = new PanelHeaderLayer(panel);
        }

        internal C1SplitterPanel OwnerPanel()
        {
            return this.panel;
        }

        /// <summary>
        /// Clears and rebuilds the child list on every call, so the elements match the panel's
        /// current splitter, visibility and caption state. Children are docked in the order they
        /// are added, so the splitter area takes its edge before the outer layout fills what is
        /// left.
        /// </summary>
        internal void LayoutPanelHost(StyleSet styles)
        {
            // Both child lists are cleared because the header and outer layout are reused elements
            // and must not be added twice.
            this.Children.Clear();
            this.outerLayout.Children.Clear();
            this.SetHost(styles.GetStyle(ScStyles.PanelHost));
            if (this.panel.HasSplitter())
            {
                this.splitterArea.LayoutArea(styles);
                // The splitter sits on the edge facing the neighbouring space, for example a
                // top-docked panel gets its splitter along its bottom edge.
                switch (this.panel.EffectiveDock)
                {
                    case PanelDockStyle.Top:
                        this.AddElement(this.splitterArea, DockStyle.Bottom);
                        break;

                    case PanelDockStyle.Bottom:
                        this.AddElement(this.splitterArea, DockStyle.Top);
                        break;

                    case PanelDockStyle.Left:
                        this.AddElement(this.splitterArea, DockStyle.Right);
                        break;

                    case PanelDockStyle.Right:
                        this.AddElement(this.splitterArea, DockStyle.Left);
                        break;
                }
            }
            // A hidden panel keeps only its splitter area, and no outer frame or header is added.
            if (this.panel.Visible)
            {
                TextStyle outerPanel = styles.GetStyle(ScStyles.OuterPanel);
                // A non-zero border width clones the style so the border thickness and frame
                // colour apply to this panel only; the background colour fills the border ring
                // around the content.
                if (this.panel.BorderWidth > 0)
                {
                    outerPanel = outerPanel.Clone();
                    outerPanel.Border = new Thickness(this.panel.BorderWidth);
                    outerPanel.BackgroundColor = this.panel.GetFrameColor();
                }
                this.outerLayout.SetHost(outerPanel);
                this.AddElement(this.outerLayout, DockStyle.Fill);
                // The header is laid out before it is docked so its styles and heights are in
                // place when the outer layout arranges it.
                if (this.panel.HasCaption)
                {
                    this.header.LayoutHeader(styles);
                    this.outerLayout.AddElement(this.header, DockStyle.Top);
                }
            }
        }
    }

    /// <summary>
    /// Base for the splitter bar of a panel. It tracks a left-button drag and, when the panel does
    /// not resize while dragging, shows a coloured overlay that follows the pointer until release.
    /// Subclasses supply the axis: the size limit, the new size and how it is applied.
    /// </summary>
    internal abstract class SplitterHandle : StackLayout
    {
        /// <summary>
        /// Screen-space rectangle of the overlay. It starts at the handle's own bounds and then
        /// only its X or Y changes.
        /// </summary>
        private Rectangle dragBounds;
        private C1SplitterPanel panel;
        private ColorOverlay overlay;
        /// <summary>
        /// True from StartDrag until EndDrag, and it gates the move and release handling.
        /// </summary>
        private bool dragging;

        internal SplitterHandle(C1SplitterPanel panel)
        {
            this.panel = panel;
            this.SetHitTestable(true);
        }

        /// <summary>
        /// Releasing the left button ends the drag at the release point, and the subclass applies
        /// the final size there.
        /// </summary>
        public override void OnMouseUp2(MouseEventArgs e)
        {
            base.OnMouseUp2(e);
            if (this.dragging && (e.Button == MouseButtons.Left))
            {
                this.EndDrag(e.Location);
            }
        }

        public override void PaintSelf(Graphics g, Rectangle bounds)
        {
            base.PaintSelf(g, bounds);
            Region clip = g.Clip;
            g.IntersectClip(bounds);
            this.panel.OnDrawSplitter(new DrawSplitterEventArgs(g, bounds, this.panel.LeftRightDocked));
            g.Clip = clip;
        }

        /// <summary>
        /// CanStartDrag runs first and records the limits the drag relies on. If it returns false
        /// no drag starts and the handle ignores later moves.
        /// </summary>
        public override void OnMouseDown2(MouseEventArgs e)
        {
            base.OnMouseDown2(e);
            if ((e.Button == MouseButtons.Left) && this.CanStartDrag())
            {
                this.StartDrag(e.Location);
            }
        }

        /// <summary>
        /// A move seen without the left button held also ends the drag, so a drag cannot get stuck
        /// when the release was missed.
        /// </summary>
        public override void OnMouseMove2(MouseEventArgs e)
        {
            base.OnMouseMove2(e);
            if (this.dragging)
            {
                if (e.Button == MouseButtons.Left)
                {
                    this.MoveDrag(e.Location);
                }
                else
                {
                    this.EndDrag(e.Location);
                }
            }
        }

        internal abstract void ApplyStyles(StyleSet styles);
        protected abstract bool CanStartDrag();
        /// <summary>
        /// Disposes the overlay window first. Subclasses call this before applying the final size
        /// so the overlay is gone when the layout changes.
        /// </summary>
        protected virtual void EndDrag(Point location)
        {
            if (this.overlay != null)
            {
                this.overlay.Dispose();
                this.overlay = null;
            }
            this.dragging = false;
        }

        /// <summary>
        /// When the panel resizes live no overlay is made and dragBounds is left as it was.
        /// Otherwise the overlay is parented to the container and placed over the handle's screen
        /// rectangle.
        /// </summary>
        protected virtual void StartDrag(Point location)
        {
            this.dragging = true;
            if (!this.panel.ResizeWhileDragging)
            {
                C1SplitContainer splitContainer = this.OwnerContainer();
                this.dragBounds = splitContainer.GetClientBounds(this);
                this.dragBounds = splitContainer.RectangleToScreen(this.dragBounds);
                this.overlay = new ColorOverlay(splitContainer.SplitterMovingColor, splitContainer.SplitterMovingOpacity);
                this.overlay.Bounds = this.dragBounds;
                this.overlay.Parent = splitContainer;
                this.overlay.Visible = true;
            }
        }

        protected abstract void MoveDrag(Point location);

        internal int DragX()
        {
            return this.dragBounds.X;
        }

        /// <summary>
        /// Moves the overlay horizontally, and only when an overlay exists and the value has
        /// actually changed, which avoids needless bounds updates on every mouse move.
        /// </summary>
        internal void DragX(int value)
        {
            if ((this.overlay != null) && (this.dragBounds.X != value))
            {
                this.dragBounds.X = value;
                this.overlay.Bounds = this.dragBounds;
            }
        }

        internal int DragY()
        {
            return this.dragBounds.Y;
        }

        internal void DragY(int value)
        {
            if ((this.overlay != null) && (this.dragBounds.Y != value))
            {
                this.dragBounds.Y = value;
                this.overlay.Bounds = this.dragBounds;
            }
        }

        internal C1SplitterPanel OwnerPanel()
        {
            return this.panel;
        }

        internal bool IsDragging()
        {
            return this.dragging;
        }

        protected C1SplitContainer OwnerContainer()
        {
            return this.panel.SplitContainer;
        }
    }

    /// <summary>
    /// Splitter for a top- or bottom-docked panel, which changes the panel's Height and gives back
    /// or takes the difference from the next same-docked resizable panel.
    /// </summary>
    internal class HorizontalSplitterHandle : SplitterHandle
    {
        /// <summary>
        /// Largest height the panel may reach during the current drag, computed in CanStartDrag.
        /// </summary>
        private int maxSize;
        private int dragStartY;
        private int startSize;
        /// <summary>
        /// Heights of the panels between this one and the last visible panel, taken at drag start,
        /// so ApplySize works from the original values even after repeated live resizing.
        /// </summary>
        private int[] followingSizes;
        /// <summary>
        /// Constant that maps a panel size to the overlay's Y; how it is used depends on the dock
        /// side (see StartDrag).
        /// </summary>
        private int dragOffset;

        internal HorizontalSplitterHandle(C1SplitterPanel panel) : base(panel)
        {
        }

        /// <summary>
        /// The sizing cursor and the split cursor are both vertical-resize cursors; UseSizingCursor
        /// picks between them. The bar's height is the SplitterWidth.
        /// </summary>
        internal override void ApplyStyles(StyleSet styles)
        {
            C1SplitContainer splitContainer = this.OwnerContainer();
            TextStyle style = styles.GetStyle(ScStyles.Splitter).Clone();
            if (splitContainer.UseSizingCursor)
            {
                style.Cursor = Cursors.SizeNS;
            }
            else
            {
                style.Cursor = Cursors.HSplit;
            }
            style.FillColor = splitContainer.SplitterColor;
            this.SetHeight(splitContainer.SplitterWidth);
            this.SetHost(style);
        }

        /// <summary>
        /// Walks the panels after this one up to the last visible panel to find how tall this panel
        /// may grow. Hidden collapsible panels still take room, and the first visible panel with
        /// the same dock that can be resized is the one that gives up space. Returns false when the
        /// panel could not grow beyond its MinHeight.
        /// </summary>
        protected override bool CanStartDrag()
        {
            int availablePanelHostSpace = this.OwnerPanel().LastFullSize;
            if (availablePanelHostSpace <= 0)
            {
                return false;
            }
            this.startSize = this.OwnerPanel().Height;
            C1SplitContainer splitContainer = this.OwnerContainer();
            int splitterWidth = splitContainer.SplitterWidth;
            int fixedLineWidth = splitContainer.FixedLineWidth;
            // A collapsed panel still takes up its collapse handle plus a fixed line. For example,
            // with the enlarged handle and a 1-pixel line that is 12 pixels.
            int collapsedSize = splitContainer.EnlargeCollapsingHandle ? 11 : 7;
            collapsedSize += fixedLineWidth;
            PanelCollection panels = splitContainer.Panels;
            // Trailing hidden panels are skipped, so lastVisible is -1 when no panel is visible.
            int lastVisible = panels.Count - 1;
            while ((lastVisible >= 0) && !panels[lastVisible].Visible)
            {
                lastVisible--;
            }
            int limit = availablePanelHostSpace;
            PanelDockStyle dock = this.OwnerPanel().Dock;
            bool limited = false;
            int firstFollowing = panels.IndexOf(this.OwnerPanel()) + 1;
            for (int i = firstFollowing; i <= lastVisible; i++)
            {
                C1SplitterPanel panel = panels[i];
                if (!panel.Visible)
                {
                    // A hidden collapsible panel docked left or right caps the growth at the
                    // remaining space minus its MinHeight. A hidden top/bottom one only subtracts
                    // its collapsed strip.
                    if (panel.Collapsible)
                    {
                        if (panel.LeftRightDocked)
                        {
                            limit = Math.Min(limit, availablePanelHostSpace - panel.MinHeight);
                            limited = true;
                        }
                        else
                        {
                            availablePanelHostSpace -= collapsedSize;
                        }
                    }
                    continue;
                }
                // The last visible panel and any left/right-docked panel must keep at least their
                // MinHeight of the space still left, which sets a cap. After that, only minimum
                // sizes are subtracted.
                if ((i == lastVisible) || panel.LeftRightDocked)
                {
                    limit = Math.Min(limit, availablePanelHostSpace - panel.MinHeight);
                    limited = true;
                    continue;
                }
                // Once a cap is set, later panels are counted at MinHeight plus their splitter or
                // fixed line, and that only matters if a further cap follows.
                if (limited)
                {
                    availablePanelHostSpace -= panel.MinHeight;
                    availablePanelHostSpace -= panel.Resizable ? splitterWidth : fixedLineWidth;
                    continue;
                }
                // Panels that cannot give up space (a different dock, or not resizable) keep their
                // current Height, and it is taken off along with their separator.
                if ((panel.Dock != dock) || !panel.Resizable)
                {
                    availablePanelHostSpace -= panel.Height;
                    availablePanelHostSpace -= panel.Resizable ? splitterWidth : fixedLineWidth;
                    continue;
                }
                // The first same-docked resizable neighbour is the one that shrinks. For example,
                // an owner of 100 and a neighbour of 150 with MinHeight 30 give a cap of 220 (if
                // nothing tighter came before), and the walk stops.
                limit = Math.Min(limit, (this.startSize + panel.Height) - panel.MinHeight);
                break;
            }
            this.maxSize = limit;
            // Refuses the drag when the cap leaves no room above the panel's own MinHeight.
            if (limit <= this.OwnerPanel().MinHeight)
            {
                return false;
            }
            // Snapshots the heights of the panels from the next one up to, but not including, the
            // last visible panel, which is the range ApplySize reads. When no such panels exist
            // the array is left unset.
            if (firstFollowing < lastVisible)
            {
                this.followingSizes = new int[lastVisible - firstFollowing];
                for (int j = firstFollowing; j < lastVisible; j++)
                {
                    this.followingSizes[j - firstFollowing] = panels[j].Height;
                }
            }
            return true;
        }

        /// <summary>
        /// The press position is stored in screen coordinates so later deltas stay correct even if
        /// the handle itself moves during a live resize.
        /// </summary>
        protected override void StartDrag(Point location)
        {
            base.StartDrag(location);
            this.dragStartY = this.OwnerContainer().PointToScreen(location).Y;
            if (!this.OwnerPanel().ResizeWhileDragging)
            {
                // A top-docked panel's splitter is at its bottom edge, so the overlay Y equals
                // size + offset. For example, overlay Y 300 and startSize 100 give an offset of
                // 200. A bottom-docked panel grows upward, so Y = offset − size.
                if (this.OwnerPanel().Dock == PanelDockStyle.Top)
                {
                    this.dragOffset = this.DragY() - this.startSize;
                }
                else
                {
                    this.dragOffset = this.DragY() + this.startSize;
                }
            }
        }

        /// <summary>
        /// With live resizing each move applies the size right away; otherwise only the overlay
        /// moves. For example, a top-docked panel with offset 200 and a new size of 120 puts the
        /// overlay at Y 320.
        /// </summary>
        protected override void MoveDrag(Point location)
        {
            int size = this.GetNewSize(location);
            if (this.OwnerPanel().ResizeWhileDragging)
            {
                this.ApplySize(size);
            }
            else if (this.OwnerPanel().Dock == PanelDockStyle.Top)
            {
                this.DragY(size + this.dragOffset);
            }
            else
            {
                this.DragY(this.dragOffset - size);
            }
        }

        /// <summary>
        /// The overlay is disposed first, then the final size is applied once when the panel was
        /// not resizing live. The snapshot is then dropped.
        /// </summary>
        protected override void EndDrag(Point location)
        {
            base.EndDrag(location);
            if (!this.OwnerPanel().ResizeWhileDragging)
            {
                int size = this.GetNewSize(location);
                this.ApplySize(size);
            }
            this.followingSizes = null;
        }

        /// <summary>
        /// Turns the pointer position into a clamped height, first to maxSize and then to
        /// MinHeight. For example, startSize 100, a press at Y 500 and the pointer at 540 give 140
        /// when top-docked and 60 when bottom-docked.
        /// </summary>
        private int GetNewSize(Point location)
        {
            location = this.OwnerContainer().PointToScreen(location);
            int size = this.startSize;
            int delta = location.Y - this.dragStartY;
            if (this.OwnerPanel().Dock == PanelDockStyle.Top)
            {
                size += delta;
            }
            else
            {
                size -= delta;
            }
            // CanStartDrag only lets a drag start when maxSize is above MinHeight, so the two
            // clamps do not conflict.
            if (size > this.maxSize)
            {
                size = this.maxSize;
            }
            if (size < this.OwnerPanel().MinHeight)
            {
                size = this.OwnerPanel().MinHeight;
            }
            return size;
        }

        /// <summary>
        /// Sets this panel to the new height, or a percentage when it keeps its relative size, then
        /// updates the following same-axis panels from the drag-start snapshot. It stops at the
        /// first left/right-docked panel.
        /// </summary>
        private void ApplySize(int newSize)
        {
            C1SplitContainer splitContainer = this.OwnerContainer();
            PropertyDescriptor ratioDescriptor = null;
            PropertyDescriptor sizeDescriptor = null;
            // At design time the values go through the component's PropertyDescriptors instead of
            // the plain setters.
            if (splitContainer.InDesignMode)
            {
                ratioDescriptor = TypeDescriptor.GetProperties(this.OwnerPanel())["SizeRatio"];
                sizeDescriptor = TypeDescriptor.GetProperties(this.OwnerPanel())["Height"];
            }
            if (this.OwnerPanel().KeepRelativeSize)
            {
                // The ratio is a percentage of the whole available size. For example, 120 of a
                // LastFullSize of 400 gives 30.0.
                double ratio = (newSize * 100.0) / ((double) this.OwnerPanel().LastFullSize);
                if (ratioDescriptor != null)
                {
                    ratioDescriptor.SetValue(this.OwnerPanel(), ratio);
                }
                else
                {
                    this.OwnerPanel().SizeRatio = ratio;
                }
            }
            else if (sizeDescriptor != null)
            {
                sizeDescriptor.SetValue(this.OwnerPanel(), newSize);
            }
            else
            {
                this.OwnerPanel().Height = newSize;
            }
            // delta is how much this panel grew. lastSize is the space still to be shared out
            // among the following panels, reduced as each one is passed.
            int delta = newSize - this.startSize;
            int lastSize = this.OwnerPanel().LastFullSize - newSize;
            int splitterWidth = splitContainer.SplitterWidth;
            int fixedLineWidth = splitContainer.FixedLineWidth;
            int collapsedSize = splitContainer.EnlargeCollapsingHandle ? 11 : 7;
            collapsedSize += fixedLineWidth;
            PanelCollection panels = splitContainer.Panels;
            int lastVisible = panels.Count - 1;
            while ((lastVisible >= 0) && !panels[lastVisible].Visible)
            {
                lastVisible--;
            }
            PanelDockStyle dock = this.OwnerPanel().Dock;
            bool adjusted = false;
            int firstFollowing = panels.IndexOf(this.OwnerPanel()) + 1;
            // The last visible panel is never set here; the loop stops before it, matching the
            // snapshot range.
            for (int i = firstFollowing; i < lastVisible; i++)
            {
                int size;
                C1SplitterPanel panel = panels[i];
                if (!panel.Visible)
                {
                    if (panel.Collapsible)
                    {
                        // A left/right-docked panel, hidden and collapsible or visible, ends the
                        // adjustment, and panels after it are left alone.
                        if (panel.LeftRightDocked)
                        {
                            return;
                        }
                        lastSize -= collapsedSize;
                    }
                    continue;
                }
                if (panel.LeftRightDocked)
                {
                    return;
                }
                // Panels after the adjusted neighbour, or ones that cannot give up space, keep
                // their snapshot height; only their ratio is recomputed against the space left
                // after their separator.
                if (adjusted || (panel.Dock != dock) || !panel.Resizable)
                {
                    size = this.followingSizes[i - firstFollowing];
                    lastSize -= panel.Resizable ? splitterWidth : fixedLineWidth;
                    // Ratios here are relative to the remaining space, not the full size. For
                    // example, a 400 total, an owner of 120, a 4-pixel splitter and a 130-pixel
                    // neighbour give 130·100/276 ≈ 47.1.
                    if (panel.KeepRelativeSize && (lastSize > 0))
                    {
                        double ratio = (size * 100.0) / ((double) lastSize);
                        if (ratioDescriptor != null)
                        {
                            ratioDescriptor.SetValue(panel, ratio);
                        }
                        else
                        {
                            panel.SizeRatio = ratio;
                        }
                    }
                    lastSize -= size;
                    continue;
                }
                // The first same-docked resizable neighbour absorbs the change, for example
                // snapshot 150 − delta 20 = 130. When no space is left and it keeps a relative
                // size, no value is set for it.
                size = this.followingSizes[i - firstFollowing] - delta;
                lastSize -= splitterWidth;
                if (panel.KeepRelativeSize)
                {
                    if (lastSize > 0)
                    {
                        double ratio = (size * 100.0) / ((double) lastSize);
                        if (ratioDescriptor != null)
                        {
                            ratioDescriptor.SetValue(panel, ratio);
                        }
                        else
                        {
                            panel.SizeRatio = ratio;
                        }
                    }
                }
                else if (sizeDescriptor != null)
                {
                    sizeDescriptor.SetValue(panel, size);
                }
                else
                {
                    panel.Height = size;
                }
                lastSize -= size;
                adjusted = true;
            }
        }
    }

    /// <summary>
    /// Splitter for a left- or right-docked panel that mirrors the horizontal handle on the X axis,
    /// using Width, MinWidth, and TopBottomDocked as the panels that end the walk.
    /// </summary>
    internal class VerticalSplitterHandle : SplitterHandle
    {
        private int maxSize;
        private int dragStartX;
        private int startSize;
        private int[] followingSizes;
        private int dragOffset;

        internal VerticalSplitterHandle(C1SplitterPanel panel) : base(panel)
        {
        }

        internal override void ApplyStyles(StyleSet styles)
        {
            C1SplitContainer splitContainer = this.OwnerContainer();
            TextStyle style = styles.GetStyle(ScStyles.Splitter).Clone();
            if (splitContainer.UseSizingCursor)
            {
                style.Cursor = Cursors.SizeWE;
            }
            else
            {
                style.Cursor = Cursors.VSplit;
            }
            style.FillColor = splitContainer.SplitterColor;
            this.SetWidth(splitContainer.SplitterWidth);
            this.SetHost(style);
        }

        /// <summary>
        /// Same walk as the horizontal handle over widths. Hidden collapsible top/bottom-docked
        /// panels and visible top/bottom-docked panels set the cap, and the first same-docked
        /// resizable neighbour limits growth to startSize + its Width − its MinWidth.
        /// </summary>
        protected override bool CanStartDrag()
        {
            int availablePanelHostSpace = this.OwnerPanel().LastFullSize;
            if (availablePanelHostSpace <= 0)
            {
                return false;
            }
            this.startSize = this.OwnerPanel().Width;
            C1SplitContainer splitContainer = this.OwnerContainer();
            int splitterWidth = splitContainer.SplitterWidth;
            int fixedLineWidth = splitContainer.FixedLineWidth;
            int collapsedSize = splitContainer.EnlargeCollapsingHandle ? 11 : 7;
            collapsedSize += fixedLineWidth;
            PanelCollection panels = splitContainer.Panels;
            int lastVisible = panels.Count - 1;
            while ((lastVisible >= 0) && !panels[lastVisible].Visible)
            {
                lastVisible--;
            }
            int limit = availablePanelHostSpace;
            PanelDockStyle dock = this.OwnerPanel().Dock;
            bool limited = false;
            int firstFollowing = panels.IndexOf(this.OwnerPanel()) + 1;
            for (int i = firstFollowing; i <= lastVisible; i++)
            {
                C1SplitterPanel panel = panels[i];
                if (!panel.Visible)
                {
                    if (panel.Collapsible)
                    {
                        if (panel.TopBottomDocked)
                        {
                            limit = Math.Min(limit, availablePanelHostSpace - panel.MinWidth);
                            limited = true;
                        }
                        else
                        {
                            availablePanelHostSpace -= collapsedSize;
                        }
                    }
                    continue;
                }
                if ((i == lastVisible) || panel.TopBottomDocked)
                {
                    limit = Math.Min(limit, availablePanelHostSpace - panel.MinWidth);
                    limited = true;
                    continue;
                }
                if (limited)
                {
                    availablePanelHostSpace -= panel.MinWidth;
                    availablePanelHostSpace -= panel.Resizable ? splitterWidth : fixedLineWidth;
                    continue;
                }
                if ((panel.Dock != dock) || !panel.Resizable)
                {
                    availablePanelHostSpace -= panel.Width;
                    availablePanelHostSpace -= panel.Resizable ? splitterWidth : fixedLineWidth;
                    continue;
                }
                limit = Math.Min(limit, (this.startSize + panel.Width) - panel.MinWidth);
                break;
            }
            this.maxSize = limit;
            if (limit <= this.OwnerPanel().MinWidth)
            {
                return false;
            }
            if (firstFollowing < lastVisible)
            {
                this.followingSizes = new int[lastVisible - firstFollowing];
                for (int j = firstFollowing; j < lastVisible; j++)
                {
                    this.followingSizes[j - firstFollowing] = panels[j].Width;
                }
            }
            return true;
        }

        protected override void StartDrag(Point location)
        {
            base.StartDrag(location);
            this.dragStartX = this.OwnerContainer().PointToScreen(location).X;
            if (!this.OwnerPanel().ResizeWhileDragging)
            {
                // Direction is read from EffectiveDock here and in GetNewSize, while the limit
                // walk compares Dock. A left-docked panel's overlay X is size + offset, and a
                // right-docked panel's is offset − size.
                if (this.OwnerPanel().EffectiveDock == PanelDockStyle.Left)
                {
                    this.dragOffset = this.DragX() - this.startSize;
                }
                else
                {
                    this.dragOffset = this.DragX() + this.startSize;
                }
            }
        }

        /// <summary>
        /// GetNewSize is evaluated again for the overlay position. It is a pure function of the
        /// pointer and the drag state, so the result matches size.
        /// </summary>
        protected override void MoveDrag(Point location)
        {
            int size = this.GetNewSize(location);
            if (this.OwnerPanel().ResizeWhileDragging)
            {
                this.ApplySize(size);
            }
            else if (this.OwnerPanel().EffectiveDock == PanelDockStyle.Left)
            {
                this.DragX(this.GetNewSize(location) + this.dragOffset);
            }
            else
            {
                this.DragX(this.dragOffset - this.GetNewSize(location));
            }
        }

        /// <summary>
        /// Disposes the overlay, applies the final width once when the panel was not resizing live,
        /// and clears the width snapshot.
        /// </summary>
        protected override void EndDrag(Point location)
        {
            base.EndDrag(location);
            if (!this.OwnerPanel().ResizeWhileDragging)
            {
                int size = this.GetNewSize(location);
                this.ApplySize(size);
            }
            this.followingSizes = null;
        }

        /// <summary>
        /// Example: startSize 200, press at X 50 and pointer at X 20 give 170 for an effective Left
        /// dock and 230 otherwise, then the result is clamped to maxSize and MinWidth.
        /// </summary>
        private int GetNewSize(Point location)
        {
            location = this.OwnerContainer().PointToScreen(location);
            int size = this.startSize;
            int delta = location.X - this.dragStartX;
            if (this.OwnerPanel().EffectiveDock == PanelDockStyle.Left)
            {
                size += delta;
            }
            else
            {
                size -= delta;
            }
            if (size > this.maxSize)
            {
                size = this.maxSize;
            }
            if (size < this.OwnerPanel().MinWidth)
            {
                size = this.OwnerPanel().MinWidth;
            }
            return size;
        }

        /// <summary>
        /// Width counterpart of the horizontal ApplySize. It writes this panel's width or
        /// percentage, then updates the following left/right panels from the snapshot until a
        /// top/bottom-docked panel ends the walk.
        /// </summary>
        private void ApplySize(int newSize)
        {
            C1SplitContainer splitContainer = this.OwnerContainer();
            PropertyDescriptor ratioDescriptor = null;
            PropertyDescriptor sizeDescriptor = null;
            if (splitContainer.InDesignMode)
            {
                ratioDescriptor = TypeDescriptor.GetProperties(this.OwnerPanel())["SizeRatio"];
                sizeDescriptor = TypeDescriptor.GetProperties(this.OwnerPanel())["Width"];
            }
            if (this.OwnerPanel().KeepRelativeSize)
            {
                double ratio = (newSize * 100.0) / ((double) this.OwnerPanel().LastFullSize);
                if (ratioDescriptor != null)
                {
                    ratioDescriptor.SetValue(this.OwnerPanel(), ratio);
                }
                else
                {
                    this.OwnerPanel().SizeRatio = ratio;
                }
            }
            else if (sizeDescriptor != null)
            {
                sizeDescriptor.SetValue(this.OwnerPanel(), newSize);
            }
            else
            {
                this.OwnerPanel().Width = newSize;
            }
            int delta = newSize - this.startSize;
            int lastSize = this.OwnerPanel().LastFullSize - newSize;
            int splitterWidth = splitContainer.SplitterWidth;
            int fixedLineWidth = splitContainer.FixedLineWidth;
            int collapsedSize = splitContainer.EnlargeCollapsingHandle ? 11 : 7;
            collapsedSize += fixedLineWidth;
            PanelCollection panels = splitContainer.Panels;
            int lastVisible = panels.Count - 1;
            while ((lastVisible >= 0) && !panels[lastVisible].Visible)
            {
                lastVisible--;
            }
            PanelDockStyle dock = this.OwnerPanel().Dock;
            bool adjusted = false;
            int firstFollowing = panels.IndexOf(this.OwnerPanel()) + 1;
            for (int i = firstFollowing; i < lastVisible; i++)
            {
                int size;
                C1SplitterPanel panel = panels[i];
                if (!panel.Visible)
                {
                    if (panel.Collapsible)
                    {
                        if (panel.TopBottomDocked)
                        {
                            return;
                        }
                        lastSize -= collapsedSize;
                    }
                    continue;
                }
                if (panel.TopBottomDocked)
                {
                    return;
                }
                if (adjusted || (panel.Dock != dock) || !panel.Resizable)
                {
                    size = this.followingSizes[i - firstFollowing];
                    lastSize -= panel.Resizable ? splitterWidth : fixedLineWidth;
                    if (panel.KeepRelativeSize && (lastSize > 0))
                    {
                        double ratio = (size * 100.0) / ((double) lastSize);
                        if (ratioDescriptor != null)
                        {
                            ratioDescriptor.SetValue(panel, ratio);
                        }
                        else
                        {
                            panel.SizeRatio = ratio;
                        }
                    }
                    lastSize -= size;
                    continue;
                }
                size = this.followingSizes[i - firstFollowing] - delta;
                lastSize -= splitterWidth;
                // Unlike the horizontal version, when the neighbour keeps a relative size but no
                // space remains, this falls through and sets its absolute width instead.
                if (panel.KeepRelativeSize && (lastSize > 0))
                {
                    double ratio = (size * 100.0) / ((double) lastSize);
                    if (ratioDescriptor != null)
                    {
                        ratioDescriptor.SetValue(panel, ratio);
                    }
                    else
                    {
                        panel.SizeRatio = ratio;
                    }
                }
                else if (sizeDescriptor != null)
                {
                    sizeDescriptor.SetValue(panel, size);
                }
                else
                {
                    panel.Width = size;
                }
                lastSize -= size;
                adjusted = true;
            }
        }
    }

    /// <summary>
    /// Text element that, when its owner asks for it, shortens its text with a trailing ellipsis
    /// until it fits the element's bounds, and tells the owner the full text whenever it had to
    /// cut.
    /// </summary>
    internal class EllipsisTextPainter : TextElement
    {
        private IEllipsisTextOwner owner;

        internal EllipsisTextPainter(IEllipsisTextOwner owner)
        {
            this.owner = owner;
        }

        /// <summary>
        /// The shortening is redone on every paint from the full text, so a wider element shows
        /// more text again.
        /// </summary>
        public override void PaintSelf(Graphics g, Rectangle bounds)
        {
            string text = this.GetText();
            TextStyle style = this.Container;
            bool truncated = false;
            // Texts of length 0 or 1 never enter the loop and are painted as they are.
            if (this.owner.ShortensText())
            {
                StringBuilder builder = new StringBuilder(text);
                int length = text.Length;
                bool fits = false;
                while ((length > 1) && !fits)
                {
                    Rectangle needed = Rectangle.Empty;
                    needed.Size = style.MeasureContent(this, g, text, -1);
                    needed = style.GetOuterBounds(needed);
                    fits = true;
                    // The measured content size is grown by the style's outer bounds (padding and
                    // borders) before it is compared with this element's Width and Height.
                    if ((needed.Width > this.Width) || (needed.Height > this.Height))
                    {
                        // The owner gets the full, uncut text only once per paint, on the first
                        // cut.
                        if (!truncated)
                        {
                            this.owner.SetFullText(text);
                            truncated = true;
                        }
                        length--;
                        // Counts the run of '&' just before the slot the ellipsis will take. An
                        // odd count drops one more character so no lone '&' sits before the
                        // ellipsis. For example, "Ab&cd" becomes "Ab…" instead of "Ab&…".
                        bool evenAmpersands = true;
                        for (int i = length - 2; (i >= 0) && (builder[i] == '&'); i--)
                        {
                            evenAmpersands = !evenAmpersands;
                        }
                        if (!evenAmpersands)
                        {
                            length--;
                        }
                        // Trailing whitespace before the ellipsis is dropped too. For example, "Ab
                        // cd" becomes "Ab…", not "Ab …".
                        while ((length > 1) && char.IsWhiteSpace(builder[length - 2]))
                        {
                            length--;
                        }
                        // The last kept slot is replaced by the ellipsis, so the text never gets
                        // longer. At length 1 the result is a lone "…", which is painted even if
                        // it still does not fit.
                        builder.Length = length;
                        builder[length - 1] = '…';
                        text = builder.ToString();
                        fits = false;
                    }
                }
            }
            // Text that fits clears the owner's full text, so no tooltip is offered for it.
            if (!truncated)
            {
                this.owner.SetFullText(string.Empty);
            }
            style.Paint(g, this, text, bounds);
        }
    }
}
