/*
 * Lets the user pick a line, arc or complex string that carries a pay item item type, then starts
 * the label placement command. LocateFilter does two jobs: it accepts or rejects each candidate,
 * and it stores that element and a point projected onto it in the static PayItemItemTypes state.
 * Accept only starts PlaceLabelStripeCOM, whose Start reads that stored state back. So the filter
 * must have passed an element before Accept runs.
 */
using Bentley.Interop.MicroStationDGN;


namespace PavementMarkingTool
{
    internal class LocateLabelStripeCOM : ILocateCommandEvents
    {

        /// <summary>
        /// The element and point arguments are ignored here; the values from the last element that
        /// passed LocateFilter are the ones the next command uses.
        /// </summary>
        public void Accept(Element element, ref Point3d point, View view)
        {
            Program.microstation.CommandState.StartPrimitive(
              new PlaceLabelStripeCOM(), false);
        }

        public void LocateFailed()
        {
        }

        /// <summary>
        /// This can run for each element under the cursor, so the stored element and point are
        /// overwritten by every candidate that passes the item type check.
        /// </summary>
        public void LocateFilter(Element e, ref Point3d Point, ref bool Accepted)
        {
            Point3d p;

            if (!PayItemItemTypes.HasPayItemItemType(e))
            {
                Accepted = false;
                return;
            }

            // For an element that is none of the three handled types, the stored point is the raw
            // cursor point.
            var tempPoint = Point;

            PayItemItemTypes.ActivePayItemElement = e;

            if (e.IsLineElement())
            {
                var lineElement = e.AsLineElement();
                p = Point;
                tempPoint = lineElement.ProjectPointOnPerpendicular(ref p, Program.microstation.Matrix3dIdentity());
            }
            else if (e.IsArcElement())
            {
                var arcElement = e.AsArcElement();
                p = Point;
                tempPoint = arcElement.ProjectPointOnPerpendicular(ref p, Program.microstation.Matrix3dIdentity());
            }
            else if (e.IsComplexStringElement())
            {
                var chainElement = e.AsComplexStringElement();
                p = Point;
                tempPoint = chainElement.ProjectPointOnPerpendicular(ref p, Program.microstation.Matrix3dIdentity());
            }

            PayItemItemTypes.ActivePoint3dOnPayItemElement = tempPoint;
            Accepted = true;

        }
        public void LocateReset()
        {
        }

        public void Cleanup() { }

        /// <summary>
        /// Locate is limited to the same three element types that LocateFilter projects onto.
        /// </summary>
        public void Start()
        {
            var WantClassifications = false;
            var criteria = Program.microstation.CommandState.CreateLocateCriteria(WantClassifications);
            criteria.IncludeType(MsdElementType.msdElementTypeLine);
            criteria.IncludeType(MsdElementType.msdElementTypeArc);
            criteria.IncludeType(MsdElementType.msdElementTypeComplexString);
            Program.microstation.CommandState.SetLocateCriteria(criteria);
            Program.microstation.CommandState.EnableAccuSnap();
            Program.microstation.ShowCommand("Place Stripe Label");
            Program.microstation.ShowPrompt("Select Stripe");
        }

        public void Dynamics(ref Point3d Point, View View, MsdDrawingMode DrawMode)
        {
        }
    }
}
