// Stands in for ComponentOne's C1FlexGrid control (C1.Win.C1FlexGrid.C1FlexGrid): a cell grid with its own Rows/Cols model, check boxes, outline tree, subtotals, merging and in-cell editing, painted by hand.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    /// <summary>
    /// The grid. Cells are read and written with the default property Item(row, col) where col is an index or a column name.
    /// ColumnInfo takes the stand-in's own plain format (see ParseColumnInfo); StyleInfo is accepted and ignored.
    /// </summary>
    public partial class C1FlexGrid : Control, ISupportInitialize
    {
        int row = -1, col = -1, topRow, leftX, updating, lastMouseRow = -1, lastMouseCol = -1;
        bool redraw = true;
        Control editor;
        int editRow = -1, editCol = -1;
        readonly VScrollBar vScroll = new VScrollBar { Dock = DockStyle.Right, TabStop = false };
        readonly HScrollBar hScroll = new HScrollBar { Dock = DockStyle.Bottom, TabStop = false };

        public C1FlexGrid()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
            TabStop = true;
            BackColor = SystemColors.Window;
            Styles = new CellStyleCollection();
            Rows = new RowCollection(this);
            Cols = new ColumnCollection(this);
            Tree = new GridTree(this);
            MergedRanges = new CellRangeCollection();
            PrintParameters = new GridPrinter(this);
            Cols.Count = 10;
            Rows.Count = 10;
            Controls.Add(vScroll);
            Controls.Add(hScroll);
            vScroll.Scroll += (s, e) => { topRow = e.NewValue; Invalidate(); };
            hScroll.Scroll += (s, e) => { leftX = e.NewValue; Invalidate(); };
        }

        #region Model
        public RowCollection Rows { get; }
        public ColumnCollection Cols { get; }
        public CellStyleCollection Styles { get; }
        public GridTree Tree { get; }
        public CellRangeCollection MergedRanges { get; }
        public GridPrinter PrintParameters { get; }

        Column ColAt(int c) => Cols[c];
        int ColIndex(string name) => Cols[name].Index;

        /// <summary>The value of a cell (Nothing when empty). Set values are converted to the cell's data type (cell style, then column) when they can be.</summary>
        public object this[int row, int col]
        {
            get => Rows[row].GetCell(ColAt(col), false)?.Value;
            set
            {
                var r = Rows[row]; var c = ColAt(col);
                var t = DataTypeOf(r, c);
                // fixed cells hold captions: no conversion, but "" in a typed column is empty as in data cells
                var v = row >= Rows.Fixed ? Coerce(value, t) : value is DBNull || (value as string == "" && t != null && t != typeof(string) && t != typeof(object)) ? null : value;
                r.GetCell(c, true).Value = v;
                if (row == 0 && Rows.Fixed > 0) c.caption = Convert.ToString(v) ?? "";
                Changed();
            }
        }
        public object this[int row, string colName] { get => this[row, ColIndex(colName)]; set => this[row, ColIndex(colName)] = value; }

        Type DataTypeOf(Row r, Column c) => r.GetCell(c, false)?.Style?.DataType ?? r.Style?.DataType ?? c.Style?.DataType ?? c.DataType;
        IDictionary DataMapOf(Row r, Column c) => r.GetCell(c, false)?.Style?.DataMap ?? r.Style?.DataMap ?? c.Style?.DataMap ?? c.DataMap;

        internal static object Coerce(object v, Type t)
        {
            if (v == null || v is DBNull) return null;
            if (t == null || t == typeof(object) || t.IsInstanceOfType(v)) return v;
            if (t == typeof(string)) return Convert.ToString(v, CultureInfo.CurrentCulture);
            var s = v as string;
            if (s != null && s.Trim() == "") return null;
            if (t == typeof(bool))
            {
                if (s != null)
                {
                    if (bool.TryParse(s.Trim(), out var b)) return b;
                    if (double.TryParse(s, NumberStyles.Any, CultureInfo.CurrentCulture, out var d)) return d != 0;
                    return v;
                }
                try { return Convert.ToDouble(v, CultureInfo.CurrentCulture) != 0; } catch { return v; }
            }
            try { return Convert.ChangeType(v, t, CultureInfo.CurrentCulture); } catch { return v; }
        }

        public object GetData(int row, int col) => this[row, col];
        public object GetData(int row, string col) => this[row, col];
        /// <summary>
        /// SetData returns true here even when Coerce could not convert the value and the value is
        /// stored unchanged. C1FlexGrid's SetData instead returns false when the assignment fails.
        /// </summary>
        public bool SetData(int row, int col, object value) { this[row, col] = value; return true; }
        public bool SetData(int row, string col, object value) { this[row, col] = value; return true; }
        /// <summary>Sets every cell of the range to value.</summary>
        public bool SetData(CellRange range, object value) { range.grid = this; range.Data = value; return true; }

        /// <summary>The text a cell shows: its value through the DataMap and Format of its style or column.</summary>
        public string GetDataDisplay(int row, int col)
        {
            var r = Rows[row]; var c = ColAt(col);
            var v = r.GetCell(c, false)?.Value;
            if (v == null) return "";
            var map = DataMapOf(r, c);
            if (map != null)
            {
                foreach (DictionaryEntry en in map)
                    if (Equals(en.Key, v) || Convert.ToString(en.Key, CultureInfo.InvariantCulture) == Convert.ToString(v, CultureInfo.InvariantCulture))
                        return Convert.ToString(en.Value) ?? "";
            }
            var fmt = r.GetCell(c, false)?.Style?.Format ?? c.Format;
            if (!string.IsNullOrEmpty(fmt) && v is IFormattable f && !(v is bool)) return f.ToString(fmt, CultureInfo.CurrentCulture);
            return Convert.ToString(v, CultureInfo.CurrentCulture);
        }
        public string GetDataDisplay(int row, string col) => GetDataDisplay(row, ColIndex(col));

        public object GetUserData(int row, int col) => Rows[row].GetCell(ColAt(col), false)?.UserData;
        public object GetUserData(int row, string col) => GetUserData(row, ColIndex(col));
        public void SetUserData(int row, int col, object data) => Rows[row].GetCell(ColAt(col), true).UserData = data;
        public void SetUserData(int row, string col, object data) => SetUserData(row, ColIndex(col), data);

        public CellStyle GetCellStyle(int row, int col) => Rows[row].GetCell(ColAt(col), false)?.Style;
        public void SetCellStyle(int row, int col, CellStyle style) { Rows[row].GetCell(ColAt(col), true).Style = style; Changed(); }
        public void SetCellStyle(int row, int col, string styleName) => SetCellStyle(row, col, Styles[styleName]);
        public Image GetCellImage(int row, int col) => Rows[row].GetCell(ColAt(col), false)?.Image;
        public void SetCellImage(int row, int col, Image image) { Rows[row].GetCell(ColAt(col), true).Image = image; Changed(); }

        bool IsBoolCell(Row r, Column c) => DataTypeOf(r, c) == typeof(bool);

        /// <summary>A Boolean cell's check follows its value; any other cell keeps the check set on it (None at first).</summary>
        public CheckEnum GetCellCheck(int row, int col)
        {
            var r = Rows[row]; var c = ColAt(col);
            var cell = r.GetCell(c, false);
            if (IsBoolCell(r, c) && (row >= Rows.Fixed || cell?.Value is bool)) return cell?.Value is bool b && b ? CheckEnum.Checked : CheckEnum.Unchecked;
            return cell?.Check ?? CheckEnum.None;
        }
        public void SetCellCheck(int row, int col, CheckEnum check)
        {
            var r = Rows[row]; var c = ColAt(col);
            if (IsBoolCell(r, c) && row >= Rows.Fixed) { if (check != CheckEnum.None) r.GetCell(c, true).Value = check == CheckEnum.Checked; }
            else r.GetCell(c, true).Check = check;
            Changed();
        }

        public CellRange GetCellRange(int row, int col) => new CellRange(this, row, col, row, col);
        public CellRange GetCellRange(int row1, int col1, int row2, int col2) => new CellRange(this, row1, col1, row2, col2);

        /// <summary>Adds a row at the end; the text's tab-separated parts fill its cells from column 0.</summary>
        public Row AddItem(string item) => AddItem(item, Rows.Count);
        public Row AddItem(string item, int index)
        {
            var r = Rows.InsertRow(index);
            var parts = (item ?? "").Split('\t');
            for (int i = 0; i < parts.Length && i < Cols.Count; i++)
                if (parts[i] != "") this[index, i] = parts[i];
            RowsChanged();
            return r;
        }
        public Row AddItem(object[] items) => AddItem(string.Join("\t", items.Select(o => Convert.ToString(o))));
        public void RemoveItem() => RemoveItem(Rows.Count - 1);
        public void RemoveItem(int index)
        {
            if (editor != null) FinishEditing(true);
            Rows.list.RemoveAt(index);
            RowsChanged();
        }
        public void Clear() { foreach (var r in Rows) r.cells.Clear(); Changed(); }

        public string StyleInfo { get; set; } = "";

        /// <summary>
        /// Column layout in the stand-in's plain format (also in /work/coord/c1-columninfo-format.md):
        /// line 1 "colCount,fixedCols"; then one line per column "index|name|caption|width|datatype|options",
        /// options ";"-separated: hidden, readonly, merge, align=TextAlignEnum name, format=.NET format, combo=ComboList.
        /// Blank lines and lines starting with "#" are skipped. Also read: the inline form two designers write,
        /// "count,fixed,...,Columns:i{Width:n;Name:s;Caption:s;Visible:False;AllowEditing:False;DataType:System.Boolean;}" + TAB-separated entries.
        /// </summary>
        public string ColumnInfo
        {
            get
            {
                var lines = new List<string> { Cols.Count + "," + Cols.Fixed };
                foreach (var c in Cols)
                {
                    var opts = new List<string>();
                    if (!c.Visible) opts.Add("hidden");
                    if (!c.AllowEditing) opts.Add("readonly");
                    if (c.AllowMerging) opts.Add("merge");
                    if (c.TextAlign != TextAlignEnum.GeneralCenter) opts.Add("align=" + c.TextAlign);
                    if (!string.IsNullOrEmpty(c.Format)) opts.Add("format=" + c.Format);
                    if (!string.IsNullOrEmpty(c.ComboList)) opts.Add("combo=" + c.ComboList);
                    lines.Add(string.Join("|", c.Index, c.Name, c.caption, c.Width < 0 ? "" : c.Width.ToString(), c.DataType == null ? "" : c.DataType.Name, string.Join(";", opts)));
                }
                return string.Join("\r\n", lines);
            }
            set => ParseColumnInfo(value ?? "");
        }

        void ParseColumnInfo(string text)
        {
            if (text.Contains("Columns:")) { ParseInlineColumnInfo(text); return; }
            var lines = text.Split(new[] { '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries).Select(l => l.Trim()).Where(l => l != "" && !l.StartsWith("#")).ToList();
            if (lines.Count == 0) return;
            var head = lines[0].Split(',');
            Cols.Count = int.Parse(head[0].Trim(), CultureInfo.InvariantCulture);
            if (head.Length > 1) Cols.Fixed = int.Parse(head[1].Trim(), CultureInfo.InvariantCulture);
            foreach (var line in lines.Skip(1))
            {
                var f = line.Split('|');
                string F(int i) => i < f.Length ? f[i].Trim() : "";
                var c = Cols[int.Parse(F(0), CultureInfo.InvariantCulture)];
                c.Name = F(1);
                c.Caption = F(2);
                if (F(3) != "") c.Width = int.Parse(F(3), CultureInfo.InvariantCulture);
                if (F(4) != "") c.DataType = TypeOf(F(4));
                foreach (var opt in F(5).Split(';').Select(o => o.Trim()).Where(o => o != ""))
                {
                    var kv = opt.Split(new[] { '=' }, 2);
                    switch (kv[0].ToLowerInvariant())
                    {
                        case "hidden": c.Visible = false; break;
                        case "readonly": c.AllowEditing = false; break;
                        case "merge": c.AllowMerging = true; break;
                        case "align": c.TextAlign = (TextAlignEnum)Enum.Parse(typeof(TextAlignEnum), kv[1], true); break;
                        case "format": c.Format = kv[1]; break;
                        case "combo": c.ComboList = kv[1]; break;
                        default: throw new FormatException("Unknown ColumnInfo option '" + opt + "'.");
                    }
                }
            }
        }

        void ParseInlineColumnInfo(string text)
        {
            int at = text.IndexOf("Columns:", StringComparison.Ordinal);
            var head = text.Substring(0, at).Split(',');
            Cols.Count = int.Parse(head[0].Trim(), CultureInfo.InvariantCulture);
            if (head.Length > 1 && head[1].Trim() != "") Cols.Fixed = int.Parse(head[1].Trim(), CultureInfo.InvariantCulture);
            foreach (var entry in text.Substring(at + 8).Split('\t').Select(e => e.Trim()).Where(e => e != ""))
            {
                int b = entry.IndexOf('{');
                var c = Cols[int.Parse(entry.Substring(0, b), CultureInfo.InvariantCulture)];
                foreach (var item in SplitOutsideQuotes(entry.Substring(b + 1).TrimEnd('}')))
                {
                    var kv = item.Split(new[] { ':' }, 2);
                    if (kv.Length < 2) continue;
                    var v = kv[1].Trim('"');
                    switch (kv[0].Trim())
                    {
                        case "Width": c.Width = int.Parse(v, CultureInfo.InvariantCulture); break;
                        case "Name": c.Name = v; break;
                        case "Caption": c.Caption = v; break;
                        case "Visible": c.Visible = bool.Parse(v); break;
                        case "AllowEditing": c.AllowEditing = bool.Parse(v); break;
                        case "AllowMerging": c.AllowMerging = bool.Parse(v); break;
                        case "DataType": c.DataType = TypeOf(v); break;
                        case "Format": c.Format = v; break;
                        case "Style":
                        case "StyleFixed":
                            foreach (var sp in v.Split(';').Select(x => x.Split(new[] { ':' }, 2)).Where(x => x.Length == 2))
                            {
                                if (sp[0] == "DataType" && kv[0].Trim() == "Style") c.DataType = TypeOf(sp[1]);
                                else if (sp[0] == "TextAlign" && Enum.TryParse(sp[1], out TextAlignEnum ta)) { if (kv[0].Trim() == "Style") c.TextAlign = ta; else c.TextAlignFixed = ta; }
                                else if (sp[0] == "ImageAlign" && kv[0].Trim() == "Style" && Enum.TryParse(sp[1], out ImageAlignEnum ia)) c.ImageAlign = ia;
                            }
                            break;
                    }
                }
            }
        }

        static IEnumerable<string> SplitOutsideQuotes(string s)
        {
            var part = new System.Text.StringBuilder(); bool q = false;
            foreach (var ch in s)
            {
                if (ch == '"') q = !q;
                if (ch == ';' && !q) { yield return part.ToString(); part.Clear(); } else part.Append(ch);
            }
            if (part.Length > 0) yield return part.ToString();
        }

        static Type TypeOf(string name)
        {
            var t = Type.GetType(name.Contains(".") ? name : "System." + name, false, true);
            if (t == null) throw new FormatException("Unknown ColumnInfo data type '" + name + "'.");
            return t;
        }
        #endregion

        #region Subtotals
        /// <summary>
        /// AggregateEnum.Clear removes the rows earlier Subtotal calls added. With a group column, each run of rows with the same
        /// group value (not crossing an earlier subtotal row of the same or an outer level) gets a subtotal row above it: a node
        /// of the given level holding the group value in the group column and the aggregate of the total column's values
        /// (Sum, Count of non-empty cells, Average; None: no value) in the total column.
        /// </summary>
        public void Subtotal(AggregateEnum function)
        {
            if (function != AggregateEnum.Clear) return;
            Rows.list.RemoveAll(r => r.isSubtotal);
            RowsChanged();
        }
        public void Subtotal(AggregateEnum function, int level, string groupOn, string totalOn) =>
            Subtotal(function, level, Cols[groupOn].Index, string.IsNullOrEmpty(totalOn) ? -1 : Cols[totalOn].Index);
        public void Subtotal(AggregateEnum function, int level, int groupOn, int totalOn)
        {
            if (function == AggregateEnum.Clear) { Subtotal(function); return; }
            var gc = Cols[groupOn]; var tc = totalOn >= 0 ? Cols[totalOn] : null;
            var list = Rows.list;
            int i = Rows.Fixed;
            while (i < list.Count)
            {
                if (list[i].isSubtotal) { i++; continue; }
                int start = i;
                var key = list[i].GetCell(gc, false)?.Value;
                var members = new List<Row>();
                while (i < list.Count)
                {
                    var r = list[i];
                    if (r.isSubtotal) { if (r.level <= level) break; i++; continue; }
                    if (!Equals(r.GetCell(gc, false)?.Value, key)) break;
                    members.Add(r); i++;
                }
                var st = new Row(this) { isSubtotal = true, isNode = true, level = level };
                st.Style = Styles.Add("Subtotal" + level);
                list.Insert(start, st);
                i++;
                st.GetCell(gc, true).Value = key;
                if (tc != null && function != AggregateEnum.None)
                {
                    var vals = members.Select(r => r.GetCell(tc, false)?.Value).Where(v => v != null && Convert.ToString(v) != "").ToList();
                    var nums = vals.Select(v => double.TryParse(Convert.ToString(v, CultureInfo.CurrentCulture), NumberStyles.Any, CultureInfo.CurrentCulture, out var d) ? (double?)d : null).Where(d => d.HasValue).Select(d => d.Value).ToList();
                    object agg = null;
                    if (function == AggregateEnum.Sum) agg = nums.Sum();
                    else if (function == AggregateEnum.Count) agg = (double)vals.Count;
                    else if (function == AggregateEnum.Average) agg = nums.Count > 0 ? nums.Average() : 0d;
                    st.GetCell(tc, true).Value = agg;
                }
            }
            RowsChanged();
        }
        #endregion

        #region Merging
        public AllowMergingEnum AllowMerging { get; set; } = AllowMergingEnum.None;
        public AllowMergingEnum AllowMergingFixed { get; set; } = AllowMergingEnum.None;

        /// <summary>
        /// The block of cells drawn as one with (row, col): Custom uses MergedRanges; Free (and Nodes) joins neighbours of equal
        /// non-empty text down a column whose AllowMerging is set, else across a row whose AllowMerging is set; Nodes also
        /// lets a node row's text run over the empty cells to its right; Spill lets any text run over empty cells to its right;
        /// FixedOnly merges fixed cells only. Fixed cells follow AllowMergingFixed, the others AllowMerging.
        /// </summary>
        public CellRange GetMergedRange(int row, int col)
        {
            var single = GetCellRange(row, col);
            bool isFixed = row < Rows.Fixed || col < Cols.Fixed;
            var mode = isFixed ? AllowMergingFixed : AllowMerging;
            if (mode == AllowMergingEnum.FixedOnly) mode = isFixed ? AllowMergingEnum.Free : AllowMergingEnum.None;
            switch (mode)
            {
                case AllowMergingEnum.Custom:
                    int k = MergedRanges.IndexOf(row, col);
                    if (k < 0) return single;
                    var m = MergedRanges[k]; m.grid = this; return m;
                case AllowMergingEnum.Spill:
                    return SpillRange(row, col) ?? single;
                case AllowMergingEnum.Free:
                case AllowMergingEnum.Nodes:
                    if (mode == AllowMergingEnum.Nodes && Rows[row].isNode) { var sp = SpillRange(row, col); if (sp != null) return sp.Value; }
                    var text = GetDataDisplay(row, col);
                    if (text == "") return single;
                    bool Same(int r, int c) => r >= 0 && c >= 0 && r < Rows.Count && c < Cols.Count && (r < Rows.Fixed || c < Cols.Fixed) == isFixed && GetDataDisplay(r, c) == text;
                    if (Cols[col].AllowMerging)
                    {
                        int r1 = row, r2 = row;
                        while (Same(r1 - 1, col) && IsShown(r1 - 1)) r1--;
                        while (Same(r2 + 1, col) && IsShown(r2 + 1)) r2++;
                        if (r1 != r2) return GetCellRange(r1, col, r2, col);
                    }
                    if (Rows[row].AllowMerging)
                    {
                        int c1 = col, c2 = col;
                        while (Same(row, c1 - 1) && Cols[c1 - 1].Visible) c1--;
                        while (Same(row, c2 + 1) && Cols[c2 + 1].Visible) c2++;
                        return GetCellRange(row, c1, row, c2);
                    }
                    return single;
                default:
                    return single;
            }
        }

        CellRange? SpillRange(int row, int col)
        {
            int c1 = col;
            while (c1 > 0 && GetDataDisplay(row, c1) == "") c1--;
            if (GetDataDisplay(row, c1) == "") return null;
            int c2 = c1;
            while (c2 + 1 < Cols.Count && GetDataDisplay(row, c2 + 1) == "") c2++;
            if (col > c2 || c1 == c2) return null;
            return GetCellRange(row, c1, row, c2);
        }
        #endregion

        #region Outline
        /// <summary>True when the row shows: Visible, and no collapsed node above it holds it.</summary>
        public bool IsShown(int rowIndex)
        {
            var list = Rows.list;
            if (!list[rowIndex].Visible) return false;
            return !HiddenByTree()[rowIndex];
        }
        bool[] hiddenCache;
        bool[] HiddenByTree()
        {
            if (hiddenCache != null && hiddenCache.Length == Rows.Count) return hiddenCache;
            var list = Rows.list;
            var hidden = new bool[list.Count];
            int? hideAbove = null;
            for (int i = 0; i < list.Count; i++)
            {
                var r = list[i];
                if (i < Rows.Fixed) continue;
                if (r.isNode && hideAbove != null && r.level <= hideAbove) hideAbove = null;
                hidden[i] = hideAbove != null;
                if (!hidden[i] && r.isNode && r.collapsed) hideAbove = r.level;
            }
            return hiddenCache = hidden;
        }
        #endregion

        #region Cursor and events
        public event RowColEventHandler BeforeEdit, StartEdit, AfterEdit, CellButtonClick;
        public event ValidateEditEventHandler ValidateEdit;
        public event RangeEventHandler AfterRowColChange;
        public event OwnerDrawCellEventHandler OwnerDrawCell;

        public int Row { get => row; set => Select(value, col); }
        public int Col { get => col; set => Select(row, value); }
        /// <summary>
        /// RowSel and ColSel always equal Row and Col here, and Selection is always the single
        /// cursor cell, so this stub has no extended selection. In C1FlexGrid, RowSel and ColSel
        /// can be set on their own and mark the far corner of a multi-cell selection.
        /// </summary>
        public int RowSel => row;
        public int ColSel => col;
        public CellRange Selection => GetCellRange(row, col);
        /// <summary>Moves the cursor; AfterRowColChange fires when it changes.</summary>
        public void Select(int newRow, int newCol)
        {
            MoveCursor(Math.Max(-1, Math.Min(newRow, Rows.Count - 1)), Math.Max(-1, Math.Min(newCol, Cols.Count - 1)));
            if (row >= 0) ShowCell(row, Math.Max(col, 0));
        }
        void MoveCursor(int newRow, int newCol)
        {
            if (newRow == row && newCol == col) return;
            if (editor != null) FinishEditing(false);
            var old = new CellRange(this, row, col, row, col);
            row = newRow; col = newCol;
            Invalidate();
            AfterRowColChange?.Invoke(this, new RangeEventArgs(old, new CellRange(this, row, col, row, col)));
        }
        /// <summary>The row and column under the mouse (-1 when none).</summary>
        public int MouseRow => lastMouseRow;
        public int MouseCol => lastMouseCol;
        /// <summary>
        /// TopRow is read-only here and only follows the vertical scroll bar. LeftCol is always the
        /// first scrollable column, RightCol the last column and BottomRow the last row, however
        /// the grid is scrolled. In C1FlexGrid these give the rows and columns actually visible in
        /// the control, and TopRow and LeftCol can be set to scroll it.
        /// </summary>
        public int TopRow => topRow;
        public int LeftCol => Cols.Fixed;
        public int RightCol => Cols.Count - 1;
        public int BottomRow => Rows.Count - 1;

        internal void Changed() { hiddenCache = null; if (redraw && updating == 0) Invalidate(); }
        /// <summary>After rows or columns come or go: a cursor past the end moves to the last row (column); with rows below the fixed ones it
        /// goes to the first of them when it was on none or on a fixed row; with none it is -1. AfterRowColChange fires when it moves.</summary>
        internal void RowsChanged()
        {
            int r = Math.Min(row, Rows.Count - 1), c = col;
            if (Rows.Count <= Rows.Fixed) r = -1;
            else if (r < Rows.Fixed) r = Rows.Fixed;
            if (r >= 0 && c < 0 && Cols.Count > 0) c = Math.Min(Cols.Fixed, Cols.Count - 1);
            MoveCursor(r, c);
            Changed();
        }
        internal void ColsChanged()
        {
            int c = Math.Min(col, Cols.Count - 1);
            if (c < 0 && Cols.Count > 0 && row >= 0) c = Math.Min(Cols.Fixed, Cols.Count - 1);
            MoveCursor(row, c);
            Changed();
        }
        #endregion

        #region Looks and simple settings
        public bool Redraw { get => redraw; set { redraw = value; if (value) Invalidate(); } }
        public void BeginUpdate() { updating++; }
        public void EndUpdate() { if (updating > 0) updating--; Changed(); }
        public void BeginInit() { updating++; }
        public void EndInit() { if (updating > 0) updating--; RowsChanged(); }
        public bool AllowEditing { get; set; } = true;
        public DrawModeEnum DrawMode { get; set; }
        public SelectionModeEnum SelectionMode { get; set; }
        public KeyActionEnum KeyActionEnter { get; set; } = KeyActionEnum.MoveDown;
        public KeyActionEnum KeyActionTab { get; set; } = KeyActionEnum.None;
        public bool ExtendLastCol { get; set; }
        public AllowDraggingEnum AllowDragging { get; set; }
        public bool AllowFiltering { get; set; }
        public AllowFreezingEnum AllowFreezing { get; set; }
        public AllowResizingEnum AllowResizing { get; set; }
        public AllowSortingEnum AllowSorting { get; set; }
        public AutoSearchEnum AutoSearch { get; set; }
        public double AutoSearchDelay { get; set; }
        public Util.BaseControls.BorderStyleEnum BorderStyle { get; set; }
        public DropModeEnum DropMode { get; set; }
        public FocusRectEnum FocusRect { get; set; }
        public HighLightEnum HighLight { get; set; } = HighLightEnum.Always;
        public bool ShowCellLabels { get; set; }
        public ShowSortPositionEnum ShowSortPosition { get; set; }
        public ShowThemedHeadersEnum ShowThemedHeaders { get; set; }
        public VisualStyle VisualStyle { get; set; }
        #endregion
    }
}
