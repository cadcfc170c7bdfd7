using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace BRIVABEX
{
    namespace Controls
    {
        /// <summary>
        /// Extend the System.Windows.Forms.DataGridTextBoxColumn to add custom formatting.
        /// </summary>
        public class DataGridColoredTextBoxColumn : DataGridTextBoxColumn
        {
            /// <summary>
            /// Overrides the Paint method on DataGridTextBoxColumn.
            /// </summary>
            /// <param name="g">System.Drawing.Graphics</param>
            /// <param name="bounds">RECT structure.</param>
            /// <param name="source">CurrencyManager</param>
            /// <param name="rowNum">Row number.</param>
            /// <param name="backBrush">Background color brush.</param>
            /// <param name="foreBrush">Foreground color brush.</param>
            /// <param name="alignToRight">Align to right.</param>
            protected override void Paint(
                Graphics g, Rectangle bounds,
                CurrencyManager source, int rowNum,
                Brush backBrush, Brush foreBrush,
                bool alignToRight)
            {
                try
                {
                    // The grid's data source must be a DataView whose table has a boolean
                    // FileExists column. Any failure falls back to the default paint.
                    DataView dv = (DataView)DataGridTableStyle.DataGrid.DataSource;
                    bool isSheetValid = (bool)dv[rowNum]["FileExists"];
                    Brush currentForeBrush = null;
                    Brush currentBackBrush = null;

                    // A selected row with a missing file uses pink text so it still stands out on
                    // the selection background. An unselected row with a missing file uses red.
                    if (DataGridTableStyle.DataGrid.IsSelected(rowNum))
                    {
                        if (isSheetValid) currentForeBrush = foreBrush;
                        else currentForeBrush = Brushes.Pink;
                        currentBackBrush = backBrush;
                    }
                    else
                    {
                        if (isSheetValid) currentForeBrush = foreBrush;
                        else currentForeBrush = Brushes.Red;
                        currentBackBrush = backBrush;
                    }

                    Font cellFont = null;
                    // Missing files are also drawn in bold. A new font is made for each cell and
                    // disposed after drawing.
                    if (isSheetValid) cellFont = new Font("Arial", 10, FontStyle.Regular);
                    else cellFont = new Font("Arial", 10, FontStyle.Bold);

                    // The cell background is filled first so that the text drawn next replaces
                    // what was painted before.
                    g.FillRectangle(currentBackBrush, bounds);

                    // The value is drawn at the top-left of the cell, so alignToRight is not
                    // applied on this path.
                    g.DrawString(GetColumnValueAtRow(source, rowNum).ToString(),
                        cellFont, currentForeBrush, bounds.X, bounds.Y);
                    cellFont.Dispose();
                }
                catch
                {
                    base.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight);
                }
            }
        }
    }
}
