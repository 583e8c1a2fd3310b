using System;
using System.Collections.Generic;
using System.IO;
using DevComponents.DotNetBar;

namespace HtmlHelpContentTree
{
	/// <summary>
	/// Index helpers of HtmlHelpContentTree. It derives from lorbetec.Utils, so the unqualified
	/// "Utils." calls in this namespace (ValidFileName, GetRelativePath, ShowMessage ...) and in
	/// code importing both namespaces reach lorbetec's members through it.
	/// </summary>
	public class Utils : lorbetec.Utils
	{
		/// <summary>
		/// Makes a new top-level keyword for htmlFile (made relative to basePath), or returns null
		/// when the keyword is empty or already in indexList: then htmlFile is added as another
		/// topic of that keyword (once), and with showMessage the user is told.
		/// </summary>
		public static IndexItem CreateIndexItem(string keyword, string htmlFile, string basePath, List<IndexItem> indexList, bool showMessage)
		{
			if (keyword == null || keyword.Trim().Length == 0) return null;
			keyword = keyword.Trim();

			string fullPath = htmlFile;
			if (Path.IsPathRooted(htmlFile))
				htmlFile = GetRelativePath(htmlFile, basePath);
			else if (!string.IsNullOrEmpty(basePath))
				fullPath = Path.Combine(basePath, htmlFile);

			IndexItem existing = FindIndexItem(keyword, indexList);
			if (existing != null)
			{
				bool added = !IsTopicExist(existing, htmlFile);
				if (added)
					existing.Topics.Add(new IndexTopic(GetTitle(fullPath), htmlFile));
				if (showMessage)
					ShowMessage("The keyword \"" + keyword + "\" is already in the index." +
						(added ? " The page was added to its topics." : ""),
						eTaskDialogIcon.Information, "Help Editor", "Keyword exists", eTaskDialogButton.Ok);
				return null;
			}

			IndexItem item = new IndexItem();
			item.KeyWord = keyword;
			item.Id = NewIndexId(indexList);
			item.Topics.Add(new IndexTopic(GetTitle(fullPath), htmlFile));
			return item;
		}

		/// <summary>Writes indexList as an .hhk file, header (site properties) before the list.</summary>
		public static void WriteIndexFile(string hhkFile, List<IndexItem> indexList, string header)
		{
			HHKWriter.WriteHHK(hhkFile, indexList ?? new List<IndexItem>(), header);
		}

		/// <summary>The first item whose keyword matches, ignoring case; null if none.</summary>
		public static IndexItem FindIndexItem(string keyword, List<IndexItem> indexList)
		{
			if (indexList == null || keyword == null) return null;
			return indexList.Find(i => string.Equals(i.KeyWord, keyword.Trim(), StringComparison.CurrentCultureIgnoreCase));
		}

		/// <summary>One more than the largest Id in the list; 0 for an empty list.</summary>
		public static int NewIndexId(List<IndexItem> indexList)
		{
			int id = 0;
			if (indexList == null) return id;
			foreach (IndexItem item in indexList)
			{
				if (item.Id >= id) id = item.Id + 1;
			}
			return id;
		}

		public static bool IsTopicExist(IndexItem item, string htmlFile)
		{
			return item.Topics.Exists(t => t.HtmlFile.Equals(htmlFile, StringComparison.CurrentCultureIgnoreCase));
		}

		/// <summary>The page's title (first h1 or title) when the file exists, else its name.</summary>
		public static string GetTitle(string htmlFile)
		{
			if (File.Exists(htmlFile)) return GetHtmlFileTitle(new FileInfo(htmlFile));
			return Path.GetFileNameWithoutExtension(htmlFile);
		}
	}
}
