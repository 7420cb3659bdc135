using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Collections.Generic;
using System.Drawing.Printing;
using System.ComponentModel;

namespace Imaging.Framework
{
    /// <summary>
    /// Provides custom functionality for printing reports.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never), ToolboxItem(false)]
    internal class PagedPrintDocument : PrintDocument
    {
        /// <summary>
        /// _page is the element actually printed: a clone under Reflow, otherwise _content itself.
        /// _pageBounds holds one rectangle per printed page in _page coordinates, ordered row by
        /// row.
        /// </summary>
        private Element _content;
        private Element _page;
        private Element _header;
        private Element _footer;
        private PrintScaling _scaling;
        private int _pageNo;
        private List<Rectangle> _pageBounds;
        /// <summary>
        /// This small bitmap only supplies Graphics objects for measuring, layout and metafile
        /// reference.
        /// </summary>
        private Bitmap _bitmap = new Bitmap(10, 10);

        public PagedPrintDocument(Element content, Element header, Element footer)
        {
            _content = content;
            _header = header;
            _footer = footer;
            _scaling = PrintScaling.FitWidth;
        }

        public PagedPrintDocument(Element content) : this(content, null, null)
        {
        }

        /// <summary>
        /// Gets or sets element being printed.
        /// </summary>
        public Element Content
        {
            get { return _content; }
            set { _content = value; }
        }

        /// <summary>
        /// Gets or sets the element used as a header for each printed page.
        /// </summary>
        public Element Header
        {
            get { return _header; }
            set { _header = value; }
        }

        /// <summary>
        /// Gets or sets the element used as a footer for each printed page.
        /// </summary>
        public Element Footer
        {
            get { return _footer; }
            set { _footer = value; }
        }

        /// <summary>
        /// Gets or sets value that determines how to adjust the report to page.
        /// </summary>
        public PrintScaling Scaling
        {
            get { return _scaling; }
            set { _scaling = value; }
        }

        /// <summary>
        /// Implements custom handling of PrintDocument.BeginPrint event.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnBeginPrint(PrintEventArgs e)
        {
            // Resetting the counter makes the next OnPrintPage redo pagination, so the document
            // can be printed again. Null content cancels the job.
            _pageNo = 0;
            e.Cancel = (_content == null);
            base.OnBeginPrint(e);
        }

        /// <summary>
        /// Implements custom handling of PrintDocument.EndPrint event.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnEndPrint(PrintEventArgs e)
        {
            _pageBounds = null;
            _pageNo = 0;
            base.OnEndPrint(e);
        }

        /// <summary>
        /// Implements custom handling of PrintDocument.PrintPage event.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnPrintPage(PrintPageEventArgs e)
        {
            // Called first so PrintPage handlers can set Cancel before anything is drawn.
            base.OnPrintPage(e);

            if (_content == null || e.Cancel)
            {
                e.HasMorePages = false;
                return;
            }

            // process report our first time...
            if (_pageNo == 0)
            {
                // Pagination runs once per job, on the first page, because _pageNo is reset at the
                // begin and end of printing.
                this.ProcessPages(e);
            }

            // validate computed page bounds...
            if (_pageBounds == null || _pageNo < 0 || _pageNo >= _pageBounds.Count)
            {
                // An empty page list, where no enabled element touches any slice, ends the job
                // without printing.
                e.HasMorePages = false;
                return;
            }

            Rectangle rect = _pageBounds[_pageNo];
            using (Image image = GetBitmap(_page, rect))
            {
                // print image chunk
                if (image != null)
                {
                    this.PrintPageImage(e, image);
                }

                _pageNo++;
                // Printing also stops when rendering a slice yields no image.
                e.HasMorePages = (_pageNo < _pageBounds.Count && image != null);
            }
        }

        /// <summary>
        /// Helper that draws a (one-page)image onto printable area of a page using specified graphics objects.
        /// </summary>
        /// <param name="e"></param>
        /// <param name="image"></param>
        private void PrintPageImage(PrintPageEventArgs e, Image image)
        {
            // Header and footer are re-measured on every page, so the content area shrinks by
            // their current heights.
            Rectangle marginRect = GetPrintingBounds(e);

            // print optional header
            Rectangle headRect;
            if (_header != null)
            {
                headRect = e.MarginBounds;
                headRect.Height = _header.Height;
                Draw(e.Graphics, _header, headRect);
            }

            // print optional footer
            Rectangle footRect;
            if (_footer != null)
            {
                footRect = e.MarginBounds;
                // The footer is anchored to the bottom margin and the header to the top margin,
                // each with its measured height.
                footRect.Y = footRect.Bottom - _footer.Height;
                footRect.Height = _footer.Height;
                Draw(e.Graphics, _footer, footRect);
            }

            // NOTE: We will use Image in GDI+ Graphics object for printing, 
            // Image size is the same as printable area of printer EXCEPT
            // additional bounds required to print header or footer of page.

            // Stretch or shrink this area to suit the whole image...
            float ratio = Math.Min(((float)marginRect.Height / (float)image.Height), ((float)marginRect.Width / (float)image.Width));

            // do shrink only since pages are computed by it.
            if (ratio < 1)
            {
                // The errors in resizing cause clipping of the whole report. This ensures the maximum boundary.
                marginRect.Width = (int)Math.Ceiling(image.Width * ratio);
                // Rounded up so resizing never clips the image. For example, a 1000x1400 image in
                // an 800x1000 area gives ratio min(0.714, 0.8) = 0.714, which draws 715x1000.
                marginRect.Height = (int)Math.Ceiling(image.Height * ratio);
            }
            else
            {
                // Never enlarged. A slice smaller than the area prints at its own size from the
                // area's top-left corner.
                marginRect.Size = image.Size;
            }

            e.Graphics.DrawImage(image, marginRect);
        }

        /// <summary>
        /// Initializes and draws a content of one element on specifed Graphics object.
        /// </summary>
        /// <param name="graph"></param>
        /// <param name="view"></param>
        /// <param name="bounds"></param>
        private void Draw(Graphics graph, Element view, Rectangle bounds)
        {
            // Cloned so token replacement never alters the header or footer template that every
            // page reuses.
            view = view.Clone();
            // [page] is 1-based. [pages] counts only the non-empty slices kept in _pageBounds, not
            // rows times columns.
            Replace(view, "[page]", (_pageNo + 1));
            Replace(view, "[pages]", _pageBounds.Count);
            // Date and time are read per page, so they can differ across a long job.
            Replace(view, "[date]", DateTime.Today.ToShortDateString());
            Replace(view, "[time]", DateTime.Now.ToShortTimeString());
            Replace(view, "[document]", DocumentName);
            Image image = GetBitmap(view);
            try
            {
                graph.DrawImage(image, bounds);
            }
            finally
            {
                if (image != null) image.Dispose();
            }
        }

        /// <summary>
        /// Helper that replaces a macro (token) specified with a value (string representation only).
        /// </summary>
        /// <param name="item"></param>
        /// <param name="what"></param>
        /// <param name="with"></param>
        private void Replace(Element item, string what, object with)
        {
            TextElement text = item as TextElement;
            if (text != null)
            {
                // Only the first matching TextElement on a branch is changed. The children of a
                // TextElement are not searched. Arrange(true) remeasures it after the text length
                // changes.
                if (text.GetText().IndexOf(what) > -1)
                {
                    text.SetText(text.GetText().Replace(what, with.ToString()));
                    text.Arrange(true);
                    return;
                }
            }
            else if (item.HasChildren)
            {
                // inspect all child elements:
                foreach (Element clone in item.Children)
                {
                    Replace(clone, what, with);
                }
            }
        }

        /// <summary>
        /// Get printable area of printer (or ink-jet).
        /// </summary>
        /// <param name="e"></param>
        /// <returns></returns>
        private Rectangle GetPrintingBounds(PrintPageEventArgs e)
        {
            Rectangle printArea = e.MarginBounds;

            // additional bounds required to print header or footer of page.
            if (_header != null || _footer != null)
            {
                using (Graphics graph = this.Graphics)
                {
                    if (_header != null)
                    {
                        // The width is set before painting so the height reflects layout at the
                        // printable width. The header height is taken from the top and the footer
                        // height from the bottom.
                        _header.SetWidth(printArea.Width);
                        _header.OnPaint2(graph);
                        int height = _header.Height;
                        printArea.Y += height;
                        printArea.Height -= height;
                    }
                    if (_footer != null)
                    {
                        _footer.SetWidth(printArea.Width);
                        _footer.OnPaint2(graph);
                        int height = _footer.Height;
                        printArea.Height -= height;
                    }
                }
            }
            return printArea;
        }

        /// <summary>
        /// The core function that computes the report size, 
        /// prepares the content of printed pages and breaks the content to several pages if needed.
        /// </summary>
        /// <param name="e"></param>
        private void ProcessPages(PrintPageEventArgs e)
        {
            Rectangle marginRect = GetPrintingBounds(e);

            // clone report for processing so we can reuse the document...
            if (this.Scaling == PrintScaling.Reflow)
            {
                // Reflow lays a clone out at the printable width, leaving the original untouched.
                // The other modes paginate the content as it is.
                _page = _content.Clone();
                // apply computed width:
                _page.SetWidth(marginRect.Width);
            }
            else
            {
                _page = _content;
            }

            // update page view controls...
            if (_page.IsArranged)
            {
                // lay out the page before measuring...
                using (Graphics graph = this.Graphics)
                {
                    // Layout is redone before _page.Size is read, because that size drives
                    // pagination.
                    _page.RequestLayout();
                    _page.OnPaint2(graph);
                }
            }

            // make physical size as we like...
            Rectangle pageRect = new Rectangle(Point.Empty, _page.Size);

            switch (this.Scaling)
            {
                case PrintScaling.ActualSize:
                    // The whole content becomes a single slice in each direction.
                    marginRect = pageRect;
                    break;
                case PrintScaling.FitWidth:
                    if (pageRect.Width > marginRect.Width)
                    {
                        // Widens the slice in content units by the overflow ratio and grows its
                        // height by the same factor. PrintPageImage then shrinks each slice back.
                        // For example, 1600-wide content and an 800x1000 area give ratio 2, slices
                        // of 1600x2000, printed at 0.5.
                        float ratio = (float)pageRect.Width / (float)marginRect.Width;
                        marginRect.Width = (int)Math.Ceiling(marginRect.Width * ratio);
                        marginRect.Height = (int)Math.Ceiling(marginRect.Height * ratio);
                    }
                    break;
            }

            // compute bounds for report during the assumed height:
            List<int> heightBounds = new List<int>();
            heightBounds.Add(0);
            int layoutHeight = 0;
            // Each step is positive while the slice height is positive, so the loop ends. The last
            // bound may pass the content height.
            for (int pageNo = 0; layoutHeight < pageRect.Height; pageNo++)
            {
                int dHeight = GetHeightBound(_page, layoutHeight, marginRect.Height);
                layoutHeight += dHeight;
                heightBounds.Add(layoutHeight);
            }

            // compute bounds for report during the assumed width:
            List<int> widthBounds = new List<int>();
            widthBounds.Add(0);
            int layoutWidth = 0;
            for (int pageNo = 0; layoutWidth < pageRect.Width; pageNo++)
            {
                int dWidth = GetWidthBound(_page, layoutWidth, marginRect.Width);
                layoutWidth += dWidth;
                widthBounds.Add(layoutWidth);
            }

            // arrange bounds resulted during this page's contribution to actual page rows...
            _pageBounds = new List<Rectangle>();
            // Slices are emitted across, then down, which fixes the page order.
            for (int y = 0; y < heightBounds.Count - 1; y++)
            {
                for (int x = 0; x < widthBounds.Count - 1; x++)
                {
                    Rectangle imageRect = new Rectangle(
                        widthBounds[x],
                        heightBounds[y],
                        widthBounds[x + 1] - widthBounds[x],
                        heightBounds[y + 1] - heightBounds[y]);

                    // add page if non-empty:
                    if (HasBounds(imageRect, _page))
                    {
                        _pageBounds.Add(imageRect);
                    }
                }
            }
        }

        /// <summary>
        /// Helper that renders a portion of the specified element into a metafile.
        /// </summary>
        /// <param name="view"></param>
        /// <param name="bounds"></param>
        /// <returns></returns>
        private Image GetBitmap(Element view, Rectangle bounds)
        {
            using (Graphics graph = this.Graphics)
            {
                IntPtr hdc = graph.GetHdc();
                Rectangle mfRect = new Rectangle(Point.Empty, bounds.Size);
                // The metafile frame is the slice size in pixels, using the measuring bitmap's
                // device context as reference. The caller owns and disposes the returned image.
                Metafile mf = new Metafile(hdc, mfRect, MetafileFrameUnit.Pixel, EmfType.EmfPlusOnly);
                using (Graphics graph2 = Graphics.FromImage(mf))
                {
                    // Translate and clip so that only the slice's part of the full element is
                    // drawn, placed at the metafile origin.
                    graph2.TranslateTransform((float)-bounds.X, (float)-bounds.Y);
                    graph2.IntersectClip(bounds);
                    view.Paint(graph2, new Rectangle(Point.Empty, view.Size));
                }
                // The DC is released before the Graphics that supplied it is disposed.
                graph.ReleaseHdc(hdc);
                return mf;
            }
        }

        /// <summary>
        /// Helper that creates a one page bitmap from specified element.
        /// </summary>
        /// <param name="view"></param>
        /// <returns></returns>
        private Image GetBitmap(Element view)
        {
            return GetBitmap(view, new Rectangle(Point.Empty, view.Size));
        }

        /// <summary>
        /// Helper that obtains a graphics object for GDI+ drawing.
        /// </summary>
        /// <returns></returns>
        private Graphics Graphics
        {
            get { return Graphics.FromImage(_bitmap); }
        }

        /// <summary>
        /// Helper that computes optimal height of one page (horizontal breaking line).
        /// </summary>
        /// <param name="view"></param>
        /// <param name="offset"></param>
        /// <param name="height"></param>
        /// <returns></returns>
        private int GetHeightBound(Element view, int offset, int height)
        {
            // When leaves cross the proposed break, the break moves up to the top of the highest
            // one. This happens only if the new break stays in the lower half of the slice and
            // cuts fewer elements. For example, with offset 0, height 1000 and text spanning
            // 950..1020, the break moves to 950. Otherwise the full height is kept and elements
            // are split.
            List<Element> list = ElementsAtHeight(view, offset + height);
            if (list.Count > 0)
            {
                int breakOffset = offset + height;
                foreach (Element rc in list)
                {
                    Rectangle rect = rc.GetBoundsIn(view);
                    breakOffset = Math.Min(breakOffset, rect.Y);
                }
                // prevent break if close to the next text...
                if (breakOffset > offset + height / 2)
                {
                    List<Element> list2 = ElementsAtHeight(view, breakOffset);
                    // not push down all elements...
                    if (list2.Count < list.Count)
                    {
                        height = breakOffset - offset;
                    }
                }
            }
            return height;
        }

        /// <summary>
        /// Helper that computes optimal width of one page (vertical breaking line).
        /// </summary>
        /// <param name="view"></param>
        /// <param name="offset"></param>
        /// <param name="width"></param>
        /// <returns></returns>
        private int GetWidthBound(Element view, int offset, int width)
        {
            // collect all elements crossing the break...
            List<Element> list = ElementsAtWidth(view, offset + width);
            if (list.Count > 0)
            {
                // Same rule as GetHeightBound, applied to left edges along the width.
                int breakOffset = offset + width;
                foreach (Element rc in list)
                {
                    Rectangle rect = rc.GetBoundsIn(view);
                    breakOffset = Math.Min(breakOffset, rect.X);
                }
                // prevent break if close to the next text...
                if (breakOffset > offset + width / 2)
                {
                    List<Element> list2 = ElementsAtWidth(view, breakOffset);
                    // not push down all elements...
                    if (list2.Count < list.Count)
                    {
                        width = breakOffset - offset;
                    }
                }
            }
            return width;
        }

        /// <summary>
        /// Collects the elements crossed by a horizontal line at the specified height.
        /// </summary>
        /// <param name="view"></param>
        /// <param name="height"></param>
        /// <returns></returns>
        private List<Element> ElementsAtHeight(Element view, int height)
        {
            List<Element> list = new List<Element>();
            ElementsAtHeight(list, view, view, height);
            return list;
        }

        private void ElementsAtHeight(List<Element> list, Element view, Element parent, int height)
        {
            // NOTE: disabled elements are skipped!
            if (parent != null && parent.IsEnabled)
            {
                // Only leaves are tested. Containers are recursed, and a disabled element hides
                // its whole subtree.
                if (parent.HasChildren)
                {
                    foreach (Element clone in parent.Children)
                    {
                        ElementsAtHeight(list, view, clone, height);
                    }
                }
                else
                {
                    Rectangle bounds = parent.GetBoundsIn(view);
                    // Strict comparisons mean an element whose edge lies exactly on the line does
                    // not count as crossed.
                    if (bounds.Top < height && bounds.Bottom > height)
                    {
                        list.Add(parent); 
                    }
                }
            }
        }

        /// <summary>
        /// Collects the elements crossed by a vertical line at the specified width.
        /// </summary>
        /// <param name="view"></param>
        /// <param name="width"></param>
        /// <returns></returns>
        private List<Element> ElementsAtWidth(Element view, int width)
        {
            List<Element> list = new List<Element>();
            ElementsAtWidth(list, view, view, width);
            return list;
        }

        private void ElementsAtWidth(List<Element> list, Element view, Element parent, int width)
        {
            // NOTE: disabled elements are skipped!
            if (parent != null && parent.IsEnabled)
            {
                if (parent.HasChildren)
                {
                    foreach (Element clone in parent.Children)
                    {
                        ElementsAtWidth(list, view, clone, width);
                    }
                }
                else
                {
                    Rectangle bounds = parent.GetBoundsIn(view);
                    // Strict comparisons mean an element whose edge lies exactly on the line does
                    // not count as crossed.
                    if (bounds.Left < width && bounds.Right > width)
                    {
                        list.Add(parent);
                    }
                }
            }
        }

        /// <summary>
        /// Helper that decides if the view's part is present on a portion of image.
        /// </summary>
        /// <param name="imageRect"></param>
        /// <param name="view"></param>
        /// <returns></returns>
        private bool HasBounds(Rectangle imageRect, Element view)
        {
            return HasBounds(imageRect, view, view);
        }

        /// <summary>
        /// Helper that decides if the element is present on a portion of image.
        /// </summary>
        /// <param name="imageRect"></param>
        /// <param name="element"></param>
        /// <param name="root"></param>
        /// <returns></returns>
        private bool HasBounds(Rectangle imageRect, Element element, Element root)
        {
            // NOTE child in a list must be either group or control.
            if (element != null && element.IsEnabled)
            {
                if (element.HasChildren)
                {
                    foreach (Element child in element.Children)
                    {
                        if (HasBounds(imageRect, child, root))
                            return true;
                    }
                }
                else
                {
                    // True when any enabled leaf overlaps the slice. A leaf that only touches an
                    // edge does not count.
                    Rectangle rootRect = element.GetBoundsIn(root);
                    return rootRect.IntersectsWith(imageRect);
                }
            }
            return false;
        }
    }
}
