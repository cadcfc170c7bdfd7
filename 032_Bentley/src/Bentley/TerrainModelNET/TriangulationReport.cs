/*
 * Sequential layout keeps field order for native interop, and the unattributed bool marshals as
 * four bytes.
 */
using System.Runtime.InteropServices;

namespace Bentley.TerrainModelNET
{
    [StructLayout(LayoutKind.Sequential)]
    public struct TriangulationReport
        {
        public bool Success;
        }
}
