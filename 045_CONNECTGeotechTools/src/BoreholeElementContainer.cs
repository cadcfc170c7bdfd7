using Bentley.DgnPlatformNET.Elements;
using System.Collections.Generic;

namespace CONNECTGeotechTools
{
    /// <summary>
    /// Contains a borehole graphic and the X limits of the borehole
    /// </summary>
    internal class BoreHoleElementContainer
    {
        /// <summary>
        /// Both lists start empty, never null; the limits default to zero until assigned.
        /// </summary>
        public List<Element> elementList = new List<Element>();
        public List<NoteElement> noteList = new List<NoteElement>();
        public double LeftLimit;
        public double RightLimit;
    }
}
