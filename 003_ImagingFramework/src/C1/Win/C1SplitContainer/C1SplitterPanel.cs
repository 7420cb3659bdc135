namespace C1.Win.C1SplitContainer
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// The edge of the room left by the earlier panels that a panel docks to.
    /// </summary>
    public enum PanelDockStyle
    {
        Top = 0,
        Bottom,
        Left,
        Right,
    }

    /// <summary>
    /// A panel of a C1SplitContainer: holds child controls in its client area, below its header.
    /// Its size along the dock axis is SizeRatio percent of the room left for it, or Width/Height
    /// when SizeRatio is 0; the last visible panel fills what is left.
    /// </summary>
    public class C1SplitterPanel : Panel
    {
        private C1SplitContainer container;
        private PanelHostLayer host;
        private PanelDockStyle dock;
        private double sizeRatio;
        private int width = 100;
        private int height = 100;
        private bool visible = true;
        // Set by the container's layout: the panel's area (client area, border and header), the
        // room it was sized against, and whether a splitter follows it.
        private Rectangle area;
        private int lastFullSize;
        private bool hasSplitter;

        public C1SplitterPanel()
        {
            this.host = new PanelHostLayer(this);
            this.Resizable = true;
            this.HeaderTextAlign = PanelTextAlign.Left;
        }

        public event EventHandler<DrawHeaderEventArgs> DrawHeader;

        public event EventHandler<DrawSplitterEventArgs> DrawSplitter;

        public new PanelDockStyle Dock
        {
            get { return this.dock; }
            set
            {
                this.dock = value;
                this.RequestLayout();
            }
        }

        /// <summary>
        /// Size along the dock axis in percent of the room left for the panel (0: use Width or
        /// Height).
        /// </summary>
        public double SizeRatio
        {
            get { return this.sizeRatio; }
            set
            {
                this.sizeRatio = value;
                this.RequestLayout();
            }
        }

        /// <summary>
        /// The laid-out width of the panel's area; setting it resizes a left or right docked panel.
        /// </summary>
        public new int Width
        {
            get { return this.area.IsEmpty ? this.width : this.area.Width; }
            set
            {
                this.width = value;
                this.SetSize(value, this.LeftRightDocked);
            }
        }

        /// <summary>
        /// The laid-out height of the panel's area; setting it resizes a top or bottom docked panel.
        /// </summary>
        public new int Height
        {
            get { return this.area.IsEmpty ? this.height : this.area.Height; }
            set
            {
                this.height = value;
                this.SetSize(value, this.TopBottomDocked);
            }
        }

        /// <summary>
        /// False collapses the panel out of the layout. Unlike Control.Visible it does not depend on
        /// the parent being shown.
        /// </summary>
        public new bool Visible
        {
            get { return this.visible; }
            set
            {
                this.visible = value;
                base.Visible = value;
                this.RequestLayout();
            }
        }

        internal C1SplitContainer SplitContainer
        {
            get { return this.container; }
        }

        internal PanelHostLayer PanelHost
        {
            get { return this.host; }
        }

        /// <summary>The Width or Height last set, whichever lies along the dock axis.</summary>
        internal int RequestedSize
        {
            get { return this.LeftRightDocked ? this.width : this.height; }
        }

        internal int LastFullSize
        {
            get { return this.lastFullSize; }
        }

        internal bool KeepRelativeSize
        {
            get { return this.sizeRatio > 0; }
        }

        internal int MinWidth { get; set; }

        internal int MinHeight { get; set; }

        internal bool Resizable { get; set; }

        /// <summary>A hidden panel leaves no collapsed handle behind in this layout.</summary>
        internal bool Collapsible
        {
            get { return false; }
        }

        internal bool ResizeWhileDragging { get; set; }

        internal PanelTextAlign HeaderTextAlign { get; set; }

        /// <summary>Width of the frame drawn round this panel's area.</summary>
        internal int BorderWidth { get; set; }

        internal bool Rtl
        {
            get { return (this.container != null) && (this.container.RightToLeft == RightToLeft.Yes); }
        }

        /// <summary>The dock as laid out: under right-to-left Left and Right swap.</summary>
        internal PanelDockStyle EffectiveDock
        {
            get
            {
                if (this.Rtl && (this.dock == PanelDockStyle.Left))
                {
                    return PanelDockStyle.Right;
                }
                if (this.Rtl && (this.dock == PanelDockStyle.Right))
                {
                    return PanelDockStyle.Left;
                }
                return this.dock;
            }
        }

        internal bool LeftRightDocked
        {
            get { return (this.dock == PanelDockStyle.Left) || (this.dock == PanelDockStyle.Right); }
        }

        internal bool TopBottomDocked
        {
            get { return !this.LeftRightDocked; }
        }

        internal bool HasCaption
        {
            get { return (this.container != null) && (this.container.HeaderHeight > 0) && !string.IsNullOrEmpty(this.Text); }
        }

        internal bool InDesignMode
        {
            get { return (this.container != null) ? this.container.InDesignMode : this.DesignMode; }
        }

        internal void OnDrawHeader(DrawHeaderEventArgs e)
        {
            if (this.DrawHeader != null)
            {
                this.DrawHeader(this, e);
            }
        }

        internal void OnDrawSplitter(DrawSplitterEventArgs e)
        {
            if (this.DrawSplitter != null)
            {
                this.DrawSplitter(this, e);
            }
        }

        /// <summary>Header text colour; empty: the container's ForeColor.</summary>
        internal Color GetHeaderForeColor()
        {
            return Color.Empty;
        }

        /// <summary>Header back colour; empty: transparent.</summary>
        internal Color GetHeaderBackColor()
        {
            return Color.Empty;
        }

        /// <summary>Colour of the line below the header.</summary>
        internal Color GetFixedLineColor()
        {
            return this.container.FixedLineColor;
        }

        /// <summary>Colour of the panel's frame.</summary>
        internal Color GetFrameColor()
        {
            return this.container.FixedLineColor;
        }

        /// <summary>Whether a splitter follows the panel (every visible panel but the last).</summary>
        internal bool HasSplitter()
        {
            return this.hasSplitter;
        }

        /// <summary>A click on the header is a click on the panel.</summary>
        internal void PerformHeaderClick()
        {
            this.OnClick(EventArgs.Empty);
        }

        internal void PerformHeaderDoubleClick()
        {
            this.OnDoubleClick(EventArgs.Empty);
        }

        internal void Attach(C1SplitContainer owner)
        {
            this.container = owner;
        }

        /// <summary>
        /// Called by the container's layout: keeps the area and room, and moves the panel (and so
        /// its child controls) to its client area.
        /// </summary>
        internal void Place(Rectangle area, Rectangle client, int lastFullSize, bool hasSplitter)
        {
            this.area = area;
            this.lastFullSize = lastFullSize;
            this.hasSplitter = hasSplitter;
            this.SetBounds(client.X, client.Y, Math.Max(0, client.Width), Math.Max(0, client.Height));
        }

        /// <summary>
        /// A size set along the dock axis after layout also moves the ratio, so it takes effect and
        /// stays in proportion when the container is resized.
        /// </summary>
        private void SetSize(int value, bool alongDock)
        {
            if (alongDock && this.KeepRelativeSize && (this.lastFullSize > 0))
            {
                this.sizeRatio = (value * 100.0) / this.lastFullSize;
            }
            this.RequestLayout();
        }

        private void RequestLayout()
        {
            if (this.container != null)
            {
                this.container.LayoutPanels();
            }
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            this.RequestLayout();
        }
    }

    /// <summary>
    /// The panels of a C1SplitContainer, in docking order.
    /// </summary>
    public class PanelCollection
    {
        private readonly C1SplitContainer owner;
        private readonly List<C1SplitterPanel> panels = new List<C1SplitterPanel>();

        internal PanelCollection(C1SplitContainer owner)
        {
            this.owner = owner;
        }

        public int Count
        {
            get { return this.panels.Count; }
        }

        public C1SplitterPanel this[int index]
        {
            get { return this.panels[index]; }
        }

        public void Add(C1SplitterPanel panel)
        {
            this.panels.Add(panel);
            panel.Attach(this.owner);
            this.owner.Controls.Add(panel);
            this.owner.LayoutPanels();
        }

        public int IndexOf(C1SplitterPanel panel)
        {
            return this.panels.IndexOf(panel);
        }
    }
}
