// Stand-in for the behaviour properties of a civil label style: what the label's text is oriented to.
namespace Autodesk.Civil.DatabaseServices.Styles
{
    public class LabelStyleBehaviorProperties
    {
        public LabelStyleProperty<Autodesk.Civil.OrientationReferenceType> OrientationReference { get; } =
            new LabelStyleProperty<Autodesk.Civil.OrientationReferenceType>(Autodesk.Civil.OrientationReferenceType.Object);
    }
}
