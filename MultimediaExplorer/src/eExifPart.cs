/*
 * Names three image metadata parts by numeric code; CameraModel takes the value just after
 * EquipmentManufacturer.
 */
using System.Drawing.Imaging;

namespace MultimediaExplorer
{
	internal enum eExifPart
	{
		EquipmentManufacturer = 0x10f,
		CameraModel,
		CreationSoftware = 0x131,
	}
}
