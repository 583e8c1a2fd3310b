using System;
using System.Collections.Generic;

namespace HtmlHelpContentTree
{
	/// <summary>
	/// One entry of a table of contents (.hhc). Name comes first: the tree shows its first column.
	/// </summary>
	public class TOCItem
	{
		private string _local = string.Empty;
		private List<string> _infoTypeStrings = new List<string>();

		public string Name { get; set; } = string.Empty;

		public int Id { get; set; }

		public int? ParentId { get; set; }

		public TOCItem Parent { get; set; }

		/// <summary>The "Local" value as written in the file (a page, page#bookmark or URL).</summary>
		public string Local
		{
			get { return _local; }
			set { _local = value ?? string.Empty; }
		}

		/// <summary>Local without its bookmark; never null.</summary>
		public string HtmlFile
		{
			get
			{
				int hash = _local.IndexOf('#');
				return hash >= 0 ? _local.Substring(0, hash) : _local;
			}
		}

		/// <summary>Template file a new page is made from (set by the new page dialog).</summary>
		public string Template { get; set; }

		public List<string> InfoTypeStrings
		{
			get { return _infoTypeStrings; }
		}

		public string ImageNumber { get; set; }

		public MergeItem MergeItem { get; set; }
	}

	/// <summary>A "Merge" entry that pulls in the contents of another compiled help file.</summary>
	public class MergeItem
	{
		public MergeItem(string mergeLink)
		{
			MergeLink = mergeLink;
		}

		public string MergeLink { get; set; }
	}
}
