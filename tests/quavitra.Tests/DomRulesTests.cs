/*
 * Tests HtmlEditorControl's editing rules through its public API only. Each test loads a page in
 * design mode, selects text with FindNext, runs one command and compares the serialized body with
 * exact HTML. A "\n" in the search text spans a block or cell boundary. SelectGlobal with equal
 * ends collapses the selection to a caret, at a position converted with ToGlobal/FromGlobal.
 * BlockRulesTests checks the list and heading conversions made through the SelectionNumbering and
 * FormatBlock properties.
 */
using System.Text.RegularExpressions;
using quavitra;
using Xunit;

namespace quavitra.Tests
{
  public class DomRulesTests
  {
    private static HtmlEditorControl Page(string body)
    {
      // Design mode is set by the initializer, so it is on before the document loads.
      HtmlEditorControl c = new HtmlEditorControl { IsDesignMode = true };
      c.LoadDocument("<html><head><title>t</title></head><body>" + body + "</body></html>");
      return c;
    }

    private static string Body(HtmlEditorControl c)
    {
      // Singleline lets '.' cross line breaks; on a failed match Groups[1].Value is an empty
      // string.
      return Regex.Match(c.GetDocumentSource(), "<body>(.*)</body>", RegexOptions.Singleline).Groups[1].Value;
    }

    [Fact]
    public void BoldTogglesOffAndKeepsTheRestBold()
    {
      HtmlEditorControl c = Page("<p>Hello world</p>");
      c.FindNext("world", true);
      c.SetSelectionBold();
      Assert.Equal("<p>Hello <strong>world</strong></p>", Body(c));
      // New bold is written as <strong>, and a second toggle on the same selection removes it.
      Assert.True(c.SelectionFontIsBold());
      c.SetSelectionBold();
      Assert.Equal("<p>Hello world</p>", Body(c));

      c = Page("<p><b>Hello world</b></p>");
      c.FindNext("world", true);
      c.SetSelectionBold();
      // Un-bolding part of an existing <b> splits it, so "Hello " stays bold.
      Assert.Equal("<p><b>Hello </b>world</p>", Body(c));
    }

    [Fact]
    public void SelectionAcrossTwoElements()
    {
      HtmlEditorControl c = Page("<p>ab<i>cd</i>ef</p>");
      c.FindNext("bcde", true);
      Assert.Equal("bcde", c.SelectionText());
      c.SetSelectionUnderline();
      // The underline is split into three <u> elements so the <i> element stays whole and wraps
      // the middle one.
      Assert.Equal("<p>a<u>b</u><i><u>cd</u></i><u>e</u>f</p>", Body(c));

      c = Page("<p>abc</p><p><b>def</b></p>");
      c.FindNext("c\nd", true);
      c.DeleteSelection();
      // Deleting across the paragraph break merges the second paragraph into the first and keeps
      // its <b>.
      Assert.Equal("<p>ab<b>ef</b></p>", Body(c));
    }

    [Fact]
    public void EmptySelectionActsOnTheWordAtTheCaret()
    {
      HtmlEditorControl c = Page("<p>one two</p>");
      c.FindNext("tw", true);
      // Collapses to a caret after "tw", inside "two"; italic then covers the whole word and the
      // selection stays empty.
      c.SelectGlobal(c.ToGlobal(c.SelEnd), c.ToGlobal(c.SelEnd));  // caret inside "two"
      c.SetSelectionItalic();
      Assert.Equal("<p>one <em>two</em></p>", Body(c));
      Assert.Equal("", c.SelectionText());

      c.SelectGlobal(0, 0);
      c.Backspace();         // at the page start: nothing to delete
      Assert.Equal("<p>one <em>two</em></p>", Body(c));
    }

    [Fact]
    public void TypingEnterAndBackspaceRoundTripToTheSource()
    {
      HtmlEditorControl c = Page("<p>Fish &amp; chips</p>");
      c.FindNext("chips", true);
      c.SelectGlobal(c.ToGlobal(c.SelEnd), c.ToGlobal(c.SelEnd));
      c.TypeText("!");
      c.PressEnter();
      c.TypeText("<new>");
      // Typed "<" and ">" are escaped in the source, and Enter starts a new paragraph after the
      // current one.
      Assert.Equal("<p>Fish &amp; chips!</p><p>&lt;new&gt;</p>", Body(c));
      // Position 100 is past the text and is expected to land at the end, since six backspaces
      // there remove the five characters of "<new>" and the paragraph break.
      c.SelectGlobal(c.ToGlobal(c.FromGlobal(100)), c.ToGlobal(c.FromGlobal(100)));
      for (int i = 0; i < 6; i++) c.Backspace();   // "<new>" and the paragraph break
      Assert.Equal("<p>Fish &amp; chips!</p>", Body(c));
      Assert.True(c.Dirty);
      // A single Undo brings back the state from before all six backspaces.
      c.Undo();
      Assert.Equal("<p>Fish &amp; chips!</p><p>&lt;new&gt;</p>", Body(c));
    }

    [Fact]
    public void CutAndPasteKeepTheFormat()
    {
      HtmlEditorControl c = Page("<p>ab<b>cd</b>ef</p>");
      c.FindNext("bc", true);
      c.Cut();
      Assert.Equal("<p>a<b>d</b>ef</p>", Body(c));
      c.FindNext("f", true);
      c.SelectGlobal(c.ToGlobal(c.SelEnd), c.ToGlobal(c.SelEnd));
      c.Paste();
      // The pasted "c" keeps the bold it had when cut.
      Assert.Equal("<p>a<b>d</b>efb<b>c</b></p>", Body(c));
    }

    [Fact]
    public void InsertColumnIntoARowWithAColspan()
    {
      HtmlEditorControl c = Page("<table><tr><td>a</td><td>b</td></tr><tr><td colspan=\"2\">w</td></tr></table>");
      c.FindNext("a", true);
      c.InsertColumn(true);
      // The cell spanning both columns grows from colspan 2 to 3.
      Assert.Equal("<table><tr><td>a</td><td></td><td>b</td></tr><tr><td colspan=\"3\">w</td></tr></table>", Body(c));
      c.FindNext("w", true);
      c.InsertColumn(false);
      // The spanning cell starts at the caret's column, so the new empty cell goes before it.
      Assert.Equal("<table><tr><td></td><td>a</td><td></td><td>b</td></tr><tr><td></td><td colspan=\"3\">w</td></tr></table>", Body(c));
    }

    [Fact]
    public void DeleteTheLastRow()
    {
      HtmlEditorControl c = Page("<table><tr><td rowspan=\"2\">x</td><td>a</td></tr><tr><td>b</td></tr></table><p>after</p>");
      c.FindNext("b", true);
      c.DeleteRows();
      // The cell spanning the deleted row shrinks to one row and loses its rowspan attribute.
      Assert.Equal("<table><tr><td>x</td><td>a</td></tr></table><p>after</p>", Body(c));
      c.FindNext("a", true);
      c.DeleteRows();
      // Deleting the only remaining row removes the whole table.
      Assert.Equal("<p>after</p>", Body(c));
      Assert.False(c.IsSelectionTable());
    }

    [Fact]
    public void MergeAcrossRows()
    {
      HtmlEditorControl c = Page("<table><tr><td>a</td><td>b</td></tr><tr><td>c</td><td>d</td></tr></table>");
      c.FindNext("b\nc", true);
      Assert.Equal(2, c.SelectedCellsCount());
      c.MergeCells();
      // The cells lie in different rows and columns, so the merge covers all four cells. The texts
      // join with <br> in reading order, the cell gets colspan 2, and the emptied second row is
      // removed.
      Assert.Equal("<table><tr><td colspan=\"2\">a<br>b<br>c<br>d</td></tr></table>", Body(c));

      c = Page("<table><tr><td>a</td><td>b</td></tr><tr><td>c</td><td>d</td></tr></table>");
      c.FindNext("a", true);
      c.SelectColumn();
      c.MergeCells();
      // The column merge stacks "a" and "c" into one cell with rowspan 2.
      Assert.Equal("<table><tr><td rowspan=\"2\">a<br>c</td><td>b</td></tr><tr><td>d</td></tr></table>", Body(c));
    }

    [Fact]
    public void FindAfterSelectRowDeletesTheFoundCell()
    {
      HtmlEditorControl c = Page("<table><tr><td>a</td><td>b</td></tr><tr><td>c</td><td>d</td></tr></table>");
      c.FindNext("a", true);
      c.SelectRow();
      c.FindNext("d", true);
      // The FindNext replaces the row selection, so only the cell with "d" is deleted.
      c.DeleteCells();
      Assert.Equal("<table><tr><td>a</td><td>b</td></tr><tr><td>c</td></tr></table>", Body(c));
    }
  }
}
namespace quavitra.Tests
{
  public class BlockRulesTests
  {
    [Fact]
    public void ParagraphsBecomeAListAndHeadingsAndBack()
    {
      HtmlEditorControl c = new HtmlEditorControl { IsDesignMode = true };
      c.LoadDocument("<html><body><p>one</p><p>two</p>three</body></html>");
      c.FindNext("one\ntwo", true);
      c.SelectionNumbering = true;
      // The bare text "three" is outside the selection and stays unwrapped.
      Assert.Contains("<ol><li>one</li><li>two</li></ol>three", c.GetDocumentSource());
      c.SelectionNumbering = false;
      Assert.Contains("<p>one</p><p>two</p>three", c.GetDocumentSource());
      c.FindNext("three", true);
      c.FormatBlock = "Heading 2";
      // The bare text becomes an <h2>, and the getter reports the block's display name.
      Assert.Contains("<p>two</p><h2>three</h2>", c.GetDocumentSource());
      Assert.Equal("Heading 2", c.FormatBlock);
    }
  }
}
