// Stand-in for the civil engine's parametric cell element (Bentley.RalmeNo.Geometry.ParametricCell.ParametricCellElement),
// a native parametric cell the geometry model (009) holds through its element proxies. The engine's cell is not rebuilt:
// this holds the trace number, ownership flag and the cell and parameter-set names the model reads.
using System;
using System.Threading;

namespace Bentley.RalmeNo.Geometry.ParametricCell
{
    public class ParametricCellElement : IDisposable
    {
        private static int s_lastTraceId;

        public ParametricCellElement()
        {
            TraceID = Interlocked.Increment(ref s_lastTraceId);
        }

        /// <summary>A number identifying the element for tracing, unique in the session.</summary>
        public int TraceID { get; private set; }

        /// <summary>True once a proxy owns the element.</summary>
        public bool IsOwned { get; set; }

        public string ParametricCellName { get; set; }

        public string ParameterSetName { get; set; }

        /// <summary>A copy with the same names, not owned, with a trace number of its own.</summary>
        public ParametricCellElement Clone()
        {
            return new ParametricCellElement { ParametricCellName = ParametricCellName, ParameterSetName = ParameterSetName };
        }

        public void Dispose()
        {
        }
    }
}
