// Stand-in for Autodesk.Civil.DatabaseServices.Styles.LabelStylesRoot: the label style collections of a drawing.
namespace Autodesk.Civil.DatabaseServices.Styles
{
    public sealed class LabelStylesRoot
    {
        public LabelStylesRoot() { }
        internal LabelStylesRoot(Autodesk.AutoCAD.DatabaseServices.Database db) { database = db; }
        private readonly Autodesk.AutoCAD.DatabaseServices.Database database;

        /// <summary>The drawing's note label styles (kept in its named objects dictionary).</summary>
        public LabelStyleCollection GeneralNoteLabelStyles => new LabelStyleCollection(database, "AECC_NOTE_LABEL_STYLES");
    }
}
