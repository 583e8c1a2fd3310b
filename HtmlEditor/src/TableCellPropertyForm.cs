/*
 * A dialog whose controls mirror one table cell's properties: the constructor builds the fields
 * with the shared layout helper, then loads defaults through the TableCellProperties setter.
 * Reading TableCellProperties builds a new property object from the current control values, while
 * writing it pushes a given object into the controls, so callers set it before showing the dialog
 * and read it after OK.
 */
using System;
using System.Windows.Forms;
using quavitra;

namespace HtmlEditor
{
    /// <summary>
    /// Cell dialog (cell properties): edits every field of an HtmlTableCellProperty.
    /// </summary>
    public class TableCellPropertyForm : Form
    {
        /// <summary>
        /// Each combo lists its enum's values as boxed items, so the getter can cast SelectedItem
        /// straight back and the setter finds the matching item by value.
        /// </summary>
        private readonly ComboBox comboHorizontal = PropertyFormLayout.EnumCombo(typeof(TableCellHorizontalAlignOption));
        private readonly ComboBox comboVertical = PropertyFormLayout.EnumCombo(typeof(TableCellVerticalAlignOption));
        /// <summary>
        /// The 0 to 65535 range matches ushort, so the (ushort) casts in the getter cannot overflow
        /// and any ushort from the setter fits.
        /// </summary>
        private readonly NumericUpDown numericWidth = PropertyFormLayout.Number(0, ushort.MaxValue);
        private readonly ComboBox comboWidthMeasurement = PropertyFormLayout.EnumCombo(typeof(MeasurementOption));
        private readonly NumericUpDown numericHeight = PropertyFormLayout.Number(0, ushort.MaxValue);
        private readonly ComboBox comboHeightMeasurement = PropertyFormLayout.EnumCombo(typeof(MeasurementOption));
        private readonly ColorField colorBackground = new ColorField();
        private readonly ColorField colorBorder = new ColorField();
        private readonly CheckBox checkNoWrap = new CheckBox();

        public TableCellPropertyForm()
        {
            Text = "Cell Properties";
            // The third state means "leave as it is" for several cells that differ.
            checkNoWrap.ThreeState = true;
            checkNoWrap.Text = "Do not wrap text";
            PropertyFormLayout layout = new PropertyFormLayout(this);
            layout.Row("Horizontal alignment:", comboHorizontal);
            layout.Row("Vertical alignment:", comboVertical);
            layout.Row("Width:", numericWidth, comboWidthMeasurement);
            layout.Row("Height:", numericHeight, comboHeightMeasurement);
            layout.Row("Background color:", colorBackground);
            layout.Row("Border color:", colorBorder);
            layout.Row("", checkNoWrap);
            layout.Buttons();
            // Runs last, after every control exists and is laid out, so the setter can fill them
            // all with the default property values.
            TableCellProperties = new HtmlTableCellProperty(true);
        }

        public HtmlTableCellProperty TableCellProperties
        {
            get
            {
                HtmlTableCellProperty p = new HtmlTableCellProperty(true);
                p.HorizontalAlignment = (TableCellHorizontalAlignOption)comboHorizontal.SelectedItem;
                p.VerticalAlignment = (TableCellVerticalAlignOption)comboVertical.SelectedItem;
                p.CellWidth = (ushort)numericWidth.Value;
                p.TableCellWidthMeasurement = (MeasurementOption)comboWidthMeasurement.SelectedItem;
                p.CellHeight = (ushort)numericHeight.Value;
                p.TableCellHeightMeasurement = (MeasurementOption)comboHeightMeasurement.SelectedItem;
                p.BackgroundColor = colorBackground.Color;
                p.BorderColor = colorBorder.Color;
                // CheckState is tested first because Checked also reads true in the indeterminate
                // state, which would turn a null NoWrap into true.
                if (checkNoWrap.CheckState == CheckState.Indeterminate)
                    p.NoWrap = null;
                else
                    p.NoWrap = checkNoWrap.Checked;
                return p;
            }
            set
            {
                comboHorizontal.SelectedItem = value.HorizontalAlignment;
                comboVertical.SelectedItem = value.VerticalAlignment;
                numericWidth.Value = value.CellWidth;
                comboWidthMeasurement.SelectedItem = value.TableCellWidthMeasurement;
                numericHeight.Value = value.CellHeight;
                comboHeightMeasurement.SelectedItem = value.TableCellHeightMeasurement;
                colorBackground.Color = value.BackgroundColor;
                colorBorder.Color = value.BorderColor;
                // HasValue picks between a definite state and the indeterminate one, so a round
                // trip through setter and getter keeps a null NoWrap as null.
                if (value.NoWrap.HasValue)
                    checkNoWrap.CheckState = value.NoWrap.Value ? CheckState.Checked : CheckState.Unchecked;
                else
                    checkNoWrap.CheckState = CheckState.Indeterminate;
            }
        }
    }
}
