// Stand-in for the civil engine's parametric cell element (Bentley.RalmeNo.Geometry.ParametricCell.ParametricCellElement),
// a native parametric cell the geometry model (009) holds through its element proxies as a cell element
// (Bentley.RalmeNo.Geometry.CellElement). The engine's cell is not rebuilt: this holds the trace number, the cell and
// parameter-set names the model reads and the cell's placement, which a transform moves.
using System.Threading;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.Geometry.ParametricCell
{
    public class ParametricCellElement : CellElement
    {
        private static int s_lastTraceId;

        private DTransform3d m_placement = DTransform3d.Identity;

        public ParametricCellElement()
        {
            TraceID = Interlocked.Increment(ref s_lastTraceId);
        }

        /// <summary>A number identifying the element for tracing, unique in the session.</summary>
        public new int TraceID { get; private set; }

        public string ParametricCellName { get; set; }

        public string ParameterSetName { get; set; }

        /// <summary>A copy with the same names and placement, not owned, with a trace number of its own.</summary>
        public override CellElement Clone()
        {
            return new ParametricCellElement { ParametricCellName = ParametricCellName, ParameterSetName = ParameterSetName, m_placement = m_placement };
        }

        /// <summary>A copy placed by the transform after this cell's placement.</summary>
        public override CellElement Transform(DTransform3d transform)
        {
            var moved = (ParametricCellElement)Clone();
            moved.m_placement = transform * m_placement;
            return moved;
        }
    }
}
