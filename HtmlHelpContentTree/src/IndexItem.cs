using System;
using System.Collections.Generic;

namespace HtmlHelpContentTree
{
	/// <summary>
	/// One keyword of an index (.hhk) with its topics. KeyWord comes first: the tree shows and sorts
	/// by its first column.
	/// </summary>
	public class IndexItem
	{
		// Items made outside a list (the keyword dialog) get a unique negative Id until a list
		// numbers them, so they never share a key with a parsed item.
		private static int _unnumbered = 0;

		private List<IndexTopic> _topics = new List<IndexTopic>();
		private List<IndexItem> _children = new List<IndexItem>();

		public IndexItem()
		{
			Id = System.Threading.Interlocked.Decrement(ref _unnumbered);
		}

		public string KeyWord { get; set; } = string.Empty;

		public int Id { get; set; }

		public int? ParentId { get; set; }

		public List<IndexTopic> Topics
		{
			get { return _topics; }
		}

		/// <summary>Sub-keywords, as read from the file.</summary>
		public List<IndexItem> Children
		{
			get { return _children; }
		}
	}

	/// <summary>A page an index keyword points to.</summary>
	public class IndexTopic
	{
		private string _htmlFile = string.Empty;

		public IndexTopic(string title, string htmlFile)
		{
			Title = title;
			HtmlFile = htmlFile;
		}

		public string Title { get; set; }

		public string HtmlFile
		{
			get { return _htmlFile; }
			set { _htmlFile = value ?? string.Empty; }
		}

		public override string ToString()
		{
			return Title;
		}
	}
}
