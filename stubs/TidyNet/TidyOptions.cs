// Stand-in for TidyNet: the options the suite sets on a Tidy instance.
namespace TidyNet
{
    /// <summary>Which document type declaration Tidy writes.</summary>
    public enum DocType
    {
        /// <summary>Keeps the page's own declaration, else writes the transitional one.</summary>
        Auto,
        /// <summary>Writes no declaration.</summary>
        Omit,
        /// <summary>HTML 4.01 Strict, or XHTML 1.0 Strict.</summary>
        Strict,
        /// <summary>HTML 4.01 Transitional, or XHTML 1.0 Transitional.</summary>
        Loose,
        /// <summary>Keeps the page's own declaration, if any.</summary>
        User
    }

    /// <summary>The encoding of the input and output streams.</summary>
    public enum CharEncoding { UTF8 }

    public class TidyOptions
    {
        public DocType DocType = DocType.Auto;
        /// <summary>Writes XHTML: the XHTML namespace, empty elements as &lt;br /&gt;, name="name" for bare attributes.</summary>
        public bool Xhtml;
        /// <summary>Text lines are wrapped at this column; 0 wraps nothing.</summary>
        public int WrapLen = 68;
        /// <summary>Writes an empty line between the head and the body.</summary>
        public bool InsertDividingLine;
        public CharEncoding CharEncoding = CharEncoding.UTF8;
        /// <summary>Adds a generator meta element naming Tidy.</summary>
        public bool TidyMark = true;
        /// <summary>Keeps attribute values exactly as written; otherwise their white space is collapsed.</summary>
        public bool LiteralAttribs;
        /// <summary>Removes what Word 2000 puts into its HTML (o:p, mso- styles, Mso classes, conditional comments).</summary>
        public bool Word2000;
    }
}
