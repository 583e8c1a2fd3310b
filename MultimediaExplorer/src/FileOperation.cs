using System;
using System.Globalization;
using System.IO;
using System.Text;

namespace MultimediaExplorer
{
	/// <summary>
	/// File operations that can be undone. On this desktop the Recycle Bin is the freedesktop.org
	/// trash: the item goes to $XDG_DATA_HOME/Trash/files (default ~/.local/share/Trash) and an
	/// info/NAME.trashinfo file records where it came from and when, so it can be restored.
	/// </summary>
	internal static class FileOperation
	{
		public static void MoveToRecycleBin(string path)
		{
			string full = Path.GetFullPath(path).TrimEnd(Path.DirectorySeparatorChar);
			bool isFolder = Directory.Exists(full);
			// Nothing there, nothing to do: PasteFile asks this for the free "Copy of" name too.
			if (!isFolder && !File.Exists(full))
				return;

			string dataHome = Environment.GetEnvironmentVariable("XDG_DATA_HOME");
			if (string.IsNullOrEmpty(dataHome))
				dataHome = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), ".local/share");
			string trash = Path.Combine(dataHome, "Trash");
			Directory.CreateDirectory(Path.Combine(trash, "files"));
			Directory.CreateDirectory(Path.Combine(trash, "info"));

			// The .trashinfo file is created first and exclusively: it reserves the name.
			string name = Path.GetFileName(full);
			string infoFile = null;
			for (int n = 1; infoFile == null; n++)
			{
				string candidate = n == 1 ? name : Path.GetFileNameWithoutExtension(name) + "." + n + Path.GetExtension(name);
				string info = Path.Combine(trash, "info", candidate + ".trashinfo");
				if (File.Exists(Path.Combine(trash, "files", candidate)) || Directory.Exists(Path.Combine(trash, "files", candidate)))
					continue;
				try
				{
					using (FileStream fs = new FileStream(info, FileMode.CreateNew))
					{
						byte[] text = Encoding.UTF8.GetBytes("[Trash Info]\nPath=" + EscapePath(full) + "\nDeletionDate="
							+ DateTime.Now.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture) + "\n");
						fs.Write(text, 0, text.Length);
					}
					infoFile = info;
					name = candidate;
				}
				catch (IOException)
				{
					if (!File.Exists(info)) throw;
				}
			}

			string target = Path.Combine(trash, "files", name);
			try
			{
				if (!isFolder)
					File.Move(full, target);
				else
					MoveFolder(full, target);
			}
			catch
			{
				File.Delete(infoFile);
				throw;
			}
		}

		/// <summary>Directory.Move stays on one volume; across volumes the folder is copied and then removed.</summary>
		private static void MoveFolder(string source, string target)
		{
			try
			{
				Directory.Move(source, target);
			}
			catch (IOException)
			{
				if (Directory.Exists(target)) throw;
				lorbetec.Utils.CopyDirectory(new DirectoryInfo(source), new DirectoryInfo(target), true);
				Directory.Delete(source, true);
			}
		}

		/// <summary>The path as the trash info keeps it: UTF-8 with every byte outside the unreserved
		/// URI characters and '/' written as %XX.</summary>
		private static string EscapePath(string path)
		{
			StringBuilder sb = new StringBuilder();
			foreach (byte b in Encoding.UTF8.GetBytes(path))
			{
				char c = (char)b;
				if ((c >= 'a' && c <= 'z') || (c >= 'A' && c <= 'Z') || (c >= '0' && c <= '9') || "-_.~/".IndexOf(c) >= 0)
					sb.Append(c);
				else
					sb.AppendFormat("%{0:X2}", b);
			}
			return sb.ToString();
		}
	}
}
