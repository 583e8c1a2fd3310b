namespace MultimediaExplorer
{
	#region === Class declarations ===========================================
	using System;
	using System.Drawing;
	using System.Drawing.Imaging;
	using System.Text;

	/// <summary>
	/// Extracts image information from the EXIF part of an image.
	/// </summary>
	internal class Exif
	{
		public static readonly Exif Instance = new Exif();

		#region Public methods

		/// <summary>
		/// A null image gives an empty string. Tags come in a fixed order, a missing or non-ASCII
		/// tag is left out, and width and height always end the text.
		/// </summary>
		public string GetImageExifInfo(Image pImage)
		{
			StringBuilder infoStorage = new StringBuilder();
			if (pImage != null) {
				AddExifPropertyValue(pImage, eExifPart.EquipmentManufacturer, infoStorage, "Equipment manufacturer");
				AddExifPropertyValue(pImage, eExifPart.CameraModel, infoStorage, "Camera model");
				AddExifPropertyValue(pImage, eExifPart.CreationSoftware, infoStorage, "Software");

				infoStorage.AppendLine(string.Format("Width: {0}", pImage.Width));
				infoStorage.AppendLine(string.Format("Height: {0}", pImage.Height));
			}

			return infoStorage.ToString();
		}

		#endregion

		#region Private methods
		private void AddExifPropertyValue(Image pImage, eExifPart pExifPartId, StringBuilder pStorage, string pTitle)
		{
			string propertyValue = GetExifPropertyValue(pImage, (int)pExifPartId);
			if (propertyValue != null)
				pStorage.AppendLine(string.Format("{0}: {1}", pTitle, propertyValue));
		}

		/// <summary>
		/// Returns string with specified EXIF code if the current PropertyItem.Type is "ASCII".
		/// </summary>
		/// <param name="pImage">Image instance with EXIF part.</param>
		/// <param name="pExifPartId">EXIF code for extracting string.</param>
		/// <returns>The extracted EXIF string.</returns>
		private string GetExifPropertyValue(Image pImage, int pExifPartId)
		{
			// GetPropertyItem throws when the image lacks the tag; the catch turns that, and a
			// zero-length value, into null.
			try {
				//Use GetPropertyItem method for getting PropertyItem instance with specified EXIF code
				PropertyItem propertyItem = pImage.GetPropertyItem(pExifPartId);

				//The valus should be in "ASCII" format only (type 2)
				if (propertyItem.Type == 2) {
					// The last byte is taken to be the terminating zero, so the bytes "ABC\0" give
					// "ABC".
					string retValue = Encoding.ASCII.GetString(propertyItem.Value);
					//Cutting tail 0-byte
					return retValue.Remove(retValue.Length-1);
				}
			} catch (Exception) {
				//Return null if the property cannot be retrieved
			}
            
			return null;
		}

		/// <summary>
		/// Constructor.
		/// </summary>
		public Exif()
		{
		}
		#endregion
	}

	#endregion
}
