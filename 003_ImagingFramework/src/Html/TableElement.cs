namespace Imaging.Framework.Html
{
	/// <summary>
	/// The block of a &lt;table&gt;. Its rows and cells are read as blocks of their own, stacked
	/// one under the other; two tables in a row sit with no gap between them (BlockElement).
	/// </summary>
	internal class TableElement : BlockElement
	{
	}
}
