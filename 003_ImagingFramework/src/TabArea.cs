/*
 * Builds tab headers with a scrollable strip. TabScroller arranges a previous button, a viewport
 * and a next button; button clicks shift the viewport offset by ScrollStep, and painting re-lays
 * out the viewport to show or hide each button depending on that offset. TabArea docks a tab strip
 * above a content panel. A TabItem bound to content asks its nearest TabArea ancestor to sync that
 * panel whenever it is checked or its content changes, so only the selected tab's content stays
 * enabled. Both layouts find their parts by fixed child index, so child order must be kept.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Drawing2D;

namespace Imaging.Framework
{
	#region StackPanel
	internal class TabScroller : StackLayout
	{
	    // static members
		private static TextStyle s_panelstyle;

		/// <summary>
		/// Shared style for both scroll buttons; the pressed style is cloned from the normal one
		/// and then given a darker fill.
		/// </summary>
		static TabScroller()
		{	// static default style

			TextStyle g = new TextStyle();
			g.Border = new Thickness(1);
			g.CornerShape = new Corners(5);
			g.FillColor = SystemColors.Control;
			g.HorizontalAlignment = SpacingMode.Center;
			g.VerticalAlignment = SpacingMode.Center;
			g.PressedStyle = g.Clone();
			g.PressedStyle.FillColor = SystemColors.ControlDark;
			
			s_panelstyle = g;
		}

		// fields
		private int m_scrollSpeed = 5;
		private bool m_scrollPad = true;

		// constructors
		public TabScroller(TextStyle style)
			: base(style)
		{	// create something default...

			// The order is fixed because PrevButton, Viewport and NextButton read Children[0], [1]
			// and [2].
			this.Children.Add(new AutoRepeatItem(s_panelstyle, new object[] { "prev" }));
			this.Children.Add(new ScrollContent());
			this.Children.Add(new AutoRepeatItem(s_panelstyle, new object[] { "next" })); 
			
			// Only the two buttons get the handler, and B_Click tells them apart by sender.
			foreach(Element element in this.Children)
			{
				AutoRepeatItem b = element as AutoRepeatItem;
				if(b != null)
				{
					b.SetSelectable(true);
					b.SetHovered(false);
					b.Click+=new EventHandler(B_Click);
				}
			}			
		}

		public TabScroller() : this(null)
		{	
			
		}

		public override void OnPaint2(Graphics G)
		{
			// Sizes read below are only meaningful once layout has run.
			if(!this.IsArranged)
			{
				return;
			}
			
			// we need to check length of container to see which buttons to display.
			AutoRepeatItem nb = this.PrevButton;
			AutoRepeatItem mb = this.NextButton;
			ScrollContent pb = this.Viewport;
			// The offset is captured before the repeated base paints and restored afterwards.
			Point ob = pb.Offset;
			
			base.OnPaint2(G);
			
			// Both buttons start hidden and are enabled only when ScrollButtonsVisible is set;
			// each is then shown if the offset calls for it.
			mb.SetEnabled(this.ScrollButtonsVisible);
			nb.SetEnabled(this.ScrollButtonsVisible);
			mb.SetVisible(false);
			nb.SetVisible(false);
			if(this.Orientation == Orientation.Vertical)
			{	
				// need to adjust fit size
				pb.SetHeight(this.GetVisibleBounds().Height); 
				base.OnPaint2(G);
				// A nonzero offset means content has scrolled, so prev is shown; if the pads are
				// not always visible, the viewport gives up the button's height and is painted
				// again to absorb it.
				if(ob.Y != 0)
				{	
					nb.SetEnabled(true);
					nb.SetVisible(true);
					if(!this.ScrollButtonsVisible) 
					{
						pb.SetHeight(pb.Height - nb.Height);
						base.OnPaint2(G);
					}
				}
				// Example: viewport height 100 and target height 300 give a threshold of -200;
				// offset -50 exceeds it, so next is shown, while -200 hides it.
				if(ob.Y > pb.Height - this.ScrollTarget.Height)
				{	
					mb.SetEnabled(true);
					mb.SetVisible(true);
					if(!this.ScrollButtonsVisible) 
					{
						pb.SetHeight(pb.Height - mb.Height);
						base.OnPaint2(G);
					}
				}
			}
			else
			{	
				// need to adjust fit size
				pb.SetWidth(this.GetVisibleBounds().Width);
				base.OnPaint2(G);
				if(ob.X != 0)
				{	
					nb.SetEnabled(true);
					nb.SetVisible(true);
					if(!this.ScrollButtonsVisible) 
					{
						pb.SetWidth(pb.Width - nb.Width);
						base.OnPaint2(G);
					}
				}
				if(ob.X > pb.Width - this.ScrollTarget.Width)
				{	
					mb.SetEnabled(true);
					mb.SetVisible(true);
					if(!this.ScrollButtonsVisible) 
					{
						pb.SetWidth(pb.Width - mb.Width);
						base.OnPaint2(G);
					}
				}
			}	
			// The restored offset is repainted, then Arrange(false) runs.
			pb.Offset = ob;
			
			// and redraw
			pb.OnPaint2(G);
			this.Arrange(false);
		}

		
		
		private void B_Click(object sender, EventArgs e)
		{
			Point ob = this.ScrollPosition;
			// Prev adds ScrollStep and next subtracts it; with step 5 and a vertical offset of
			// (0,-20), prev gives (0,-15) and next gives (0,-25).
			int dir = (sender == this.PrevButton)? this.ScrollStep : -this.ScrollStep;
			
			if(this.Orientation == Orientation.Vertical)
			{	// vertical stack panel
				ob.Offset(0, dir);
			}
			else
			{	// horizontal stack panel
				ob.Offset(dir, 0);
			}			
			// Assigning through the property also requests layout.
			this.ScrollPosition = ob;
		}

		#region "Properties"

		public Point ScrollPosition
		{
			get
			{
				return this.Viewport.Offset;
			}
			set
			{
				this.Viewport.Offset = value;
				this.RequestLayout();
            }
		}

		public int ScrollStep
		{
			get
			{
				return m_scrollSpeed;
			}
			set
			{
				m_scrollSpeed= value;
			}
		}

		/// <summary>
		/// Read from the prev button only but written to both, so the two buttons stay equal.
		/// </summary>
		public int ButtonLeft
		{
			get
			{
				return this.PrevButton.InitialDelay;
			}
			set
			{
				this.PrevButton.InitialDelay = value;
				this.NextButton.InitialDelay = value;
			}
		}

		public int ButtonTop
		{
			get
			{
				return this.PrevButton.PressDelay;
			}
			set
			{
				this.PrevButton.PressDelay = value;
				this.NextButton.PressDelay = value;
			}
		}

		public int ButtonRight
		{ 
			get
			{
				return this.PrevButton.RepeatInterval;
			}
			set
			{
				this.PrevButton.RepeatInterval = value;
				this.NextButton.RepeatInterval = value;
			}
		}

		public bool ScrollButtonsVisible
		{	// add to signal that scroll pads are 'always' visible
			get
			{
				return m_scrollPad;
			}
			set
			{
				// Only an actual change triggers a new layout.
				if(value != m_scrollPad)
				{
					m_scrollPad = value;
					this.RequestLayout();
				}
			}
		}		

		#endregion
		#region "internal child references"
		public AutoRepeatItem PrevButton
		{
			get
			{
				return this.Children[0] as AutoRepeatItem;
			}
		}

		public AutoRepeatItem NextButton
		{
			get
			{
				return this.Children[2] as AutoRepeatItem;
			}
		}

		public ScrollContent Viewport
		{
			get
			{
				return this.Children[1] as ScrollContent;
			}
		}

		/// <summary>
		/// OnPaint2 compares this element's size with the viewport's.
		/// </summary>
		public Element ScrollTarget
		{	//panel is content to manage..
			get
			{
				return this.Viewport.Content;
			}
			set
			{
				this.Viewport.Content = value;
			}
		}

		/// <summary>
		/// Measured along the stacking axis, height when vertical and width otherwise; the setter
		/// sizes both buttons.
		/// </summary>
		public int ButtonSize
		{
			get
			{				
				Element p = this.PrevButton;

				return (this.Orientation== Orientation.Vertical)? p.Height : p.Width;
			}
			set
			{
				Element p = this.PrevButton;
				
				if(this.Orientation== Orientation.Vertical)
				{
					int bh = value;
					this.NextButton.SetHeight(bh);
					p.SetHeight(bh);
				}
				else
				{
					int bh = value;
					this.NextButton.SetWidth(bh);
					p.SetWidth(bh);
				}
			}
		}
		#endregion
	}
	#endregion
	#region TabControl
	/// <summary>
	/// Child 0 is the tab strip docked at the top; child 1 is the content panel.
	/// </summary>
	internal class TabArea : DockLayout
	{
		public TabArea(TextStyle style)
			: base(style)
		{
			// tab headers are docked at the top
			HorizontalStackLayout tabArea = new HorizontalStackLayout();
			this.AddElement(tabArea, DockStyle.Top);

			// setup children
			HorizontalStackLayout tabContent = new HorizontalStackLayout();         
            // Added after the strip so that TabStrip and ContentPanel indices hold.
            this.Children.Add(tabContent);			
		}

		public TabArea() : this(null)
		{	// make it easy..
			
		}

		#region "internal references"
		public HorizontalStackLayout TabStrip
		{	// all our owned tabareas children are of type TabItem (Headers)
			get
			{
				return this.Children[0] as HorizontalStackLayout;
			}
		}

		public HorizontalStackLayout ContentPanel
		{	// all content is stored here -> make it easier to bind and loop through..
			get
			{
				return this.Children[1] as HorizontalStackLayout;
			}
		}

		#endregion

		/// <summary>
		/// Returns the first checked TabItem in strip order, or null; other element types are
		/// skipped.
		/// </summary>
		public TabItem SelectedTab
		{	// useful for manage tab from external objects
			get
			{
				foreach(Element c in this.TabStrip.Children)
				{
					TabItem item = c as TabItem;
					if(item != null)
					{
						if(item.Checked)
						{
							return item;
						}
					}
				}
				return null;
			}
			set
			{
				// A null value is ignored; a tab outside the strip throws ArgumentException before
				// being checked.
				if(value != null)
				{
					if(!this.TabStrip.Children.Contains(value))
						throw new ArgumentException("Element is not a member of the TabArea.Children collection");
					// set control behaviour
					value.Checked = true;					 
				}
			}
		}

		public ElementCollection Tabs
		{	// same as Children.. easier to understand and use
			get
			{
				return this.TabStrip.Children;
			}
		}

		/// <summary>
		/// Tabs is the same collection as TabStrip.Children; the content panel is left as is.
		/// </summary>
		public void ClearTabs()
		{
			this.TabStrip.Children.Clear();
			this.Tabs.Clear();
		}

		/// <summary>
		/// Returns the first tab whose content container.Contains reports, or null.
		/// </summary>
		public TabItem FindTabByContent(Element container)
		{	
			foreach(Element c in this.TabStrip.Children)
			{
				TabItem item = c as TabItem;
				if(item != null)
				{
					if(container.Contains(item.Content))
					{
						return item;
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Adds each tab's non-null content to the panel once, then enables only the selected tab's
		/// content; with no selection, all content is disabled. Content is never removed here.
		/// </summary>
		internal void SyncContentPanel()
		{
			ElementCollection content = this.ContentPanel.Children;

			TabItem item;
			foreach(Element c in this.TabStrip.Children)
			{
				item = c as TabItem;
				if(item != null)
				{
					if(item.Content != null && !content.Contains(item.Content))
					{
						content.Add(item.Content);
					}
				}
			}

			TabItem tb = this.SelectedTab;
			foreach(Element c in content)
			{	
				c.SetEnabled(tb != null && c == tb.Content);
			}
		}
		
		protected virtual void OnLayoutChanged()
		{
		
		}
	}


	#endregion
	#region Tabs
	/// <summary>
	/// A radio-style header holding one bound content element.
	/// </summary>
	internal class TabItem : RadioButtonItem
	{
		private Element m_content;


		public TabItem(TextStyle style, string text)
			: base(style, new object[] { text })
		{
		}

		public TabItem(string text)
			: this(null, text)
		{			
		}

		public TabItem() : this(null, null)
		{			
		}

		public Element Content
		{	// content we are bound to..
			get
			{
				return this.m_content;
			}
			set
			{	
				this.m_content = value;
				// and update all
                UpdateVisualContent();
            }
		}

		/// <summary>
		/// Only a checked tab with a TabArea ancestor triggers a sync; otherwise nothing happens.
		/// </summary>
		private void UpdateVisualContent()
		{
            if (this.Checked)
            {
                TabArea TH = this.FindAncestor(typeof(TabArea)) as TabArea;
                if (TH != null)
                {
                    TH.SyncContentPanel();
                }
            }
        }
		

		protected override void OnCheckedChanged()
		{
			base.OnCheckedChanged();

            UpdateVisualContent();
		}
	
		/// <summary>
		/// The content is cloned too and set through the property, so a checked clone inside a
		/// TabArea syncs at once.
		/// </summary>
		public override Element Clone()
		{
			TabItem box = (TabItem)base.Clone();

            Element cloneTarget = (this.Content != null) ? this.Content.Clone() : null;
			box.Content = cloneTarget;
			return box;
		}
	}

	#endregion
}
