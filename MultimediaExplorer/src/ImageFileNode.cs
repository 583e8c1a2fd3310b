/*
 * A file node that also carries a full image and its thumbnail.
 */
using System.Drawing;

namespace MultimediaExplorer
{
	internal class ImageFileNode : FileNode
	{
		#region Fields
		public Image ImageFile;
		public Image Thumbnail;
		#endregion
	}
}
