namespace MultimediaExplorer
{
	/// <summary>
	/// Node kind. Sorting and column formatting branch on it.
	/// </summary>
	internal enum eDiskObjectType
	{
		/// <summary>
		/// Корень файловой системы
		/// </summary>
		MyComputer = 0,
		/// <summary>
		/// Локальный диск
		/// </summary>
		LocalDisk,
		/// <summary>
		/// Папка
		/// </summary>
		Folder,
		/// <summary>
		/// Файл
		/// </summary>
		File,
	}
}
