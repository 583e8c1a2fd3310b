using System;
using System.Drawing;

namespace quavitra
{
  /// <summary>Horizontal alignment of a table, a caption or a cell.</summary>
  public enum TableCellHorizontalAlignOption { Default, Left, Center, Right }

  /// <summary>Vertical alignment of a cell.</summary>
  public enum TableCellVerticalAlignOption { Default, Top, Middle, Bottom }

  /// <summary>Unit of a width or height.</summary>
  public enum MeasurementOption { Percent, Pixel }

  /// <summary>Where a caption stands against its table.</summary>
  public enum TableCaptionLocation { Default, Top, Bottom }

  /// <summary>
  /// What the table dialog edits: copies are made on assignment, like HtmlTableCellProperty.
  /// </summary>
  [Serializable()]
  public struct HtmlTableProperty
  {
    public HtmlTableProperty(bool htmlDefaults)
    {
      this.CaptionText = string.Empty;
      this.CaptionAlignment = TableCellHorizontalAlignOption.Default;
      this.CaptionLocation = TableCaptionLocation.Default;
      this.TableAlignment = TableCellHorizontalAlignOption.Default;
      this.BackgroundColor = Color.Empty;
      this.BorderColor = Color.Empty;
      if (htmlDefaults == true)
      {
        this.BorderSize = 2;
        this.CellPadding = 1;
        this.CellSpacing = 2;
        this.TableRows = 3;
        this.TableColumns = 3;
        this.TableWidth = 0;
        this.TableWidthMeasurement = MeasurementOption.Pixel;
      }
      else
      {
        this.BorderSize = 0;
        this.CellPadding = 0;
        this.CellSpacing = 0;
        this.TableRows = 1;
        this.TableColumns = 1;
        this.TableWidth = 100;
        this.TableWidthMeasurement = MeasurementOption.Percent;
      }
    }

    public string CaptionText;
    public TableCellHorizontalAlignOption CaptionAlignment;
    public TableCaptionLocation CaptionLocation;
    public byte BorderSize;
    public TableCellHorizontalAlignOption TableAlignment;
    public byte TableRows;
    public byte TableColumns;
    /// <summary>0 means no width attribute.</summary>
    public ushort TableWidth;
    public MeasurementOption TableWidthMeasurement;
    public byte CellPadding;
    public byte CellSpacing;
    public Color BackgroundColor;
    public Color BorderColor;
  }
}
