using System;
using System.Collections.Generic;

namespace HtmlHelpContentTree
{
	/// <summary>
	/// Reads an HTML Help index file (.hhk) into a flat list of IndexItems.
	/// </summary>
	public static class HHKParser
	{
		public static List<IndexItem> ParseHHK(string fileName)
		{
			string header = string.Empty;
			return ParseHHK(fileName, ref header);
		}

		/// <summary>
		/// Returns the keywords in pre-order (Ids are list positions) and sets header to the body
		/// text before the list. In an entry the first Name is the keyword; each Local is a topic,
		/// titled by the Name just before it, or by the keyword when there is none.
		/// </summary>
		public static List<IndexItem> ParseHHK(string fileName, ref string header)
		{
			List<SitemapEntry> entries = SitemapReader.Read(fileName, out header);
			List<IndexItem> index = new List<IndexItem>();
			AddItems(entries, null, index);
			return index;
		}

		private static void AddItems(List<SitemapEntry> entries, IndexItem parent, List<IndexItem> index)
		{
			foreach (SitemapEntry entry in entries)
			{
				IndexItem item = new IndexItem();
				bool named = false;
				string title = null;
				foreach (List<KeyValuePair<string, string>> obj in entry.Objects)
				{
					foreach (KeyValuePair<string, string> param in obj)
					{
						switch (param.Key.ToLowerInvariant())
						{
							case "name":
								if (named) title = param.Value;
								else item.KeyWord = param.Value;
								named = true;
								break;
							case "local":
								item.Topics.Add(new IndexTopic(title ?? item.KeyWord, param.Value));
								title = null;
								break;
						}
					}
				}
				item.Id = index.Count;
				item.ParentId = parent == null ? (int?)null : parent.Id;
				if (parent != null) parent.Children.Add(item);
				index.Add(item);
				AddItems(entry.Children, item, index);
			}
		}
	}
}
