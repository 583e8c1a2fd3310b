/*
 * Provides the table dialog plus two helpers shared with the cell dialog: PropertyFormLayout,
 * which stacks labelled fields down a fixed-width form and adds OK and Cancel, and ColorField, a
 * colour picker whose empty colour means no colour. TablePropertyForm builds its fields through
 * the layout, then loads defaults through its TableProperties setter; the getter rebuilds a
 * property object from the controls on each read. The order of Row calls fixes the on-screen
 * order, since each call advances a shared vertical position.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using quavitra;

namespace HtmlEditor
{
    /// <summary>
    /// Table dialog (insert table, table properties): edits every field of an HtmlTableProperty.
    /// </summary>
    public class TablePropertyForm : Form
    {
        private readonly TextBox textCaption = new TextBox();
        private readonly ComboBox comboCaptionAlignment = PropertyFormLayout.EnumCombo(typeof(TableCellHorizontalAlignOption));
        private readonly ComboBox comboCaptionLocation = PropertyFormLayout.EnumCombo(typeof(TableCaptionLocation));
        /// <summary>
        /// Rows and columns start at 1, so a table always has at least one of each; the upper bound
        /// of 255 keeps the (byte) casts in the getter in range.
        /// </summary>
        private readonly NumericUpDown numericRows = PropertyFormLayout.Number(1, byte.MaxValue);
        private readonly NumericUpDown numericColumns = PropertyFormLayout.Number(1, byte.MaxValue);
        private readonly NumericUpDown numericWidth = PropertyFormLayout.Number(0, ushort.MaxValue);
        private readonly ComboBox comboWidthMeasurement = PropertyFormLayout.EnumCombo(typeof(MeasurementOption));
        private readonly ComboBox comboTableAlignment = PropertyFormLayout.EnumCombo(typeof(TableCellHorizontalAlignOption));
        private readonly NumericUpDown numericBorderSize = PropertyFormLayout.Number(0, byte.MaxValue);
        private readonly NumericUpDown numericPadding = PropertyFormLayout.Number(0, byte.MaxValue);
        private readonly NumericUpDown numericSpacing = PropertyFormLayout.Number(0, byte.MaxValue);
        private readonly ColorField colorBackground = new ColorField();
        private readonly ColorField colorBorder = new ColorField();

        public TablePropertyForm()
        {
            Text = "Table Properties";
            PropertyFormLayout layout = new PropertyFormLayout(this);
            layout.Row("Caption:", textCaption);
            layout.Row("Caption alignment:", comboCaptionAlignment);
            layout.Row("Caption location:", comboCaptionLocation);
            layout.Row("Rows:", numericRows);
            layout.Row("Columns:", numericColumns);
            layout.Row("Width:", numericWidth, comboWidthMeasurement);
            layout.Row("Table alignment:", comboTableAlignment);
            layout.Row("Border size:", numericBorderSize);
            layout.Row("Cell padding:", numericPadding);
            layout.Row("Cell spacing:", numericSpacing);
            layout.Row("Background color:", colorBackground);
            layout.Row("Border color:", colorBorder);
            layout.Buttons();
            // Called last so every control exists; it shows the defaults the property object was
            // constructed with.
            TableProperties = new HtmlTableProperty(true);
        }

        public HtmlTableProperty TableProperties
        {
            get
            {
                HtmlTableProperty p = new HtmlTableProperty(true);
                p.CaptionText = textCaption.Text;
                p.CaptionAlignment = (TableCellHorizontalAlignOption)comboCaptionAlignment.SelectedItem;
                p.CaptionLocation = (TableCaptionLocation)comboCaptionLocation.SelectedItem;
                p.TableRows = (byte)numericRows.Value;
                p.TableColumns = (byte)numericColumns.Value;
                p.TableWidth = (ushort)numericWidth.Value;
                p.TableWidthMeasurement = (MeasurementOption)comboWidthMeasurement.SelectedItem;
                p.TableAlignment = (TableCellHorizontalAlignOption)comboTableAlignment.SelectedItem;
                p.BorderSize = (byte)numericBorderSize.Value;
                p.CellPadding = (byte)numericPadding.Value;
                p.CellSpacing = (byte)numericSpacing.Value;
                p.BackgroundColor = colorBackground.Color;
                p.BorderColor = colorBorder.Color;
                return p;
            }
            set
            {
                // A null caption becomes an empty text box, so the getter then returns an empty
                // string rather than null.
                textCaption.Text = value.CaptionText ?? string.Empty;
                comboCaptionAlignment.SelectedItem = value.CaptionAlignment;
                comboCaptionLocation.SelectedItem = value.CaptionLocation;
                // NumericUpDown.Value throws when set below Minimum, so a stored count of 0 is
                // raised to 1 here: a property with TableRows 0 shows 1, and reading it back then
                // gives 1.
                numericRows.Value = Math.Max((int)value.TableRows, 1);
                numericColumns.Value = Math.Max((int)value.TableColumns, 1);
                numericWidth.Value = value.TableWidth;
                comboWidthMeasurement.SelectedItem = value.TableWidthMeasurement;
                comboTableAlignment.SelectedItem = value.TableAlignment;
                numericBorderSize.Value = value.BorderSize;
                numericPadding.Value = value.CellPadding;
                numericSpacing.Value = value.CellSpacing;
                colorBackground.Color = value.BackgroundColor;
                colorBorder.Color = value.BorderColor;
            }
        }
    }

    /// <summary>
    /// Lays out the property dialogs: one labelled row per field, then OK and Cancel.
    /// </summary>
    internal class PropertyFormLayout
    {
        private readonly Form form;
        /// <summary>
        /// Vertical position of the next row; starts at a 12-pixel margin and grows by 28 per row,
        /// and Buttons uses it to place the buttons and size the form.
        /// </summary>
        private int top = 12;

        public PropertyFormLayout(Form form)
        {
            this.form = form;
            form.FormBorderStyle = FormBorderStyle.FixedDialog;
            form.MaximizeBox = form.MinimizeBox = false;
            form.ShowInTaskbar = false;
            form.StartPosition = FormStartPosition.CenterParent;
        }

        public void Row(string label, Control field, Control second = null)
        {
            Label l = new Label();
            l.Text = label;
            // The label sits 3 pixels lower than its 22-pixel-high field so its text lines up with
            // the field's text.
            l.SetBounds(12, top + 3, 130, 20);
            // A lone field spans 148 to 348; with a second control the field narrows to 110 so the
            // second fits at 264, leaving a 6-pixel gap and also ending at 348.
            field.SetBounds(148, top, second == null ? 200 : 110, 22);
            form.Controls.Add(l);
            form.Controls.Add(field);
            if (second != null)
            {
                second.SetBounds(264, top, 84, 22);
                form.Controls.Add(second);
            }
            top += 28;
        }

        public void Buttons()
        {
            Button ok = new Button();
            ok.Text = "OK";
            // Setting DialogResult makes each button close the dialog with that result, and
            // AcceptButton and CancelButton bind Enter and Esc to them.
            ok.DialogResult = DialogResult.OK;
            ok.SetBounds(192, top + 8, 75, 24);
            Button cancel = new Button();
            cancel.Text = "Cancel";
            cancel.DialogResult = DialogResult.Cancel;
            cancel.SetBounds(273, top + 8, 75, 24);
            form.Controls.Add(ok);
            form.Controls.Add(cancel);
            form.AcceptButton = ok;
            form.CancelButton = cancel;
            // Width 360 leaves a 12-pixel margin past the 348 edge. For the table dialog's twelve
            // rows top is 12 + 12 × 28 = 348, so the buttons sit at 356 and the client area is 392
            // high.
            form.ClientSize = new Size(360, top + 44);
        }

        public static ComboBox EnumCombo(Type enumType)
        {
            ComboBox combo = new ComboBox();
            // DropDownList stops typed text, so SelectedItem is always one of the enum values;
            // selecting index 0 needs the enum to have at least one value.
            combo.DropDownStyle = ComboBoxStyle.DropDownList;
            foreach (object value in Enum.GetValues(enumType))
                combo.Items.Add(value);
            combo.SelectedIndex = 0;
            return combo;
        }

        public static NumericUpDown Number(int min, int max)
        {
            NumericUpDown number = new NumericUpDown();
            // Setting Minimum first pulls the initial Value of 0 up to it, so a range starting at
            // 1 shows 1.
            number.Minimum = min;
            number.Maximum = max;
            return number;
        }
    }

    /// <summary>
    /// A colour field: the button shows the colour and opens the colour dialog; "None" clears it
    /// (Color.Empty, no attribute).
    /// </summary>
    internal class ColorField : UserControl
    {
        private readonly Button buttonColor = new Button();
        private readonly Button buttonNone = new Button();
        private Color color = Color.Empty;

        public ColorField()
        {
            buttonColor.SetBounds(0, 0, 130, 22);
            buttonColor.Anchor = AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Top;
            buttonColor.Click += delegate
            {
                using (ColorDialog dlg = new ColorDialog())
                {
                    // An empty colour has nothing to preselect, so the dialog keeps its own
                    // default then; cancelling leaves the colour unchanged.
                    if (!color.IsEmpty) dlg.Color = color;
                    if (dlg.ShowDialog(FindForm()) == DialogResult.OK) Color = dlg.Color;
                }
            };
            buttonNone.Text = "None";
            buttonNone.SetBounds(136, 0, 64, 22);
            buttonNone.Anchor = AnchorStyles.Right | AnchorStyles.Top;
            buttonNone.Click += delegate { Color = Color.Empty; };
            Size = new Size(200, 22);
            Controls.Add(buttonColor);
            Controls.Add(buttonNone);
            Color = Color.Empty;
        }

        public Color Color
        {
            get { return color; }
            set
            {
                color = value;
                // Empty falls back to the normal button colour and the (none) text; any other
                // colour paints the button and shows its HTML form from ColorTranslator.ToHtml, a
                // name or a #RRGGBB value.
                buttonColor.BackColor = value.IsEmpty ? SystemColors.Control : value;
                buttonColor.Text = value.IsEmpty ? "(none)" : ColorTranslator.ToHtml(value);
            }
        }
    }
}
