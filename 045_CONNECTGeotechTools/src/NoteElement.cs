/*
 * Groups the pieces of one note: its text block, leader element, note cell header, and a
 * three-slot point array.
 */
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.ECObjects.Instance;
using Bentley.GeometryNET;

namespace CONNECTGeotechTools
{
    internal class NoteElement
    {
        public TextBlock textBlock = null;
        public Element leaderElement = null;
        public NoteCellHeaderElement notCellHeaderElement = null;
        public DPoint3d[] points = new DPoint3d[3];
    }
}
