/*
 * Block element for p tags. Its CanContain returns false for every tag name.
 */
namespace Imaging.Framework.Html
{
    //------------------------------------------------------------------------------
    internal class Paragraph : BlockElement
    {
        public override bool CanContain(string tag)
        {
            return false;
        }
        public override string TagName
        {
            get { return "p"; }
        }
    }
}
