/*
 * Block element for li tags. It rejects tr, td and another li as content, and accepts every other
 * tag name.
 */
namespace Imaging.Framework.Html
{
    //------------------------------------------------------------------------------
    internal class ListItem : BlockElement
    {
        public override bool CanContain(string tag)
        {
            if (tag == "tr" || tag == "td")
                return false;
            return tag != TagName;
        }
        public override string TagName
        {
            get { return "li"; }
        }
    }

}	
