// Stands in for ComponentOne's input controls (C1.Win.C1Input): C1Button, C1SplitButton with its drop-down items, C1Label and C1TextBox, on Windows Forms controls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1Input
{
    public class C1Button : Button { }
    public class C1Label : Label { }
    /// <summary>
    /// A plain Windows Forms TextBox: none of ComponentOne's C1TextBox additions, such as its typed
    /// Value, DataType, formatting and EditMask, exist in this stub.
    /// </summary>
    public class C1TextBox : TextBox { }

    /// <summary>An item of a C1SplitButton's drop-down list.</summary>
    public class DropDownItem : Component
    {
        public string Text { get; set; } = "";
        public bool Checked { get; set; }
        public Image Image { get; set; }
        public object Tag { get; set; }
        public override string ToString() => Text;
    }

    public class DropDownItemClickedEventArgs : EventArgs
    {
        public DropDownItemClickedEventArgs(DropDownItem item) { ClickedItem = item; }
        public DropDownItem ClickedItem { get; }
    }
    public delegate void DropDownItemClickedEventHandler(object sender, DropDownItemClickedEventArgs e);

    public class DropDownItemCollection : IEnumerable<DropDownItem>
    {
        readonly List<DropDownItem> list = new List<DropDownItem>();
        public int Count => list.Count;
        public DropDownItem this[int index] => list[index];
        public DropDownItem Add(DropDownItem item) { list.Add(item); return item; }
        public DropDownItem Add(string text) => Add(new DropDownItem { Text = text });
        public void Remove(DropDownItem item) => list.Remove(item);
        public void Clear() => list.Clear();
        public IEnumerator<DropDownItem> GetEnumerator() => list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => list.GetEnumerator();
    }

    /// <summary>A button with a drop-down part: a click on the arrow (the last 16 pixels) lists Items; choosing one raises DropDownItemClicked. A click elsewhere is a plain Click.</summary>
    public class C1SplitButton : Button
    {
        const int ArrowWidth = 16;
        bool arrowHit;
        public DropDownItemCollection Items { get; } = new DropDownItemCollection();
        public event DropDownItemClickedEventHandler DropDownItemClicked;

        /// <summary>Raises DropDownItemClicked for an item, as choosing it from the list does.</summary>
        public void PerformItemClick(DropDownItem item) => OnDropDownItemClicked(new DropDownItemClickedEventArgs(item));
        protected virtual void OnDropDownItemClicked(DropDownItemClickedEventArgs e) => DropDownItemClicked?.Invoke(this, e);

        protected override void OnMouseDown(MouseEventArgs e)
        {
            arrowHit = RightToLeft == RightToLeft.Yes ? e.X < ArrowWidth : e.X >= Width - ArrowWidth;
            base.OnMouseDown(e);
        }
        protected override void OnClick(EventArgs e)
        {
            if (!arrowHit || Items.Count == 0) { base.OnClick(e); return; }
            arrowHit = false;
            var menu = new ContextMenuStrip { RightToLeft = RightToLeft };
            foreach (var item in Items)
            {
                var mi = new ToolStripMenuItem(item.Text, item.Image) { Checked = item.Checked, Tag = item };
                menu.Items.Add(mi);
            }
            menu.ItemClicked += (s, a) => PerformItemClick((DropDownItem)a.ClickedItem.Tag);
            menu.Show(this, new Point(0, Height));
        }
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            int x = RightToLeft == RightToLeft.Yes ? 4 : Width - ArrowWidth + 4, y = Height / 2 - 2;
            e.Graphics.FillPolygon(SystemBrushes.ControlText, new[] { new Point(x, y), new Point(x + 8, y), new Point(x + 4, y + 4) });
        }
    }
}
