// Stands in for ComponentOne's C1FlexGrid model (C1.Win.C1FlexGrid): rows, columns, cell styles, ranges, outline nodes, enums and event args, as 004_SysReports uses them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;

namespace C1.Win.C1FlexGrid
{
    public enum AllowMergingEnum { None, Free, FixedOnly, Spill, Nodes, Custom }
    public enum AggregateEnum { None, Clear, Sum, Count, Average }
    public enum CheckEnum { None, Checked, Unchecked }
    // -1 (no named member) means "not set" to the program (MySysReportField).
    public enum TextAlignEnum { LeftTop, LeftCenter, LeftBottom, CenterTop, CenterCenter, CenterBottom, RightTop, RightCenter, RightBottom, GeneralTop, GeneralCenter, GeneralBottom }
    public enum ImageAlignEnum { LeftCenter, CenterCenter, RightCenter }
    [Flags] public enum TreeStyleFlags { None = 0, Lines = 1, Symbols = 2, ButtonBar = 4, Leaf = 8, Simple = Lines | Symbols, Complete = Lines | Symbols | ButtonBar, CompleteLeaf = Complete | Leaf }
    public enum NodeMoveEnum { MoveUp, MoveDown, MoveFirst, MoveLast }
    public enum DrawModeEnum { Normal, OwnerDraw }
    // Other bits (the program also passes 64) are accepted and ignored.
    [Flags] public enum PrintGridFlags { None = 0, FitToPageWidth = 1, ShowPreviewDialog = 2, ShowPageSetupDialog = 4, ShowPrintDialog = 8 }
    [Flags] public enum FileFlags { None = 0, IncludeFixedCells = 1, ExcludeEmptyRows = 2, VisibleOnly = 4 }
    // Designer-only settings (looks): accepted, no effect.
    public enum AllowDraggingEnum { None, Columns, Rows, Both }
    public enum AllowFreezingEnum { None, Columns, Rows, Both }
    public enum AllowResizingEnum { None, Columns, Rows, Both }
    public enum AllowSortingEnum { None, SingleColumn, MultiColumn }
    public enum AutoSearchEnum { None, FromTop, FromCursor }
    public enum DropModeEnum { None, Manual }
    public enum FocusRectEnum { None, Light, Solid }
    public enum HighLightEnum { Never, Always, WithFocus }
    public enum KeyActionEnum { None, MoveDown, MoveAcross }
    public enum SelectionModeEnum { Default, Cell, Row }
    public enum ShowSortPositionEnum { None, Top, Bottom }
    public enum ShowThemedHeadersEnum { None, Rows, Columns, Both }
    public enum VisualStyle { Custom, System, Office2007Blue, Office2007Black }

    public class RowColEventArgs : EventArgs
    {
        public RowColEventArgs(int row, int col) { Row = row; Col = col; }
        public int Row { get; }
        public int Col { get; }
        public bool Cancel { get; set; }
    }
    public class ValidateEditEventArgs : RowColEventArgs
    {
        public ValidateEditEventArgs(int row, int col) : base(row, col) { }
    }
    public class RangeEventArgs : EventArgs
    {
        public RangeEventArgs(CellRange oldRange, CellRange newRange) { OldRange = oldRange; NewRange = newRange; }
        public CellRange OldRange { get; }
        public CellRange NewRange { get; }
        public bool Cancel { get; set; }
    }
    public class OwnerDrawCellEventArgs : EventArgs
    {
        public OwnerDrawCellEventArgs(Graphics g, int row, int col, Rectangle bounds, string text, CellStyle style) { Graphics = g; Row = row; Col = col; Bounds = bounds; Text = text; Style = style; }
        public Graphics Graphics { get; }
        public int Row { get; }
        public int Col { get; }
        public Rectangle Bounds { get; }
        public string Text { get; set; }
        public CellStyle Style { get; set; }
        public bool Handled { get; set; }
    }
    public delegate void RowColEventHandler(object sender, RowColEventArgs e);
    public delegate void ValidateEditEventHandler(object sender, ValidateEditEventArgs e);
    public delegate void RangeEventHandler(object sender, RangeEventArgs e);
    public delegate void OwnerDrawCellEventHandler(object sender, OwnerDrawCellEventArgs e);

    /// <summary>A named set of cell looks; unset members fall back to the next style (cell, row, column, grid).</summary>
    public class CellStyle
    {
        internal CellStyle(string name) { Name = name; }
        public string Name { get; }
        public Color BackColor { get; set; } = Color.Empty;
        public Color ForeColor { get; set; } = Color.Empty;
        public Font Font { get; set; }
        public bool WordWrap { get; set; }
        public Type DataType { get; set; }
        public IDictionary DataMap { get; set; }
        public string Format { get; set; }
        internal TextAlignEnum? textAlign;
        public TextAlignEnum TextAlign { get => textAlign ?? TextAlignEnum.GeneralCenter; set => textAlign = value; }
        internal ImageAlignEnum? imageAlign;
        public ImageAlignEnum ImageAlign { get => imageAlign ?? ImageAlignEnum.LeftCenter; set => imageAlign = value; }
        /// <summary>Styles StyleNew makes for one row, column or range (not shared by name).</summary>
        internal bool IsOwn => Name.StartsWith("_");
        internal static CellStyle NewOwn(CellStyle basedOn)
        {
            var s = new CellStyle("_" + Guid.NewGuid().ToString("N"));
            if (basedOn != null)
            {
                s.BackColor = basedOn.BackColor; s.ForeColor = basedOn.ForeColor; s.Font = basedOn.Font; s.WordWrap = basedOn.WordWrap;
                s.DataType = basedOn.DataType; s.DataMap = basedOn.DataMap; s.Format = basedOn.Format; s.textAlign = basedOn.textAlign; s.imageAlign = basedOn.imageAlign;
            }
            return s;
        }
    }

    public class CellStyleCollection : IEnumerable<CellStyle>
    {
        readonly List<CellStyle> list = new List<CellStyle>();
        internal CellStyleCollection()
        {
            Normal = Add("Normal"); Fixed = Add("Fixed"); Alternate = Add("Alternate"); Highlight = Add("Highlight");
            Normal.BackColor = SystemColors.Window; Normal.ForeColor = SystemColors.WindowText;
            Fixed.BackColor = SystemColors.Control; Fixed.ForeColor = SystemColors.ControlText;
            Highlight.BackColor = SystemColors.Highlight; Highlight.ForeColor = SystemColors.HighlightText;
        }
        public CellStyle Normal { get; }
        public CellStyle Fixed { get; }
        public CellStyle Alternate { get; }
        public CellStyle Highlight { get; }
        public int Count => list.Count;
        /// <summary>Adds a named style; a name already there gives back that style.</summary>
        public CellStyle Add(string name)
        {
            var s = this[name];
            if (s == null) list.Add(s = new CellStyle(name));
            return s;
        }
        /// <summary>The style of that name (case-insensitive), or Nothing.</summary>
        public CellStyle this[string name] => list.FirstOrDefault(s => string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase));
        public bool Contains(string name) => this[name] != null;
        public IEnumerator<CellStyle> GetEnumerator() => list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => list.GetEnumerator();
    }

    /// <summary>A block of cells (r1, c1) to (r2, c2) of a grid.</summary>
    public struct CellRange
    {
        public int r1, c1, r2, c2;
        internal C1FlexGrid grid;
        internal CellRange(C1FlexGrid g, int row1, int col1, int row2, int col2)
        {
            grid = g; r1 = Math.Min(row1, row2); r2 = Math.Max(row1, row2); c1 = Math.Min(col1, col2); c2 = Math.Max(col1, col2);
        }
        public int TopRow => r1;
        public int BottomRow => r2;
        public int LeftCol => c1;
        public int RightCol => c2;
        public bool IsSingleCell => r1 == r2 && c1 == c2;
        public bool Contains(int row, int col) => row >= r1 && row <= r2 && col >= c1 && col <= c2;
        /// <summary>The own style of the first cell; setting it sets every cell of the range.</summary>
        public CellStyle Style
        {
            get => grid?.GetCellStyle(r1, c1);
            set { for (int r = r1; r <= r2; r++) for (int c = c1; c <= c2; c++) grid.SetCellStyle(r, c, value); }
        }
        /// <summary>The range's own style: made from the first cell's style (and given to every cell) unless the cell already has its own.</summary>
        public CellStyle StyleNew
        {
            get
            {
                var s = Style;
                if (s == null || !s.IsOwn) { s = CellStyle.NewOwn(s); Style = s; }
                return s;
            }
        }
        /// <summary>The value of the first cell; setting it sets every cell.</summary>
        public object Data
        {
            get => grid[r1, c1];
            set { for (int r = r1; r <= r2; r++) for (int c = c1; c <= c2; c++) grid[r, c] = value; }
        }
        public override string ToString() => $"({r1},{c1})-({r2},{c2})";
    }

    public class CellRangeCollection : IEnumerable<CellRange>
    {
        readonly List<CellRange> list = new List<CellRange>();
        public int Count => list.Count;
        public CellRange this[int index] => list[index];
        public int Add(CellRange range) { list.Add(range); return list.Count - 1; }
        public void Clear() => list.Clear();
        public void RemoveAt(int index) => list.RemoveAt(index);
        internal int IndexOf(int row, int col) => list.FindIndex(r => r.Contains(row, col));
        public IEnumerator<CellRange> GetEnumerator() => list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => list.GetEnumerator();
    }

    /// <summary>What rows and columns share.</summary>
    public abstract class RowCol
    {
        internal readonly C1FlexGrid grid;
        internal RowCol(C1FlexGrid g) { grid = g; }
        bool visible = true;
        public bool Visible { get => visible; set { visible = value; grid.Changed(); } }
        public bool AllowEditing { get; set; } = true;
        public bool AllowMerging { get; set; }
        public CellStyle Style { get; set; }
        /// <summary>The row's (column's) own style, made from its current style unless it has its own already.</summary>
        public CellStyle StyleNew => Style != null && Style.IsOwn ? Style : (Style = CellStyle.NewOwn(Style));
        public object UserData { get; set; }
        public abstract int Index { get; }
    }

    internal class Cell
    {
        public object Value, UserData;
        public CheckEnum Check;
        public Image Image;
        public CellStyle Style;
    }

    public class Row : RowCol
    {
        internal readonly Dictionary<Column, Cell> cells = new Dictionary<Column, Cell>();
        internal bool isNode, collapsed, isSubtotal;
        internal int level;
        internal Row(C1FlexGrid g) : base(g) { Node = new Node(this); }
        public override int Index => grid.Rows.IndexOf(this);
        int height = -1;
        public int Height { get => height; set { height = value; grid.Changed(); } }
        public int HeightDisplay => Height > 0 ? Height : grid.Rows.DefaultSize;
        /// <summary>True for outline rows (tree nodes, subtotal rows).</summary>
        public bool IsNode { get => isNode; set { isNode = value; grid.Changed(); } }
        /// <summary>The row's outline node (also there when IsNode is False: it keeps the level).</summary>
        public Node Node { get; }
        /// <summary>True for a row that Subtotal added.</summary>
        public bool IsSubtotal => isSubtotal;
        public object this[int col] { get => grid[Index, col]; set => grid[Index, col] = value; }
        public object this[string col] { get => grid[Index, col]; set => grid[Index, col] = value; }
        internal Cell GetCell(Column c, bool create)
        {
            if (!cells.TryGetValue(c, out var cell) && create) cells[c] = cell = new Cell();
            return cell;
        }
    }

    public class Column : RowCol
    {
        internal Column(C1FlexGrid g) : base(g) { }
        internal string caption = "";
        public override int Index => grid.Cols.IndexOf(this);
        public string Name { get; set; } = "";
        /// <summary>The header text, kept in fixed row 0.</summary>
        public string Caption
        {
            get => grid.Rows.Fixed > 0 && grid.Rows.Count > 0 ? Convert.ToString(grid[0, Index]) : caption;
            set { caption = value ?? ""; if (grid.Rows.Fixed > 0 && grid.Rows.Count > 0) grid.Rows[0].GetCell(this, true).Value = caption; grid.Changed(); }
        }
        /// <summary>-1 means the default width (Cols.DefaultSize).</summary>
        int width = -1;
        public int Width { get => width; set { width = value; grid.Changed(); } }
        public int WidthDisplay { get => Width >= 0 ? Width : grid.Cols.DefaultSize; set => Width = value; }
        public Type DataType { get; set; }
        public IDictionary DataMap { get; set; }
        public string Format { get; set; } = "";
        public TextAlignEnum TextAlign { get; set; } = TextAlignEnum.GeneralCenter;
        public TextAlignEnum TextAlignFixed { get; set; } = TextAlignEnum.CenterCenter;
        public ImageAlignEnum ImageAlign { get; set; } = ImageAlignEnum.LeftCenter;
        /// <summary>"..." shows a cell button (CellButtonClick); "a|b|c" edits with a list.</summary>
        public string ComboList { get; set; } = "";
        /// <summary>Moves the column (with its cells) to position index.</summary>
        public void Move(int index) => grid.Cols.Move(this, index);
    }

    public class RowCollection : IEnumerable<Row>
    {
        readonly C1FlexGrid grid;
        internal readonly List<Row> list = new List<Row>();
        int fixedCount = 1;
        internal RowCollection(C1FlexGrid g) { grid = g; }
        public int Count
        {
            get => list.Count;
            set
            {
                if (value < 0) throw new ArgumentOutOfRangeException(nameof(value));
                while (list.Count > value) list.RemoveAt(list.Count - 1);
                while (list.Count < value) InsertRow(list.Count);
                grid.RowsChanged();
            }
        }
        public int Fixed { get => fixedCount; set { fixedCount = Math.Max(0, value); grid.RowsChanged(); } }
        public int Frozen { get; set; }
        public int DefaultSize { get; set; } = 20;
        public Row this[int index] => list[index];
        public int IndexOf(Row r) => list.IndexOf(r);
        public Row Add() { var r = InsertRow(list.Count); grid.RowsChanged(); return r; }
        public Row Insert(int index) { var r = InsertRow(index); grid.RowsChanged(); return r; }
        public void Remove(int index) => grid.RemoveItem(index);
        internal Row InsertRow(int index)
        {
            var r = new Row(grid);
            list.Insert(index, r);
            if (index == 0 && fixedCount > 0)
                foreach (var c in grid.Cols) if (c.caption != "") r.GetCell(c, true).Value = c.caption;
            return r;
        }
        public IEnumerator<Row> GetEnumerator() => list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => list.GetEnumerator();
    }

    public class ColumnCollection : IEnumerable<Column>
    {
        readonly C1FlexGrid grid;
        readonly List<Column> list = new List<Column>();
        int fixedCount = 1;
        internal ColumnCollection(C1FlexGrid g) { grid = g; }
        public int Count
        {
            get => list.Count;
            set
            {
                if (value < 0) throw new ArgumentOutOfRangeException(nameof(value));
                while (list.Count > value) { var c = list[list.Count - 1]; list.RemoveAt(list.Count - 1); foreach (var r in grid.Rows) r.cells.Remove(c); }
                while (list.Count < value) list.Add(new Column(grid));
                grid.ColsChanged();
            }
        }
        public int Fixed { get => fixedCount; set { fixedCount = Math.Max(0, value); grid.ColsChanged(); } }
        public int Frozen { get; set; }
        public int DefaultSize { get; set; } = 100;
        public Column this[int index] => list[index];
        /// <summary>The column of that name (case-insensitive); an unknown name throws.</summary>
        public Column this[string name]
        {
            get
            {
                int i = IndexOf(name);
                if (i < 0) throw new ArgumentException("No column named '" + name + "'.", nameof(name));
                return list[i];
            }
        }
        public bool Contains(string name) => IndexOf(name) >= 0;
        public int IndexOf(string name) => string.IsNullOrEmpty(name) ? -1 : list.FindIndex(c => string.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase));
        public int IndexOf(Column c) => list.IndexOf(c);
        internal void Move(Column c, int index)
        {
            list.Remove(c);
            list.Insert(Math.Max(0, Math.Min(index, list.Count)), c);
            grid.ColsChanged();
        }
        public IEnumerator<Column> GetEnumerator() => list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => list.GetEnumerator();
    }

    /// <summary>A row's place in the outline tree: a node's children are the nodes below it of a deeper level, up to the next node of its level or above.</summary>
    public class Node
    {
        readonly Row row;
        internal Node(Row r) { row = r; }
        public Row Row => row;
        public int Level { get => row.level; set { row.level = Math.Max(0, value); row.grid.Changed(); } }
        public bool Collapsed { get => row.collapsed; set { row.collapsed = value; row.grid.Changed(); } }
        public bool Expanded { get => !Collapsed; set => Collapsed = !value; }
        List<Row> Rows => row.grid.Rows.list;
        /// <summary>Index after the last row of this node's block (the node and everything under it).</summary>
        internal int BlockEnd(int start)
        {
            int i = start + 1;
            while (i < Rows.Count && !(Rows[i].isNode && Rows[i].level <= row.level)) i++;
            return i;
        }
        public Node Parent
        {
            get
            {
                for (int i = row.Index - 1; i >= 0; i--)
                    if (Rows[i].isNode && Rows[i].level < row.level) return Rows[i].Node;
                return null;
            }
        }
        /// <summary>The direct child nodes.</summary>
        public Node[] Nodes
        {
            get
            {
                int start = row.Index;
                var kids = new List<Node>();
                for (int i = start + 1; i < BlockEnd(start); i++)
                    if (Rows[i].isNode && Rows[i].Node.Parent == this) kids.Add(Rows[i].Node);
                return kids.ToArray();
            }
        }
        /// <summary>How many direct child nodes.</summary>
        public int Children => Nodes.Length;
        Node[] Siblings()
        {
            var p = Parent;
            if (p != null) return p.Nodes;
            return Rows.Where(r => r.isNode && r.Node.Parent == null).Select(r => r.Node).ToArray();
        }
        /// <summary>Moves this node, with everything under it, among its siblings. The grid's cursor follows it.</summary>
        public bool Move(NodeMoveEnum how)
        {
            var sib = Siblings();
            int me = Array.IndexOf(sib, this);
            int target;
            switch (how)
            {
                case NodeMoveEnum.MoveUp: target = me - 1; break;
                case NodeMoveEnum.MoveDown: target = me + 1; break;
                case NodeMoveEnum.MoveFirst: target = 0; break;
                default: target = sib.Length - 1; break;
            }
            if (me < 0 || target < 0 || target >= sib.Length || target == me) return false;
            var grid = row.grid;
            bool wasCurrent = grid.Row == row.Index;
            int start = row.Index, end = BlockEnd(start);
            var block = Rows.GetRange(start, end - start);
            var other = sib[target].Row;
            int insertAt;
            if (target < me) insertAt = other.Index;                       // before the target's block
            else insertAt = other.Node.BlockEnd(other.Index) - block.Count; // after the target's block
            Rows.RemoveRange(start, block.Count);
            Rows.InsertRange(insertAt, block);
            grid.RowsChanged();
            if (wasCurrent) grid.Row = row.Index;
            return true;
        }
        /// <summary>Expands the nodes above this one and scrolls its row into view.</summary>
        public void EnsureVisible()
        {
            for (var p = Parent; p != null; p = p.Parent) p.Collapsed = false;
            row.grid.ShowCell(row.Index, Math.Max(0, row.grid.Tree.Column));
        }
        public object Data { get => row.grid[row.Index, Math.Max(0, row.grid.Tree.Column)]; set => row.grid[row.Index, Math.Max(0, row.grid.Tree.Column)] = value; }
    }

    public class GridTree
    {
        readonly C1FlexGrid grid;
        internal GridTree(C1FlexGrid g) { grid = g; }
        int column = -1;
        /// <summary>The column that shows the outline (-1: none).</summary>
        public int Column { get => column; set { column = value; grid.Changed(); } }
        public TreeStyleFlags Style { get; set; } = TreeStyleFlags.Complete;
        public Color LineColor { get; set; } = Color.DarkGray;
        public DashStyle LineStyle { get; set; } = DashStyle.Dot;
        public int Indent { get; set; } = 14;
        /// <summary>Collapses the nodes of that level and deeper, expands those above.</summary>
        public void Show(int level)
        {
            foreach (var r in grid.Rows) if (r.isNode) r.collapsed = r.level >= level;
            grid.Changed();
        }
    }
}

namespace C1.Win.C1FlexGrid.Util.BaseControls
{
    public enum BorderStyleEnum { None, FixedSingle, Fixed3D, Single, XpThemes }
}
