/*
 * Breaks text into runs and places them as child elements in lines, with wrapping, a first-line
 * offset, baseline alignment and horizontal and vertical alignment. Text enters through SetText or
 * SplitIntoRuns, which add one TextRun for each break-delimited piece. OnPaint2 first clears state
 * from any earlier pass, then places enabled children line by line and records the child index
 * where each line starts. Right to left, it also joins neighbouring runs of matching style into
 * MergedTextRun items. The recorded line starts drive AlignLines, and the content size is set
 * before the final Arrange call.
 */
namespace Imaging.Framework
{
    using System.Drawing;

    /// <summary>
    /// Splits text into runs at break points and lays them out left to right, or right to left when
    /// IsRightToLeft is set, wrapping, aligning and baseline-aligning the resulting lines.
    /// </summary>
    internal class WrappingLayout : PanelElement
    {
        /// <summary>
        /// Sentinel width meaning no limit. It is the line width used when no bounded parent width
        /// is found, and a layout whose Width equals it shrinks its content width to what its lines
        /// use.
        /// </summary>
        internal const int UnboundedWidth = 1000000;

        public WrappingLayout(TextStyle style, string text)
        {
            this.SetHost(style);
            this.SetText(text);
        }

        public WrappingLayout(TextStyle style)
            : this(style, null)
        {
        }

        public WrappingLayout(string text)
            : this(null, text)
        {
        }

        public WrappingLayout()
            : this(null, null)
        {
        }

        /// <summary>
        /// Adds runs to Children without removing the ones already there.
        /// </summary>
        public void SetText(string text)
        {
            this.SplitIntoRuns(text, null);
        }

        public void SplitIntoRuns(string text, TextStyle spanStyle)
        {
            if ((text != null) && (text.Length != 0))
            {
                // Each run keeps its break character at its end. "ab cd" gives "ab " then "cd",
                // and "well-known" gives "well-" then "known".
                int startIndex = 0;
                while (true)
                {
                    int breakPosition = GetBreakPosition(text, startIndex);
                    if (breakPosition < 0)
                    {
                        if (startIndex < text.Length)
                        {
                            this.AddRun(spanStyle, text.Substring(startIndex));
                        }
                        break;
                    }
                    this.AddRun(spanStyle, text.Substring(startIndex, (breakPosition - startIndex) + 1));
                    startIndex = breakPosition + 1;
                }
            }
        }

        protected virtual void AddRun(TextStyle spanStyle, string text)
        {
            // Each run takes the layout's IsRightToLeft value as it stands when the run is added.
            // The method is overridable, so a subclass can add a different element for each run.
            this.Children.Add(new TextRun(spanStyle, text, this.IsRightToLeft));
        }

        /// <summary>
        /// Returns the index of the character after which a line may break, or -1 when there is
        /// none from start onward.
        /// </summary>
        private static int GetBreakPosition(string text, int start)
        {
            for (int i = start; i < text.Length; i++)
            {
                char ch = text[i];
                char ch2 = (i < (text.Length - 1)) ? text[i + 1] : '\0';
                // A space, '-' or newline always allows a break after itself.
                if (IsSpace.IndexOf(ch) > -1)
                {
                    return i;
                }
                // Next to a CJK character, a break after i is allowed unless ch appears in
                // NotBreakBefore or the following character appears in NotBreakAfter. At the end
                // of the text there is no following character, so the break is allowed.
                if (IsCJKIdeograph(ch) || IsCJKIdeograph(ch2))
                {
                    if (NotBreakBefore.IndexOf(ch) <= -1)
                    {
                        if ((ch2 <= '\0') || (NotBreakAfter.IndexOf(ch2) <= -1))
                        {
                            return i;
                        }
                    }
                }
            }
            return -1;
        }

        private static bool IsCJKIdeograph(char c)
        {
            // True for characters in the ranges U+1100–U+11FF, U+2E80–U+D7FF, U+F900–U+FAFF,
            // U+FE30–U+FE4F and U+FF00–U+FFEF.
            if (((c < '\x1100') || (c > '\x11ff')) && (((c < '\x2e80') || (c > '\xd7ff')) && ((((c < '\xf900') || (c > '\xfaff')) && ((c < '\xfe30') || (c > '\xfe4f'))) && ((c < '\xff00') || (c > '\xffef')))))
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Called only for a block on a line that is not empty; true starts a new line before the
        /// block. A block whose layout kind includes Horizontal always does. Any other block does
        /// only with WordWrap on and when it would pass the edge: lineLeft 90 plus width 20 gives
        /// 110, past a right edge of 100.
        /// </summary>
        protected virtual bool ExceedsRightEdge(Element block, int lineLeft, int lineRight)
        {
            if ((block.GetLayoutKind() & LayoutKind.Horizontal) != 0)
            {
                return true;
            }
            if (this.Container.WordWrap && ((lineLeft + block.Width) > lineRight))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Right-to-left counterpart: lineLeft is the current right-hand position and lineRight is
        /// the left edge. X 15 with width 10 against a left edge of 10 gives 5 &lt; 10, so the
        /// block wraps.
        /// </summary>
        protected virtual bool ExceedsLeftEdge(Element block, int lineLeft, int lineRight)
        {
            if ((block.GetLayoutKind() & LayoutKind.Horizontal) != 0)
            {
                return true;
            }
            if (this.Container.WordWrap && ((lineLeft - block.Width) < lineRight))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// A block with the Vertical layout kind finishes its line, so the next enabled block
        /// starts a new one.
        /// </summary>
        protected virtual bool EndsLine(Element b)
        {
            return ((b.GetLayoutKind() & LayoutKind.Vertical) != 0);
        }

        /// <summary>
        /// Extra vertical space added between lines. It receives the last visible block before the
        /// break and the first block after it, and is zero here.
        /// </summary>
        protected virtual int GetGapBetween(Element b0, Element b1)
        {
            return 0;
        }

        public override void OnPaint2(Graphics g)
        {
            if (!this.IsArranged)
            {
                return;
            }
            // Merged runs from an earlier pass are removed and the runs they hid are enabled
            // again, so every pass starts from the plain TextRuns.
            ElementCollection blocks = this.Children;
            for (int i = blocks.Count - 1; i >= 0; i--)
            {
                if (blocks.GetElement(i) is MergedTextRun)
                {
                    blocks.RemoveAt(i);
                }
            }
            for (int j = blocks.Count - 1; j >= 0; j--)
            {
                TextRun span = blocks.GetElement(j) as TextRun;
                if (span != null)
                {
                    span.SetFlag(ElementFlags.Enabled, true);
                }
            }
            // An auto-width layout wraps at the parent's visible width when the parent is bounded
            // and that width is positive, and otherwise at UnboundedWidth.
            if (this.IsAutoWidth)
            {
                int lineWidth = UnboundedWidth;
                if ((this.Parent != null) && (this.Parent.Width != UnboundedWidth))
                {
                    Rectangle parentBounds = this.Parent.GetVisibleBounds();
                    if (parentBounds.Width > 0)
                    {
                        lineWidth = this.Parent.GetVisibleBounds().Width;
                    }
                }
                this.ApplyAutoWidth(lineWidth);
            }
            Rectangle clientBounds = this.GetVisibleBounds();
            Point destination = clientBounds.Location;
            int descent = 0;
            int lineAscent = 0;
            Size size = new Size(clientBounds.Width, 0);
            System.Collections.Generic.List<int> lineBreaks = new System.Collections.Generic.List<int>();
            // lineBreaks holds the child index where each line starts, and the first line starts
            // at 0.
            lineBreaks.Add(0);
            // lineEnded means the previous block ended the line. lineEmpty means the current line
            // has no blocks of nonzero width yet, so a block never wraps onto a fresh empty line.
            bool lineEnded = false;
            bool lineEmpty = true;
            if (!this.IsRightToLeft)
            {
                // The first line starts MaxLength in from the left edge; lines after a wrap start
                // at the edge itself.
                destination.X += this.Container.MaxLength;
                int rightmost = clientBounds.X;
                int index = 0;
                while (index < blocks.Count)
                {
                    Element block = blocks.GetElement(index);
                    if (block.IsEnabled)
                    {
                        if (block.IsArranged)
                        {
                            // The child runs its own pass first, before its Width and Height are
                            // read below.
                            block.OnPaint2(g);
                        }
                        if (lineEnded || (!lineEmpty && this.ExceedsRightEdge(block, destination.X, clientBounds.Right)))
                        {
                            destination.X = clientBounds.Left;
                            // Advancing by the previous line's descent plus ascent moves down to
                            // the top of the new line.
                            destination.Y += descent + lineAscent;
                            destination.Y += this.GetGapBetween(this.GetPreviousVisibleElement(index), block);
                            lineEmpty = true;
                            descent = lineAscent = 0;
                            lineBreaks.Add(index);
                        }
                        // Zero-width blocks take no position and do not make the line non-empty,
                        // though they can still end the line.
                        if (block.Width > 0)
                        {
                            lineEmpty = false;
                            block.SetLocation(destination);
                            destination.X += block.Width;
                            rightmost = System.Math.Max(rightmost, destination.X);
                            int ascent = block.GetPreferredWidth();
                            // GetPreferredWidth serves as the block's ascent here: descent tracks the
                            // deepest part below the baseline and lineAscent the tallest part
                            // above it, and the line height is their sum.
                            descent = System.Math.Max(descent, block.Height - ascent);
                            lineAscent = System.Math.Max(lineAscent, ascent);
                        }
                        lineEnded = this.EndsLine(block);
                    }
                    index++;
                }
                // A break recorded for a line that got no visible block is dropped. With no
                // visible block at all, this empties the list and AlignLines is skipped.
                if (lineEmpty)
                {
                    lineBreaks.RemoveAt(lineBreaks.Count - 1);
                }
                if (this.Width == UnboundedWidth)
                {
                    // Left to right, the unbounded width shrinks to the rightmost block edge.
                    size.Width = rightmost - clientBounds.X;
                }
            }
            else
            {
                // Right to left, blocks are placed from the right edge leftwards, and the first
                // line starts MaxLength in from that edge. X is decreased before SetLocation, so
                // each block's left edge lands at the new X.
                destination.X += clientBounds.Width - this.Container.MaxLength;
                int leftmost = clientBounds.Right;
                Element lastRun = null;
                int index = 0;
                while (index < blocks.Count)
                {
                    Element block = blocks.GetElement(index);
                    if (block.IsEnabled)
                    {
                        if (block.IsArranged)
                        {
                            block.OnPaint2(g);
                        }
                        if (lineEnded || (!lineEmpty && this.ExceedsLeftEdge(block, destination.X, clientBounds.X)))
                        {
                            destination.X = clientBounds.Right;
                            destination.Y += descent + lineAscent;
                            destination.Y += this.GetGapBetween(this.GetPreviousVisibleElement(index), block);
                            lineEmpty = true;
                            descent = lineAscent = 0;
                            lineBreaks.Add(index);
                        }
                        if (block.Width > 0)
                        {
                            lineEmpty = false;
                            destination.X -= block.Width;
                            block.SetLocation(destination);
                            leftmost = System.Math.Min(leftmost, destination.X);
                            // lastRun records that at least one visible TextRun was placed;
                            // without one the merge step is skipped.
                            if (block is TextRun)
                            {
                                lastRun = block;
                            }
                            int ascent = block.GetPreferredWidth();
                            descent = System.Math.Max(descent, block.Height - ascent);
                            lineAscent = System.Math.Max(lineAscent, ascent);
                        }
                        lineEnded = this.EndsLine(block);
                    }
                    index++;
                }
                if (lineEmpty)
                {
                    lineBreaks.RemoveAt(lineBreaks.Count - 1);
                }
                if (this.Width == UnboundedWidth)
                {
                    // With an unbounded width, shift is how far the leftmost block sits from the
                    // left edge. Every block shifts left by it and the width shrinks by the same
                    // amount. For example, if the leftmost block is at X=40 and clientBounds.X is
                    // 10, everything moves 30 left.
                    int shift = (size.Width - clientBounds.Right) + leftmost;
                    size.Width -= shift;
                    foreach (Element block in blocks)
                    {
                        if (block.IsEnabled)
                        {
                            destination = block.Location;
                            destination.X -= shift;
                            block.SetLocation(destination);
                        }
                    }
                }
                // Walks each line and groups consecutive TextRuns that share the same Host
                // instance and IsHitTestable value into one MergedTextRun. Disabled non-run blocks
                // inside a group are passed over, while an enabled one or an Html.ElementInfo ends
                // the group.
                if (lastRun != null)
                {
                    System.Text.StringBuilder builder = new System.Text.StringBuilder();
                    int line = 0;
                    int position = 0;
                    while (line < lineBreaks.Count)
                    {
                        // line is advanced first, so lineBreaks[line] is the start of the
                        // following line, or the child count for the last line.
                        line++;
                        int lineEnd = (line < lineBreaks.Count) ? lineBreaks[line] : blocks.Count;
                        while ((position < lineEnd) && !(blocks.GetElement(position) is TextRun))
                        {
                            position++;
                        }
                        while (position < lineEnd)
                        {
                            int groupStart = position;
                            Element run = blocks.GetElement(position);
                            TextStyle style = run.Host;
                            bool isRtl = run.IsHitTestable;
                            int runCount = 1;
                            position++;
                            while (position < lineEnd)
                            {
                                run = blocks.GetElement(position);
                                if (run is TextRun)
                                {
                                    if (!object.ReferenceEquals(style, run.Host) || (isRtl != run.IsHitTestable))
                                    {
                                        break;
                                    }
                                    runCount++;
                                }
                                else if (run.IsEnabled || (run is Html.ElementInfo))
                                {
                                    break;
                                }
                                position++;
                            }
                            Rectangle mergedBounds = Rectangle.Empty;
                            builder.Length = 0;
                            // Only groups of two or more runs merge. Their text is joined in child
                            // order, their bounds are united over the runs with nonzero width, and
                            // each run is disabled so only the merged item shows.
                            if (runCount > 1)
                            {
                                for (int k = groupStart; k < position; k++)
                                {
                                    TextRun span = blocks.GetElement(k) as TextRun;
                                    if (span != null)
                                    {
                                        builder.Append(span.GetText());
                                        if (span.Width > 0)
                                        {
                                            if (mergedBounds.Width > 0)
                                            {
                                                mergedBounds = Rectangle.Union(mergedBounds, span.Bounds);
                                            }
                                            else
                                            {
                                                mergedBounds = span.Bounds;
                                            }
                                        }
                                        span.SetFlag(ElementFlags.Enabled, false);
                                    }
                                }
                            }
                            if (builder.Length > 0)
                            {
                                MergedTextRun item = new MergedTextRun(style, builder.ToString());
                                item.SetHitTestable(isRtl);
                                // The merged item goes right after its group. Inserting shifts
                                // every later index by one, so lineEnd and the starts of all
                                // following lines grow by one, and position steps past the new
                                // item.
                                blocks.Insert(position, item);
                                item.OnPaint2(g);
                                // Bounds are set after the item's own pass, so the item keeps the
                                // union of its runs' bounds.
                                item.SetBounds(mergedBounds);
                                lineEnd++;
                                for (int m = line; m < lineBreaks.Count; m++)
                                {
                                    lineBreaks[m]++;
                                }
                                position++;
                            }
                            while ((position < lineEnd) && !(blocks.GetElement(position) is TextRun))
                            {
                                position++;
                            }
                        }
                    }
                }
            }
            // The height runs to the bottom of the last line. With two lines each of ascent 10 and
            // descent 4 starting at Y 0, the second line starts at 14 and the height is 28.
            size.Height = ((destination.Y + descent) + lineAscent) - clientBounds.Y;
            base.SetContentSize(size);
            if (lineBreaks.Count > 0)
            {
                this.AlignLines(lineBreaks);
            }
            this.Arrange(false);
        }

        private Element GetPreviousVisibleElement(int index)
        {
            int previous = index - 1;
            ElementCollection blocks = this.Children;
            // Disabled and zero-width blocks are skipped; the result is null when no visible block
            // comes before index.
            while ((previous >= 0) && (!blocks.GetElement(previous).IsEnabled || (blocks.GetElement(previous).Width == 0)))
            {
                previous--;
            }
            if (previous >= 0)
            {
                return blocks.GetElement(previous);
            }
            return null;
        }

        private void AlignLines(System.Collections.Generic.List<int> lineBreaks)
        {
            Rectangle clientBounds = this.GetVisibleBounds();
            TextStyle style = this.Container;
            SpacingMode textAlign = style.HorizontalAlignment;
            SpacingMode verticalAlign = style.VerticalAlignment;
            // None and Leading leave lines where they were placed. Distribute is not applied right
            // to left. When it is applied, it leaves the last line as it is, along with any line
            // whose last block has the Vertical layout kind.
            if ((textAlign != SpacingMode.None) && (textAlign != SpacingMode.Leading))
            {
                if ((textAlign != SpacingMode.Distribute) || !this.IsRightToLeft)
                {
                    int lineCount = (textAlign == SpacingMode.Distribute) ? (lineBreaks.Count - 1) : lineBreaks.Count;
                    for (int i = 0; i < lineCount; i++)
                    {
                        int start = lineBreaks[i];
                        int end = ((i + 1) < lineBreaks.Count) ? lineBreaks[i + 1] : this.Children.Count;
                        if ((textAlign != SpacingMode.Distribute) || ((this.Children.GetElement(end - 1).GetLayoutKind() & LayoutKind.Vertical) == 0))
                        {
                            this.DistributeHorizontal(clientBounds, textAlign, start, end - start);
                        }
                    }
                }
            }
            // Baseline alignment runs on every line after horizontal alignment, and vertical
            // alignment comes last, on the already aligned lines.
            for (int j = 0; j < lineBreaks.Count; j++)
            {
                int start = lineBreaks[j];
                int end = (j + 1) < lineBreaks.Count ? lineBreaks[j + 1] : this.Children.Count;
                this.BaselineAlignLine(start, end - start);
            }
            if ((verticalAlign != SpacingMode.None) && (verticalAlign != SpacingMode.Leading))
            {
                this.AlignVertical(clientBounds, verticalAlign, lineBreaks);
            }
        }

        /// <summary>
        /// start is the first child index and count the number of children. Each block moves down
        /// so that all blocks on the line share the largest above-baseline extent.
        /// </summary>
        private void BaselineAlignLine(int start, int count)
        {
            int largest = 0;
            for (int i = start; i < (start + count); i++)
            {
                Element block = this.Children.GetElement(i);
                largest = System.Math.Max(largest, block.Height - block.GetPreferredWidth());
            }
            for (int j = start; j < (start + count); j++)
            {
                Element block = this.Children.GetElement(j);
                int extent = block.Height - block.GetPreferredWidth();
                // With extents 5 and 8 on one line, the first block moves down 3 and the second
                // stays where it is.
                block.Offset(0, largest - extent);
            }
        }

        private void AlignVertical(Rectangle r, SpacingMode vertAlign, System.Collections.Generic.List<int> lineBreaks)
        {
            int bottom = 0;
            // The bottom is measured from the last line's children only.
            for (int i = lineBreaks[lineBreaks.Count - 1]; i < this.Children.Count; i++)
            {
                bottom = System.Math.Max(bottom, this.Children.GetElement(i).Bounds.Bottom);
            }
            int dy = r.Bottom - bottom;
            // Nothing moves when the content already reaches or passes the bottom, or for a mode
            // not listed below.
            if (dy > 0)
            {
                SpacingMode align = vertAlign;
                switch (align)
                {
                    case SpacingMode.Trailing:
                        this.Children.OffsetAll(0, dy);
                        break;

                    case SpacingMode.Center2:
                        this.Children.OffsetAll(0, dy / 2);
                        break;

                    case SpacingMode.Distribute:
                        {
                            for (int j = 0; j < lineBreaks.Count; j++)
                            {
                                int k = lineBreaks[j];
                                int end = ((j + 1) >= lineBreaks.Count) ? this.Children.Count : lineBreaks[j + 1];
                                for (int m = k; m < end; m++)
                                {
                                    Element block = this.Children.GetElement(m);
                                    // Line j moves by dy * j / (lines - 1). With three lines and
                                    // dy 20 they move 0, 10 and 20, and a single line stays put.
                                    block.Offset(0, (lineBreaks.Count > 1) ? ((dy * j) / (lineBreaks.Count - 1)) : 0);
                                }
                            }
                            break;
                        }
                }
            }
        }

        /// <summary>
        /// Characters that always allow a break after them: space, hyphen and newline.
        /// </summary>
        private static string IsSpace = " -\n";
        /// <summary>
        /// Characters that may not follow a break next to CJK text; GetBreakPosition checks the
        /// character after position i against this list.
        /// </summary>
        private static string NotBreakAfter = "!%),.:;>?]}¢¨°·ˇˉ―‖’”„‟†‡›℃∶、。〃〆〈《「『〕〗〞︵︹︽︿﹃﹘﹚﹜！＂％＇），．：；？］｀｜｝～·–— ’”•‥„‧ †╴ 、。〆〈《「『〕〞︰︱︲︳︵︷︹︻︽︿﹁﹃﹏﹐﹑﹒\uFE53﹔﹕﹖﹘﹚﹜！），．：；？］｜｝､)]｝〕〉》」』】〙〗〟’”｠»ヽヾーァィゥェォッャュョヮヵヶぁぃぅぇぉっゃゅょゎゕゖㇰㇱㇲㇳㇴㇵㇶㇷㇸㇹㇺㇻㇼㇽㇾㇿ々〻‐゠–〜 ?!‼⁇⁈⁉・、:;,。.!%),.:;?]}¢°’”†‡℃〆〈《「『〕！％），．：；？］｝";
        /// <summary>
        /// Characters after which no break is made next to CJK text; GetBreakPosition checks the
        /// character at position i against this list.
        /// </summary>
        private static string NotBreakBefore = "$(*,£¥·‘“〈《「『【〔〖〝﹗﹙﹛＄（．［｛￡￥([{£¥‘“‵々〇〉》」〔〝︴︶︸︺︼︾﹀﹂﹗﹙﹛（｛([｛〔〈《「『【〘〖〝‘“｟«—…‥〳〴〵漢字$([\\{£¥‘“々〇〉》」〔＄（［｛｠￥￦ #";

        /// <summary>
        /// The element type SplitIntoRuns produces. The merge step and the reset at the start of
        /// OnPaint2 both find runs by this type.
        /// </summary>
        internal class TextRun : TextElement
        {
            public TextRun(TextStyle style, string text, bool rightToLeft)
            {
                this.SetHost(style);
                this.SetText(text);
                this.SetRightToLeft(rightToLeft);
            }
        }

        /// <summary>
        /// Created only by the right-to-left merge step in OnPaint2 and removed at the start of the
        /// next pass. It is always set to right to left.
        /// </summary>
        private class MergedTextRun : TextElement
        {
            public MergedTextRun(TextStyle style, string text)
            {
                this.SetHost(style);
                this.SetText(text);
                this.SetRightToLeft(true);
            }
        }
    }
}
