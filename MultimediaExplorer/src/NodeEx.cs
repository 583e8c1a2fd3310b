/*
 * Tree node with text and a bitmap; the parameterless constructor starts it with empty text and no
 * image.
 */
using System.Drawing;

using ARMSoft.FlexibleTreeView.Nodes;

namespace MultimediaExplorer
{
    public class NodeEx : NodeWithImage
    {
        #region Constructors
        public NodeEx()
            : base(string.Empty, null)
        {
        }

        public NodeEx(string pText, Bitmap pImage)
            : base(pText, pImage)
        { }
        #endregion
    }
}
