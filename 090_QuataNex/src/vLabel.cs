/*
 * A Label that draws its text vertically and centered in its client area, turned 180 degrees
 * unless Flip180 is false.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace QuataNex
{
    public class vLabel : Label
    {
        private bool bFlip = true;
        public vLabel()
        {
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics g = e.Graphics;

            StringFormat sFormat = new StringFormat();
            sFormat.Alignment = StringAlignment.Center;
            sFormat.Trimming = StringTrimming.None;
            // Vertical direction runs the text top to bottom, and the flip below makes it read
            // bottom to top.
            sFormat.FormatFlags = StringFormatFlags.DirectionVertical;

            Brush b = new SolidBrush(this.ForeColor);

            System.Drawing.Drawing2D.Matrix old = g.Transform;

            if (bFlip == true)
            {
                g.RotateTransform(180);
                // With both transforms prepended, a point (x, y) is first shifted by (-w, -h) and
                // then rotated, landing at (w - x, h - y), so the client rectangle maps back onto
                // itself.
                g.TranslateTransform(-this.ClientRectangle.Width, -this.ClientRectangle.Height);
            }

            g.DrawString(this.Text, this.Font, b, ClientRectangle, sFormat);
            // Restores the saved transform so later painting on this Graphics is not rotated.
            g.Transform = old;
        }

        [Category("Appearance")]
        [Description(
        "When this parameter is true the VLabel flips at 180 degrees.")]

        public bool Flip180
        {
            get { return bFlip; }
            set
            {
                bFlip = value;
                // Repaints at once so the new orientation shows.
                this.Invalidate();
            }
        }
    }
}
