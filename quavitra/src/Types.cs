using System;

namespace quavitra
{
  /// <summary>Text encodings the control can be told the page uses.</summary>
  public enum EncodingType
  {
    Default,
    UTF8,
    Unicode,
    Western_European_Windows,
    Western_European_ISO,
    Central_European_Windows,
    Cyrillic_Windows,
    Belarusian_Windows,
    Greek_Windows,
    Turkish_Windows,
    Baltic_Windows
  }

  /// <summary>Paragraph alignments as SelectionAlignment reads them (0 left, 1 right, 2 centre).</summary>
  public static class HTMLayAlignment
  {
    public const int Left = 0;
    public const int Right = 1;
    public const int Center = 2;
  }

  public class ReadyStateChangedEventArgs : EventArgs
  {
    public ReadyStateChangedEventArgs(string readyState) { ReadyState = readyState; }
    public string ReadyState { get; private set; }
  }

  public delegate void ReadyStateChangedHandler(object sender, ReadyStateChangedEventArgs e);

  /// <summary>Page colours and font a new page starts with.</summary>
  public class ComposeSettings
  {
    public System.Drawing.Color BackColor = System.Drawing.Color.White;
    public System.Drawing.Font DefaultFont = new System.Drawing.Font("Arial", 10F);
    public bool Enabled;
    public System.Drawing.Color ForeColor = System.Drawing.Color.Black;
  }

  /// <summary>The table at the caret, as GetTableElement returns it.</summary>
  public class HtmlTableElement
  {
    internal HtmlTableElement(HtmlAgilityPack.HtmlNode table) { Node = table; }
    public HtmlAgilityPack.HtmlNode Node { get; private set; }
    /// <summary>The caption element, null when the table has none.</summary>
    public HtmlAgilityPack.HtmlNode caption { get { return Node.SelectSingleNode("./caption"); } }
  }
}
