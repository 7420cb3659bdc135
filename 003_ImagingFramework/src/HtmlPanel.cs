/*
 * HtmlLabel is a Windows Forms control that keeps its text as markup, parses it into a tree of
 * elements rooted at _box, and paints that tree inside the client area minus padding. Changes to
 * colors, font, background, right-to-left or animation call Initialize, which builds a fresh
 * TextStyle and body element and then re-parses the text. A change to the text alone only
 * re-parses, through RefreshDocument. RefreshDocument feeds the image collection and markup into
 * the body, starts or drops a frame timer for animated images, and calls InvalidateLayout, which
 * resizes the control to its content when AutoSize is on. Mouse handlers hit-test the body to pick
 * cursors and raise link clicks, and LinkClickEventArgs carries the button, href and target of a
 * click.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Security.Permissions;
using System.ComponentModel;

using Imaging.Framework;
using Imaging.Framework.Html;

namespace Imaging.Framework
{
    #region HtmlLabel
    /// <summary>
    /// Displays text formatted in markup languages like HTML.
    /// </summary>
    [ToolboxItem(false)]
    internal class HtmlLabel : Control
    {
        #region Fields
        /// <summary>
        /// Root of the parsed document; Initialize replaces it with a new instance, so a reference
        /// taken earlier goes stale after any style change.
        /// </summary>
        private Imaging.Framework.Html.BodyElement _box;   // parser generates a document
        private BorderStyle _borderStyle;
        private Image _backgroundImage;
        private BackgroundLayout _backgroundImageLayout;
        /// <summary>
        /// When set, its hashtable is handed to the body at every RefreshDocument; setting it does
        /// not re-parse the text by itself.
        /// </summary>
        private C1.Win.C1SplitContainer.ImageCollection _imageList;
        /// <summary>
        /// True only while OnMouseMove assigns Cursor, so OnCursorChanged can tell hover cursors
        /// apart from cursors set by callers.
        /// </summary>
        private bool _mouseInMove = false;
        private Cursor _defaultCursor;
        private Timer _animator;
        /// <summary>
        /// Passed to AdvanceFrame and incremented on each timer tick; it is never reset.
        /// </summary>
        private int _frameNumber = 0;
        private bool _rightToLeft = false;
        private LinkClickHandler _linkClick;
        /// <summary>
        /// Created lazily by the Paginator property; Initialize sets it to null so the next page
        /// draw builds one with the current right-to-left flag.
        /// </summary>
        private HtmlPaginator _paginator;
        private bool _animationEnabled = true;

        #endregion

        #region Constructor/Destructor
        /// <summary>
        /// Initialize is called explicitly because SetBackgroundLayout only rebuilds when its value
        /// differs from the field; the cursor is captured afterwards as the starting default.
        /// </summary>
        public HtmlLabel()
        {
            this.SetStyle(ControlStyles.Selectable, false);
            this.SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            this.SetStyle(ControlStyles.UserPaint, true);
            this.SetStyle(ControlStyles.SupportsTransparentBackColor, true);
            this.SetStyle(ControlStyles.ResizeRedraw, true);
            this.SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
            this.AutoSize = false;
            this.SetBackgroundLayout(BackgroundLayout.Default);
            this.Initialize();
            _defaultCursor = this.Cursor;
        }
        
        #region Licensing Attributes
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void ValidateLicense()
        {
            #region check.licensers

            C1.Util.Licensing.ProviderInfo.Validate(this);

            #endregion
        }
        #endregion

        #endregion

        #region Public Properties
        /// <summary>
        /// Gets the border style for the control.
        /// </summary>
        public BorderStyle GetBorderStyle()
        {
            return _borderStyle;
        }

        /// <summary>
        /// Sets the border style for the control.
        /// </summary>
        public void SetBorderStyle(BorderStyle value)
        {
            // Equal values return early, skipping the style refresh and relayout.
            if (_borderStyle == value)
            {
                return;
            }
            _borderStyle = value;
            // UpdateStyles makes the control re-read CreateParams, which maps the border style to
            // native window styles.
            UpdateStyles();
            this.InvalidateLayout();
        }

        /// <summary>
        /// Gets the HTML text displayed by the control.
        /// </summary>
        public string GetText()
        {
            return base.Text;
        }

        /// <summary>
        /// Sets the HTML text displayed by the control.
        /// </summary>
        public void SetText(string value)
        {
            // Assigning base.Text raises OnTextChanged when the text changes, and that re-parses
            // the document through RefreshDocument.
            base.Text = value;
        }

        /// <summary>
        /// Gets the image collection associated with this control.
        /// </summary>
        public C1.Win.C1SplitContainer.ImageCollection GetImageCollection()
        {
            return _imageList;
        }

        /// <summary>
        /// Sets the image collection associated with this control.
        /// </summary>
        public void SetImageCollection(C1.Win.C1SplitContainer.ImageCollection value)
        {
            // No refresh here; the new images are applied at the next RefreshDocument.
            _imageList = value;
        }

        /// <summary>
        /// Gets the value applied to the elements of the document.
        /// </summary>
        public bool GetAnimationEnabled()
        {
            return _animationEnabled;
        }

        /// <summary>
        /// Sets the value applied to the elements of the document and rebuilds it.
        /// </summary>
        public void SetAnimationEnabled(bool value)
        {
            if (_animationEnabled != value)
            {
                _animationEnabled = value;
                // Initialize rebuilds the body and calls ApplyRecursively with the new flag.
                Initialize();
            }
        }

        /// <summary>
        /// Gets the document element rendered by the control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public object GetDocument()
        {
            return _box;
        }

        /// <summary>
        /// Only a real change triggers InvalidateLayout, which sizes the control to its content
        /// when AutoSize is true.
        /// </summary>
        public override bool AutoSize
        {
            get
            {
                return base.AutoSize;
            }
            set
            {
                if (base.AutoSize != value)
                {
                    base.AutoSize = value;
                    this.InvalidateLayout();
                }
            }
        }

        /// <summary>
        /// Gets how the background image is displayed.
        /// </summary>
        public BackgroundLayout GetBackgroundLayout()
        {
            return _backgroundImageLayout;
        }

        /// <summary>
        /// Specifies how the background image is displayed.
        /// </summary>
        public void SetBackgroundLayout(BackgroundLayout value)
        {
            if (value != _backgroundImageLayout)
            {
                _backgroundImageLayout = value;
                // The style is rebuilt before the event is raised, so handlers see the new layout
                // applied.
                this.Initialize();
                base.OnBackgroundImageLayoutChanged(EventArgs.Empty);
            }
        }

        /// <summary>
        /// Gets the background image for the control.
        /// </summary>
        public Image GetBackgroundImage()
        {
            return _backgroundImage;
        }

        /// <summary>
        /// Specifies the background image for the control.
        /// </summary>
        public void SetBackgroundImage(Image value)
        {
            // Comparison is by reference, so assigning the same Image instance again does not
            // rebuild the document.
            if (!object.ReferenceEquals(_backgroundImage, value))
            {
                _backgroundImage = value;
                this.Initialize();
                OnBackgroundImageChanged(EventArgs.Empty);
            }
        }

        internal bool GetRightToLeft()
        {
            return _rightToLeft;
        }

        internal void SetRightToLeft(bool value)
        {
            if (_rightToLeft != value)
            {
                _rightToLeft = value;
                // The flag reaches the style, the body and, through the paginator reset in
                // Initialize, later page drawing.
                this.Initialize();
            }
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// Calculates in absolute coordinates
        /// (relative to the top-left of the control) the bounds of this document.
        /// </summary>
        /// <returns>The bounds of the document</returns>
        public Size MeasureContent()
        {
            // Width and height of -1 let the body measure without limits; the returned size
            // excludes padding and borders, which InvalidateLayout adds separately.
            using (Graphics g = this.CreateGraphics())
            {
                // measure the document.
                Element body = _box;
                body.SetHeight(-1);
                body.SetWidth(-1);
                body.OnPaint2(g);

                return body.Size;
            }
        }

        public Size MeasureContentWidth(int width)
        {
            using (Graphics g = this.CreateGraphics())
            {
                // measure the document.
                Element body = _box;
                // A fixed width with a height of -1 gives the height of the content wrapped to
                // that width.
                body.SetWidth(width);
                body.SetHeight(-1);
                body.OnPaint2(g);

                return body.Size;
            }
        }

        #endregion

        #region Public Methods

        public void RenderContent(Graphics gr, Rectangle drawingRectangle)
        {
            // The caller's clip is saved and restored, so clipping to drawingRectangle does not
            // leak out of this call.
            Region oldClip = gr.Clip;

            gr.IntersectClip(drawingRectangle);

            Element body = _box;
            // The body is sized to the target rectangle only for this paint, then reset to -1 so
            // later measurements stay unconstrained.
            body.SetWidth(drawingRectangle.Width);
            body.SetHeight(drawingRectangle.Height);
            body.Paint(gr, drawingRectangle);

            body.SetHeight(-1);
            body.SetWidth(-1);

            gr.Clip = oldClip;
        }
         
        public int DrawPageAt(Graphics gr, RectangleF frame, int height) 
        {
            // The foreground brush comes from the body's host style when present, otherwise black;
            // the paginator re-measures the whole text at the frame width on every call.
            Brush foreBrush = _box.Host != null ? _box.Host.ForegroundBrush : Brushes.Black;
            Paginator.Measure(GetText(), Font, foreBrush, frame.Width);

            int childIndex = 0;
            // GetImage renders one page and sets childIndex through its out parameter; once
            // childIndex reaches Paginator.Count the method returns int.MaxValue. For example,
            // with Count 5, a childIndex of 3 returns 3 and a childIndex of 5 returns
            // int.MaxValue.
            Image img = Paginator.GetImage(frame, height, out childIndex);

            gr.DrawImage(img, frame);

            return childIndex >= Paginator.Count ? int.MaxValue : childIndex;
        }
        #endregion

        #region Protected Methods

        protected override void OnPaint(PaintEventArgs e)
        {
            // Client area minus padding; for example a 200x100 client with padding 5 on every side
            // gives bounds at (5,5) sized 190x90. Only the width is pushed into the body before
            // painting.
            Rectangle bounds = this.ClientRectangle;
            bounds.X += this.Padding.Left;
            bounds.Y += this.Padding.Top;
            bounds.Width -= this.Padding.Left + this.Padding.Right;
            bounds.Height -= this.Padding.Top + this.Padding.Bottom;

            // render the document using the adjusted area.
            _box.SetWidth(bounds.Width);
            _box.Paint(e.Graphics, bounds);

            // pass on event.
            base.OnPaint(e);
        }

        /// <summary>
        /// A mnemonic hit moves focus to the control after this one (forward, not tab-stop only,
        /// nested, no wrap). It reports the key as handled whenever a parent exists, even if no
        /// control was selected.
        /// </summary>
        [UIPermission(SecurityAction.LinkDemand, Window=UIPermissionWindow.AllWindows)]
        protected override bool ProcessMnemonic(char charCode) 
		{
			Control parent;
			if (CanActivate(this) && IsMnemonic(charCode, GetText())) 
			{
				parent = Parent;
				if (parent != null)
				{
					if (parent.SelectNextControl(this, true, false, true, false) && !parent.ContainsFocus) 
					{
						parent.Focus();
					}
					return true;
				}
			}
			return false;
		}

        /// <summary>
        /// Only the text is re-parsed here; the style and body instance are kept.
        /// </summary>
        protected override void OnTextChanged(EventArgs e)
        {
            RefreshDocument();

            base.OnTextChanged(e);
        }

        /// <summary>
        /// The style copies colors and font when it is built, so these changes need a full rebuild
        /// through Initialize.
        /// </summary>
        protected override void OnBackColorChanged(EventArgs e)
        {
            Initialize();

            base.OnBackColorChanged(e);            
        }

        protected override void OnForeColorChanged(EventArgs e)
        {
            Initialize();

            base.OnForeColorChanged(e);
        }

        protected override void OnFontChanged(EventArgs e)
        {
            Initialize();

            base.OnFontChanged(e);
        }

        /// <summary>
        /// Size and padding changes re-run the auto-size calculation; repainting is handled by the
        /// ResizeRedraw style set in the constructor.
        /// </summary>
        protected override void OnSizeChanged(EventArgs e)
        {
            this.InvalidateLayout();

            base.OnSizeChanged(e);
        }

        protected override void OnPaddingChanged(EventArgs e)
        {
            this.InvalidateLayout();

            base.OnPaddingChanged(e);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);

            if (this.Enabled)
            {
                // From the hit element the loop walks backward through its siblings to the nearest
                // preceding ElementInfo. If that one is inactive the search stops; otherwise a
                // single link click is raised.
                Element element = _box.HitTest(new Point(e.X, e.Y));

                if (element != null && element.Parent != null)
                {
                    ElementCollection siblings = element.Parent.Children;

                    for (int i = siblings.IndexOf(element); i >= 0; i--)
                    {
                        ElementInfo info = siblings[i] as ElementInfo;

                        if (info != null)
                        {
                            if (!info.IsActive())
                                break;

                            LinkClickEventArgs args = new LinkClickEventArgs(e.Button, info.Href(), info.Target());
                            this.OnLinkClick(args);
                            return;
                        }
                    }
                }
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);

            if (this.Enabled)
            {
                // The cursor comes from the nearest element, walking up from the hit element,
                // whose Container defines one.
                Cursor cursor = null;
                Element element = _box.HitTest(new Point(e.X, e.Y));

                while (element != null) 
                {
                    Cursor c = element.Container.Cursor;
                    if (c != null) 
                    {
                        cursor = c;
                        break;
                    }
                    element = element.Parent;
                }

                // guard this update, so that it does not
                // replace the default cursor.
                _mouseInMove = true;

                // With no element cursor, the default is restored only when it differs, so no
                // needless CursorChanged is raised.
                if (cursor != null) 
                {
                    this.Cursor = cursor;
                }
                else if(this.Cursor != _defaultCursor)
                {
                    this.Cursor = _defaultCursor;
                }

                _mouseInMove = false;
            }
        }

        protected override void OnCursorChanged(EventArgs e)
        {
            base.OnCursorChanged(e);

            // A cursor set from outside becomes the new default that hover handling falls back to.
            if (!_mouseInMove)
            {
                _defaultCursor = this.Cursor;
            }
        }

        #endregion

        #region ICreateParams-Methods

        protected override CreateParams CreateParams 
        {
            [SecurityPermissionAttribute(SecurityAction.LinkDemand)]
            get {
                CreateParams cp = base.CreateParams;
                // Clipping of siblings and children is always added; FixedSingle adds a plain
                // border, Fixed3D a sunken client edge, and None adds nothing.
                cp.Style |= unchecked((int)NativeMethods.WS_CLIPSIBLINGS | (int)NativeMethods.WS_CLIPCHILDREN);

                switch (_borderStyle)
                {
                    case System.Windows.Forms.BorderStyle.FixedSingle:
                        cp.Style |= (int)NativeMethods.WS_BORDER;
                        break;
                    case System.Windows.Forms.BorderStyle.Fixed3D:
                        cp.ExStyle |= (int)NativeMethods.WS_EX_CLIENTEDGE;
                        break;
                }

                return cp;
            }
        }

        #endregion Methods and Properties.

        #region IDisposable Methods

        protected override void Dispose(bool disposing)
        {
            // The animation timer is released whatever the disposing flag is, before base
            // disposal.
            if (_animator != null)
            {
                _animator.Dispose();
                _animator = null;
            }

            base.Dispose(disposing);
        }
        #endregion

        #region Private Methods

        private void Initialize()
        {
            // create the document style.
            TextStyle style = new TextStyle();
            // Fresh brushes are built from the current BackColor and ForeColor on every rebuild,
            // with a fixed padding of 3.
            style.FillBrush = new SolidBrush(this.BackColor);
            style.ForegroundBrush = new SolidBrush(this.ForeColor);
            style.Font = this.Font;
            style.Padding = new Thickness(3);
            // The right-to-left flag goes into the style and into the body.
            style.RightToLeft = _rightToLeft;

            // The image defaults to top-left alignment; Center and Zoom switch it to
            // middle-center, and each layout maps to a clip, stretch, tile or scale mode.
            if (this.GetBackgroundImage() != null)
            {
                style.Image = this.GetBackgroundImage();
                style.ImageAlignment = ImageAlignment.TopLeft;

                switch (this.GetBackgroundLayout())
                {
                    case BackgroundLayout.None:
                        style.ImageLayout = BulletStyle.Clip;
                        break;
                    case BackgroundLayout.Stretch:
                        style.ImageLayout = BulletStyle.Stretch;
                        break;
                    case BackgroundLayout.Center:
                        style.ImageAlignment = ImageAlignment.MiddleCenter;
                        style.ImageLayout = BulletStyle.Clip;
                        break;
                    case BackgroundLayout.Tile:
                        style.ImageLayout = BulletStyle.Tile;
                        break;
                    case BackgroundLayout.Zoom:
                        style.ImageAlignment = ImageAlignment.MiddleCenter;
                        style.ImageLayout = BulletStyle.Scale;
                        break;
                    case BackgroundLayout.Default:
                        style.ImageLayout = BulletStyle.Default;
                        break;
                }
            }

            // The new body replaces the old one and the paginator is dropped, so both reflect the
            // current style; RefreshDocument then parses the text into the new body.
            _box = new Imaging.Framework.Html.BodyElement(style, _rightToLeft);
            _box.ApplyRecursively(_animationEnabled);
            _paginator = null;

            // rebuild the document.
            this.RefreshDocument();
        }

        private HtmlPaginator Paginator
        {
            get
            {
                if (_paginator == null)
                {
                    _paginator = new HtmlPaginator();
                    _paginator.RightToLeft = GetRightToLeft();
                }
                return _paginator;
            }
        }
 
        /// <summary>
        /// Takes the markup text and converts it into internal layout structures suitable for rendering.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void RefreshDocument()
        {
            // Empty text is passed as a non-breaking space entity, so Html never receives an empty
            // string.
            if (_imageList != null) _box.Attributes(_imageList.ToHashtable());
            _box.Html((this.GetText().Length > 0) ? this.GetText() : "&nbsp;");

            // need an animator?
            if (_box.HasAnimatedImages())
            {
                // The timer is created once with an 80 ms interval, about 12.5 ticks per second,
                // and is kept only while the document still has animated images.
                if (_animator == null)
                {
                    _animator = new Timer();
                    _animator.Interval = 80;
                    _animator.Tick += new EventHandler(animator_Tick);
                    _animator.Start();

                }
            }
            else if (_animator != null)
            {
                _animator.Dispose();
                _animator.Stop();
                _animator = null;
            }
            // Layout is recalculated before the repaint is requested.
            this.InvalidateLayout();
            this.Invalidate();
        }

        private void animator_Tick(object sender, EventArgs e)
        {
            // Post-increment means the first tick passes frame 0.
            _box.AdvanceFrame(_frameNumber++);
            this.Invalidate();
        }

        /// <summary>
        /// Determines if the specified control and its parents are enabled and visible.
        /// </summary>
        /// <param name="control">Control to evaluate.</param>
        /// <returns>True if the specified control and all its parents are enabled and visible.</returns>
        private bool CanActivate(Control control) 
        {
            // ignore all invisible and disabled controls.
            if (!control.Enabled || !control.Visible) 
            {
                return false;
            }
            // Recursion up the parent chain returns true only if this control and every ancestor
            // are enabled and visible.
            return (
                control.Parent == null || 
                CanActivate(control.Parent)
                );
        }

        /// <summary>
        /// Adjusts the bounds and invalidates the control. If auto-size is on, the control is resized to fit the contents.
        /// </summary>
        private void InvalidateLayout()
        {
            // Example: content of 150x40, a border taking 4 pixels in each direction and padding
            // of 3 on every side give 160x50. Docking then overrides it: Top/Bottom keep the
            // current width, Left/Right keep the current height, and Fill keeps the whole size.
            if (this.AutoSize)
            {
                using (Graphics g = this.CreateGraphics())
                {
                    // calculate available bounds accounting for padding.
                    _box.SetHeight(-1);
                    _box.SetWidth(-1);
                    ((Element)_box).OnPaint2(g);

                    // size to fit contents.
                    Size cs = _box.Size;

                    // adjust for non-client area.
                    cs.Width += (this.Width - this.ClientSize.Width);
                    cs.Height += (this.Height - this.ClientSize.Height);

                    cs.Width += (this.Padding.Left + this.Padding.Right);
                    cs.Height += (this.Padding.Top + this.Padding.Bottom);

                    switch (this.Dock)
                    {
                        case DockStyle.Top:
                        case DockStyle.Bottom:
                            cs.Width = this.Width;
                            break;

                        case DockStyle.Left:
                        case DockStyle.Right:
                            cs.Height = this.Height;
                            break;

                        case DockStyle.Fill:
                            cs = this.Size;
                            break;
                    }

                    // Assigning Size raises OnSizeChanged, which calls this method again; the
                    // equality check ends that second pass without another assignment.
                    if (this.Size != cs)
                        this.Size = cs;
                }
            }
        }

        #endregion

        #region Events

        /// <summary>
        /// Handlers combine into one multicast delegate; OnLinkClick invokes it only when at least
        /// one handler is attached.
        /// </summary>
        internal void AddLinkClickHandler(LinkClickHandler handler)
        {
            _linkClick += handler;
        }

        internal void RemoveLinkClickHandler(LinkClickHandler handler)
        {
            _linkClick -= handler;
        }

        protected virtual void OnLinkClick(LinkClickEventArgs v)
        {
            if (_linkClick != null)
                _linkClick(this, v);
        }

        #endregion  Events.
    }
    #endregion  HtmlLabel.

    #region LinkClickEventArgs

    /// <summary>
    /// Holds the mouse button and the href and target read from the ElementInfo under the click;
    /// its values are fixed at construction.
    /// </summary>
    internal class LinkClickEventArgs : EventArgs
    {
        private MouseButtons _button;
        private string _href;
        private string _target;

        public LinkClickEventArgs(MouseButtons button, string href, string target)
        {
            this._button = button;
            this._href = href;
            this._target = target;
        }

        public MouseButtons GetButton() { return this._button; }
        public string GetHref() { return this._href; }
        public string GetTarget() { return this._target; }

    }

    #endregion
}
