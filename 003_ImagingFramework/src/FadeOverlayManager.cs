using System;
using System.Collections.Generic;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.ComponentModel;

namespace Imaging.Framework
{
    /// <summary>
    /// Tracks one translucent top-level overlay form per element and lowers each one's opacity on a
    /// shared timer until it closes.
    /// </summary>
    internal class FadeOverlayManager
    {
        /// <summary>
        /// Milliseconds between fade steps; also the unit used to work out each overlay's per-tick
        /// opacity decrement.
        /// </summary>
        const int TimerInterval = 20;

        XView _view;
        Hashtable _shapes;
        Timer _timer;

        internal FadeOverlayManager(XView view)
        {
            _view = view;
        }

        internal void UpdateFade(Element shape)
        {
            // only track elements shown in this view
            if (shape == null || shape.Host == null || shape.Host.HoverStyle == null || shape.GetControl() != _view) return;

            // create collection if needed
            if (_shapes == null)
            {
                _shapes = new Hashtable();
            }

            // look for an existing shape/info
            FadeOverlayForm hotTrackShape = (FadeOverlayForm)_shapes[shape];
            // Seeing an element again while it is still fading either ends its overlay or reverses
            // the fade.
            if (hotTrackShape != null)
            {
                // Skipped while the overlay is setting its own opacity, so a re-entrant call
                // cannot change the form mid-update.
                if (!hotTrackShape.IsApplying)
                {
                    // fade it out
                    if (hotTrackShape.Opacity > 0.9)
                    {
                        // An almost opaque overlay is dropped at once and the element redrawn,
                        // rather than reversed.
                        _shapes.Remove(shape);
                        hotTrackShape.Close();
                        shape.Invalidate2();
                    }
                    else
                    {
                        hotTrackShape.ReverseStep();
                    }
                }
            }
            else
            {
                // add new shape to list
                _shapes[shape] = new FadeOverlayForm(shape);
            }

            // create timer on demand
            if (_timer == null && _shapes.Count > 0)
            {
                // One timer is created lazily and reused for all overlays; it is only enabled and
                // disabled afterwards.
                _timer = new Timer();
                _timer.Interval = TimerInterval;
                _timer.Tick += new EventHandler(Timer_Tick);
            }
            _timer.Enabled = _shapes.Count > 0;
        }

        void Timer_Tick(object sender, EventArgs e)
        {
            // add all shapes to an array to avoid changes while we enumerate
            Element[] shapes = new Element[_shapes.Count];
            // Keys are copied first because AdvanceFade and removal change the table during the
            // loop.
            _shapes.Keys.CopyTo(shapes, 0);

            // update each shape's fade-out
            foreach (Element shape in shapes)
            {
                FadeOverlayForm hotTrackShape = (FadeOverlayForm)_shapes[shape];
                if (hotTrackShape != null)
                {
                    // AdvanceFade returning false means the form has already closed itself; Close
                    // below only covers forms still alive.
                    if (hotTrackShape.IsDisposed || !hotTrackShape.AdvanceFade())
                    {
                        // fading out complete, remove from list
                        _shapes.Remove(shape);

                        // close if stil not disposed (stopped fading for some reason)
                        if (!hotTrackShape.IsDisposed)
                        {
                            hotTrackShape.Close();
                        }
                    }
                }
            }

            // if list empty, stop timer
            if (_shapes.Count == 0)
            {
                // The timer is stopped but kept, so the next UpdateFade can re-enable it.
                _timer.Enabled = false;
            }
        }

        private class FadeOverlayForm : Form
        {
            Element _shape;
            double _opacityStep;
            bool _changingOpacity;

            #region ** ctor
            public FadeOverlayForm(Element shape)
            {
                // save source shape and steps
                _shape = shape;
                // Per-tick decrement, e.g. a 200 ms duration gives 20/200 = 0.1, about ten ticks
                // from full to clear; zero or no host means one step.
                _opacityStep = (shape.Host != null && shape.Host.Opacity > 0) ? TimerInterval / (double)shape.Host.Opacity : 1.0;

                // enable double buffering to avoid flickering
                SetStyle(
                    ControlStyles.UserPaint |
                    ControlStyles.Opaque |
                    ControlStyles.SupportsTransparentBackColor |
                    ControlStyles.AllPaintingInWmPaint |
                    ControlStyles.OptimizedDoubleBuffer,
                    true);

                // style/settings
                Owner = this._shape.GetControl().TopLevelControl as Form;
                // Manual positioning, because SetFadeOpacity sets Bounds to the element's screen
                // rectangle every step.
                StartPosition = FormStartPosition.Manual;
                FormBorderStyle = FormBorderStyle.None;
                BackColor = Color.Transparent;
                ShowInTaskbar = ControlBox = MaximizeBox = MinimizeBox = false;

                // set form's size and region based on shape's size and display 
                Rectangle rc = new Rectangle(Point.Empty, shape.Size);
                // The region starts from the element outline inside its border, then child-control
                // rectangles are added so overlapping children are covered.
                rc = shape.Container.Border.Deflate(rc);
                using (GraphicsPath pth = shape.Container.CreateOutlinePath(rc))
                {
                    // merge with shapes on top
                    foreach (Control c in shape.GetControl().Controls)
                    {
                        Element s = c.Tag as Element;
                        if (s != null && s.AreAncestorsEnabled)
                        {
                            rc = s.GetBoundsRelativeTo(shape, true, false);
                            if (rc.Width > 0 && rc.Height > 0)
                            {
                                pth.AddRectangle(rc);
                            }
                        }
                    }

                    // create region using result
                    Region = new Region(pth);
                }

                // set initial transparency
                SetFadeOpacity(1.0);

                // make it visible
                if (!IsDisposed)
                {
                    // SetFadeOpacity above may already have closed the form when the owner is
                    // hidden or disposed.
                    Visible = true;
                }
            }

            public void ReverseStep()
            {
                // Mirrors the opacity, e.g. 0.3 becomes 0.75, so a re-entered element fades back
                // in from about where it fell.
                SetFadeOpacity(1 - Opacity + 0.05);
                if (!IsDisposed)
                {
                    Invalidate();
                }
                _shape.Invalidate2();
            }

            public bool AdvanceFade()
            {
                // if shape's ancestors are disabled, hide it
                if (!_shape.AreAncestorsEnabled)
                {
                    // The value set here is overwritten by the fade step just below, so a disabled
                    // element still goes through one more decrement.
                    SetFadeOpacity(0);
                }

                // update transparency
                if (_shape.IsPressed && _shape.Host != null && _shape.Host.PressedStyle != null)
                {
                    // while pressed, hide the overlay at once
                    SetFadeOpacity(0);
                }
                else
                {
                    // fade out
                    SetFadeOpacity(Opacity - _opacityStep);
                }

                // refresh shape (pointer may change)
                _shape.Invalidate2();

                // close if completely transparent
                if (Opacity > 0.01 && _shape.GetControl() != null)
                {
                    // Stays open while the opacity is above 0.01 and the element still has a
                    // control.
                    return true; // still visible, don't close
                }
                else
                {
                    Close();
                    return false; // completely transparent, close
                }
            }

            /// <summary>
            /// True only inside the Opacity assignment in SetFadeOpacity.
            /// </summary>
            internal bool IsApplying
            {
                get { return _changingOpacity; }
            }
            #endregion

            #region ** object model
            public void SetFadeOpacity(double opacity)
            {
                // close form if owner missing, invisible, or disposed
                Control owner = _shape.GetControl();
                // Every opacity change checks the owner first, so an overlay whose owner is hidden
                // or disposed closes on its next step.
                if (owner == null || !owner.Visible || owner.IsDisposed)
                {
                    Close();
                    return;
                }

                // set size/pos based on shape size/position
                XView view = owner as XView;
                Rectangle rc = view != null
                    ? view.GetElementRect(_shape, false, true)
                    : _shape.GetBoundsRelativeTo(null, false, true);
                rc = owner.RectangleToScreen(rc);
                Bounds = rc;
                // Clips the region to the element's current visible screen rectangle; the region
                // can only shrink over the fade.
                Region.Intersect(RectangleToClient(rc));

                // set opacity, avoid Win64 argument errors
                try
                {
                    // If the Opacity setter throws, the flag stays true and UpdateFade will leave
                    // this overlay alone from then on.
                    _changingOpacity = true;
                    Opacity = opacity;
                    _changingOpacity = false;
                }
                catch (Exception)
                {
                }
            }
            #endregion

            #region ** overrides
            protected override void OnPaint(PaintEventArgs e)
            {
                // sanity
                Control owner = _shape.GetControl();
                if (owner == null) return;

                // paint the object
                Graphics g = e.Graphics;

                // set transformations to allow zoom/offset for in-place editing
                XView view = owner as XView;
                if (view != null)
                {
                    g.SmoothingMode = view.SmoothingMode;
                    g.TextRenderingHint = view.TextRenderingHint;
                }
                Rectangle rc = view != null
                    ? view.GetElementRect(_shape, false, false)
                    : _shape.GetBoundsRelativeTo(null, false, false);
                rc = owner.RectangleToScreen(rc);
                // The element is drawn in the owner's coordinates, so its screen rectangle is
                // mapped into this form's client area.
                rc = RectangleToClient(rc);
                g.TranslateTransform(rc.X, rc.Y);

                // paint the object with its hot tracking state inverted
                bool ht = _shape.HasFlag(Element.ElementFlags.Selected);
                // Drawn with the opposite hot-track state, then the flag is put back, so the
                // overlay shows the old look fading into the new one.
                _shape.SetFlag(Element.ElementFlags.Selected, !ht);
                _shape.Paint(g, new Rectangle(Point.Empty, _shape.Size));
                _shape.SetFlag(Element.ElementFlags.Selected, ht);
            }

            protected override bool ShowWithoutActivation
            {
                // Showing the overlay must not take focus away from the owner form.
                get { return true; }
            }

            protected override void WndProc(ref Message m)
            {
                // let mouse input pass through
                if (m.Msg == 0x84) // WM_NCHITTEST
                {
                    // HTTRANSPARENT: hit tests pass through to the window beneath, so the overlay
                    // never takes mouse input.
                    m.Result = new IntPtr(-1);
                    return;
                }

                // good old behavior
                base.WndProc(ref m);
            }
            #endregion
        }
    }
}
