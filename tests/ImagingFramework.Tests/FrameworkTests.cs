/*
 * Tests an element-based layout and painting framework built on Windows Forms. Most tests build a
 * small Element tree, set the root's size, and call OnPaint2 on a shared offscreen Graphics to run
 * layout, then assert the resulting bounds. Others host a tree in an XView on a shown form to
 * check painting, click routing and the fade overlay's region. Further tests cover resource
 * images, tabs, progress-bar clamping, text-style inheritance, HTML parsing into elements, paged
 * printing and the child collection. The assembly attribute makes the test classes run one at a
 * time.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.Linq;
using System.Windows.Forms;
using Imaging.Framework;
using Imaging.Framework.Html;
using Xunit;

// Windows Forms under Mono is not safe across threads: the test classes run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ImagingFramework.Tests
{
    public class FrameworkTests
    {
        /// <summary>
        /// A tiny bitmap used only as the Graphics passed to OnPaint2. Its 10x10 size does not
        /// limit the layout, which the tests check on elements much larger than that.
        /// </summary>
        private static readonly Graphics G = Graphics.FromImage(new Bitmap(10, 10));

        private static Element Box(int width, int height)
        {
            Element e = new Element();
            e.SetSize(new Size(width, height));
            return e;
        }

        /// <summary>
        /// Adds the children, sets the panel's size and paints once so the panel arranges them. A
        /// size of -1 is used where the panel should size itself to its content; for example a row
        /// given -1, -1 ends up 55x15.
        /// </summary>
        private static T Layout<T>(T panel, int width, int height, params Element[] children) where T : Element
        {
            foreach (Element child in children)
                panel.Children.Add(child);
            panel.SetSize(new Size(width, height));
            panel.OnPaint2(G);
            return panel;
        }

        [Fact]
        public void ResourceLoader_FindsTheImagesOfAnAssembly()
        {
            var assembly = typeof(FrameworkTests).Assembly;
            IDictionary images = ResourceLoader.GetImages(assembly);

            // Keys are full manifest resource names. GetImage matches the file name regardless of
            // case, and an unknown name gives null.
            Assert.Equal(new[] { "ImagingFramework.Tests.Resources.blank.png" }, images.Keys.Cast<string>());
            Assert.Equal(new Size(2, 2), ResourceLoader.GetImage(assembly, "BLANK.png").Size);
            Assert.NotNull(ResourceLoader.GetStream(assembly, "blank.png"));
            Assert.Null(ResourceLoader.GetImage(assembly, "other.png"));
        }

        private class ClickView : XView
        {
            /// <summary>
            /// Moves the real cursor to the point as well as passing it in the event arguments. It
            /// then raises down, up and click in the order a real click produces them.
            /// </summary>
            public void ClickAt(Point p)
            {
                Cursor.Position = PointToScreen(p);
                var e = new MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0);
                OnMouseDown(e);
                OnMouseUp(e);
                OnClick(e);
            }
        }

        [Fact]
        public void XView_LaysOutPaintsAndRoutesAClickToTheElementUnderIt()
        {
            var style = new TextStyle { FillColor = Color.Red, HorizontalAlignment = SpacingMode.Distribute };
            var first = new SplitButton(style, "First");
            var second = new SplitButton(style, "Second");
            var clicked = new List<SplitButton>();
            first.Click += (s, e) => clicked.Add(first);
            second.Click += (s, e) => clicked.Add(second);
            var root = new VerticalStackLayout(new TextStyle { HorizontalAlignment = SpacingMode.Distribute });
            root.Children.Add(first);
            root.Children.Add(second);

            using (var form = new Form { ClientSize = new Size(200, 120), StartPosition = FormStartPosition.Manual, Location = new Point(10, 10) })
            {
                // Distribute alignment stretches each button to the view's full width of 200.
                var view = new ClickView { Dock = DockStyle.Fill, AutoSizeElement = Imaging.Framework.AutoSizeMode.Width2 };
                form.Controls.Add(view);
                view.Element = root;
                form.Show();
                var bitmap = new Bitmap(200, 120);
                // Drawing into a bitmap makes the view lay out and paint, so bounds and pixels can
                // be checked afterwards.
                view.DrawToBitmap(bitmap, new Rectangle(0, 0, 200, 120));

                Assert.Equal(new Rectangle(0, 0, 200, first.Height), first.Bounds);
                Assert.Equal(first.Height, second.Y);
                Assert.True(first.Height > 0);
                // The pixel at the right edge just inside the second button is red, showing
                // FillColor spans the stretched width.
                Assert.Equal(Color.Red.ToArgb(), bitmap.GetPixel(199, second.Y + 1).ToArgb());

                // A click in the middle of the second button reaches only its handler. A click at
                // (5, 2) lands inside the first button, which starts at the top.
                view.ClickAt(new Point(100, second.Y + second.Height / 2));
                Assert.Equal(new[] { second }, clicked);
                view.ClickAt(new Point(5, 2));
                Assert.Equal(new[] { second, first }, clicked);
            }
        }

        [Fact]
        public void FadeOverlay_KeepsTheRegionOfAnElementAwayFromTheScreenOrigin()
        {
            var item = new PanelElement(new TextStyle { HoverStyle = new TextStyle() });
            Element inner = Box(10, 10);
            item.Children.Add(inner);
            var root = new PanelElement();
            root.Children.Add(item);

            // The form is placed away from the screen origin, so screen and client coordinates
            // differ.
            using (var form = new Form { ClientSize = new Size(200, 120), StartPosition = FormStartPosition.Manual, Location = new Point(300, 200) })
            {
                var view = new XView { Dock = DockStyle.Fill };
                form.Controls.Add(view);
                view.Element = root;
                // a hosted control adds a closed figure, which Mono needs to intersect the region
                view.Controls.Add(new Control { Tag = inner });
                form.Show();
                root.SetSize(new Size(200, 120));
                item.SetSize(new Size(60, 20));
                item.SetLocation(new Point(50, 40));
                view.DrawToBitmap(new Bitmap(200, 120), new Rectangle(0, 0, 200, 120));

                // UpdateFade shows one owned form over the item. Its bounds are the item's
                // rectangle (50, 40, 60x20) in screen coordinates. The point (30, 10) lies inside
                // the item in the overlay's own coordinates and must be inside its region.
                new FadeOverlayManager(view).UpdateFade(item);
                using (Form overlay = form.OwnedForms.Single())
                {
                    Assert.Equal(view.RectangleToScreen(new Rectangle(50, 40, 60, 20)), overlay.Bounds);
                    Assert.True(overlay.Region.IsVisible(30, 10));
                }
            }
        }

        [Fact]
        public void StackLayout_PlacesChildrenInOrderWithTheGapAndAlignsThem()
        {
            // The FixedSize width of 5 acts as the gap. The second box starts at 20 + 5 = 25, the
            // row is 20 + 5 + 30 = 55 wide, and its height is the taller box, 15.
            var row = Layout(new HorizontalStackLayout(new TextStyle { FixedSize = new Size(5, 0) }), -1, -1, Box(20, 10), Box(30, 15));
            Assert.Equal(new[] { 0, 25 }, row.Children.Cast<Element>().Select(e => e.X));
            Assert.Equal(new Size(55, 15), row.Size);

            // Trailing alignment puts each box against the right edge (100 - 20 = 80 and 100 - 30
            // = 70), stacked at y 0 and 10.
            var column = Layout(new VerticalStackLayout(new TextStyle { HorizontalAlignment = SpacingMode.Trailing }), 100, 50, Box(20, 10), Box(30, 15));
            Assert.Equal(new[] { new Point(80, 0), new Point(70, 10) }, column.Children.Cast<Element>().Select(e => e.Location));

            var stretched = Layout(new VerticalStackLayout(new TextStyle { HorizontalAlignment = SpacingMode.Distribute }), 100, 50, Box(20, 10));
            Assert.Equal(100, stretched.Children[0].Width);

            // Right to left, the first box sits at 100 - 20 = 80 and the next at 80 - 30 = 50.
            var rtl = new HorizontalStackLayout();
            rtl.SetRightToLeft(true);
            Layout(rtl, 100, 20, Box(20, 10), Box(30, 10));
            Assert.Equal(new[] { 80, 50 }, rtl.Children.Cast<Element>().Select(e => e.X));
        }

        [Fact]
        public void TabArea_SyncsAndClonesATabWithoutContent()
        {
            var tabs = new TabArea();
            var empty = new TabItem("empty");
            var withContent = new TabItem("full") { Content = Box(10, 10) };
            tabs.Tabs.Add(empty);
            tabs.Tabs.Add(withContent);
            tabs.SelectedTab = withContent;
            // The selected tab's content becomes the only child of ContentPanel and is enabled.
            // Cloning a tab that has no content keeps Content null.
            tabs.SyncContentPanel();

            Assert.Equal(new[] { withContent.Content }, tabs.ContentPanel.Children.Cast<Element>());
            Assert.True(withContent.Content.IsEnabled);
            Assert.Null(((TabItem)empty.Clone()).Content);
        }

        [Fact]
        public void ProgressBarItem_KeepsTheValueInsideAMovedRange()
        {
            // Lowering Maximum below the value clamps 80 to 50. Raising Minimum to 40 pushes the
            // value of 30 up to 40.
            var bar = new ProgressBarItem { Value = 80 };
            bar.Maximum = 50;
            Assert.Equal(50, bar.Value);
            bar.Minimum = 20;
            bar.Value = 30;
            bar.Minimum = 40;
            Assert.Equal(40, bar.Value);
        }

        [Fact]
        public void DockLayout_DocksEdgesInOrderAndFillsTheRest()
        {
            var dock = new DockLayout();
            Element top = Box(10, 20), left = Box(30, 10), right = Box(25, 10), fill = Box(1, 1);
            foreach (Element e in new[] { top, left, right, fill })
                dock.Children.Add(e);
            dock.SetElementDock(top, DockStyle.Top);
            dock.SetElementDock(left, DockStyle.Left);
            dock.SetElementDock(right, DockStyle.Right);
            // Edges are docked in the order the children were added. Top takes the full width and
            // its height of 20. Left and right take their widths from the remaining 60-high band,
            // at 0 and 100 - 25 = 75. The fill element gets the rest, 30 to 75, which is 45 wide.
            Layout(dock, 100, 80);

            Assert.Equal(new Rectangle(0, 0, 100, 20), top.Bounds);
            Assert.Equal(new Rectangle(0, 20, 30, 60), left.Bounds);
            Assert.Equal(new Rectangle(75, 20, 25, 60), right.Bounds);
            Assert.Equal(new Rectangle(30, 20, 45, 60), fill.Bounds);
            // Setting dock on an element that is not a child throws ArgumentException.
            Assert.Throws<ArgumentException>(() => new DockLayout().SetElementDock(Box(1, 1), DockStyle.Top));

            // Right to left swaps the sides: left moves to 100 - 30 = 70 and right to 0.
            dock.SetRightToLeft(true);
            dock.OnPaint2(G);
            Assert.Equal(70, left.X);
            Assert.Equal(0, right.X);
        }

        [Fact]
        public void FlowPanel_WrapsTilesAtThePaddedEdge()
        {
            // With padding 5 the usable width is 90, so three 30-wide tiles fit from x 5 to 95.
            // The fourth wraps to y = 5 + 12, the tallest tile in the first line.
            var flow = Layout(new FlowPanel(new TextStyle { Padding = new Thickness(5) }, true), 100, 100, Box(30, 10), Box(30, 10), Box(30, 12), Box(30, 10));
            Assert.Equal(new[] { new Point(5, 5), new Point(35, 5), new Point(65, 5), new Point(5, 17) },
                flow.Children.Cast<Element>().Select(e => e.Location));

            // A vertical flow wraps in columns instead. Two 20-high tiles fill the 40-high inner
            // area, and the third starts a new column at x = 5 + 12, the widest tile so far.
            var column = Layout(new FlowPanel(new TextStyle { Padding = new Thickness(5) }, false), 100, 50, Box(10, 20), Box(12, 20), Box(10, 20));
            Assert.Equal(new[] { new Point(5, 5), new Point(5, 25), new Point(17, 5) },
                column.Children.Cast<Element>().Select(e => e.Location));
        }

        [Fact]
        public void WrappingLayout_BreaksRunsIntoLinesAtTheWidth()
        {
            // The text is split into one run per word, each keeping its trailing space except the
            // last. At width 1000 all runs share one line.
            var text = new WrappingLayout(new TextStyle { Font = new Font(FontFamily.GenericMonospace, 10) }, "alpha beta gamma delta");
            var runs = Layout(text, 1000, -1).Children.Cast<Element>().ToList();
            Assert.Equal(new[] { "alpha ", "beta ", "gamma ", "delta" }, runs.Select(r => ((TextElement)r).GetText()));
            Assert.Single(runs.Select(r => r.Y).Distinct());

            // The width fits only the first two runs plus a small margin, so the third run wraps
            // to x 0 on a lower line. The layout's height still covers the last run.
            int lineWidth = runs[0].Width + runs[1].Width + 2;
            Layout(text, lineWidth, -1);
            Assert.Equal(runs[0].Y, runs[1].Y);
            Assert.True(runs[2].Y > runs[1].Y);
            Assert.Equal(0, runs[2].X);
            Assert.True(text.Height >= runs[3].Bounds.Bottom);
        }

        [Fact]
        public void TextStyle_IsInheritedFromTheNearestStyledAncestorAndMapsAlignment()
        {
            var font = new Font(FontFamily.GenericSansSerif, 20);
            var parent = new StackLayout(new TextStyle { Font = font, ForegroundBrush = Brushes.Blue });
            var child = new TextElement("x");
            var styled = new TextElement(new TextStyle { ForegroundBrush = Brushes.Green }, "y");
            parent.Children.Add(child);
            parent.Children.Add(styled);

            // An element without a style takes its font and brush from the nearest styled
            // ancestor. A styled child overrides only what it sets, here the brush. An element
            // with no styled ancestor falls back to RootStyle.
            Assert.Same(font, TextStyle.ResolveFont(child));
            Assert.Same(font, TextStyle.ResolveFont(styled));
            Assert.Same(Brushes.Blue, TextStyle.ResolveForegroundBrush(child));
            Assert.Same(Brushes.Green, TextStyle.ResolveForegroundBrush(styled));
            Assert.Same(TextStyle.RootStyle.Font, TextStyle.ResolveFont(new TextElement("z")));
            // A hidden element is drawn with the gray-text brush. When its style has a
            // DisabledStyle, that style becomes its Container.
            styled.SetVisible(false);
            Assert.Same(SystemBrushes.GrayText, TextStyle.ResolveForegroundBrush(styled));
            var states = new TextStyle { DisabledStyle = new TextStyle(), SelectedStyle = new TextStyle() };
            var hidden = new TextElement(states, "h");
            hidden.SetVisible(false);
            Assert.Same(states.DisabledStyle, hidden.Container);

            Assert.True(TextStyle.ResolveFontHeight(child) > TextStyle.ResolveFontHeight(new TextElement("z")));
            // the root style is locked: a change is refused (the setter keeps the value before it refuses, so set it back the same way)
            var rootFont = TextStyle.RootStyle.Font;
            Assert.Throws<Exception>(() => TextStyle.RootStyle.Font = font);
            Assert.Throws<Exception>(() => TextStyle.RootStyle.Font = rootFont);
            // a copy of the locked root style can still be changed
            var copy = new TextStyle();
            copy.CopyFrom(TextStyle.RootStyle);
            copy.Font = font;
            Assert.Same(font, copy.Font);

            var alignedLeft = Layout(new StackLayout(new TextStyle { Font = font }), 300, 40, new TextElement("x"));
            // Far alignment puts the text's right edge at the panel's right edge, 300.
            var alignedRight = Layout(new StackLayout(new TextStyle { Font = font, HorizontalAlignment = SpacingMode.Far }), 300, 40, new TextElement("x"));
            Assert.Equal(0, alignedLeft.Children[0].X);
            Assert.Equal(300, alignedRight.Children[0].Bounds.Right);
        }

        [Fact]
        public void HtmlLabel_ReadsParagraphListAndLinkIntoElements()
        {
            using (var label = new HtmlLabel { Size = new Size(400, 300) })
            {
                var links = new List<string>();
                label.AddLinkClickHandler((s, e) => links.Add(e.GetHref()));
                // Parsing gives one block element per paragraph or list. Inline text is split at
                // tag boundaries, with the space between tags as its own run. <b> makes the run's
                // font bold, and <a> makes it underlined.
                label.SetText("<p>Hello <b>bold</b> world</p><ul><li>one</li><li>two</li></ul><p><a href=\"x.htm\">go</a></p>");
                var body = (BodyElement)label.GetDocument();
                // The body's height equals the height that MeasureContentWidth reports for a width
                // of 400.
                Assert.Equal(label.MeasureContentWidth(400).Height, body.Height);

                Assert.Equal(new[] { typeof(Paragraph), typeof(ListBlock), typeof(Paragraph) }, body.Children.Cast<Element>().Select(e => e.GetType()));
                var paragraph = body.Children[0];
                var texts = paragraph.Children.OfType<TextElement>().Select(t => t.GetText()).ToList();
                Assert.Equal(new[] { "Hello ", "bold", " ", "world" }, texts);
                var bold = paragraph.Children.OfType<TextElement>().Single(t => t.GetText() == "bold");
                Assert.True(TextStyle.ResolveFont(bold).Bold);
                Assert.False(TextStyle.ResolveFont(paragraph.Children[0]).Bold);

                var items = body.Children[1].Children.OfType<ListItem>().ToList();
                Assert.Equal(2, items.Count);
                // List items stack downward, and the second paragraph starts below the list.
                Assert.True(items[1].GetBoundsIn(body).Y > items[0].GetBoundsIn(body).Y);
                Assert.True(body.Children[2].Y > body.Children[1].Bounds.Bottom - 1);

                var link = body.Children[2].Children.OfType<TextElement>().Single();
                Assert.Equal("go", link.GetText());
                Assert.True(TextStyle.ResolveFont(link).Underline);
                Rectangle r = link.GetBoundsIn(null);
                // OnMouseDown is protected, so it is invoked by reflection with a point just
                // inside the link. The registered handler then receives the link's href.
                label.GetType().GetMethod("OnMouseDown", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                    .Invoke(label, new object[] { new MouseEventArgs(MouseButtons.Left, 1, r.X + 2, r.Y + 2, 0) });
                Assert.Equal(new[] { "x.htm" }, links);
            }
        }

        /// <summary>
        /// Drives the print events without a printer. It raises BeginPrint, then PrintPage on a
        /// bitmap-backed Graphics until HasMorePages is false, capped at 100 pages, then EndPrint.
        /// </summary>
        private class PageDocument : PagedPrintDocument
        {
            public PageDocument(Element content) : base(content) { }

            public int CountPages(Rectangle margins)
            {
                OnBeginPrint(new PrintEventArgs());
                int pages = 0;
                using (var bitmap = new Bitmap(margins.Right, margins.Bottom))
                using (var g = Graphics.FromImage(bitmap))
                {
                    PrintPageEventArgs e;
                    do
                    {
                        // The same rectangle serves as both the margin and the page bounds, so its
                        // height is the printable height of each page.
                        e = new PrintPageEventArgs(g, margins, margins, new PageSettings());
                        OnPrintPage(e);
                        pages++;
                    } while (e.HasMorePages && pages < 100);
                }
                OnEndPrint(new PrintEventArgs());
                return pages;
            }
        }

        [Fact]
        public void PagedPrintDocument_SplitsContentIntoPagesBetweenElements()
        {
            var column = Layout(new VerticalStackLayout(), 100, -1, Enumerable.Range(0, 10).Select(i => Box(100, 30)).ToArray());
            Assert.Equal(300, column.Height);
            // 100-pixel pages break before the element the page edge would cut: 90 + 90 + 90 + 30.
            Assert.Equal(4, new PageDocument(column).CountPages(new Rectangle(0, 0, 100, 100)));
            // At 120 pixels each page holds exactly four 30-pixel boxes, giving 120 + 120 + 60
            // over three pages.
            Assert.Equal(3, new PageDocument(column).CountPages(new Rectangle(0, 0, 100, 120)));
        }

        [Fact]
        public void ElementCollection_KeepsParentsAndOrder()
        {
            var panel = new StackLayout();
            Element a = Box(1, 1), b = Box(1, 1), c = Box(1, 1);
            panel.Children.Add(a);
            panel.Children.Add(c);
            // Insert places b between a and c and sets its Parent. An element that already has a
            // parent cannot be added to another collection.
            panel.Children.Insert(1, b);

            Assert.Equal(new[] { a, b, c }, panel.Children.Cast<Element>());
            Assert.Same(panel, b.Parent);
            Assert.Equal(2, panel.Children.IndexOf(c));
            Assert.Throws<ArgumentException>(() => new StackLayout().Children.Add(a));

            panel.Arrange(false);
            // Removing a child clears its Parent and leaves the panel still arranged, and b can
            // then join another panel.
            panel.Children.Remove(b);
            Assert.True(panel.IsArranged);
            Assert.Null(b.Parent);
            Assert.Equal(new[] { a, c }, panel.Children.Cast<Element>());
            new StackLayout().Children.Add(b);

            // This call changes only c, which is now at index 1, moving it to (3, 4), while a
            // stays at the origin.
            panel.Children.Move(3, 4, 1, 1);
            Assert.Equal(new Point(3, 4), c.Location);
            Assert.Equal(Point.Empty, a.Location);

            // A clone copies the children as new elements whose Parent is the clone.
            Element clone = panel.Clone();
            Assert.Equal(2, clone.Children.Count);
            Assert.Same(clone, clone.Children[0].Parent);
            Assert.NotSame(a, clone.Children[0]);

            // Clear detaches every child, setting its Parent to null.
            panel.Children.Clear();
            Assert.Null(a.Parent);
            Assert.Equal(0, panel.Children.Count);
        }
    }
}
