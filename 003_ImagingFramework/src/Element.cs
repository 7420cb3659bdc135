/*
 * Implements a node in a tree of elements drawn inside a hosting control: each Element holds a
 * parent link, bounds, a TextStyle host and a set of state flags. State setters go through
 * SetFlag, which reports whether any bit changed, and only a real change leads to layout requests
 * or repaints. Those requests reach the control found through the root element's ISite.
 * SetArranged sets the Arranged flag on every ancestor and on the children below, and the default
 * OnPaint2 clears it again during Paint. Painting, hit testing and point conversion walk the same
 * parent and child links, offsetting rectangles by each ancestor's location.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Windows.Forms;
#pragma warning disable 0169, 0114
namespace Imaging.Framework
{
	[TypeConverter(typeof(ExpandableObjectConverter))]
	internal class Element
	{
		/// <summary>
		/// Used by IsOwnProcessForeground to find which process owns the foreground window.
		/// </summary>
		[DllImport("user32.dll")]
		internal extern static int GetWindowThreadProcessId(IntPtr hWnd, ref int ProcId);

		[DllImport("user32.dll")]
		internal extern static IntPtr GetForegroundWindow();

		/// <summary>
		/// Set only through SetParentElement, and reset to null on a clone so the copy starts
		/// detached.
		/// </summary>
		protected Element ParentElement;
		/// <summary>
		/// Held in the parent's coordinate space: PaintChildren and HitTest shift children by the
		/// parent's location before using these bounds.
		/// </summary>
		protected Rectangle BoundsRect;
		protected TextStyle OwnerHost;
		/// <summary>
		/// Holds every boolean state of the element; each Is... property reads a bit, and SetFlag
		/// returns whether a bit actually changed.
		/// </summary>
		protected ElementFlags StateFlags;

		/// <summary>
		/// With a null style, SetHost returns at once because Host is still null, so only the flags
		/// are set. Hovered and Active start set, as do both auto-size bits, so new elements size
		/// themselves until a non-negative width or height is given.
		/// </summary>
		public Element(TextStyle style)
		{
			this.SetHost(style);
			this.SetFlag(ElementFlags.Enabled | ElementFlags.FixedWidth | ElementFlags.FixedHeight | ElementFlags.Visible | ElementFlags.Hovered | ElementFlags.Active, true);
		}

		public Element()
			: this(null)
		{
		}

		public Element Parent
		{
			get { return ParentElement; }
		}

		public Element Root
		{
			get
			{
				Element current = this;
				while (current.Parent != null)
					current = current.Parent;
				return current;
			}
		}

		public TextStyle Host
		{
			get { return OwnerHost; }
		}

		/// <summary>
		/// Captures the visible bounds and resolved font before the swap, so a change in either
		/// asks for layout; otherwise a repaint is enough. The old style's area is repainted first
		/// when it draws a shadow.
		/// </summary>
		public void SetHost(TextStyle value)
		{
			if (value == this.Host)
				return;

			Rectangle oldBounds = this.GetVisibleBounds();
			Font oldFont = TextStyle.ResolveFont(this);

			if (this.Container.HasShadow)
				this.Invalidate2();

			OwnerHost = value;

			if (TextStyle.ResolveFont(this) != oldFont || oldBounds != this.GetVisibleBounds())
				this.RequestLayout();
			else
				this.Invalidate2();
		}

		public TextStyle Container
		{
			get
			{
				// Without a host, the fallback style depends on direction: DefaultStyle right to
				// left, RootStyle otherwise.
				TextStyle style = this.ResolveHost();
				if (style == null)
				{
					if (!this.IsRightToLeft)
						return TextStyle.RootStyle;
					return TextStyle.DefaultStyle;
				}
				return style;
			}
		}

		/// <summary>
		/// Picks a state variant in fixed precedence: the disabled style when not shown, then the
		/// selected style for selected plus pressed, then pressed, then the hover style for
		/// selected alone. Any variant that is null falls through to the next check and finally to
		/// the base host.
		/// </summary>
		internal TextStyle ResolveHost()
		{
			if (OwnerHost == null)
				return null;
			if (!this.IsShown && OwnerHost.DisabledStyle != null)
			{
				return OwnerHost.DisabledStyle;
			}
			if (this.IsSelected && this.IsPressed && OwnerHost.SelectedStyle != null)
			{
				return OwnerHost.SelectedStyle;
			}
			if (this.IsPressed && OwnerHost.PressedStyle != null)
			{
				return OwnerHost.PressedStyle;
			}
			if (this.IsSelected && OwnerHost.HoverStyle != null)
			{
				return OwnerHost.HoverStyle;
			}

			return OwnerHost;
		}

		[Browsable(false)]
		public bool IsEnabled
		{
			get { return this.HasFlag(ElementFlags.Enabled); }
		}

		/// <summary>
		/// Disabling clears Selected directly through SetFlag, so the ancestors are not walked and
		/// no hover repaint happens as it would through SetSelected.
		/// </summary>
		public void SetEnabled(bool value)
		{
			if (this.SetFlag(ElementFlags.Enabled, value))
			{
				if (!this.IsEnabled)
					this.SetFlag(ElementFlags.Selected, false);
				this.SetArranged(true, true);
			}
		}

		/// <summary>
		/// Includes this element itself, so a disabled element reports false even when all its
		/// ancestors are enabled.
		/// </summary>
		public bool AreAncestorsEnabled
		{
			get
			{
				Element e = this;
				while (e != null)
				{
					if (!e.IsEnabled)
						return false;
					e = e.Parent;
				}
				return true;
			}
		}

		[Browsable(false)]
		public bool IsVisible
		{
			get { return this.HasFlag(ElementFlags.Visible); }
		}

		public void SetVisible(bool value)
		{
			if (this.SetFlag(ElementFlags.Visible, value))
			{
				if (!this.IsVisible)
					this.SetFlag(ElementFlags.Selected, false);
				this.Invalidate2();
			}
		}

		/// <summary>
		/// Recursive: a single hidden ancestor hides the whole subtree, whatever this element's own
		/// Visible bit says.
		/// </summary>
		[Browsable(false)]
		public virtual bool IsShown
		{
			get { return this.IsVisible && (this.Parent == null || this.Parent.IsShown); }
		}

		[Browsable(false)]
		public bool IsHitTestable
		{
			get { return this.HasFlag(ElementFlags.HitTestable); }
		}

		public void SetHitTestable(bool value)
		{
			this.SetFlag(ElementFlags.HitTestable, value);
		}

		[Browsable(false)]
		public bool IsSelectable
		{
			get { return this.HasFlag(ElementFlags.Selectable); }
		}

		public void SetSelectable(bool value)
		{
			this.SetFlag(ElementFlags.Selectable, value);
		}

		/// <summary>
		/// Selectable is checked on this element only, while visibility and enablement must hold
		/// for every element up to the root.
		/// </summary>
		public bool IsInteractive
		{
			get
			{
				if (!this.IsSelectable)
					return false;
				Element e = this;
				while (e != null)
				{
					if (!e.IsVisible || !e.IsEnabled)
						return false;
					e = e.Parent;
				}
				return true;
			}
		}

		/// <summary>
		/// Direction is stored in the LayoutPending bit; toggling it requests layout because
		/// Container falls back to a different style by direction.
		/// </summary>
		public virtual bool IsRightToLeft
		{
			get { return this.HasFlag(ElementFlags.LayoutPending); }
		}

		public virtual void SetRightToLeft(bool value)
		{
			if (this.SetFlag(ElementFlags.LayoutPending, value))
				this.RequestLayout();
		}

		public bool IsHovered
		{
			get { return this.HasFlag(ElementFlags.Hovered); }
		}

		public void SetHovered(bool value)
		{
			this.SetFlag(ElementFlags.Hovered, value);
		}

		public Element FindAncestor(Type type)
		{
			for (Element parent = this.Parent; parent != null; parent = parent.Parent)
			{
				if (type.IsAssignableFrom(parent.GetType()))
					return parent;
			}
			return null;
		}

		public bool Focus()
		{
			XView view = this.GetControl() as XView;
			if (view == null)
				return false;
			return view.FocusElement(this);
		}

		[Browsable(false)]
		public bool HasFocus
		{
			get
			{
				XView view = this.GetControl() as XView;
				if (view == null || !view.Focused)
				{
					return false;
				}
				return view.FocusedElement == this;
			}
		}

		[Browsable(false)]
		public bool ContainsFocus
		{
			get
			{
				XView view = this.GetControl() as XView;
				if (view != null && view.Focused)
				{
					Element current = view.FocusedElement;
					while (current != null)
					{
						if (current == this)
							return true;
						current = current.Parent;
					}
				}
				return false;
			}
		}

		[Browsable(false)]
		public bool IsSelected
		{
			get { return this.HasFlag(ElementFlags.Selected); }
		}

		/// <summary>
		/// Walks upward setting Selected on each element until one carrying the Handled flag, which
		/// receives the change and then stops the walk. The early return checks only this element,
		/// so ancestors already in the new state are left as they are.
		/// </summary>
		public void SetSelected(bool value)
		{
			if (value == this.IsSelected)
				return;

			for (Element e = this; e != null; e = e.Parent)
			{
				// A repaint is needed only when the flag really changed and the host has a hover
				// style, since ResolveHost uses that style for selected elements.
				if (e.SetFlag(ElementFlags.Selected, value) && e.Host != null && e.Host.HoverStyle != null)
				{
					XView view = this.GetControl() as XView;
					// With a view and a visible host, the repaint goes through RequestInvalidate,
					// and only while the top-level control still exists; otherwise it falls back
					// to Invalidate2.
					if (view != null && e.Host.Opacity > 0)
					{
						Control topLevel = e.GetControl().TopLevelControl;
						if (topLevel != null && !topLevel.IsDisposed)
							view.RequestInvalidate(e);
					}
					else
						e.Invalidate2();
				}
				if (e.HasFlag(ElementFlags.Handled))
					return;
			}
		}

		[Browsable(false)]
		public bool IsPressed
		{
			get { return this.HasFlag(ElementFlags.Pressed); }
		}

		public void SetPressed(bool value)
		{
			if (this.SetFlag(ElementFlags.Pressed, value) && this.Host != null && this.Host.PressedStyle != null)
				this.Invalidate2();
		}

		public Rectangle Bounds
		{
			get { return BoundsRect; }
		}

		public void SetBounds(Rectangle value)
		{
			if (value != BoundsRect)
			{
				BoundsRect = value;
				this.RequestLayout();
			}
		}

		public Size Size
		{
			get { return BoundsRect.Size; }
		}

		/// <summary>
		/// Each call may mark layout on its own, so a change to both dimensions runs SetArranged
		/// twice.
		/// </summary>
		public void SetSize(Size value)
		{
			this.SetWidth(value.Width);
			this.SetHeight(value.Height);
		}

		public Rectangle GetBoundsIn(Element parent)
		{
			return this.GetBoundsRelativeTo(parent, false, false);
		}

		/// <summary>
		/// Adds the location of each ancestor up to, but not including, parent. For example, bounds
		/// (5,5) under a child at (10,20) of the root give (15,25) with parent null. The result is
		/// Rectangle.Empty when parent is not an ancestor; with clip set, each step is cut to that
		/// ancestor's inner bounds.
		/// </summary>
		public Rectangle GetBoundsRelativeTo(Element parent, bool useOuterBounds, bool clip)
		{
			Rectangle rect = this.Bounds;

			if (useOuterBounds)
				rect = this.Container.GetInnerBounds(rect);

			Element current = this;
			while (current.Parent != null && current.Parent != parent)
			{
				current = current.Parent;
				rect.Offset(current.Bounds.Location);
				if (clip)
				{
					Rectangle clipRect = current.Container.GetInnerBounds(current.Bounds);
					rect.Intersect(clipRect);
				}
			}
			if (current.Parent != parent)
				return Rectangle.Empty;
			return rect;
		}

		/// <summary>
		/// Uses a zero origin, so the result is in the element's own coordinates, not its parent's.
		/// </summary>
		public Rectangle GetVisibleBounds()
		{
			Rectangle rect = new Rectangle(Point.Empty, BoundsRect.Size);
			return this.Container.GetInnerBounds(rect);
		}

		public int Width
		{
			get { return BoundsRect.Width; }
		}

		/// <summary>
		/// A negative width sets the FixedWidth bit, which IsAutoWidth reads as auto width; the
		/// negative value is stored as the width.
		/// </summary>
		public void SetWidth(int value)
		{
			this.SetFlag(ElementFlags.FixedWidth, value < 0);
			if (BoundsRect.Width != value)
			{
				BoundsRect.Width = value;
				this.SetArranged(true, true);
			}
		}

		public int Height
		{
			get { return BoundsRect.Height; }
		}

		public void SetHeight(int value)
		{
			this.SetFlag(ElementFlags.FixedHeight, value < 0);
			if (BoundsRect.Height != value)
			{
				BoundsRect.Height = value;
				this.SetArranged(true, true);
			}
		}

		public Point Location
		{
			get { return BoundsRect.Location; }
		}

		/// <summary>
		/// Unlike SetBounds, the location setters and Offset neither request layout nor repaint.
		/// </summary>
		public void SetLocation(Point value)
		{
			BoundsRect.Location = value;
		}

		public int X
		{
			get { return BoundsRect.X; }
		}

		public void SetX(int value)
		{
			BoundsRect.X = value;
		}

		public int Y
		{
			get { return BoundsRect.Y; }
		}

		public void SetY(int value)
		{
			BoundsRect.Y = value;
		}

		public void Offset(int x, int y)
		{
			BoundsRect.Offset(x, y);
		}

		public bool IsArranged
		{
			get { return this.HasFlag(ElementFlags.Arranged); }
		}

		/// <summary>
		/// topLevel is taken before the ancestors are marked, so a repaint is issued only when the
		/// parent was not already arranged. Passing false clears just this element's bit and leaves
		/// parents and children alone.
		/// </summary>
		public void SetArranged(bool arranged, bool skipValues)
		{
			this.SetFlag(ElementFlags.Arranged, arranged);

			bool topLevel = (this.Parent == null || !this.Parent.IsArranged);

			if (arranged)
			{
				Element current = this.Parent;
				while (current != null)
				{
					current.SetFlag(ElementFlags.Arranged, true);
					current = current.Parent;
				}

				this.PropagateArranged(skipValues);
			}

			if (topLevel)
			{
				if (arranged)
					this.Invalidate2();
			}
		}

		public void Arrange(bool value)
		{
			this.SetArranged(value, false);
		}

		/// <summary>
		/// Does nothing while the Arranged bit is still set, so repeated requests before the next
		/// paint cost one pass.
		/// </summary>
		public void RequestLayout()
		{
			if (!this.HasFlag(ElementFlags.Arranged))
				this.Arrange(true);
		}

		public virtual int GetPreferredWidth()
		{
			TextStyle style = this.Container;
			Thickness padding = style.Padding;
			// Sums the doubled padding, border and margin of the current style with the resolved
			// font height.
			return padding.DoubleHorizontal + style.Border.DoubleHorizontal + style.Margin.DoubleHorizontal + TextStyle.ResolveFontHeight(this);
		}

		public virtual LayoutKind GetLayoutKind()
		{
			return LayoutKind.None;
		}

		public virtual ElementCollection Children
		{
			get { return null; }
		}

		public virtual void SetChildren(ElementCollection children)
		{
			throw new NotSupportedException("Base element cannot have children.");
		}

		public bool HasChildren
		{
			get { return this.Children != null && this.Children.Count > 0; }
		}

		/// <summary>
		/// MemberwiseClone keeps the host and flags; the clone gets its own child collection, each
		/// child is cloned recursively with null entries kept, and the Arranged bit is cleared on
		/// the result.
		/// </summary>
		public virtual Element Clone()
		{
			Element clone = (Element)this.MemberwiseClone();
			clone.ParentElement = null;
			if (this.Children != null)
			{
				clone.SetChildren(new ElementCollection(clone));
				foreach (Element child in this.Children)
				{
					clone.Children.Add(child == null ? null : child.Clone());
				}
			}
			clone.Arrange(false);
			return clone;
		}

		public virtual void OnPaint2(Graphics g)
		{
			this.Arrange(false);
		}

		public virtual void Repaint()
		{
			using (Graphics g = this.GetControl().CreateGraphics())
			{
				this.OnPaint2(g);
			}
		}

		/// <summary>
		/// A pending arrange is handled before any early exit, so even an empty or hidden rectangle
		/// clears the Arranged bit through OnPaint2. Disabled elements are not drawn, and neither
		/// are their children.
		/// </summary>
		public virtual void Paint(Graphics g, Rectangle bounds)
		{
			if (this.IsArranged)
				this.OnPaint2(g);

			if (bounds.Width <= 0 || bounds.Height <= 0)
				return;

			if (!this.IsEnabled || !g.IsVisible(bounds))
				return;

			this.PaintSelf(g, bounds);

			if (this.HasChildren)
				this.PaintChildren(g, bounds);
		}

		/// <summary>
		/// The clip is saved first and restored after the loop, so a clipping container limits only
		/// its own children.
		/// </summary>
		public virtual void PaintChildren(Graphics g, Rectangle bounds)
		{
			if (this.HasChildren)
			{
				Region oldClip = g.Clip;
				if (this.Container.Clipping)
					g.IntersectClip(this.Container.GetInnerBounds(bounds));

				for (int i = 0; i < this.Children.Count; ++i)
				{
					Element e = this.Children.GetElement(i);
					if (e != null && e.IsEnabled)
					{
						Rectangle renderBounds = e.Bounds;
						// Child bounds are parent-relative, so they are moved by the parent's
						// drawing origin before painting.
						renderBounds.Offset(bounds.Location);
						if (g.IsVisible(renderBounds))
							e.Paint(g, renderBounds);
					}
				}
				g.Clip = oldClip;
			}
		}

		public virtual void PaintSelf(Graphics g, Rectangle bounds)
		{
			this.Container.Paint(g, this, null, bounds);
		}

		/// <summary>
		/// Children are tested from last to first so the one drawn on top wins. The point is moved
		/// into this element's space, for example (30,40) in bounds at (10,10) becomes (20,30), and
		/// moved back before this element's own margin and corner tests.
		/// </summary>
		public virtual Element HitTest(Point p)
		{
			if (this.IsEnabled)
			{
				Rectangle r = this.Bounds;

				if (!r.Contains(p))
					return null;
			}
			else
				return null;

			if (this.HasChildren)
			{
				int i;
				Rectangle r = this.Bounds;
				p.Offset(-r.X, -this.Bounds.Y);
				for (i = this.Children.Count - 1; i >= 0; --i)
				{
					Element e = this.Children.GetElement(i);
					if (e == null)
						continue;
					Element found = e.HitTest(p);
					if (found != null)
					{
						return found;
					}
				}
				r = this.Bounds;
				p.Offset(r.X, this.Bounds.Y);
			}

			if (!this.IsHitTestable)
				return null;

			// The element itself is hit only inside its margin-deflated bounds, and for shaped
			// corners only inside the outline path.
			Rectangle rc = this.Container.TransformedMargin.Deflate(this.Bounds);
			if (!rc.Contains(p))
				return null;

			if (this.Container.CornerShape != Corners.Empty)
			{
				GraphicsPath path = this.Container.CreateOutlinePath(rc);
				try
				{
					if (!path.IsVisible(p))
						return null;
				}
				finally
				{
					if (path != null) ((IDisposable)path).Dispose();
				}
			}
			return this;
		}

		public virtual Point GetScrollOffset()
		{
			return Point.Empty;
		}

		/// <summary>
		/// Returns true when parent is this element or any of its ancestors.
		/// </summary>
		public bool Contains(Element parent)
		{
			Element src = this;

			while (src != null)
			{
				if (src == parent)
					return true;
				src = src.Parent;
			}
			return false;
		}

		/// <summary>
		/// Only a root that implements ISite leads to a control; detached trees return null, so the
		/// focus and refresh helpers do nothing for them.
		/// </summary>
		public Control GetControl()
		{
			ISite site = this.Root as ISite;
			if (site == null)
				return null;

			return site.Component as Control;
		}

		public void RefreshView(bool update)
		{
			XView view = this.GetControl() as XView;
			if (view != null)
			{
				view.InvalidateElement(this);
				if (update)
					view.Update();
			}
		}

		public void Invalidate2()
		{
			this.RefreshView(false);
		}

		/// <summary>
		/// Selects on enter only while a window of this process is in the foreground.
		/// </summary>
		public virtual void OnEnter(EventArgs e)
		{
			if (IsOwnProcessForeground(false))
				this.SetSelected(true);
		}

		public virtual void OnLeave2(EventArgs e)
		{
			this.SetSelected(false);
		}

		/// <summary>
		/// Re-enters the pressed state when the pointer comes back with the left button still held
		/// on a selected element.
		/// </summary>
		public virtual void OnMouseEnter2(EventArgs e)
		{
			if (this.IsSelected && (Control.MouseButtons & MouseButtons.Left) != 0)
			{
				this.SetPressed(true);
			}
		}

		public virtual void OnMouseLeave2(EventArgs e)
		{
			this.SetPressed(false);
		}

		public virtual void OnMouseDown2(MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Left)
			{
				this.SetPressed(true);
			}
		}

		public virtual bool OnMouseWheel2(MouseEventArgs e)
		{
			return false;
		}

		public virtual void OnMouseUp2(MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Left)
			{
				this.SetPressed(false);
			}
		}

		public virtual void OnMouseMove2(MouseEventArgs e)
		{
		}

		public virtual void OnClick2(EventArgs e)
		{
		}

		public virtual void OnDoubleClick2(EventArgs e)
		{
		}

		public virtual void OnGotFocus2(EventArgs e)
		{
			this.SetSelected(true);
		}

		public virtual void OnLostFocus(EventArgs e)
		{
			this.SetPressed(false);
			this.SetSelected(false);
		}

		public virtual void OnClosing(CancelEventArgs e)
		{
		}

		public virtual void OnDisposed(EventArgs e)
		{
		}

		public virtual Boolean ProcessDialogKey(Keys key)
		{
			return false;
		}

		public virtual void OnKeyDown2(KeyEventArgs e)
		{
		}

		public virtual void OnKeyUp2(KeyEventArgs e)
		{
		}

		public virtual void OnKeyPress2(KeyPressEventArgs e)
		{
		}

		protected virtual void OnStateChanged(ElementFlags oldFlags)
		{
		}

		/// <summary>
		/// Already arranged children are skipped along with their subtrees, and with skipValues a
		/// ValueElement and everything below it are skipped too.
		/// </summary>
		void PropagateArranged(bool skipValues)
		{
			if (this.HasChildren)
			{
				foreach (Element child in this.Children)
				{
					if (child == null || child.IsArranged)
						continue;

					if (skipValues && child is ValueElement)
						continue;
					child.SetFlag(ElementFlags.Arranged, true);
					child.PropagateArranged(skipValues);
				}
			}
		}

		/// <summary>
		/// An element must be detached (parent set to null) before it is attached to another
		/// parent; attaching to the same parent again is allowed.
		/// </summary>
		internal void SetParentElement(Element parent)
		{
			if (this.ParentElement != null && parent != null && this.ParentElement != parent)
				throw new ArgumentException("Element is already a child of another Element.");
			this.ParentElement = parent;
			if (parent != null)
				this.RequestLayout();
		}

		/// <summary>
		/// True only when every bit in the mask is set.
		/// </summary>
		internal bool HasFlag(ElementFlags flags)
		{
			return (this.StateFlags & flags) == flags;
		}

		internal bool SetFlag(ElementFlags flags, bool value)
		{
			return this.SetFlagAndNotify(flags, value, true);
		}

		/// <summary>
		/// notify false changes the bits without calling OnStateChanged; the return value still
		/// reports a change.
		/// </summary>
		internal bool SetFlagAndNotify(ElementFlags flags, bool value, bool notify)
		{
			ElementFlags oldFlags = this.StateFlags;
			if (value)
				this.StateFlags |= flags;
			else
				this.StateFlags &= ~flags;

			if (this.StateFlags != oldFlags)
			{
				if (notify)
					this.OnStateChanged(oldFlags);
				return true;
			}
			return false;
		}

		internal bool IsAutoSized
		{
			get { return this.IsAutoWidth || this.IsAutoHeight; }
		}

		internal bool IsAutoWidth
		{
			get { return HasFlag(ElementFlags.FixedWidth); }
		}

		internal bool IsAutoHeight
		{
			get { return HasFlag(ElementFlags.FixedHeight); }
		}

		internal void ApplyAutoWidth(int value)
		{
			// Takes effect only for a width already marked auto, and ignores negative values.
			if (value > -1 && BoundsRect.Width != value && this.IsAutoWidth)
			{
				BoundsRect.Width = value;
				this.SetArranged(true, true);
			}
		}

		/// <summary>
		/// Same rules as ApplyAutoWidth, for the height.
		/// </summary>
		internal void ApplyAutoHeight(int value)
		{
			if (value > -1 && BoundsRect.Height != value && this.IsAutoHeight)
			{
				BoundsRect.Height = value;
				this.SetArranged(true, true);
			}
		}

		internal void ApplyAutoSize(int width, int height)
		{
			this.ApplyAutoWidth(width);
			this.ApplyAutoHeight(height);
		}

		internal void ApplyAutoSize(Size s)
		{
			this.ApplyAutoWidth(s.Width);
			this.ApplyAutoHeight(s.Height);
		}

		/// <summary>
		/// SetWidth and SetHeight rewrite the auto-size bits from the new sizes, so the bits saved
		/// beforehand are restored once OnPaint2 has run, and the Arranged bit is cleared last.
		/// </summary>
		internal void ApplyBounds(Graphics g, Rectangle bounds)
		{
			bool wasAutoWidth = this.IsAutoWidth;
			bool wasAutoHeight = this.IsAutoHeight;

			this.SetX(bounds.X);
			this.SetY(bounds.Y);
			this.SetWidth(bounds.Width);
			this.SetHeight(bounds.Height);

			this.OnPaint2(g);

			this.SetFlag(ElementFlags.FixedHeight, wasAutoHeight);
			this.SetFlag(ElementFlags.FixedWidth, wasAutoWidth);

			this.Arrange(false);
		}

		public static Image LoadImage(string name)
		{
			return ResourceLoader.GetImage(name);
		}

		public static Bitmap LoadBitmap(string name)
		{
			return (Bitmap)ResourceLoader.GetImage(name);
		}

		/// <summary>
		/// Searches depth first and returns the first SplitButton ancestor of a shown text value
		/// whose mnemonic matches. Hidden or disabled branches are skipped whole.
		/// </summary>
		public static SplitButton FindMnemonicTarget(Element e, Char charCode)
		{
			if (!e.AreAncestorsEnabled || !e.IsShown)
				return null;

			ValueElement valueElement = e as ValueElement;
			// Only text shown with a visible hotkey prefix can match; a match with no SplitButton
			// ancestor continues the search into the children.
			if (valueElement != null && valueElement.Container.HotkeyPrefix == HotkeyPrefix.Show)
			{
				String s = valueElement.GetValue() as String;
				if (s != null && Control.IsMnemonic(charCode, s))
				{
					SplitButton result = valueElement.FindAncestor(typeof(SplitButton)) as SplitButton;
					if (result != null)
					{
						return result;
					}
				}
			}
			if (e.HasChildren)
			{
				foreach (Element child in e.Children)
				{
					SplitButton result = FindMnemonicTarget(child, charCode);
					if (result != null)
					{
						return result;
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Compares the process id of the foreground window with this process. With
		/// afterFormLoaded, the window must also map to a control through Control.FromHandle.
		/// </summary>
		internal static bool IsOwnProcessForeground(bool afterFormLoaded)
		{
			IntPtr hWnd = GetForegroundWindow();
			if (hWnd == IntPtr.Zero)
				return false;

			int ProcId = 0;
			int td = Process.GetCurrentProcess().Id;
			GetWindowThreadProcessId(hWnd, ref ProcId);
			if (td != ProcId)
				return false;

			if (afterFormLoaded && Control.FromHandle(hWnd) == null)
				return false;

			return true;
		}

		/// <summary>
		/// Converts a screen point to client coordinates, then subtracts the element's offset from
		/// the root to get element-local coordinates.
		/// </summary>
		public Point ToElementPoint(Point p)
		{
			p = this.GetControl().PointToClient(p);

			Rectangle rc = this.GetBoundsIn(null);
			p.Offset(-rc.X, -rc.Y);
			return p;
		}

		/// <summary>
		/// Converts p with the control's PointToScreen, then shifts it by the element's offset from
		/// the root.
		/// </summary>
		public Point ToScreenPoint(Point p)
		{
			p = this.GetControl().PointToScreen(p);
			p.Offset(this.GetBoundsIn(null).Location);
			return p;
		}

		[Flags]
		public enum LayoutKind : int
		{
			None = 0,
			Horizontal = 1,
			Vertical = 2,
		}

		[Flags]
		public enum ElementFlags : short
		{
			Arranged = 1 << 0, // 0x00000001
			Enabled = 1 << 1, // 0x00000002
			FixedWidth = 1 << 2, // 0x00000004
			FixedHeight = 1 << 3, // 0x00000008
			Visible = 1 << 4, // 0x00000010
			HitTestable = 1 << 5, // 0x00000020
			Selectable = 1 << 6, // 0x00000040
			Hovered = 1 << 7, // 0x00000080
			Active = 1 << 8, // 0x00000100
			Selected = 1 << 9, // 0x00000200
			Pressed = 1 << 10, // 0x00000400
			Handled = 1 << 11, // 0x00000800
			Locked = 1 << 12, // 0x00001000
			LayoutPending = 1 << 13, // 0x00002000
			Horizontal = 1 << 14, // 0x00004000
		}
	}
}
