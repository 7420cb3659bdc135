namespace Imaging.Framework
{
  using System;
  using System.Windows.Forms;
  using System.ComponentModel;
  using System.Collections;
  using System.Drawing;
  using System.Drawing.Drawing2D;

  /// <summary>
  /// Control that hosts a tree of <see cref="Element"/> objects.
  /// </summary>
  [ToolboxItem(false), EditorBrowsable(EditorBrowsableState.Never)]
  public class XView : ScrollableControl
  {
    #region Services

    #region Element service

    /// <summary>
    /// This is the hidden root panel of the view. It holds the root element as its only child and
    /// acts as the minimal ISite for the tree.
    /// </summary>
    private class ElementSite : PanelElement, ISite
    {
      private Control _view;

      public ElementSite(Control view)
      {
        this._view = view;
      }

      // the root element is the single child of this site
      public Element GetElement()
      {
        // Returns null when no root element has been set.
        return HasChildren ? Children[0] : null;
      }

      public void SetElement(Element value)
      {
        if (value != GetElement())
        {
          // Any previous root is removed before the new one is added, so the site never holds more
          // than one child.
          Children.Clear();
          if (value != null)
          {
            Children.Add(value);
          }
        }
      }

  #region ISite Members

      /// <summary>
      /// The site reports the view as its component and provides no services, no name and no design
      /// mode.
      /// </summary>
      IComponent ISite.Component { get {return _view;} }
      IContainer ISite.Container { get {return _view.Container;} }
      bool ISite.DesignMode { get {return false;} }
      string ISite.Name { get {return null;} set {} }
      public object GetService(Type serviceType) {return null;}

  #endregion
    }

    #endregion

    #endregion

    #region Constructor

    /// <summary>
    /// Constructor.
    /// </summary>
    public XView()
    {
      // The site and the fade manager exist for the whole life of the control, so later code reads
      // them without null checks.
      _services = new ElementSite(this);
      _fadeManager = new FadeOverlayManager(this);
      ShowFocusRectangle = true;
    }

    #endregion

    #region Properties

    /// <summary>
    /// Gets or sets the root <see cref="Element"/> for this XView.
    /// </summary>
    [DefaultValue(null)]
    internal Element Element
    {
      get
      {
        return _services.GetElement();
      }
      set
      {
        // Changing the root drops every cached reference to elements of the old tree: hover,
        // capture and focus. Otherwise input could still be routed to elements that are no longer
        // shown.
        if (_services.GetElement() != value)
        {
          // remove pointers to old element
          _services.SetWidth(-1);
          _services.SetElement(value);
          // The hovered element is deselected before the reference to it is dropped, so it does
          // not stay in the selected state.
          if (_elementHover != null && _elementHover.IsSelected)
          {
            _elementHover.SetSelected(false);
          }
          _elementCapture = null;
          _elementCapturePrev = null;
          _elementHover = null;
          _elementFocus = null;

          // reset autosize and cursor
          PerformElementAutoSize();
          SetCursor();
          ScrollPosition = Point.Empty;
          Invalidate();
        }
      }
    }

    /// <summary>
    /// Gets or sets <see cref="AutoSizeMode"/> for this control.
    /// </summary>
    [DefaultValue(AutoSizeMode.None2)]
    internal AutoSizeMode AutoSizeElement
    {
      get { return _autoSizeElement; }
      set
      {
        if (_autoSizeElement != value)
        {
          _autoSizeElement = value;
          PerformElementAutoSize();
        }
      }
    }

    /// <summary>
    /// Gets or sets whether the XView should display a focus rectangle around the focused element.
    /// </summary>
    [DefaultValue(true)]
    internal bool ShowFocusRectangle
    {
      get { return _showFocusRectangle; }
      set
      {
        if (_showFocusRectangle != value)
        {
          // Only the focused element draws a focus rectangle, so it is the only area that needs
          // repainting.
          _showFocusRectangle = value;
          if (_elementFocus != null)
          {
            InvalidateElement(_elementFocus);
          }
        }
      }
    }

    /// <summary>
    /// Gets or sets whether the XView should display tooltips for the elements.
    /// </summary>
    [DefaultValue(false)]
    internal bool ShowToolTips
    {
      get { return _showToolTips; }
      set
      {
        if (_showToolTips != value)
        {
          _showToolTips = value;

          // release the tooltip, if no longer needed
          if (!_showToolTips && _toolTipsCore != null)
          {
            _toolTipsCore.RemoveAll();
            _toolTipsCore.Dispose();
            _toolTipsCore = null;
          }
        }
      }
    }

    /// <summary>
    /// Gets or sets the graphics mode for rendering lines and curves using this XView.
    /// </summary>
    [DefaultValue(SmoothingMode.Default)]
    internal SmoothingMode SmoothingMode
    {
      get
      {
        return _smoothMode;
      }
      set
      {
        _smoothMode = value;
      }
    }

    /// <summary>
    /// Gets or sets the rendering quality for text using this XView.
    /// </summary>
    [DefaultValue(System.Drawing.Text.TextRenderingHint.SystemDefault)]
    internal System.Drawing.Text.TextRenderingHint TextRenderingHint
    {
      get
      {
        return _textMode;
      }
      set
      {
        _textMode = value;
      }
    }

    /// <summary>
    /// <see cref="Control.CreateGraphics"/>
    /// </summary>
    public new Graphics CreateGraphics()
    {
      // Graphics created outside of painting get the same smoothing and text settings that OnPaint
      // applies.
      Graphics gfx =  base.CreateGraphics();
      gfx.SmoothingMode = this.SmoothingMode;
      gfx.TextRenderingHint = this.TextRenderingHint;
      return gfx;
    }

    #endregion

    #region Methods (internal)

    /// <summary>
    /// Invalidates the specified element (more precisely,
    /// invalidates the 'client rectangle' of a specific element).
    /// </summary>
    /// <param name="element"></param>
    internal void InvalidateElement(Element element)
    {
      // Nothing is invalidated while BeginSuspend calls outnumber EndSuspend calls. An arranged
      // element may have changed size, so the whole control is repainted instead of just its
      // rectangle.
      if (element != null && Element != null && _invalidateCount <= 0)
      {
        if (element.IsArranged)
        {
          Invalidate();
        }
        else
        {
          Rectangle rc = GetElementBounds(element);
          if (element.Container.HasShadowInTree())
          {
            // When the container tree has a shadow, 4 pixels are added to the width and the height
            // so the shadow is repainted too.
            rc.Width += 4;
            rc.Height += 4;
          }
          Invalidate(rc);
        }
      }
    }

    internal void BeginSuspend()
    {
      _invalidateCount++;
    }

    internal void EndSuspend()
    {
      // The last matching EndSuspend causes a single full invalidation that covers everything
      // skipped while suspended.
      if (--_invalidateCount == 0)
        Invalidate();
    }

    /// <summary>
    /// Gets the rectangle of the element in client coordinates.
    /// </summary>
    /// <param name="element"></param>
    /// <returns></returns>
    internal Rectangle GetElementBounds(Element element)
    {
      return GetElementRect(element, false, false);
    }

    /// <summary>
    /// Gets the rectangle of the element in client coordinates, taking scrolling into account.
    /// </summary>
    /// <param name="element"></param>
    /// <param name="xonly"></param>
    /// <param name="clip"></param>
    /// <returns></returns>
    internal Rectangle GetElementRect(Element element, bool xonly, bool clip)
    {
      Rectangle rect = element.GetBoundsRelativeTo(null, xonly, clip);
      // Scroll is added only to the parts beyond the frozen offset, so elements in the frozen top
      // or left band keep their client position.
      Point scroll = ScrollPosition;
      if (scroll != Point.Empty)
      {
        Point offset = GetElementOffset();
        if (rect.Right > offset.X)
        {
          rect.X += scroll.X;
        }
        if (rect.Bottom > offset.Y)
        {
          rect.Y += scroll.Y;
        }
        if (IsElementInView(element))
        {
          // Elements in the scrolling region are clipped to the scrollable rectangle, so they
          // never extend over the frozen band.
          rect.Intersect(ScrollableRectangle);
        }
      }
      return rect;
    }

    /// <summary>
    /// Determines if an element lies in the scrolling region, i.e. to the right of and below
    /// the non-scrolling offset of the root element.
    /// </summary>
    /// <param name="element">The element being examined for scroll inclusion.</param>
    /// <returns>True if the element is to be scrolled.</returns>
    internal bool IsElementInView(Element element)
    {
      bool itemScrolls = false;
      Element origin = Element;
      if (origin != null)
      {
        // Without a frozen offset this returns false for every element.
        Point offset = origin.GetScrollOffset();
        if (offset != Point.Empty)
        {
          Rectangle rect = element.GetBoundsIn(origin);
          // An element scrolls only if it starts at or past the frozen offset on both axes.
          itemScrolls = ( (rect.X >= offset.X) && ! (rect.Y < offset.Y) );
        }
      }
      return itemScrolls;
    }

    /// <summary>
    /// Returns false when focus cannot move. A null element clears focus; otherwise focus goes to
    /// the nearest shown, selectable ancestor whose ancestors are enabled.
    /// </summary>
    internal bool FocusElement(Element element)
    {
      // find first focusable element
      if (element != null)
      {
        if (!element.IsInteractive)
        {
          return false;
        }
        while (element != null &&
          (!element.AreAncestorsEnabled ||
          (!element.IsShown || !element.IsSelectable)))
        {
          element = element.Parent;
        }
        if (element == null)
        {
          return false;
        }
      }

      if (element != this._elementFocus)
      {
        // notify current focus is about to leave
        //
        if (this._elementFocus != null)
        {
          // The current focus owner can veto the change through OnClosing. If it does, focus stays
          // unchanged and false is returned.
          CancelEventArgs e = new CancelEventArgs();
          this._elementFocus.OnClosing(e);
          if (e.Cancel)
          {
            return false;
          }
          else
          {
            if (_elementFocus != null)
            {
              this._elementFocus.OnDisposed(EventArgs.Empty);
            }
          }
        }


        // save old element
        Element old = this._elementFocus;

        // new element has focus
        //
        this._elementFocus = element;

        // notify old element has lost the focus
        //
        if (old != null)
        {
          old.OnLostFocus(EventArgs.Empty);
          InvalidateElement(old);
        }

        // notify new element has focus
        //
        if (this._elementFocus != null)
        {
          // Element focus handling is turned off during Focus(), so OnGotFocus does not pick a
          // default element and override the one being set here.
          bool old_Handle_TabKey = this.HandleElementFocus;
          this.HandleElementFocus = false;
          this.Focus();
          this.HandleElementFocus = old_Handle_TabKey;

          // Checked again because Focus() and its event handlers may have cleared the focused
          // element.
          if (this._elementFocus != null)
          {
            this._elementFocus.OnGotFocus2(EventArgs.Empty);
            InvalidateElement(_elementFocus);
          }
        }
      }

      return true;
    }

    internal Element FocusedElement
    {
      get { return _elementFocus; }
    }

    internal Element GetElementAtMouse()
    {
      Point pt = this.PointToClient(Control.MousePosition);
      return HitTestElement(pt);
    }

    /// <summary>
    /// This reverses GetElementRect. Scroll is removed only on axes where the point lies past the
    /// frozen offset, and the whole scroll is removed when there is no frozen offset.
    /// </summary>
    internal Element HitTestElement(Point p)
    {
      if (Element == null)
      {
        return null;
      }

      Point scroll = ScrollPosition;
      Point offset = GetElementOffset();
      if (offset != Point.Empty)
      {
        if (p.X > offset.X)
        {
          p.Offset(-scroll.X, 0);
        }
        if (p.Y > offset.Y)
        {
          p.Offset(0, -scroll.Y);
        }
      }
      else
      {
        p.Offset(-scroll.X, -scroll.Y);
      }

      return Element.HitTest(p);
    }

    internal void ScrollElementIntoView(Element element)
    {
      if (element != null)
      {
        Rectangle rc = this.GetElementBounds(element);
        ScrollIntoView(rc); 
      }
    }

    /// <summary>
    /// Scrolls the point <paramref name="pt"/> into view, if necessary.
    /// </summary>
    /// <param name="pt">The value to scroll into view.</param>
    public void ScrollIntoView(Point pt)
    {
      Rectangle rect = new Rectangle(pt, Size.Empty);
      ScrollIntoView(rect);
    }

    /// <summary>
    /// Scrolls the rectangle <paramref name="r"/> into view, if necessary.
    /// </summary>
    /// <param name="r">The value to scroll into view.</param>
    public void ScrollIntoView(Rectangle r)
    {
      // The target area shrinks to the part of the client area that can scroll. A rectangle that
      // lies entirely inside the frozen band on an axis does not scroll that axis.
      if (Element == null)
      {
        return;
      }

      Rectangle rc = this.ClientRectangle;
      bool ysel = true;
      bool xsel = true;

      // handle frozen region
      Point freeze = GetElementOffset();
      if (freeze != Point.Empty)
      {
        if (r.Bottom > freeze.Y)
        {
          rc.Y = freeze.Y;
          rc.Height -= freeze.Y;
        }
        else
        {
          ysel = false;
        }
        if (r.Right > freeze.X)
        {
          rc.X = freeze.X;
          rc.Width -= freeze.X;
        }
        else
        {
          xsel = false;
        }
      }


      Point offset = Point.Empty;
      // scroll vertically
      if (ysel)
      {
        // The bottom edge is checked first and the top edge second, so the top edge wins when the
        // rectangle is taller than the view. Example: a view from 0 to 300 and a rectangle from
        // 350 to 420 give an offset of -120.
        if (r.Bottom > rc.Bottom)
        {
          offset.Y = (rc.Bottom - r.Bottom);
        }

        if (r.Top + offset.Y < rc.Top)
        {
          offset.Y = (rc.Top - r.Top);
        }
      }

      // scroll horizontally
      if (xsel)
      {
        if (r.Right > rc.Right)
        {
          offset.X = (rc.Right - r.Right);
        }

        if (r.Left + offset.X < rc.Left)
        {
          offset.X = (rc.Left - r.Left);
        }
      }

      if (offset != Point.Empty)
      {
        // calculate the new scroll position based on the existing one and the calculated offset
        offset.Offset(ScrollPosition);
        ScrollPosition = offset;
      }
    }

    internal void RequestInvalidate(Element element)
    {
      // Fading is used only while this control's top-level form is the active form. In every other
      // case the element is invalidated directly.
      if (_fadeManager != null && !IsDisposed && !DesignMode)
      {
        Form frm = TopLevelControl as Form;
        if (frm != null && !frm.IsDisposed && Form.ActiveForm == frm)
        {
          _fadeManager.UpdateFade(element);
          return;
        }
      }
      InvalidateElement(element);
    }

    #endregion

    #region Methods (protected)

    /// <summary>
    /// Gets the tool tip on this view.
    /// </summary>
    internal ToolTip ToolTip
    {
      get
      {
        // Created on first use with ShowAlways set, so tips also appear while the form is not
        // active.
        if (_toolTipsCore == null)
        {
          _toolTipsCore = new ToolTip();
          _toolTipsCore.ShowAlways = true;
          _toolTipsCore.ToolTipIcon = ToolTipIcon.None;
        }
        return _toolTipsCore;
      }
    }

    /// <summary>
    /// Gets the list of child components this XView contains.
    /// </summary>
    internal virtual ICollection Components
    {
      get
      {
        return null;
      }
    }

    /// <summary>
    /// Gets the offset (if any) of the non-scrolling region of this XView.
    /// </summary>
    /// <returns>Returns an offset value (or <see cref="Point.Empty"/> if no non-scrolling region is present).</returns>
    private Point GetElementOffset()
    {
      if (Element != null)
      {
        return Element.GetScrollOffset();
      }
      return Point.Empty;
    }

    /// <summary>
    /// Sets up the rectangle to use when calculating visible scroll regions.
    /// </summary>
    /// <param name="dx"></param>
    /// <param name="dy"></param>
    /// <returns></returns>
    protected override Rectangle BuildScrollableRectangle(int dx, int dy)
    {
      // The frozen offset is cut off only on the axes being scrolled, that is, where dx or dy is
      // non-zero.
      Rectangle rc = this.ClientRectangle;
      if (Element != null)
      {
        Point offset = GetElementOffset();
        if (dx != 0)
        {
          rc.X += offset.X;
          rc.Width -= offset.X;
        }
        if (dy != 0)
        {
          rc.Y += offset.Y;
          rc.Height -= offset.Y;
        }
      }
      return rc;
    }

    private void PerformElementAutoSize()
    {
      // perform auto sizing, if any
      if (Element != null)
      {
        // With None2 the root keeps its own size; the other modes copy the client width, the
        // client height or both.
        switch (AutoSizeElement)
        {
          case AutoSizeMode.None2:
            return;

          case AutoSizeMode.Width2:
            Element.SetWidth(ClientSize.Width);
            break;

          case AutoSizeMode.Height2:
            Element.SetHeight(ClientSize.Height);
            break;

          case AutoSizeMode.Fill2:
            Element.SetSize(ClientSize);
            break;
        }
      }
    }

    internal void UpdateToolTip()
    {
      // show tooltips if desired
      if (ShowToolTips)
      {
        string toolTipText = string.Empty;

        // find element under mouse position
        for (Element element = _elementHover;
          element != null;
          element = element.Parent)
        {
          // find first element with tooltip text
          IToolTipProvider provider = element as IToolTipProvider;
          if (provider != null)
          {
            toolTipText = provider.ToolTipText;
            if (toolTipText != null && toolTipText.Length > 0)
            {
              break;
            }
          }
        }

        // make sure valid tooltip
        if (toolTipText == null)
        {
          toolTipText = string.Empty;
        }

        // and that this XView has a tooltip object
        string oldToolTipText = _toolTipsCore != null ? _toolTipsCore.GetToolTip(this) : string.Empty;

        // if the new tooltip is different, set
        if (toolTipText != oldToolTipText)
        {
          // The tooltip is only set when the text changes, and the ToolTip getter creates the
          // tooltip object when it is first needed.
          ToolTip.SetToolTip( this, toolTipText);
        }
      }
    }


    private void MaintainControls()
    {
      // Only controls whose Tag is an Element are managed here. After a removal, i is decremented
      // so the control that moves into slot i is not skipped.
      for (int i = 0; i < Controls.Count; i++)
      {
        Control control = Controls[i];

        // find controls anchored to Elements
        Element host = control.Tag as Element;
        if (host != null)
        {
          // remove the controls if they don't belong to this XView anymore
          if (!host.AreAncestorsEnabled || host.GetControl() != this)
          {
            Controls.RemoveAt(i--);
          }
          else
          {
            // find the area the element wants for itself...
            if (control.Visible)
            {
              Rectangle rc = GetElementRect(host, true, true);
              // and hide the control if the rectangle is too small
              if (rc.Width < 2 || rc.Height < 2)
              {
                // if the control has the focus, we can't hide it
                if (!control.ContainsFocus)
                {
                  // Setting Parent to null removes the control from Controls, which is why i is
                  // stepped back here as well.
                  control.Parent = null;
                  i--;
                }
                else
                {
                  // hide the control instead...
                  rc = new Rectangle(-32000, -32000, 0, 0);
                  control.Bounds = rc;
                }
              }
            }
          }
        }
      }
    }

    private void UpdateElements()
    {
      for (int i = 0; i < Controls.Count; i++)
      {
        Element host = Controls[i].Tag as Element;
        if (host != null)
        {
          // Host controls whose element is disabled, or whose element no longer reports this view,
          // are removed.
          if (!host.IsEnabled || host.GetControl() != this)
          {
            // host cannot or no longer wants to be contained
            Controls.RemoveAt(i--);
          }
        }
      }
    }

    protected override void Dispose(bool disposing)
    {
      base.Dispose(disposing);

      // dispose of tooltip
      if (disposing && _toolTipsCore != null)
      {
        _toolTipsCore.RemoveAll();
        _toolTipsCore.Dispose();
        _toolTipsCore = null;
      }
    }


    #endregion

    #region Events

    /// <summary>
    /// Gets or sets a value indicating whether the XView has its own handling
    /// of focused elements, the Tab key, etc.
    /// </summary>
    [DefaultValue(true)]
    internal bool HandleElementFocus
    {
      get { return _handleElementFocus; }
      set { _handleElementFocus = value; }
    }

    /// <summary>
    /// <see cref="Control.IsInputKey"/>.
    /// </summary>
    /// <param name="keyData">One of the Keys values.</param>
    /// <returns></returns>
    protected override bool IsInputKey(Keys keyData)
    {
      // need complete custom handling for elements with focus, and no handling for elements without...
      if (!_handleElementFocus)
      {
        // leave Tab and Shift+Tab to the parent
        return (keyData != Keys.Tab && keyData != (Keys.Shift | Keys.Tab));
      }
      else
      {
        // let the focused element handle the key first
        if (FocusedElement != null && FocusedElement.ProcessDialogKey(keyData))
        {
          return true;
        }

        // handle Tab, Up and Down keys
        switch (keyData)
        {
          case Keys.Tab:
          case Keys.Down:
            return ShiftFocus(true);

          case Keys.Up:
          case (Keys.Shift | Keys.Tab):
            return ShiftFocus(false);
        }
        return base.IsInputKey(keyData);
      }
    }

    /// <summary>
    /// Searches the siblings of e for the next or previous selectable element, optionally looking
    /// into e's own children first. With wrap, the search continues from the other end of the list
    /// back towards e.
    /// </summary>
    internal virtual Element GetNextElement(Element e, bool forward, bool tabStopOnly, bool nested, bool wrap)
    {
      Element result = null;
      if (e != null && e.Parent != null && e.Parent.HasChildren)
      {
        ElementCollection list = e.Parent.Children;
        int index = list.IndexOf(e);
        if (forward)
        {
          #region Search forwards in the list
          // first check within the element
          if (nested && e.HasChildren)
          {
            result = GetForwardResult(e.Children, 0, e.Children.Count - 1, tabStopOnly, nested);
          }

          // next check after the element
          if (result == null)
          {
            result = GetForwardResult(list, index + 1, list.Count - 1, tabStopOnly, nested);
          }

          // just wrap, if not to be done in the parent
          if (result == null)
          {
            if (wrap)
            {
              // When index is 0 the range 0 to -1 is empty, so the wrap search finds nothing.
              result = GetForwardResult(list, 0, index - 1, tabStopOnly, nested);
            }
          }
          #endregion
        }
        else
        {
          #region Search backwards in the list
          // first check within the element
          if (nested && e.HasChildren)
          {
            result = GetReverseResult(e.Children, e.Children.Count - 1, 0, tabStopOnly, nested);
          }

          // next check before the element
          if (result == null)
          {
            result = GetReverseResult(list, index - 1, 0, tabStopOnly, nested);
          }

          // just wrap, if not to be done in the parent
          if (result == null)
          {
            if (wrap)
            {
              // In the backward search, wrap covers from the last element down to index + 1.
              result = GetReverseResult(list, list.Count - 1, index + 1, tabStopOnly, nested);
            }
          }
          #endregion
        }
      }
      return result;
    }

    private static Element GetForwardResult(ElementCollection list, int start, int stop, bool tabStopOnly, bool nested)
    {
      for (int i = start; i <= stop; i++)
      {
        Element element = list[i];
        if (element != null)
        {
          if (element.IsEnabled && element.IsVisible && element.IsSelectable)
          {
            if (!tabStopOnly || element.HasFlag(ScrollableControl.TabStopFlag))
            {
              return element;
            }
          }

          // Children are searched even when their parent is not selectable, so a disabled
          // container can still give up a focusable descendant.
          if (nested && element.HasChildren)
          {
            element = GetForwardResult(element.Children, 0, element.Children.Count - 1, tabStopOnly, true);
            if (element != null)
            {
              return element;
            }
          }
        }
      }
     return null;
    }

    private static Element GetReverseResult(ElementCollection list, int start, int stop, bool tabStopOnly, bool nested)
    {
      for (int i = start; i >= stop; i--)
      {
        Element element = list[i];
        if (element != null)
        {
          if (element.IsEnabled && element.IsVisible && element.IsSelectable)
          {
            if (!tabStopOnly || element.HasFlag(ScrollableControl.TabStopFlag))
            {
              return element;
            }
          }
          if (nested && element.HasChildren)
          {
            element = GetReverseResult(element.Children, element.Children.Count - 1, 0, tabStopOnly, true);
            if (element != null)
            {
              return element;
            }
          }
        }
      }
      return null;
    }

    /// <summary>
    /// The first search stays inside the current sibling list without wrapping. Next, the parent
    /// form is asked to move on. Wrapping is tried only if focus is still inside this view after
    /// that.
    /// </summary>
    private bool ShiftFocus(bool forward)
    {
      if (FocusedElement != null)
      {
        // move focus to the next visible element
        Element elementNext = GetNextElement(FocusedElement, forward, true, false, false);
        if (elementNext != null)
        {
          elementNext.Focus();
          return true;
        }

        // else move focus to the next focusable control on the parent
        if (Parent != null && Parent.SelectNextControl(this, forward, true, true, true))
        {
          // If the parent moved focus out of the view, the key counts as handled.
          if (!ContainsFocus)
          {
            return true;
          }
        }
        elementNext = GetNextElement(FocusedElement, forward, true, false, true);
        if (elementNext != null)
        {
          elementNext.Focus();
          return true;
        }
      }
      return false; // ignore TABS
    }

    internal virtual bool IsInputKey(Control ctl, Keys keyData)
    {
      return IsInputKey(keyData);
    }

    /// <summary>
    /// <see cref="Control.OnGotFocus"/>.
    /// </summary>
    /// <param name="e">An EventArgs that contains the event data.</param>
    protected override void OnGotFocus(EventArgs e)
    {
      if (HandleElementFocus)
      {
        // assign focus to first (or last, with Shift) focusable element, if needed
        if (FocusedElement == null && Element != null && Element.HasChildren)
        {
          // Holding Shift starts from the last top-level child instead of the first, which matches
          // Shift+Tab entering the view.
          bool forward = (Control.ModifierKeys & Keys.Shift) == 0;
          ElementCollection list = Element.Children;
          Element element = forward ? GetForwardResult(list, 0, list.Count - 1, true, true)
            : GetReverseResult(list, list.Count - 1, 0, true, true);
          if (element != null)
          {
            FocusElement(element);
          }
        }
        // notify focus to currently focused element
        else if (FocusedElement != null)
        {
          FocusedElement.OnGotFocus2(e);
          if (FocusedElement != null)
          {
            InvalidateElement(FocusedElement);
          }
        }
      }
      base.OnGotFocus(e);
    }

    /// <summary>
    /// <see cref="Control.OnLeave"/>.
    /// </summary>
    /// <param name="e">An EventArgs that contains the event data.</param>
    protected override void OnLeave(EventArgs e)
    {
      // Leaving the control clears element focus; the focused element can still veto this through
      // OnClosing.
      FocusElement(null);
      base.OnLeave(e);
    }

    /// <summary>
    /// <see cref="Control.OnValidating"/>.
    /// </summary>
    /// <param name="e">A CancelEventArgs that contains the event data.</param>
    protected override void OnValidating(CancelEventArgs e)
    {
      if (FocusedElement != null)
      {
        FocusedElement.OnClosing(e);
      }
      base.OnValidating(e);
    }

    /// <summary>
    /// <see cref="Control.OnValidated"/>.
    /// </summary>
    /// <param name="e">An EventArgs that contains the event data.</param>
    protected override void OnValidated(EventArgs e)
    {
      if (FocusedElement != null)
      {
        FocusedElement.OnDisposed(e);
      }
      base.OnValidated(e);
    }

    /// <summary>
    /// <see cref="Control.OnKeyDown"/>.
    /// </summary>
    /// <param name="e">A KeyEventArgs that contains the event data.</param>
    protected override void OnKeyDown(KeyEventArgs e)
    {
      if (_elementFocus != null)
      {
        _elementFocus.OnKeyDown2(e);
        // The element's handler may have disposed the view, so nothing else is touched in that
        // case.
        if (IsDisposed) return;

        // A key that caused the tree to rearrange needs a full repaint.
        if (Element.IsArranged)
        {
          Invalidate();
        }
      }
      if (!e.Handled)
      {
        base.OnKeyDown(e);
      }
    }

    /// <summary>
    /// <see cref="Control.OnKeyUp"/>.
    /// </summary>
    /// <param name="e">A KeyEventArgs that contains the event data.</param>
    protected override void OnKeyUp(KeyEventArgs e)
    {
      if (_elementFocus != null)
      {
        _elementFocus.OnKeyUp2(e);
        if (IsDisposed) return;

        if (Element.IsArranged)
        {
          Invalidate();
        }
      }
      if (!e.Handled)
      {
        base.OnKeyUp(e);
      }
    }

    /// <summary>
    /// <see cref="Control.OnKeyPress"/>.
    /// </summary>
    /// <param name="e">A KeyPressEventArgs that contains the event data.</param>
    protected override void OnKeyPress(KeyPressEventArgs e)
    {
      if (_elementFocus != null)
      {
        _elementFocus.OnKeyPress2(e);
        if (IsDisposed) return;

        if (Element.IsArranged)
        {
          Invalidate();
        }
      }
      if (!e.Handled)
      {
        base.OnKeyPress(e);
      }

    }

    /// <summary>
    /// <see cref="Control.OnMouseWheel"/>.
    /// </summary>
    /// <param name="e">A MouseEventArgs that contains the event data.</param>
    protected override void OnMouseWheel(MouseEventArgs e)
    {
      Element element = GetElementAtMouse();
      if (element != null && element.IsShown)
      {
        while (element != null)
        {
          // The wheel event goes up from the element under the mouse until a visible element
          // handles it. Only unhandled events reach the base control.
          if (element.IsVisible)
          {
            if (element.OnMouseWheel2(e))
              return;
          }
          element = element.Parent;
        }
      }
      base.OnMouseWheel (e);
    }

    /// <summary>
    /// <see cref="Control.OnMouseMove"/>.
    /// </summary>
    /// <param name="e">A MouseEventArgs that contains the event data.</param>
    protected override void OnMouseMove(MouseEventArgs e)
    {
      // While an element holds capture it gets every move, even when the mouse is outside that
      // element.
      Element element = _elementCapture;
      if (element == null)
      {
        element = GetElementAtMouse();
      }

      if (element != null && element.IsShown)
      {
        element.OnMouseMove2(e);
        if (Element.IsArranged)
        {
          Invalidate();
        }
      }

      UpdateHover();

      base.OnMouseMove(e);
    }

    /// <summary>
    /// <see cref="Control.OnClick"/>.
    /// </summary>
    /// <param name="e">An EventArgs that contains the event data.</param>
    protected override void OnClick(EventArgs e)
    {
      if (_elementCapture != null)
      {
        Element element = GetElementAtMouse();
        // Activation happens only when the button is released over the same element that received
        // the mouse down.
        if (element == _elementCapture && element.IsShown)
        {
          element.OnClick2(e);
          if (IsDisposed) return;

          if (Element.IsArranged)
          {
            Invalidate();
          }
        }
      }

      base.OnClick (e);
    }

    /// <summary>
    /// <see cref="Control.OnDoubleClick"/>.
    /// </summary>
    /// <param name="e">An EventArgs that contains the event data.</param>
    protected override void OnDoubleClick(EventArgs e)
    {
      Element element = GetElementAtMouse();
      if (element != null && element.IsShown)
      {
        element.OnDoubleClick2(e);
        if (IsDisposed) return;

        if (Element.IsArranged)
        {
          Invalidate();
        }
      }

      base.OnDoubleClick (e);
    }

    /// <summary>
    /// <see cref="Control.OnMouseDown"/>.
    /// </summary>
    /// <param name="e">A MouseEventArgs that contains the event data.</param>
    protected override void OnMouseDown(MouseEventArgs e)
    {
      Element element = GetElementAtMouse();
      if (element != null)
      {
        if (element.IsShown)
        {
          // Clicking gives keyboard focus to the view only if it is selectable and not in design
          // mode. Otherwise element focus is cleared.
          bool canFocus = GetStyle(ControlStyles.Selectable);
          if (canFocus && !ContainsFocus && !DesignMode)
            Focus();
          _elementCapture = element;
          FocusElement(canFocus ? _elementCapture : null);
          if (_elementCapture != null)
          {
            _elementCapture.OnMouseDown2(e);
            if (IsDisposed) return;

            if (Element.IsArranged)
            {
              Invalidate();
            }
          }
        }
        else if (_elementCapture == null &&  e.Button == MouseButtons.Right)
        {
          // forward right button to any element in any case
          element.OnMouseDown2(e);
        }
      }
      base.OnMouseDown(e);
    }

    /// <summary>
    /// <see cref="Control.OnMouseUp"/>.
    /// </summary>
    /// <param name="e">A MouseEventArgs that contains the event data.</param>
    protected override void OnMouseUp(MouseEventArgs e)
    {
      Element element = _elementCapture != null ? _elementCapture : GetElementAtMouse();
      if (element != null)
      {
        if (element.IsShown)
        {
          element.OnMouseUp2(e);
          if (IsDisposed) return;

          if (Element.IsArranged)
          {
            Invalidate();
          }
        }
        else if (_elementCapture == null && e.Button == MouseButtons.Right)
        {
          // forward right button to any element in any case
          element.OnMouseUp2(e);
        }
      }

      // Capture always ends on mouse up, whichever element received it.
      _elementCapture = null;
      UpdateHover();

      base.OnMouseUp(e);
    }

    /// <summary>
    /// <see cref="Control.OnMouseEnter"/>.
    /// </summary>
    /// <param name="e">A EventArgs that contains the event data.</param>
    protected override void OnMouseEnter(EventArgs e)
    {
      // The flag keeps repeated enter messages from raising the event twice.
      if (!_capturedMouse)
      {
        _capturedMouse = true;
        UpdateHover();
        base.OnMouseEnter(e);
      }
    }

    /// <summary>
    /// <see cref="Control.OnMouseLeave"/>.
    /// </summary>
    /// <param name="e">A EventArgs that contains the event data.</param>
    protected override void OnMouseLeave(EventArgs e)
    {
      // Capture and hover are cleared only when the mouse has really left. IsMouseInsideXView lets
      // derived views count related areas as inside.
      if (_capturedMouse && !IsMouseInsideXView())
      {
        _capturedMouse = false;
        CapturedElement = null;
        UpdateHover();
        base.OnMouseLeave(e);
      }
    }

    protected virtual bool IsMouseInsideXView()
    {
      return false;
    }

    internal Element CapturedElement
    {
      get { return _elementCapture; }
      set { _elementCapture = value; }
    }

    internal Element HoveredElement
    {
      get { return _elementHover; }
    }

    internal void UpdateHover()
    {
      if (IsDisposed)
        return;

      // assign mouse hovering state
      Element hover = _capturedMouse ? GetElementAtMouse() : null;

      // active element is the one grabbing the mouse, or the one under the mouse
      Element capture = _elementCapture;
      // Without capture, the active element is the nearest shown ancestor of the hovered element.
      if (capture == null)
        for (Element e = hover; e != null; e = e.Parent)
          if (e.IsShown)
          {
            capture = e;
            break;
          }

      // check for changes on mouse hovering
      if (hover != _elementHover)
      {
        // Leave is raised on the old hover before Enter is raised on the new one. Elements that
        // are not shown get neither event.
        if (_elementHover != null && _elementHover.IsShown)
        {
          _elementHover.OnMouseLeave2(EventArgs.Empty);
        }
        _elementHover = hover;
        if (_elementHover != null && _elementHover.IsShown)
        {
          _elementHover.OnMouseEnter2(EventArgs.Empty);
        }

        UpdateToolTip();
      }

      // check for changes on mouse capturing
      if (capture != _elementCapturePrev)
      {
        if (_elementCapturePrev != null && _elementCapturePrev.IsShown)
        {
          _elementCapturePrev.OnLeave2(EventArgs.Empty);
        }
        _elementCapturePrev = capture;
        if (_elementCapturePrev != null && _elementCapturePrev.IsShown)
        {
          _elementCapturePrev.OnEnter(EventArgs.Empty);
        }

        // The cursor follows the active element, not the hovered one.
        SetCursor();
      }
    }

    private void SetCursor()
    {
      // find element with cursor
      Cursor cursor = null;
      // Uses the first cursor found from the active element upwards. A null result leaves the
      // control's default cursor.
      for (Element element = _elementCapturePrev;
        element != null; element = element.Parent)
      {
        Cursor cur = element.Container.Cursor;
        if (cur != null)
        {
          cursor = cur;
          break;
        }
      }

      if (CursorInternal != cursor)
      {
        CursorInternal = cursor;
      }
    }


    /// <summary>
    /// <see cref="Control.OnPaint"/>.
    /// </summary>
    /// <param name="e">A PaintEventArgs that contains the event data.</param>
    protected override void OnPaint(PaintEventArgs e)
    {
      // check if need to update pre-defined preferred Element size
      PerformElementAutoSize();

      e.Graphics.SmoothingMode = SmoothingMode;
      e.Graphics.TextRenderingHint = TextRenderingHint;

      // paint only if something to paint
      if (Element != null)
      {
        // perform layout calculations
        _services.OnPaint2(e.Graphics);

        // detects element capture state before paint
        UpdateHover();

        // update scroll before render pass
        Rectangle rc = Element.Bounds;
        rc.Location = Point.Empty;
        // The scroll range equals the root element size, taken from the origin.
        ScrollSize = rc.Size;

        Graphics gfx = e.Graphics;

        Point freeze = GetElementOffset();
        // With a frozen offset the tree is painted up to four times, each time clipped to one
        // region with a different scroll shift: the corner is never shifted, the top band scrolls
        // only on X, the left band only on Y, and the core on both. The clip is restored after
        // each pass.
        if (ScrollPosition != Point.Empty && freeze != Point.Empty)
        {
          Region saveClip = gfx.Clip;
          Rectangle clipRect;
          Rectangle paintRect;

          // render static top-left region
          if (freeze.X > 0 && freeze.Y > 0)
          {
            clipRect = paintRect = rc;
            clipRect.Size = new Size(freeze.X, freeze.Y);
            gfx.IntersectClip(clipRect);
            Element.Paint(gfx, paintRect);
            gfx.Clip = saveClip;
          }

          // render scrollable top-right region
          if (freeze.Y > 0)
          {
            clipRect = paintRect = rc;
            clipRect.X = freeze.X;
            clipRect.Height = freeze.Y;
            gfx.IntersectClip(clipRect);
            Point scroll = ScrollPosition;
            paintRect.Offset(scroll.X, 0);
            Element.Paint(gfx, paintRect);
            gfx.Clip = saveClip;
          }

          // render scrollable bottom-left region
          if (freeze.X > 0)
          {
            clipRect = paintRect = rc;
            clipRect.Y = freeze.Y;
            clipRect.Width = freeze.X;
            gfx.IntersectClip(clipRect);
            paintRect.Offset(0, ScrollPosition.Y);
            Element.Paint(gfx, paintRect);
            gfx.Clip = saveClip;
          }

          // render scrollable core region
          clipRect = paintRect = rc;
          clipRect.Location = freeze;
          gfx.IntersectClip(clipRect);
          paintRect.Offset(ScrollPosition);
          Element.Paint(gfx, paintRect);
          gfx.Clip = saveClip;
        }
        else
        {
          rc.Offset(ScrollPosition);
          Element.Paint(gfx, rc);
        }

        if (Element != null)
        {
          Element.Arrange(false);
        }

        // render focus rectangle after the element tree
        if (ShowFocusRectangle && Focused && _elementFocus != null &&
           _elementFocus.IsHovered)
        {
          // The focus rectangle is clipped to the visible part of the element, while its outline
          // uses the unclipped bounds.
          rc = GetElementRect(_elementFocus, false, true);

          // focus only if something to focus
          if (gfx.IsVisible(rc))
          {
            Region saveClip = gfx.Clip;
            gfx.IntersectClip(rc);
            ControlPaint.DrawFocusRectangle(gfx,
              GetElementRect(_elementFocus, true, false));
            gfx.Clip = saveClip;
          }
        }
      }

      // check on the focused element
      if (_elementFocus != null)
      {
        // Focus is dropped when the focused element has a disabled ancestor or no longer belongs
        // to a control.
        if (!_elementFocus.AreAncestorsEnabled || _elementFocus.GetControl() == null)
        {
          _elementFocus = null;
          FocusElement(null);
        }
      }

      // Hosted controls are positioned after painting, once the element bounds for this pass are
      // known.
      MaintainControls();

      base.OnPaint (e);
    }


    /// <summary>
    /// <see cref="Control.OnInvalidated"/>
    /// </summary>
    /// <param name="e">The <see cref="InvalidateEventArgs"/> coordinates.</param>
    protected override void OnInvalidated(InvalidateEventArgs e)
    {
      // Stale host controls are removed on every invalidation and also when the window handle is
      // destroyed.
      UpdateElements();
      base.OnInvalidated(e);
    }

    /// <summary>
    /// <see cref="Control.OnHandleDestroyed"/>
    /// </summary>
    /// <param name="e">The <see cref="EventArgs"/> coordinates.</param>
    protected override void OnHandleDestroyed(EventArgs e)
    {
      UpdateElements();
      base.OnHandleDestroyed(e);
    }

    #endregion

    #region Fields

    // element services
    private ElementSite _services;

    // elements
    private Element _elementFocus;
    private Element _elementCapture;
    private Element _elementCapturePrev;
    private Element _elementHover;
    /// <summary>
    /// True while the mouse is inside the view. Hover is tracked only while it is set.
    /// </summary>
    private bool _capturedMouse = false;
    private bool _handleElementFocus = true;
    private AutoSizeMode _autoSizeElement;
    private bool _showFocusRectangle;
    private bool _showToolTips = false;

    // rendering...
    private SmoothingMode _smoothMode = SmoothingMode.Default;
    private System.Drawing.Text.TextRenderingHint _textMode = System.Drawing.Text.TextRenderingHint.SystemDefault;
    private int _invalidateCount;

    // other settings
    private FadeOverlayManager _fadeManager;
    private ToolTip _toolTipsCore;

    #endregion
  }
}
