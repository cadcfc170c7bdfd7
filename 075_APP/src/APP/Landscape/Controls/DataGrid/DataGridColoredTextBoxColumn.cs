/*
 * Paints each cell of a DataGrid text column using the row's FileExists value from the bound
 * DataView. Rows whose file is missing get bold red text, or pink text when the row is selected.
 * Other rows use the normal brushes and a regular font. If reading the row or drawing fails,
 * painting falls back to the standard text-box column.
 */
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace APP.Landscape.Controls.DataGrid
{
    class DataGridColoredTextBoxColumn : DataGridTextBoxColumn
    {
        protected override void Paint(Graphics g, Rectangle bounds, CurrencyManager source, int rowNum, Brush backBrush, Brush foreBrush, bool alignToRight)
        {
            try
            {
                DataView v;
                bool fileExists;
                Brush fBrush = null;
                Brush bBrush = null;
                Font fnt = null;

                v = (DataView)DataGridTableStyle.DataGrid.DataSource;
                // The grid's DataSource must be a DataView with a boolean FileExists column. A
                // missing column, a null value or another source type throws, and the catch below
                // handles it.
                fileExists = (bool)v[rowNum]["FileExists"];

                if (DataGridTableStyle.DataGrid.IsSelected(rowNum))
                {
                    if (fileExists)
                    {
                        fBrush = foreBrush;
                    }
                    else
                    {
                        fBrush = Brushes.Pink;
                    }
                    bBrush = backBrush;
                }
                else
                {
                    if (fileExists)
                    {
                        fBrush = foreBrush;
                    }
                    else
                    {
                        fBrush = Brushes.Red;
                    }
                    bBrush = backBrush;
                }
                // A new font is made for each cell paint and disposed once the text is drawn.
                if (fileExists)
                {
                    fnt = new Font("Arial", 10, FontStyle.Regular);
                }
                else
                {
                    fnt = new Font("Arial", 10, FontStyle.Bold);
                }

                g.FillRectangle(bBrush, bounds);
                // The text is drawn at the cell's top-left corner, so alignToRight has no effect
                // on this path.
                g.DrawString(this.GetColumnValueAtRow(source, rowNum).ToString(), fnt, fBrush, bounds.X, bounds.Y);
                fnt.Dispose();
            }
            catch
            {
                base.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight);
            }
        }

    }

}
