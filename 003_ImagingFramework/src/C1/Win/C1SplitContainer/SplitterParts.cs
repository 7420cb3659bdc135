namespace C1.Win.C1SplitContainer
{
    using Imaging.Framework;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// Where a panel's header text sits; under right-to-left Left and Right swap.
    /// </summary>
    internal enum PanelTextAlign
    {
        Left,
        Center,
        Right,
    }

    /// <summary>
    /// The parts of the split container that take a style from its StyleSet.
    /// </summary>
    internal enum ScStyles
    {
        FixedLine,
        PanelHeader,
        PanelHeaderText,
        PanelTextCell,
        PanelHost,
        OuterPanel,
        Splitter,
    }

    /// <summary>
    /// Data of the DrawHeader event: the graphics and bounds of a panel header. A handler that
    /// sets Finished has drawn the header itself, and the header text is not drawn.
    /// </summary>
    public class DrawHeaderEventArgs : EventArgs
    {
        public DrawHeaderEventArgs(Graphics graphics, Rectangle bounds)
        {
            this.Graphics = graphics;
            this.Bounds = bounds;
        }

        public Graphics Graphics { get; private set; }

        public Rectangle Bounds { get; private set; }

        public bool Finished { get; set; }
    }

    /// <summary>
    /// Data of the DrawSplitter event: the graphics and bounds of a splitter, and whether it lies
    /// between side-by-side (left or right docked) panels.
    /// </summary>
    public class DrawSplitterEventArgs : EventArgs
    {
        public DrawSplitterEventArgs(Graphics graphics, Rectangle bounds, bool leftRightDocked)
        {
            this.Graphics = graphics;
            this.Bounds = bounds;
            this.LeftRightDocked = leftRightDocked;
        }

        public Graphics Graphics { get; private set; }

        public Rectangle Bounds { get; private set; }

        public bool LeftRightDocked { get; private set; }
    }

    /// <summary>
    /// The base styles of the container's parts; the layers clone them and add the container's
    /// colours and sizes. The header text style has no font of its own (its layer disposes the
    /// font it sets) and carries a SelectedStyle for the bold header font.
    /// </summary>
    internal class StyleSet
    {
        private readonly Dictionary<ScStyles, TextStyle> styles = new Dictionary<ScStyles, TextStyle>();

        internal StyleSet()
        {
            foreach (ScStyles key in Enum.GetValues(typeof(ScStyles)))
            {
                this.styles[key] = new TextStyle(key.ToString());
            }
            // The header layer stretches its painter across the panel, the painter stretches the
            // text, and the text is centred vertically on one line.
            this.styles[ScStyles.PanelHeader].HorizontalAlignment = SpacingMode.Distribute;
            this.styles[ScStyles.PanelTextCell].HorizontalAlignment = SpacingMode.Distribute;
            this.styles[ScStyles.PanelTextCell].VerticalAlignment = SpacingMode.Distribute;
            TextStyle text = this.styles[ScStyles.PanelHeaderText];
            text.VerticalAlignment = SpacingMode.Center;
            text.WordWrap = false;
            text.SelectedStyle = new TextStyle();
        }

        internal TextStyle GetStyle(ScStyles style)
        {
            return this.styles[style];
        }
    }

    /// <summary>
    /// Translucent cue shown over a splitter while it is dragged: a borderless window that takes
    /// no focus, placed in screen coordinates above the form of its Parent.
    /// </summary>
    internal class ColorOverlay : IDisposable
    {
        private readonly OverlayForm form;
        private Control parent;

        internal ColorOverlay(Color color, int opacity)
        {
            this.form = new OverlayForm();
            this.form.BackColor = color;
            this.form.Opacity = opacity / 100.0;
        }

        internal Rectangle Bounds
        {
            get { return this.form.Bounds; }
            set { this.form.Bounds = value; }
        }

        internal Control Parent
        {
            get { return this.parent; }
            set
            {
                this.parent = value;
                this.form.Owner = (value != null) ? value.FindForm() : null;
            }
        }

        internal bool Visible
        {
            get { return this.form.Visible; }
            set { this.form.Visible = value; }
        }

        public void Dispose()
        {
            this.form.Dispose();
        }

        private class OverlayForm : Form
        {
            internal OverlayForm()
            {
                this.FormBorderStyle = FormBorderStyle.None;
                this.ShowInTaskbar = false;
                this.StartPosition = FormStartPosition.Manual;
            }

            protected override bool ShowWithoutActivation
            {
                get { return true; }
            }
        }
    }

    /// <summary>
    /// Named images (an HTML label looks its images up by name).
    /// </summary>
    internal class ImageCollection : Dictionary<string, Image>
    {
        internal IDictionary ToHashtable()
        {
            return new Hashtable(this);
        }
    }

    /// <summary>
    /// Owner of an ellipsis text painter: whether text is shortened to fit, and the full text of a
    /// shortened one (empty when it fits).
    /// </summary>
    internal interface IEllipsisTextOwner
    {
        bool ShortensText();

        void SetFullText(string fullText);
    }

    /// <summary>
    /// The strip on a panel's far side: a splitter handle the user drags when the panel is
    /// resizable, a fixed line otherwise. Between side-by-side panels it is a vertical strip.
    /// </summary>
    internal class SplitterArea : DockLayout
    {
        private C1SplitterPanel panel;
        private SplitterHandle handle;
        private FixedLinePainter line;

        internal SplitterArea(C1SplitterPanel panel)
        {
            this.panel = panel;
        }

        internal void LayoutArea(StyleSet styles)
        {
            C1SplitContainer container = this.panel.SplitContainer;
            bool vertical = this.panel.LeftRightDocked;
            Element part;
            int size;
            this.Children.Clear();
            if (this.panel.Resizable)
            {
                // The handle is kept across layouts (unless the orientation changed), so a drag in
                // progress keeps its element.
                if ((this.handle == null) || ((this.handle is VerticalSplitterHandle) != vertical))
                {
                    this.handle = vertical ? (SplitterHandle) new VerticalSplitterHandle(this.panel) : new HorizontalSplitterHandle(this.panel);
                }
                this.handle.ApplyStyles(styles);
                part = this.handle;
                size = container.SplitterWidth;
            }
            else
            {
                this.line = new FixedLinePainter(this.panel, vertical);
                this.line.PaintFixedLine(styles);
                part = this.line;
                size = container.FixedLineWidth;
            }
            this.AddElement(part, DockStyle.Fill);
            this.SetWidth(vertical ? size : -1);
            this.SetHeight(vertical ? -1 : size);
        }
    }
}
