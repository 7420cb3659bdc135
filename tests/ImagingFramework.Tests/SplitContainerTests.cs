using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using C1.Win.C1SplitContainer;
using Imaging.Framework;
using Xunit;

namespace ImagingFramework.Tests
{
    public class SplitContainerTests
    {
        // The split of FinalReports.Designer.vb (spltT), in the designer's order: panel1 docked
        // Right with a ratio, panel3 docked Left filling the rest, and panel1's tree grid anchored
        // on all sides.
        private static C1SplitContainer FinalReportsSplit(bool rtl, out C1SplitterPanel panel1, out C1SplitterPanel panel3, out Control grid)
        {
            C1SplitContainer split = new C1SplitContainer();
            panel1 = new C1SplitterPanel();
            panel3 = new C1SplitterPanel();
            grid = new Control();
            ((ISupportInitialize)split).BeginInit();
            split.SuspendLayout();
            panel1.SuspendLayout();
            split.BorderWidth = 1;
            split.HeaderHeight = 0;
            split.Name = "spltT";
            split.Panels.Add(panel1);
            split.Panels.Add(panel3);
            split.RightToLeft = rtl ? RightToLeft.Yes : RightToLeft.No;
            split.Size = new Size(1032, 708);
            panel1.Controls.Add(grid);
            panel1.Dock = PanelDockStyle.Right;
            panel1.Name = "C1SplitterPanel1";
            panel1.Size = new Size(547, 706);
            panel1.SizeRatio = 53.353;
            panel1.Text = "Panel 1";
            panel1.Width = 547;
            panel3.Dock = PanelDockStyle.Left;
            panel3.Name = "C1SplitterPanel3";
            panel3.Size = new Size(479, 706);
            panel3.Text = "Panel 3";
            panel3.Width = 200;
            grid.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            grid.Location = new Point(2, 40);
            grid.Size = new Size(542, 585);
            ((ISupportInitialize)split).EndInit();
            split.ResumeLayout(false);
            panel1.ResumeLayout(false);
            return split;
        }

        private static T Find<T>(Element e) where T : Element
        {
            if (e is T)
                return (T)e;
            return e.Children == null ? null : e.Children.Cast<Element>().Select(Find<T>).FirstOrDefault(x => x != null);
        }

        [Theory]
        [InlineData(false, 484, 1)]
        [InlineData(true, 1, 552)]
        public void DesignerSetup_PlacesPanelsAndTheirControls(bool rtl, int panel1X, int panel3X)
        {
            C1SplitterPanel panel1, panel3;
            Control grid;
            using (C1SplitContainer split = FinalReportsSplit(rtl, out panel1, out panel3, out grid))
            {
                // Inside the 1-pixel border: panel1 takes 53.353% of 1030 - 4 (the splitter),
                // docked right (left under right-to-left); panel3 fills the rest.
                Assert.Equal(new Rectangle(panel1X, 1, 547, 706), panel1.Bounds);
                Assert.Equal(new Rectangle(panel3X, 1, 479, 706), panel3.Bounds);
                Assert.Same(panel1, grid.Parent);
                Assert.Equal(new Rectangle(2, 40, 542, 585), grid.Bounds);

                // Wider by 200: the ratio gives 654 of 1226, and the grid grows with its panel.
                split.Width += 200;
                Assert.Equal(654, panel1.Width);
                Assert.Equal(rtl ? 1 : 1231 - 654, panel1.Left);
                Assert.Equal(1230 - 654 - 4, panel3.Width);
                Assert.Equal(new Rectangle(2, 40, 649, 585), grid.Bounds);
            }
        }

        [Fact]
        public void HeaderText_TooLongForItsPanel_IsCutWithAnEllipsis()
        {
            using (C1SplitContainer split = new C1SplitContainer())
            using (Bitmap bitmap = new Bitmap(300, 200))
            {
                C1SplitterPanel narrow = new C1SplitterPanel { Dock = PanelDockStyle.Left, Width = 80, Text = "A header text far too long for its panel" };
                C1SplitterPanel wide = new C1SplitterPanel { Text = "Short" };
                split.BorderWidth = 1;
                split.HeaderHeight = 21;
                split.Size = new Size(300, 200);
                split.Panels.Add(narrow);
                split.Panels.Add(wide);
                split.DrawToBitmap(bitmap, new Rectangle(Point.Empty, bitmap.Size));

                // The header takes the top 21 pixels of each panel; a cut text is offered whole as
                // the header's tooltip, a text that fits is not.
                Assert.Equal(new Rectangle(1, 22, 80, 177), narrow.Bounds);
                IToolTipProvider[] headers = { Find<PanelHeaderLayer>(narrow.PanelHost), Find<PanelHeaderLayer>(wide.PanelHost) };
                Assert.Equal("A header text far too long for its panel", headers[0].ToolTipText);
                Assert.Equal("", headers[1].ToolTipText);
            }
        }

        [Fact]
        public void DraggingTheSplitter_By50Pixels_MovesBothPanelsBy50()
        {
            C1SplitterPanel panel1, panel3;
            Control grid;
            using (Form form = new Form { ClientSize = new Size(1032, 708) })
            using (C1SplitContainer split = FinalReportsSplit(true, out panel1, out panel3, out grid))
            {
                form.Controls.Add(split);
                form.Show();
                int forms = Application.OpenForms.Count;
                // The splitter lies between x 548 and 552. XView hands the handle the mouse events
                // of the control (client coordinates); they are given to it directly here.
                Element handle = Find<VerticalSplitterHandle>(split.Element);
                Assert.Equal(new Rectangle(548, 1, 4, 706), split.GetClientBounds(handle));
                handle.OnMouseDown2(new MouseEventArgs(MouseButtons.Left, 1, 550, 300, 0));
                handle.OnMouseMove2(new MouseEventArgs(MouseButtons.Left, 0, 575, 300, 0));
                Assert.Equal(forms + 1, Application.OpenForms.Count);
                handle.OnMouseMove2(new MouseEventArgs(MouseButtons.Left, 0, 600, 300, 0));
                handle.OnMouseUp2(new MouseEventArgs(MouseButtons.Left, 1, 600, 300, 0));

                Assert.Equal(forms, Application.OpenForms.Count);
                Assert.Equal(new Rectangle(1, 1, 597, 706), panel1.Bounds);
                Assert.Equal(new Rectangle(602, 1, 429, 706), panel3.Bounds);
                Assert.Equal(new Rectangle(598, 1, 4, 706), split.GetClientBounds(handle));
            }
        }

        [Fact]
        public void SettingWidthAfterLayout_AsLoadSplitDimsDoes_MovesTheSplitter()
        {
            C1SplitterPanel panel1, panel3;
            Control grid;
            using (C1SplitContainer split = FinalReportsSplit(false, out panel1, out panel3, out grid))
            {
                // LoadSplitDims sets both sizes; the Height of a right-docked panel changes nothing.
                split.Panels[0].Width = 400;
                split.Panels[0].Height = 706;
                Assert.Equal(new Rectangle(631, 1, 400, 706), panel1.Bounds);
                Assert.Equal(new Rectangle(1, 1, 626, 706), panel3.Bounds);
                Assert.Equal(400, split.Panels[0].Width);

                // The restored size keeps its share when the form is resized: 400 of 1026.
                split.Width += 200;
                Assert.Equal(478, panel1.Width);
            }
        }

        // The README's example under a user's mouse: the pointer moves over the left panel, the splitter and the right
        // panel, and the window system's mouse messages reach the container (hover asks user32 for the foreground
        // window, through the stand-in built with this library).
        [Fact]
        public void MovingTheMouseOverThePanelsAndSplitter_HoversTheSplitter()
        {
            var errors = new List<Exception>();
            ThreadExceptionEventHandler onError = (s, e) => errors.Add(e.Exception);
            Application.ThreadException += onError;
            try
            {
                using (Form form = new Form { ClientSize = new Size(400, 300), StartPosition = FormStartPosition.Manual, Location = new Point(10, 10) })
                {
                    var split = new C1SplitContainer { Dock = DockStyle.Fill, HeaderHeight = 0, BorderWidth = 1 };
                    var right = new C1SplitterPanel { Dock = PanelDockStyle.Right, SizeRatio = 40 };
                    var left = new C1SplitterPanel { Dock = PanelDockStyle.Left };
                    split.Panels.Add(right);
                    split.Panels.Add(left);
                    right.Controls.Add(new TreeView { Dock = DockStyle.Fill });
                    form.Controls.Add(split);
                    form.Show();
                    Element handle = Find<VerticalSplitterHandle>(split.Element);
                    Rectangle bar = split.GetClientBounds(handle);
                    foreach (Point p in new[] { new Point(bar.X - 50, 150), new Point(bar.X + 1, 150), new Point(bar.Right + 50, 150), new Point(bar.X + 2, 160) })
                    {
                        Cursor.Position = split.PointToScreen(p);
                        for (int i = 0; i < 20; i++)
                        {
                            Application.DoEvents();
                            Thread.Sleep(10);
                        }
                    }
                    Assert.Same(handle, split.HoveredElement);
                }
            }
            finally
            {
                Application.ThreadException -= onError;
            }
            Assert.Empty(errors);
        }
    }
}
