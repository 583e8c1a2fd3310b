namespace quavitra
{
  public partial class HtmlEditorControl
  {
    public void Print(bool preview) { }
    public void Print(bool preview, string printer, bool showDialog) { }
    public void PageSetup() { }
    public void SpellCheck(bool silent) { }
  }
}
