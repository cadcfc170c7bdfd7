// Stand-in for the text properties of a label style text component.
namespace Autodesk.Civil.DatabaseServices.Styles
{
    /// <summary>
    /// Civil 3D's class also has Height, Color and others.
    /// </summary>
    public class LabelStyleTextComponentText
    {
        public LabelStyleProperty<string> Contents { get; } = new LabelStyleProperty<string>("Label Text");
        public LabelStyleProperty<LabelTextAttachmentType> Attachment { get; } = new LabelStyleProperty<LabelTextAttachmentType>(LabelTextAttachmentType.MiddleCenter);
        public LabelStyleProperty<double> XOffset { get; } = new LabelStyleProperty<double>(0);
        public LabelStyleProperty<double> YOffset { get; } = new LabelStyleProperty<double>(0);
    }
}
