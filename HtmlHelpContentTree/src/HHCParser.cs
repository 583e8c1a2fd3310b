using System;
using System.Collections.Generic;

namespace HtmlHelpContentTree
{
	/// <summary>
	/// Reads an HTML Help contents file (.hhc) into a flat list of TOCItems.
	/// </summary>
	public static class HHCParser
	{
		/// <summary>
		/// The header of the last parsed file: the body text before the list (site properties),
		/// which HHCWriter writes back in front of the list.
		/// </summary>
		public static string Properties { get; private set; } = string.Empty;

		/// <summary>
		/// Returns the entries in pre-order; Ids are list positions, ParentId and Parent point at
		/// the enclosing entry. A missing file gives an empty list.
		/// </summary>
		public static List<TOCItem> ParseHHC(string fileName)
		{
			string header;
			List<SitemapEntry> entries = SitemapReader.Read(fileName, out header);
			Properties = header;
			List<TOCItem> toc = new List<TOCItem>();
			AddItems(entries, null, toc);
			return toc;
		}

		private static void AddItems(List<SitemapEntry> entries, TOCItem parent, List<TOCItem> toc)
		{
			foreach (SitemapEntry entry in entries)
			{
				TOCItem item = new TOCItem();
				bool named = false;
				foreach (List<KeyValuePair<string, string>> obj in entry.Objects)
				{
					foreach (KeyValuePair<string, string> param in obj)
					{
						switch (param.Key.ToLowerInvariant())
						{
							case "name":
								if (!named) item.Name = param.Value;
								named = true;
								break;
							case "local":
								if (item.Local.Length == 0) item.Local = param.Value;
								break;
							case "type":
								item.InfoTypeStrings.Add(param.Value);
								break;
							case "imagenumber":
								item.ImageNumber = param.Value;
								break;
							case "merge":
								item.MergeItem = new MergeItem(param.Value);
								break;
						}
					}
				}
				item.Id = toc.Count;
				item.Parent = parent;
				item.ParentId = parent == null ? (int?)null : parent.Id;
				toc.Add(item);
				AddItems(entry.Children, item, toc);
			}
		}
	}
}
