// Stands in for ComponentOne's C1FlexGrid control (C1.Win.C1FlexGrid.C1FlexGrid): its painting, mouse and keyboard handling and in-cell editing.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    public partial class C1FlexGrid
    {
        #region Editing
        /// <summary>The control editing the current cell (a TextBox, or a ComboBox for lists and DataMaps), Nothing when no edit is open.</summary>
        public Control Editor => editor;

        bool CanEdit(int r, int c) =>
            AllowEditing && r >= Rows.Fixed && c >= Cols.Fixed && r < Rows.Count && c < Cols.Count && Rows[r].AllowEditing && Cols[c].AllowEditing;

        /// <summary>Opens the editor on a cell as a user's typing or double-click does: BeforeEdit may cancel; a check box cell toggles at once (BeforeEdit, then AfterEdit).</summary>
        public bool StartEditing(int r, int c) => StartEditing(r, c, null);
        public bool StartEditing() => StartEditing(row, col, null);
        bool StartEditing(int r, int c, string typed)
        {
            if (editor != null) FinishEditing(false);
            if (editor != null || !CanEdit(r, c)) return false;
            if (r != row || c != col) Select(r, c);
            var be = new RowColEventArgs(r, c);
            BeforeEdit?.Invoke(this, be);
            if (be.Cancel) return false;
            if (GetCellCheck(r, c) != CheckEnum.None) { ToggleCheck(r, c); return true; }
            var column = Cols[c]; var map = DataMapOf(Rows[r], column);
            if (map != null || (column.ComboList ?? "").Contains("|"))
            {
                var cb = new ComboBox { DropDownStyle = map != null ? ComboBoxStyle.DropDownList : ComboBoxStyle.DropDown, Font = Font, RightToLeft = RightToLeft };
                if (map != null) foreach (DictionaryEntry en in map) cb.Items.Add(Convert.ToString(en.Value) ?? "");
                else cb.Items.AddRange(column.ComboList.Split('|'));
                editor = cb;
            }
            else editor = new TextBox { BorderStyle = System.Windows.Forms.BorderStyle.None, Font = Font, RightToLeft = RightToLeft };
            editRow = r; editCol = c;
            editor.Text = typed ?? GetDataDisplay(r, c);
            if (typed != null && editor is ComboBox list && list.DropDownStyle == ComboBoxStyle.DropDownList)
                list.SelectedIndex = list.FindString(typed);
            editor.Bounds = CellBounds(r, c);
            editor.KeyDown += Editor_KeyDown;
            editor.Leave += (s, e) => { if (editor == s) FinishEditing(false); };
            Controls.Add(editor);
            editor.Focus();
            if (editor is TextBox tb) tb.SelectionStart = tb.Text.Length;
            StartEdit?.Invoke(this, new RowColEventArgs(r, c));
            return true;
        }

        /// <summary>Closes the editor. Unless cancelled, ValidateEdit runs (it reads Editor.Text and may cancel, which keeps the editor open); then the editor's text goes into the cell and AfterEdit fires.</summary>
        public bool FinishEditing(bool cancel)
        {
            if (editor == null) return true;
            int r = editRow, c = editCol;
            if (!cancel)
            {
                var ve = new ValidateEditEventArgs(r, c);
                ValidateEdit?.Invoke(this, ve);
                if (ve.Cancel) return false;
            }
            var ed = editor; editor = null; editRow = editCol = -1;
            var text = ed.Text;
            Controls.Remove(ed);
            ed.Dispose();
            if (!cancel)
            {
                var map = DataMapOf(Rows[r], Cols[c]);
                object value = text;
                if (map != null)
                {
                    value = null;
                    foreach (DictionaryEntry en in map) if (Convert.ToString(en.Value) == text) { value = en.Key; break; }
                }
                this[r, c] = value;
                AfterEdit?.Invoke(this, new RowColEventArgs(r, c));
            }
            if (CanFocus) Focus();
            Invalidate();
            return true;
        }
        public bool FinishEditing() => FinishEditing(false);

        void ToggleCheck(int r, int c)
        {
            SetCellCheck(r, c, GetCellCheck(r, c) == CheckEnum.Checked ? CheckEnum.Unchecked : CheckEnum.Checked);
            AfterEdit?.Invoke(this, new RowColEventArgs(r, c));
        }

        void Editor_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape) { FinishEditing(true); e.Handled = true; }
            else if (e.KeyCode == Keys.Enter) { if (FinishEditing(false)) KeyAction(KeyActionEnter); e.Handled = true; e.SuppressKeyPress = true; }
            else if (e.KeyCode == Keys.Tab && KeyActionTab != KeyActionEnum.None) { if (FinishEditing(false)) KeyAction(KeyActionTab); e.Handled = true; }
        }
        #endregion

        #region Layout
        int ColLeft(int c)
        {
            int x = 0;
            for (int i = 0; i < c; i++) if (Cols[i].Visible) x += Cols[i].WidthDisplay;
            return x;
        }
        int FixedWidth => Enumerable.Range(0, Math.Min(Cols.Fixed, Cols.Count)).Where(i => Cols[i].Visible).Sum(i => Cols[i].WidthDisplay);
        int FixedHeight => Enumerable.Range(0, Math.Min(Rows.Fixed, Rows.Count)).Where(i => Rows[i].Visible).Sum(i => Rows[i].HeightDisplay);
        int DataWidth => ClientSize.Width - (vScroll.Visible ? vScroll.Width : 0);
        int DataHeight => ClientSize.Height - (hScroll.Visible ? hScroll.Height : 0);

        /// <summary>Shown non-fixed rows, in order.</summary>
        List<int> ShownRows()
        {
            var hidden = HiddenByTree();
            var res = new List<int>();
            for (int i = Rows.Fixed; i < Rows.Count; i++) if (Rows[i].Visible && !hidden[i]) res.Add(i);
            return res;
        }

        /// <summary>Where rows and columns sit on screen now: the top of each drawn row, the left of each column (unmirrored).</summary>
        class ScreenLayout { public Dictionary<int, int> RowTop = new Dictionary<int, int>(); public int[] ColX; public List<int> Drawn = new List<int>(); }
        ScreenLayout BuildLayout()
        {
            var l = new ScreenLayout { ColX = new int[Cols.Count] };
            int y = 0;
            for (int i = 0; i < Math.Min(Rows.Fixed, Rows.Count); i++) { l.RowTop[i] = y; if (Rows[i].Visible) { l.Drawn.Add(i); y += Rows[i].HeightDisplay; } }
            foreach (int r in ShownRows().Skip(topRow)) { if (y > DataHeight) break; l.RowTop[r] = y; l.Drawn.Add(r); y += Rows[r].HeightDisplay; }
            int x = 0;
            for (int c = 0; c < Cols.Count; c++) { l.ColX[c] = x; if (Cols[c].Visible) x += Cols[c].WidthDisplay; }
            return l;
        }

        /// <summary>The cell's rectangle in client coordinates (mirrored under right-to-left); empty when not on screen.</summary>
        public Rectangle GetCellRect(int r, int c) => CellBounds(r, c);
        Rectangle CellBounds(int r, int c) => CellBounds(BuildLayout(), r, c);
        Rectangle CellBounds(ScreenLayout l, int r, int c)
        {
            if (r < 0 || c < 0 || r >= Rows.Count || c >= Cols.Count || !l.RowTop.TryGetValue(r, out int y)) return Rectangle.Empty;
            int x = l.ColX[c] - (c >= Cols.Fixed ? leftX : 0);
            var rc = new Rectangle(x, y, Cols[c].Visible ? ColWidth(c) : 0, Rows[r].HeightDisplay);
            return Mirror(rc);
        }
        int ColWidth(int c)
        {
            int w = Cols[c].WidthDisplay;
            if (ExtendLastCol && c == LastVisibleCol()) w = Math.Max(w, DataWidth - (ColLeft(c) - (c >= Cols.Fixed ? leftX : 0)));
            return w;
        }
        int LastVisibleCol() { for (int i = Cols.Count - 1; i >= 0; i--) if (Cols[i].Visible) return i; return -1; }
        Rectangle Mirror(Rectangle rc) => RightToLeft == RightToLeft.Yes ? new Rectangle(DataWidth - rc.Right, rc.Y, rc.Width, rc.Height) : rc;

        /// <summary>Scrolls so the cell is on screen.</summary>
        public void ShowCell(int r, int c)
        {
            if (r < Rows.Fixed || r >= Rows.Count) return;
            var shown = ShownRows();
            int k = shown.IndexOf(r);
            if (k < 0) return;
            if (k < topRow) topRow = k;
            else
            {
                while (topRow < k && FixedHeight + shown.Skip(topRow).Take(k - topRow + 1).Sum(i => Rows[i].HeightDisplay) > DataHeight) topRow++;
            }
            Invalidate();
        }

        /// <summary>The cell at a client point: (row, col), -1 for none.</summary>
        public void HitTest(Point p, out int hitRow, out int hitCol)
        {
            hitRow = hitCol = -1;
            foreach (int c in Enumerable.Range(0, Cols.Count).OrderBy(i => i >= Cols.Fixed))
                if (Cols[c].Visible) { var cr = ColRect(c); if (p.X >= cr.X && p.X < cr.Right) { hitCol = c; break; } }
            int y = 0;
            for (int r = 0; r < Math.Min(Rows.Fixed, Rows.Count); r++) { if (!Rows[r].Visible) continue; if (p.Y >= y && p.Y < y + Rows[r].HeightDisplay) { hitRow = r; return; } y += Rows[r].HeightDisplay; }
            foreach (var r in ShownRows().Skip(topRow)) { if (p.Y >= y && p.Y < y + Rows[r].HeightDisplay) { hitRow = r; return; } y += Rows[r].HeightDisplay; if (y > DataHeight) break; }
        }
        Rectangle ColRect(int c) => Mirror(new Rectangle(ColLeft(c) - (c >= Cols.Fixed ? leftX : 0), 0, ColWidth(c), 1));

        void UpdateScrollBars()
        {
            var shown = ShownRows();
            int avail = DataHeight - FixedHeight, fit = 0, h = 0;
            for (int i = shown.Count - 1; i >= 0 && h + Rows[shown[i]].HeightDisplay <= avail; i--) { h += Rows[shown[i]].HeightDisplay; fit++; }
            int maxTop = Math.Max(0, shown.Count - fit);
            vScroll.Visible = maxTop > 0;
            if (topRow > maxTop) topRow = maxTop;
            if (vScroll.Visible) { vScroll.Minimum = 0; vScroll.LargeChange = Math.Max(1, fit); vScroll.Maximum = maxTop + vScroll.LargeChange - 1; vScroll.Value = topRow; }
            int total = ColLeft(Cols.Count);
            hScroll.Visible = total > ClientSize.Width - (vScroll.Visible ? vScroll.Width : 0);
            if (!hScroll.Visible) leftX = 0;
            else { hScroll.Minimum = 0; hScroll.LargeChange = Math.Max(1, DataWidth - FixedWidth); hScroll.Maximum = total - FixedWidth; hScroll.Value = Math.Min(leftX, Math.Max(0, hScroll.Maximum - hScroll.LargeChange + 1)); leftX = hScroll.Value; }
        }
        #endregion

        #region Painting
        protected override void OnPaint(PaintEventArgs e)
        {
            if (!redraw || updating > 0) return;
            UpdateScrollBars();
            var g = e.Graphics;
            g.Clear(BackColor);
            var hidden = HiddenByTree();
            var layout = BuildLayout();
            var rowsToDraw = layout.Drawn;
            var drawn = new HashSet<(int, int)>();
            // scrollable cells first, fixed cells over them
            foreach (bool fixedPass in new[] { false, true })
                foreach (int r in rowsToDraw)
                    for (int c = 0; c < Cols.Count; c++)
                    {
                        if (!Cols[c].Visible || (r < Rows.Fixed || c < Cols.Fixed) != fixedPass) continue;
                        var rc = CellBounds(layout, r, c);
                        if (rc.IsEmpty || rc.Y > DataHeight) continue;
                        var m = GetMergedRange(r, c);
                        if (!m.IsSingleCell)
                        {
                            if (drawn.Contains((m.r1, m.c1))) continue;
                            drawn.Add((m.r1, m.c1));
                            for (int mr = m.r1; mr <= m.r2; mr++)
                                for (int mc = m.c1; mc <= m.c2; mc++)
                                {
                                    if (!Rows[mr].Visible || hidden[mr] || !Cols[mc].Visible) continue;
                                    var b = CellBounds(layout, mr, mc);
                                    if (!b.IsEmpty) rc = Rectangle.Union(rc, b);
                                }
                            DrawCell(g, m.r1, m.c1, rc, r);
                        }
                        else DrawCell(g, r, c, rc, r);
                    }
        }

        CellStyle Resolve(int r, int c, Func<CellStyle, bool> has)
        {
            var rw = Rows[r]; var cl = Cols[c];
            bool fixedCell = r < Rows.Fixed || c < Cols.Fixed;
            foreach (var s in new[] { rw.GetCell(cl, false)?.Style, rw.Style, cl.Style, fixedCell ? Styles.Fixed : null, !fixedCell && (r - Rows.Fixed) % 2 == 1 ? Styles.Alternate : null, Styles.Normal })
                if (s != null && has(s)) return s;
            return Styles.Normal;
        }

        void DrawCell(Graphics g, int r, int c, Rectangle rc, int paintRow)
        {
            bool fixedCell = r < Rows.Fixed || c < Cols.Fixed;
            bool current = !fixedCell && paintRow == row && (c == col || SelectionMode == SelectionModeEnum.Row) && HighLight != HighLightEnum.Never;
            var rw = Rows[r];
            var back = current ? Styles.Highlight.BackColor : Resolve(r, c, s => !s.BackColor.IsEmpty).BackColor;
            var fore = current ? Styles.Highlight.ForeColor : Resolve(r, c, s => !s.ForeColor.IsEmpty).ForeColor;
            // Subtotal rows get this fixed pale colour unless the row's own style sets a back
            // colour. C1FlexGrid paints them with its Subtotal styles in Styles instead.
            if (rw.isSubtotal && !current && (rw.Style == null || rw.Style.BackColor.IsEmpty)) back = Color.FromArgb(230, 230, 245);
            var font = Resolve(r, c, s => s.Font != null).Font ?? Font;
            using (var b = new SolidBrush(back)) g.FillRectangle(b, rc);
            g.DrawRectangle(SystemPens.ControlDark, rc.X, rc.Y, rc.Width - 1, rc.Height - 1);
            var inner = Rectangle.Inflate(rc, -3, 0);
            bool rtl = RightToLeft == RightToLeft.Yes;
            // outline tree
            if (c == Tree.Column && !fixedCell)
            {
                int indent = (rw.isNode ? rw.level : (LevelAbove(r) + 1)) * Tree.Indent;
                var glyph = new Rectangle(rtl ? inner.Right - indent - 11 : inner.X + indent, inner.Y + (inner.Height - 9) / 2, 9, 9);
                if (rw.isNode && HasChildRows(r) && (Tree.Style & TreeStyleFlags.Symbols) != 0)
                {
                    g.FillRectangle(Brushes.White, glyph);
                    g.DrawRectangle(Pens.Gray, glyph);
                    g.DrawLine(Pens.Black, glyph.X + 2, glyph.Y + 4, glyph.X + 7, glyph.Y + 4);
                    if (rw.collapsed) g.DrawLine(Pens.Black, glyph.X + 4, glyph.Y + 2, glyph.X + 4, glyph.Y + 7);
                }
                int used = indent + 13;
                inner = rtl ? new Rectangle(inner.X, inner.Y, Math.Max(0, inner.Width - used), inner.Height) : new Rectangle(inner.X + used, inner.Y, Math.Max(0, inner.Width - used), inner.Height);
            }
            // check box
            var check = GetCellCheck(r, c);
            if (check != CheckEnum.None)
            {
                var box = new Rectangle(inner.X + (inner.Width - 13) / 2, inner.Y + (inner.Height - 13) / 2, 13, 13);
                ControlPaint.DrawCheckBox(g, box, check == CheckEnum.Checked ? ButtonState.Checked | ButtonState.Flat : ButtonState.Flat);
                if (IsBoolCell(rw, Cols[c])) return;
            }
            // image
            var img = GetCellImage(r, c);
            if (img != null)
            {
                var ia = Resolve(r, c, s => s.imageAlign != null).imageAlign ?? Cols[c].ImageAlign;
                int w = Math.Min(img.Width, inner.Height);
                int x = ia == ImageAlignEnum.CenterCenter ? inner.X + (inner.Width - w) / 2 : (ia == ImageAlignEnum.RightCenter) != rtl ? inner.Right - w : inner.X;
                g.DrawImage(img, new Rectangle(x, inner.Y + (inner.Height - w) / 2, w, w));
            }
            // cell button
            if (!fixedCell && r == row && c == col && Cols[c].ComboList == "...")
            {
                var btn = new Rectangle(rtl ? rc.X : rc.Right - 18, rc.Y + 1, 17, rc.Height - 2);
                ControlPaint.DrawButton(g, btn, ButtonState.Normal);
                TextRenderer.DrawText(g, "...", Font, btn, SystemColors.ControlText);
            }
            var text = GetDataDisplay(r, c);
            if (DrawMode == DrawModeEnum.OwnerDraw && OwnerDrawCell != null)
            {
                var oe = new OwnerDrawCellEventArgs(g, r, c, rc, text, Resolve(r, c, s => true));
                OwnerDrawCell(this, oe);
                if (oe.Handled) return;
                text = oe.Text ?? "";
            }
            if (text == "") return;
            var align = fixedCell ? Cols[c].TextAlignFixed : Resolve(r, c, s => s.textAlign != null).textAlign ?? Cols[c].TextAlign;
            var flags = TextFormatFlags.EndEllipsis | TextFormatFlags.NoPrefix | TextFormatFlags.VerticalCenter;
            var name = align.ToString();
            bool numeric = Rows[r].GetCell(Cols[c], false)?.Value is IConvertible cv && cv.GetTypeCode() >= TypeCode.SByte && cv.GetTypeCode() <= TypeCode.Decimal;
            // General puts numbers to the right, other text to the left; right-to-left mirrors both sides
            bool right = name.StartsWith("Right") || (name.StartsWith("General") && numeric);
            if (name.StartsWith("Center")) flags |= TextFormatFlags.HorizontalCenter;
            else if (right != rtl) flags |= TextFormatFlags.Right;
            if (rtl) flags |= TextFormatFlags.RightToLeft;
            if (Resolve(r, c, s => s.WordWrap).WordWrap) flags = (flags & ~TextFormatFlags.EndEllipsis) | TextFormatFlags.WordBreak;
            TextRenderer.DrawText(g, text, font, inner, fore, flags);
        }

        int LevelAbove(int r)
        {
            for (int i = r - 1; i >= 0; i--) if (Rows[i].isNode) return Rows[i].level;
            return -1;
        }
        bool HasChildRows(int r) => r + 1 < Rows.Count && !(Rows[r + 1].isNode && Rows[r + 1].level <= Rows[r].level);
        #endregion

        #region Mouse and keys
        protected override void OnMouseMove(MouseEventArgs e)
        {
            HitTest(e.Location, out lastMouseRow, out lastMouseCol);
            base.OnMouseMove(e);
        }
        protected override void OnMouseDown(MouseEventArgs e)
        {
            if (!Focused && CanFocus) Focus();
            HitTest(e.Location, out int r, out int c);
            lastMouseRow = r; lastMouseCol = c;
            if (r >= Rows.Fixed && c >= 0 && e.Button == MouseButtons.Left)
            {
                var rc = CellBounds(r, c);
                if (c == Tree.Column && Rows[r].isNode && HasChildRows(r))
                {
                    int indent = Rows[r].level * Tree.Indent + 3;
                    int gx = RightToLeft == RightToLeft.Yes ? rc.Right - indent - 11 : rc.X + indent;
                    if (e.X >= gx - 2 && e.X <= gx + 11) { Rows[r].Node.Collapsed = !Rows[r].Node.Collapsed; }
                }
                Select(r, c);
                if (Cols[c].ComboList == "..." && CanEdit(r, c) && (RightToLeft == RightToLeft.Yes ? e.X < rc.X + 18 : e.X > rc.Right - 18))
                    CellButtonClick?.Invoke(this, new RowColEventArgs(r, c));
                else if (GetCellCheck(r, c) != CheckEnum.None) StartEditing(r, c);
            }
            else if (r >= Rows.Fixed && c >= 0 && e.Button == MouseButtons.Right) Select(r, c);
            base.OnMouseDown(e);
        }
        protected override void OnDoubleClick(EventArgs e)
        {
            if (row >= Rows.Fixed && col >= 0 && GetCellCheck(row, col) == CheckEnum.None) StartEditing(row, col);
            base.OnDoubleClick(e);
        }
        protected override void OnMouseWheel(MouseEventArgs e)
        {
            topRow = Math.Max(0, topRow - Math.Sign(e.Delta) * 3);
            Invalidate();
            base.OnMouseWheel(e);
        }
        protected override bool IsInputKey(Keys keyData)
        {
            switch (keyData & Keys.KeyCode)
            {
                case Keys.Up: case Keys.Down: case Keys.Left: case Keys.Right: case Keys.Enter: case Keys.Home: case Keys.End: case Keys.PageUp: case Keys.PageDown: return true;
            }
            return base.IsInputKey(keyData);
        }
        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled) return;
            var shown = ShownRows();
            int k = shown.IndexOf(row);
            bool rtl = RightToLeft == RightToLeft.Yes;
            switch (e.KeyCode)
            {
                case Keys.Up: if (k > 0) Select(shown[k - 1], col); break;
                case Keys.Down: if (k + 1 < shown.Count) Select(shown[k + 1], col); else if (k < 0 && shown.Count > 0) Select(shown[0], col); break;
                // PageUp and PageDown move a fixed ten shown rows here, while C1FlexGrid moves by
                // the rows that fit on screen. When the current row is not among the shown rows, k
                // is -1, so PageUp lands on the first shown row and PageDown on the tenth
                // (Min(Count - 1, 9)).
                case Keys.PageUp: if (shown.Count > 0) Select(shown[Math.Max(0, k - 10)], col); break;
                case Keys.PageDown: if (shown.Count > 0) Select(shown[Math.Min(shown.Count - 1, k + 10)], col); break;
                // Home and End do nothing here without Ctrl, and with Ctrl they keep the current
                // column. In C1FlexGrid, Home and End move to the first and last column.
                case Keys.Home: if (shown.Count > 0 && e.Control) Select(shown[0], col); break;
                case Keys.End: if (shown.Count > 0 && e.Control) Select(shown[shown.Count - 1], col); break;
                case Keys.Left: MoveCol(rtl ? 1 : -1); break;
                case Keys.Right: MoveCol(rtl ? -1 : 1); break;
                case Keys.Enter: KeyAction(KeyActionEnter); break;
                case Keys.F2: StartEditing(row, col); break;
                case Keys.Space: if (row >= 0 && col >= 0 && GetCellCheck(row, col) != CheckEnum.None) StartEditing(row, col); break;
            }
        }
        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            if (e.Handled || char.IsControl(e.KeyChar) || e.KeyChar == ' ' && row >= 0 && col >= 0 && GetCellCheck(row, col) != CheckEnum.None) return;
            if (row >= 0 && col >= 0 && StartEditing(row, col, e.KeyChar.ToString())) e.Handled = true;
        }
        void MoveCol(int step)
        {
            for (int c = col + step; c >= Cols.Fixed && c < Cols.Count; c += step)
                if (Cols[c].Visible) { Select(row, c); return; }
        }
        void KeyAction(KeyActionEnum action)
        {
            // Only MoveDown and MoveAcross act in this stub, and any other KeyActionEnum value
            // does nothing. MoveAcross goes through MoveCol, which stops at the last visible
            // column. In C1FlexGrid, MoveAcross wraps on to the next row instead.
            if (action == KeyActionEnum.MoveDown) { var shown = ShownRows(); int k = shown.IndexOf(row); if (k >= 0 && k + 1 < shown.Count) Select(shown[k + 1], col); }
            else if (action == KeyActionEnum.MoveAcross) MoveCol(1);
        }
        protected override void OnResize(EventArgs e) { base.OnResize(e); Invalidate(); }
        #endregion
    }
}
