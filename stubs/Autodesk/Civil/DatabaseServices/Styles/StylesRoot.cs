// Stand-in for Autodesk.Civil.DatabaseServices.Styles.StylesRoot: a drawing's civil styles (CivilDocument.Styles).
namespace Autodesk.Civil.DatabaseServices.Styles
{
    public sealed class StylesRoot
    {
        public LabelStylesRoot LabelStyles { get; } = new LabelStylesRoot();
    }
}
