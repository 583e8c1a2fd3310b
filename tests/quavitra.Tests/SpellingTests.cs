/*
 * Checks that the spell checker finds a misspelt word inside inline markup and that the dictionary
 * suggests the right word. ReplaceWord is expected to swap the word in place and keep its <b>. A
 * further search from that position then finds nothing.
 */
using System.Text.RegularExpressions;
using quavitra;
using Xunit;

namespace quavitra.Tests
{
  public class SpellingTests
  {
    [Fact]
    public void MisspeltWordIsFoundAndReplacedInThePage()
    {
      HtmlEditorControl c = new HtmlEditorControl { IsDesignMode = true };
      c.LoadDocument("<html><body><p>Hello <b>wrold</b> again</p></body></html>");
      var dict = HtmlEditorControl.Dictionary();
      Assert.NotNull(dict);
      int start;
      string word;
      Assert.True(c.NextMisspelling(0, dict.Check, out start, out word));
      Assert.Equal("wrold", word);
      Assert.Contains("world", dict.Suggest(word));
      c.ReplaceWord(start, word, "world");
      Assert.Contains("<p>Hello <b>world</b> again</p>", c.GetDocumentSource());
      Assert.False(c.NextMisspelling(start, dict.Check, out start, out word));
    }
  }
}
