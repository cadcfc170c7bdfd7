using Bentley.Interop.MicroStationDGN;

namespace PavementMarkingTool.Drawing
{
    /// <summary>
    /// COM locate command that follows a placed stripe label: each further stripe picked (one
    /// carrying a pay item) gets a leader from the point on the stripe to the label's text point,
    /// drawn the way the label's own leader is, on the label level and in the label's graphic
    /// group. Reset returns to stripe selection for the next label.
    /// </summary>
    internal class PlaceLeaderCOM : ILocateCommandEvents
    {
        private TextElement TextElement { get; }
        private Point3d TextPoint { get; }

        public PlaceLeaderCOM(TextElement textElement, Point3d textPoint)
        {
            TextElement = textElement;
            TextPoint = textPoint;
        }

        public void Start()
        {
            var criteria = Program.microstation.CommandState.CreateLocateCriteria(false);
            criteria.IncludeType(MsdElementType.msdElementTypeLine);
            criteria.IncludeType(MsdElementType.msdElementTypeArc);
            criteria.IncludeType(MsdElementType.msdElementTypeComplexString);
            Program.microstation.CommandState.SetLocateCriteria(criteria);
            Program.microstation.CommandState.EnableAccuSnap();
            Program.microstation.ShowCommand("Place Stripe Label Leader");
            Program.microstation.ShowPrompt("Select Stripe (Reset for next label)");
        }

        public void LocateFilter(Element e, ref Point3d Point, ref bool Accepted)
        {
            Accepted = PayItemItemTypes.HasPayItemItemType(e);
        }

        public void Accept(Element element, ref Point3d point, View view)
        {
            // The leader starts on the stripe: the picked point projected onto it.
            Point3d p = point;
            Point3d start = point;
            if (element.IsLineElement())
                start = element.AsLineElement().ProjectPointOnPerpendicular(ref p, Program.microstation.Matrix3dIdentity());
            else if (element.IsArcElement())
                start = element.AsArcElement().ProjectPointOnPerpendicular(ref p, Program.microstation.Matrix3dIdentity());
            else if (element.IsComplexStringElement())
                start = element.AsComplexStringElement().ProjectPointOnPerpendicular(ref p, Program.microstation.Matrix3dIdentity());

            Point3d end = TextPoint;
            var line = Program.microstation.CreateLineElement2(null, ref start, ref end);
            var leader = Program.microstation.CreateDimensionElement1(
                line, Program.microstation.Matrix3dIdentity(), MsdDimType.msdDimTypeNote, view);
            leader.AddReferencePoint(Program.microstation.ActiveModelReference, start);
            leader.AddReferencePoint(Program.microstation.ActiveModelReference, end);

            leader.GraphicGroup = TextElement.GraphicGroup;
            leader.let_Level(Levels.LevelFromName(PlaceLabelStripeCOM.UserLabelLevelName));
            Program.microstation.ActiveModelReference.AddElement(leader);
            leader.Rewrite();
        }

        public void LocateFailed()
        {
        }

        public void LocateReset()
        {
            Program.microstation.CommandState.StartLocate(new LocateLabelStripeCOM());
        }

        public void Dynamics(ref Point3d Point, View View, MsdDrawingMode DrawMode)
        {
        }

        public void Cleanup()
        {
        }
    }
}
