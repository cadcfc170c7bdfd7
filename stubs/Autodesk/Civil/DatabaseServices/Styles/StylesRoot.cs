// Stand-in for Autodesk.Civil.DatabaseServices.Styles.StylesRoot: a drawing's civil styles (CivilDocument.Styles).
namespace Autodesk.Civil.DatabaseServices.Styles
{
    /// <summary>
    /// Only LabelStyles here; Civil 3D's StylesRoot has many more collections.
    /// </summary>
    public sealed class StylesRoot
    {
        public StylesRoot() { LabelStyles = new LabelStylesRoot(); }
        internal StylesRoot(Autodesk.AutoCAD.DatabaseServices.Database db) { LabelStyles = new LabelStylesRoot(db); }
        public LabelStylesRoot LabelStyles { get; }
    }
}
