/*
 * A DataGridView button cell that can be switched off, plus an extension that turns on double
 * buffering for any control. While Enabled is false, Paint draws the background, the border and a
 * disabled-style button with grey text itself, and does not call the base painter. Clone carries
 * the flag over so that copies of the cell keep it.
 */
namespace ValnoTix
{
    using System.Drawing;
    using System.Reflection;
    using System.Windows.Forms;
    using System.Windows.Forms.VisualStyles;

    /// <summary>
    /// A button cell of the property grid's command rows that draws itself greyed out while Enabled is false.
    /// </summary>
    public class DataGridViewDisableButtonCell : DataGridViewButtonCell
    {
        /// <summary>
        /// Defaults to true, so a new cell paints as a plain button cell until it is switched off.
        /// </summary>
        public bool Enabled { get; set; } = true;

        public override object Clone()
        {
            DataGridViewDisableButtonCell cell = (DataGridViewDisableButtonCell)base.Clone();
            // The base clone fills in only the state the base cell classes know, so without this
            // line a copied cell would come back enabled.
            cell.Enabled = this.Enabled;
            return cell;
        }

        protected override void Paint(Graphics graphics, Rectangle clipBounds, Rectangle cellBounds, int rowIndex,
            DataGridViewElementStates elementState, object value, object formattedValue, string errorText,
            DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
        {
            if (this.Enabled)
            {
                base.Paint(graphics, clipBounds, cellBounds, rowIndex, elementState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts);
                return;
            }
            if ((paintParts & DataGridViewPaintParts.Background) == DataGridViewPaintParts.Background)
            {
                using (SolidBrush back = new SolidBrush(cellStyle.BackColor))
                {
                    graphics.FillRectangle(back, cellBounds);
                }
            }
            if ((paintParts & DataGridViewPaintParts.Border) == DataGridViewPaintParts.Border)
            {
                this.PaintBorder(graphics, clipBounds, cellBounds, cellStyle, advancedBorderStyle);
            }
            Rectangle button = cellBounds;
            Rectangle border = this.BorderWidths(advancedBorderStyle);
            // BorderWidths gives the left, top, right and bottom widths in X, Y, Width and Height,
            // and the button is inset by them. For example, a 100 by 20 cell with 1-pixel borders
            // all round gives a 98 by 18 button one pixel in.
            button.X += border.X;
            button.Y += border.Y;
            button.Width -= border.Width + border.X;
            button.Height -= border.Height + border.Y;
            ButtonRenderer.DrawButton(graphics, button, PushButtonState.Disabled);
            if (this.FormattedValue is string text)
            {
                TextRenderer.DrawText(graphics, text, this.DataGridView.Font, button, SystemColors.GrayText);
            }
        }
    }

    public static class ExtensionMethods
    {
        /// <summary>
        /// Sets a control's protected DoubleBuffered property (the grid flickers less while it is filled).
        /// </summary>
        public static void DoubleBuffered(this Control control, bool setting)
        {
            // Control's DoubleBuffered property is protected, so it is found and set on the given
            // instance through reflection.
            typeof(Control).GetProperty("DoubleBuffered", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(control, setting, null);
        }
    }
}
