// Stands in for ComponentOne's list combo (C1.Win.C1List.C1Combo): a drop-down list whose items are rows of columns, added as text split by AddItemSeparator.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace C1.Win.C1List
{
    public enum DataModeEnum { Normal, AddItem }
    public enum ComboStyleEnum { DropdownCombo, SimpleCombo, DropdownList }
    public enum LineStyleEnum { None, Single, Double }

    public class RowDivider { public LineStyleEnum Style { get; set; } public Color Color { get; set; } }

    /// <summary>A column of the combo's rows: Value is the current row's cell, CellText(row) any row's.</summary>
    public class C1DataColumn
    {
        readonly C1Combo combo; readonly int index;
        internal C1DataColumn(C1Combo c, int i) { combo = c; index = i; }
        public string Caption { get; set; } = "";
        public object Value => combo.Row >= 0 ? CellText(combo.Row) : null;
        public string Text => Convert.ToString(Value) ?? "";
        public string CellText(int row) => combo.Cell(row, index);
        public object CellValue(int row) => combo.Cell(row, index);
    }

    public class C1DisplayColumn
    {
        readonly C1Combo combo; bool visible = true;
        internal C1DisplayColumn(C1Combo c) { combo = c; }
        public bool Visible { get => visible; set { visible = value; combo.RefreshShownItems(); } }
        public int Width { get; set; }
    }

    public class Split
    {
        readonly C1Combo combo;
        internal Split(C1Combo c) { combo = c; }
        public IList<C1DisplayColumn> DisplayColumns => combo.DisplayColumnList();
    }

    public class C1Combo : ComboBox, ISupportInitialize
    {
        internal class ComboRow
        {
            public string[] Cells; public C1Combo Owner;
            public override string ToString()
            {
                var shown = Cells.Where((t, i) => i >= Owner.displayColumns.Count || Owner.displayColumns[i].Visible);
                return string.Join("  ", shown);
            }
        }
        readonly List<C1DisplayColumn> displayColumns = new List<C1DisplayColumn>();
        readonly List<C1DataColumn> columns = new List<C1DataColumn>();

        public C1Combo()
        {
            DropDownStyle = ComboBoxStyle.DropDownList;
            DrawMode = DrawMode.OwnerDrawFixed;
            Splits = new[] { new Split(this) };
        }

        // Mono draws its own rows no taller than ItemHeight, leaving them blank where the font is taller, and not right
        // to left: the rows are drawn here, at least as tall as the font, in the control's reading order.
        public new int ItemHeight { get => base.ItemHeight; set => base.ItemHeight = Math.Max(value, Font.Height); }
        protected override void OnFontChanged(EventArgs e)
        {
            base.OnFontChanged(e);
            ItemHeight = base.ItemHeight;
        }
        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            e.DrawBackground();
            if (e.Index >= 0 && e.Index < Items.Count)
                using (var format = new StringFormat(StringFormatFlags.NoWrap) { LineAlignment = StringAlignment.Center, Trimming = StringTrimming.EllipsisCharacter })
                using (var brush = new SolidBrush(e.ForeColor))
                {
                    if (RightToLeft == RightToLeft.Yes) format.FormatFlags |= StringFormatFlags.DirectionRightToLeft;
                    e.Graphics.DrawString(GetItemText(Items[e.Index]), e.Font, brush, Rectangle.Inflate(e.Bounds, -2, 0), format);
                }
            e.DrawFocusRectangle();
            base.OnDrawItem(e);
        }

        internal string Cell(int row, int col)
        {
            var r = (ComboRow)Items[row];
            return col < r.Cells.Length ? r.Cells[col] : "";
        }
        int ColumnCount => Math.Max(columns.Count, Items.Cast<ComboRow>().Select(r => r.Cells.Length).DefaultIfEmpty(0).Max());
        internal IList<C1DisplayColumn> DisplayColumnList()
        {
            while (displayColumns.Count < ColumnCount) displayColumns.Add(new C1DisplayColumn(this));
            return displayColumns.AsReadOnly();
        }
        internal void RefreshShownItems() => RefreshItems();

        /// <summary>The columns of the rows; Columns(i) exists for any i (empty cells beyond a row's parts).</summary>
        public C1DataColumn[] Columns
        {
            get { while (columns.Count < Math.Max(ColumnCount, 8)) columns.Add(new C1DataColumn(this, columns.Count)); return columns.ToArray(); }
        }
        public Split[] Splits { get; }

        public char AddItemSeparator { get; set; } = ';';
        /// <summary>Adds a row: the text split by AddItemSeparator gives its cells.</summary>
        public void AddItem(string item) { Items.Add(new ComboRow { Owner = this, Cells = (item ?? "").Split(AddItemSeparator) }); DisplayColumnList(); }
        public void RemoveItem(int index) => Items.RemoveAt(index);
        public void ClearItems() => Items.Clear();
        public int ListCount => Items.Count;
        /// <summary>The current row (-1: none); setting it raises RowChange when it changes.</summary>
        public int Row { get => SelectedIndex; set => SelectedIndex = value; }
        public int Bookmark { get => SelectedIndex; set => SelectedIndex = value; }
        public event EventHandler RowChange;
        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
            RowChange?.Invoke(this, e);
        }
        bool suspended;
        /// <summary>
        /// Here this only holds back redrawing of the list through BeginUpdate and EndUpdate, since
        /// the stub binds to no data source; ComponentOne's C1Combo suspends its data binding.
        /// </summary>
        public void SuspendBinding() { if (!suspended) BeginUpdate(); suspended = true; }
        public void ResumeBinding() { if (suspended) EndUpdate(); suspended = false; }
        public void BeginInit() { }
        public void EndInit() { }

        ComboStyleEnum comboStyle = ComboStyleEnum.DropdownList;
        public ComboStyleEnum ComboStyle
        {
            get => comboStyle;
            set { comboStyle = value; DropDownStyle = value == ComboStyleEnum.DropdownList ? ComboBoxStyle.DropDownList : value == ComboStyleEnum.SimpleCombo ? ComboBoxStyle.Simple : ComboBoxStyle.DropDown; }
        }
        // Looks only: accepted, no effect.
        public DataModeEnum DataMode { get; set; }
        public bool ColumnHeaders { get; set; }
        public bool ExtendRightColumn { get; set; }
        public BorderStyle BorderStyle { get; set; }
        public string Caption { get; set; } = "";
        public int CaptionHeight { get; set; }
        public CharacterCasing CharacterCasing { get; set; }
        public int ColumnCaptionHeight { get; set; }
        public int ColumnFooterHeight { get; set; }
        public int ContentHeight { get; set; }
        public Color DeadAreaBackColor { get; set; }
        public Color EditorBackColor { get; set; }
        public Font EditorFont { get; set; }
        public Color EditorForeColor { get; set; }
        public List<Image> Images { get; } = new List<Image>();
        public bool LimitToList { get; set; }
        public long MatchEntryTimeout { get; set; }
        public Cursor MouseCursor { get; set; }
        public string PropBag { get; set; } = "";
        public RowDivider RowDivider { get; } = new RowDivider();
        public Color RowSubDividerColor { get; set; }
    }
}
