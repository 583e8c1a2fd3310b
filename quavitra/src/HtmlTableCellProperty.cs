/*
 * Holds the layout and colour settings for one HTML table cell as a serializable struct. The
 * constructor assigns every field; htmlDefaults only picks percent rather than pixel units for
 * width and height, while sizes stay zero, colours empty and NoWrap false in both branches.
 */
#region Using Directives

using System;
using System.Drawing;
using System.Runtime.CompilerServices;
using DevComponents.DotNetBar;



#endregion


namespace quavitra
{
  [Serializable()]
  public struct HtmlTableCellProperty
  {
    #region Constructor

    /// <summary>
    /// Constructor
    /// </summary>
    public HtmlTableCellProperty(bool htmlDefaults)
    {
      // Alignment starts at Default whichever branch runs.
      this.HorizontalAlignment = TableCellHorizontalAlignOption.Default;
      this.VerticalAlignment = TableCellVerticalAlignOption.Default;
      if (htmlDefaults == true)
      {
        this.TableCellWidthMeasurement = MeasurementOption.Percent;
        this.TableCellHeightMeasurement = MeasurementOption.Percent;
        this.CellWidth = 0;
        this.CellHeight = 0;

        // Color.Empty is distinct from black, so IsEmpty can tell an unset colour apart.
        this.BackgroundColor = Color.Empty;
        this.BorderColor = Color.Empty;
        this.NoWrap = false;
      }
      else
      {
        this.TableCellWidthMeasurement = MeasurementOption.Pixel;
        this.TableCellHeightMeasurement = MeasurementOption.Pixel;
        this.CellWidth = 0;
        this.CellHeight = 0;

        this.BackgroundColor = Color.Empty;
        this.BorderColor = Color.Empty;
        this.NoWrap = false;
      }      
    }

    #endregion

    #region Public Data Members

    public TableCellHorizontalAlignOption HorizontalAlignment;
    
    public TableCellVerticalAlignOption VerticalAlignment;
    
    /// <summary>
    /// Sizes are ushort, 0 to 65535, and are read in the unit given by the measurement field
    /// declared after each.
    /// </summary>
    public ushort CellWidth;
    public MeasurementOption TableCellWidthMeasurement;
    public ushort CellHeight;
    public MeasurementOption TableCellHeightMeasurement;


    /// <summary>
    /// BGCOLOR
    /// </summary>
    public Color BackgroundColor;
    
    /// <summary>
    /// BORDERCOLOR
    /// </summary>
    public Color BorderColor;

    /// <summary>
    /// NOWRAP
    /// </summary>
    public bool? NoWrap;

    #endregion
  }
}
