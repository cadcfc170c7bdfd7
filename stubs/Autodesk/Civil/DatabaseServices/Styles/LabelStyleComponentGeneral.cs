// Stand-in for the general properties of a label style component: the component and the point it is anchored to.
namespace Autodesk.Civil.DatabaseServices.Styles
{
    public class LabelStyleComponentGeneral
    {
        public LabelStyleProperty<string> AnchorComponent { get; } = new LabelStyleProperty<string>("<Feature>");
        public LabelStyleProperty<AnchorPointType> AnchorLocation { get; } = new LabelStyleProperty<AnchorPointType>(AnchorPointType.Start);
        public LabelStyleProperty<bool> Visible { get; } = new LabelStyleProperty<bool>(true);
    }
}
