// Stand-in for the spreadsheet program's Border (Microsoft.Office.Interop.Excel): one edge of the cells of a range;
// setting its LineStyle gives each cell that edge (thin, dashed, dotted, double or none).
using NPOI.SS.UserModel;

namespace Microsoft.Office.Interop.Excel
{
    public class Border
    {
        private readonly Range range;
        private readonly XlBordersIndex edge;

        internal Border(Range range, XlBordersIndex edge)
        {
            this.range = range;
            this.edge = edge;
        }

        /// <summary>The edge's weight (the stand-in draws every edge thin).</summary>
        public object Weight { get { return XlBorderWeight.xlThin; } set { } }

        public object LineStyle
        {
            get { return null; }
            set
            {
                BorderStyle style;
                switch ((XlLineStyle)System.Convert.ToInt32(value))
                {
                    case XlLineStyle.xlContinuous: style = BorderStyle.Thin; break;
                    case XlLineStyle.xlDash: style = BorderStyle.Dashed; break;
                    case XlLineStyle.xlDot: style = BorderStyle.Dotted; break;
                    case XlLineStyle.xlDouble: style = BorderStyle.Double; break;
                    default: style = BorderStyle.None; break;
                }
                range.SetBorder(edge, style);
            }
        }
    }
}
