using System;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.MstnPlatformNET;

namespace PavementMarkingTool
{
    public partial class EcpUC
    {
        /// <summary>
        /// The end cap of a picked arc: the band between the arc and an arc of the same centre
        /// and sweep the offset distance inside it, closed at both ends, as one complex shape.
        /// It is built in the arc's own plane (angles from its first axis) and turned into place
        /// by the arc's rotation about its origin; it goes on the chosen pay item's level and
        /// carries that pay item (the outside stripe) and the additional pay items.
        /// </summary>
        public void DrawNewArc(DPoint3d center, double radius, Angle startAngle, Angle sweepAngle, DMatrix3d rotation, DPoint3d origin)
        {
            PavementMarking capPM = EndCapPaintComboBox.SelectedItem as PavementMarking;
            if (capPM == null || capPM.PavementPayItem == null)
            {
                Active.InfoMessage("Please make an item type selection.");
                return;
            }
            if (!double.TryParse(UserOffsetDistance, out double offset) || offset <= 0)
            {
                Active.InfoMessage("Offset distance is not a positive number.");
                return;
            }
            double innerRadius = radius - ConvertFeetToMicroStationUnits(offset);
            if (innerRadius <= 0)
            {
                Active.InfoMessage("Offset distance is larger than the arc radius.");
                return;
            }

            DgnModel model = Session.Instance.GetActiveDgnModel();
            double start = startAngle.Radians, end = startAngle.Radians + sweepAngle.Radians;
            var outer = new DEllipse3d(center, new DVector3d(radius, 0, 0), new DVector3d(0, radius, 0), startAngle, sweepAngle);
            var inner = new DEllipse3d(center, new DVector3d(innerRadius, 0, 0), new DVector3d(0, innerRadius, 0), Angle.FromRadians(end), Angle.FromRadians(-sweepAngle.Radians));

            var shape = new ComplexShapeElement(model, null);
            shape.AddComponentElement(new ArcElement(model, null, outer));
            shape.AddComponentElement(new LineElement(model, null, new DSegment3d(outer.PointAtAngle(end), inner.PointAtAngle(end))));
            shape.AddComponentElement(new ArcElement(model, null, inner));
            shape.AddComponentElement(new LineElement(model, null, new DSegment3d(inner.PointAtAngle(start), outer.PointAtAngle(start))));
            shape.AddComponentComplete();
            ApplyRotationToComplexElement(shape, rotation, origin);

            ElementUtility.SetSymbologyByLevel(shape, capPM.PavementPayItem.attributes.Layer);
            shape.AddToModel();

            Program.oStripe = capPM;
            new PayItemItemTypes(Program.SideStripeOutside).Attach(shape, ECPExtraPayItems);
        }
    }
}
