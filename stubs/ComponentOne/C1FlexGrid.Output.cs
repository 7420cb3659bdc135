// Stands in for ComponentOne's C1FlexGrid printing and file export (C1.Win.C1FlexGrid): PrintGrid through a System.Drawing PrintDocument, SaveExcel as an Excel 2003 XML workbook.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Xml;

namespace C1.Win.C1FlexGrid
{
    /// <summary>Page settings kept by the grid's print document itself, so they work with no printer installed (Mono's own PageSettings then refuses its Margins).</summary>
    public class GridPageSettings
    {
        public bool Landscape { get; set; }
        public Margins Margins { get; set; } = new Margins(50, 50, 50, 50);
        /// <summary>The paper in hundredths of an inch (A4), turned for Landscape.</summary>
        public Rectangle Bounds => Landscape ? new Rectangle(0, 0, 1169, 827) : new Rectangle(0, 0, 827, 1169);
        public Rectangle MarginBounds => new Rectangle(Margins.Left, Margins.Top, Bounds.Width - Margins.Left - Margins.Right, Bounds.Height - Margins.Top - Margins.Bottom);
    }

    /// <summary>The document PrintGrid prints; DefaultPageSettings are the stand-in's own (see GridPageSettings).</summary>
    public class GridPrintDocument : PrintDocument
    {
        public new GridPageSettings DefaultPageSettings { get; } = new GridPageSettings();
    }

    /// <summary>How a grid prints: the document (page settings), the fonts of header and footer, and what the last PrintGrid asked for.</summary>
    public class GridPrinter
    {
        readonly C1FlexGrid grid;
        List<(int first, int count)> pages = new List<(int, int)>();
        List<int> printRows, printCols;
        int pageIndex;
        float scale;
        internal GridPrinter(C1FlexGrid g)
        {
            grid = g;
            PrintDocument = new GridPrintDocument();
            PrintDocument.BeginPrint += (s, e) => Paginate();
            PrintDocument.PrintPage += (s, e) => e.HasMorePages = DrawPage(e.Graphics);
        }
        public GridPrintDocument PrintDocument { get; }
        public Font HeaderFont { get; set; } = new Font("Arial", 10, FontStyle.Bold);
        public Font FooterFont { get; set; } = new Font("Arial", 8);
        /// <summary>The header and footer of the last PrintGrid: tab-separated left, centre and right parts; {0} is the page number, {1} the page count.</summary>
        public string Header { get; set; } = "";
        public string Footer { get; set; } = "";
        public PrintGridFlags Flags { get; set; }
        /// <summary>Pages of the last printing, preview or RenderPages.</summary>
        public int PageCount => pages.Count;

        /// <summary>Draws every page into a bitmap (100 pixels an inch), as the preview shows them.</summary>
        public Bitmap[] RenderPages()
        {
            Paginate();
            var res = new List<Bitmap>();
            var b = PrintDocument.DefaultPageSettings.Bounds;
            bool more;
            do
            {
                var bmp = new Bitmap(b.Width, b.Height);
                bmp.SetResolution(100, 100);
                using (var g = Graphics.FromImage(bmp)) { g.Clear(Color.White); more = DrawPage(g); }
                res.Add(bmp);
            } while (more);
            return res.ToArray();
        }

        void Paginate()
        {
            printCols = Enumerable.Range(0, grid.Cols.Count).Where(c => grid.Cols[c].Visible).ToList();
            var fixedRows = Enumerable.Range(0, Math.Min(grid.Rows.Fixed, grid.Rows.Count)).Where(r => grid.Rows[r].Visible).ToList();
            var dataRows = Enumerable.Range(grid.Rows.Fixed, Math.Max(0, grid.Rows.Count - grid.Rows.Fixed)).Where(grid.IsShown).ToList();
            printRows = fixedRows.Concat(dataRows).ToList();
            var area = PrintDocument.DefaultPageSettings.MarginBounds;
            float width = printCols.Sum(c => grid.Cols[c].WidthDisplay);
            scale = (Flags & PrintGridFlags.FitToPageWidth) != 0 && width > area.Width ? area.Width / width : 1f;
            float room = area.Height - 2 * LineHeight(HeaderFont) - 2 * LineHeight(FooterFont) - fixedRows.Sum(r => grid.Rows[r].HeightDisplay) * scale;
            pages = new List<(int, int)>();
            int i = fixedRows.Count;
            do
            {
                int first = i; float h = 0;
                while (i < printRows.Count && (h + grid.Rows[printRows[i]].HeightDisplay * scale <= room || i == first)) { h += grid.Rows[printRows[i]].HeightDisplay * scale; i++; }
                pages.Add((first, i - first));
            } while (i < printRows.Count);
            pageIndex = 0;
        }

        static float LineHeight(Font f) => f.GetHeight() + 4;

        /// <summary>Draws the next page; true while more pages follow.</summary>
        bool DrawPage(Graphics g)
        {
            var area = PrintDocument.DefaultPageSettings.MarginBounds;
            bool rtl = grid.RightToLeft == RightToLeft.Yes;
            DrawParts(g, string.Format(Header ?? "", pageIndex + 1, pages.Count), HeaderFont, new RectangleF(area.X, area.Y, area.Width, LineHeight(HeaderFont)), rtl);
            float y = area.Y + 2 * LineHeight(HeaderFont);
            var fixedRows = printRows.Take(pages[0].first);
            var (first, count) = pages[pageIndex];
            using (var font = new Font(grid.Font.FontFamily, grid.Font.Size * scale, grid.Font.Style))
            using (var bold = new Font(font, FontStyle.Bold))
                foreach (int r in fixedRows.Concat(printRows.Skip(first).Take(count)))
                {
                    float h = grid.Rows[r].HeightDisplay * scale, x = 0;
                    foreach (int c in printCols)
                    {
                        float w = grid.Cols[c].WidthDisplay * scale;
                        var rc = new RectangleF(rtl ? area.Right - x - w : area.X + x, y, w, h);
                        if (r < grid.Rows.Fixed) g.FillRectangle(Brushes.Gainsboro, rc);
                        else if (grid.Rows[r].IsSubtotal) g.FillRectangle(Brushes.Lavender, rc);
                        g.DrawRectangle(Pens.Gray, rc.X, rc.Y, rc.Width, rc.Height);
                        var text = grid.GetCellCheck(r, c) == CheckEnum.Checked ? "✓" : grid.GetCellCheck(r, c) == CheckEnum.Unchecked ? "" : grid.GetDataDisplay(r, c);
                        if (c == grid.Tree.Column && grid.Rows[r].IsNode) text = new string(' ', 2 * grid.Rows[r].Node.Level) + text;
                        using (var sf = new StringFormat { Trimming = StringTrimming.EllipsisCharacter, LineAlignment = StringAlignment.Center, FormatFlags = StringFormatFlags.NoWrap | (rtl ? StringFormatFlags.DirectionRightToLeft : 0) })
                            g.DrawString(text, r < grid.Rows.Fixed || grid.Rows[r].IsSubtotal ? bold : font, Brushes.Black, RectangleF.Inflate(rc, -2, 0), sf);
                        x += w;
                    }
                    y += h;
                }
            DrawParts(g, string.Format(Footer ?? "", pageIndex + 1, pages.Count), FooterFont, new RectangleF(area.X, area.Bottom - LineHeight(FooterFont), area.Width, LineHeight(FooterFont)), rtl);
            pageIndex++;
            bool more = pageIndex < pages.Count;
            if (!more) pageIndex = 0;
            return more;
        }

        static void DrawParts(Graphics g, string text, Font font, RectangleF rc, bool rtl)
        {
            var parts = text.Split('\t');
            var aligns = new[] { StringAlignment.Near, StringAlignment.Center, StringAlignment.Far };
            for (int i = 0; i < parts.Length && i < 3; i++)
                using (var sf = new StringFormat { Alignment = aligns[i], LineAlignment = StringAlignment.Center, FormatFlags = rtl ? StringFormatFlags.DirectionRightToLeft : 0 })
                    g.DrawString(parts[i], font, Brushes.Black, rc, sf);
        }
    }

    public partial class C1FlexGrid
    {
        /// <summary>
        /// Prints the shown rows and visible columns (fixed rows on every page), header on top and footer below.
        /// ShowPageSetupDialog shows the page setup first; ShowPreviewDialog shows a modal preview (printing from there);
        /// else ShowPrintDialog asks for the printer; with neither, it prints at once. FitToPageWidth shrinks wide grids.
        /// </summary>
        public bool PrintGrid(string docName, PrintGridFlags flags, string header, string footer)
        {
            var p = PrintParameters;
            var doc = p.PrintDocument;
            doc.DocumentName = docName;
            p.Header = header ?? ""; p.Footer = footer ?? ""; p.Flags = flags;
            bool printers = PrinterSettings.InstalledPrinters.Count > 0;
            if ((flags & PrintGridFlags.ShowPageSetupDialog) != 0 && printers)
            {
                CopyPageSettings(doc);
                using (var d = new PageSetupDialog { Document = doc })
                    if (d.ShowDialog(FindForm()) != DialogResult.OK) return false;
                doc.DefaultPageSettings.Landscape = ((PrintDocument)doc).DefaultPageSettings.Landscape;
                doc.DefaultPageSettings.Margins = ((PrintDocument)doc).DefaultPageSettings.Margins;
            }
            if ((flags & PrintGridFlags.ShowPreviewDialog) != 0) { ShowPreview(docName); return true; }
            if ((flags & PrintGridFlags.ShowPrintDialog) != 0 && printers)
                using (var d = new PrintDialog { Document = doc })
                    if (d.ShowDialog(FindForm()) != DialogResult.OK) return false;
            CopyPageSettings(doc);
            doc.Print();
            return true;
        }

        static void CopyPageSettings(GridPrintDocument doc)
        {
            var real = ((PrintDocument)doc).DefaultPageSettings;
            real.Landscape = doc.DefaultPageSettings.Landscape;
            real.Margins = doc.DefaultPageSettings.Margins;
        }

        /// <summary>The preview: a window (not modal) named "PrintPreview" with the rendered pages and a Print button; its Tag holds the page bitmaps.</summary>
        void ShowPreview(string docName)
        {
            var pages = PrintParameters.RenderPages();
            var form = new Form { Name = "PrintPreview", Text = docName, Width = 900, Height = 700, Tag = pages, StartPosition = FormStartPosition.CenterScreen };
            var flow = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoScroll = true, BackColor = Color.DimGray };
            foreach (var bmp in pages) flow.Controls.Add(new PictureBox { Image = bmp, Size = bmp.Size, Margin = new Padding(10) });
            var bar = new Panel { Dock = DockStyle.Top, Height = 32 };
            var print = new Button { Text = "Print", Left = 4, Top = 4 };
            var status = new Label { Left = 90, Top = 8, AutoSize = true, Text = pages.Length + " page(s)" };
            print.Click += (s, e) =>
            {
                try { CopyPageSettings(PrintParameters.PrintDocument); PrintParameters.PrintDocument.Print(); status.Text = "Sent to the printer."; }
                catch (Exception ex) { status.Text = ex.Message; }
            };
            bar.Controls.Add(print); bar.Controls.Add(status);
            form.Controls.Add(flow); form.Controls.Add(bar);
            form.FormClosed += (s, e) => { foreach (var b in pages) b.Dispose(); };
            form.Show(FindForm());
        }
        public bool PrintGrid(string docName, PrintGridFlags flags) => PrintGrid(docName, flags, "", "");
        public bool PrintGrid(string docName) => PrintGrid(docName, PrintGridFlags.None, "", "");

        /// <summary>
        /// Writes the grid as an Excel 2003 XML workbook (opened by Excel and LibreOffice whatever the extension) with one sheet:
        /// the cells' shown text, numbers as numbers. IncludeFixedCells adds the fixed rows and columns; VisibleOnly leaves out
        /// hidden columns and rows not shown (hidden or under a collapsed node); ExcludeEmptyRows leaves out rows with no text.
        /// </summary>
        public void SaveExcel(string fileName, string sheetName, FileFlags flags)
        {
            bool fixedToo = (flags & FileFlags.IncludeFixedCells) != 0, visibleOnly = (flags & FileFlags.VisibleOnly) != 0;
            var cols = Enumerable.Range(fixedToo ? 0 : Cols.Fixed, Math.Max(0, Cols.Count - (fixedToo ? 0 : Cols.Fixed))).Where(c => !visibleOnly || Cols[c].Visible).ToList();
            var rows = Enumerable.Range(fixedToo ? 0 : Rows.Fixed, Math.Max(0, Rows.Count - (fixedToo ? 0 : Rows.Fixed)))
                .Where(r => !visibleOnly || (r < Rows.Fixed ? Rows[r].Visible : IsShown(r)))
                .Where(r => (flags & FileFlags.ExcludeEmptyRows) == 0 || cols.Any(c => GetDataDisplay(r, c) != "")).ToList();
            const string ss = "urn:schemas-microsoft-com:office:spreadsheet";
            using (var w = XmlWriter.Create(fileName, new XmlWriterSettings { Indent = true, Encoding = new UTF8Encoding(false) }))
            {
                w.WriteProcessingInstruction("mso-application", "progid=\"Excel.Sheet\"");
                w.WriteStartElement("Workbook", ss);
                w.WriteAttributeString("xmlns", "ss", null, ss);
                w.WriteStartElement("Worksheet", ss);
                w.WriteAttributeString("Name", ss, string.IsNullOrEmpty(sheetName) ? "sheet1" : sheetName);
                w.WriteStartElement("Table", ss);
                foreach (int r in rows)
                {
                    w.WriteStartElement("Row", ss);
                    foreach (int c in cols)
                    {
                        var v = this[r, c];
                        var text = GetDataDisplay(r, c);
                        bool number = v != null && !(v is bool) && v is IConvertible cv && cv.GetTypeCode() >= TypeCode.SByte && cv.GetTypeCode() <= TypeCode.Decimal && DataMapOf(Rows[r], Cols[c]) == null;
                        w.WriteStartElement("Cell", ss);
                        w.WriteStartElement("Data", ss);
                        w.WriteAttributeString("Type", ss, number ? "Number" : "String");
                        w.WriteString(number ? Convert.ToString(v, CultureInfo.InvariantCulture) : text);
                        w.WriteEndElement();
                        w.WriteEndElement();
                    }
                    w.WriteEndElement();
                }
                w.WriteEndElement(); w.WriteEndElement(); w.WriteEndElement();
            }
        }
        public void SaveExcel(string fileName, FileFlags flags) => SaveExcel(fileName, "sheet1", flags);
        public void SaveExcel(string fileName) => SaveExcel(fileName, "sheet1", FileFlags.None);
    }
}
