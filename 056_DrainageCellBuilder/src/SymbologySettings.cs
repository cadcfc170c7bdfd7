using System.ComponentModel;

namespace DrainageCellBuilder
{
    /// <summary>
    /// The levels, colours, line styles and weights the drainage cells are drawn with: the 3D solid and 2D outline levels,
    /// the weir and skimmer levels, and the construction lines and points (anchor line, elevation point, bottom anchor
    /// point, insertion point). The cell builder shows them; in admin mode they can be changed for the session.
    /// </summary>
    internal class SymbologySettings
    {
        [Category("Levels")] public string Structure3DLevelName { get; set; } = "Drainage Structure 3D";
        [Category("Levels")] public string Structure2DLevelName { get; set; } = "Drainage Structure 2D";
        [Category("Levels")] public string Weir2DLevelName { get; set; } = "Drainage Weir";
        [Category("Levels")] public string Skimmer2DLevelName { get; set; } = "Drainage Skimmer";

        [Category("Anchor line")] public string AnchorLineLevelName { get; set; } = "Cell Anchor";
        [Category("Anchor line")] public int AnchorLineColor { get; set; } = 3;
        [Category("Anchor line")] public string AnchorLineStyle { get; set; } = "2";
        [Category("Anchor line")] public int AnchorLineWeight { get; set; } = 0;

        [Category("Elevation point")] public string ElevationPointLevelName { get; set; } = "Cell Elevation";
        [Category("Elevation point")] public int ElevationPointColor { get; set; } = 4;
        [Category("Elevation point")] public string ElevationPointLineStyle { get; set; } = "0";
        [Category("Elevation point")] public int ElevationPointWeight { get; set; } = 5;

        [Category("Bottom anchor point")] public string BottomAnchorPointLevelName { get; set; } = "Cell Anchor";
        [Category("Bottom anchor point")] public int BottomAnchorPointColor { get; set; } = 3;
        [Category("Bottom anchor point")] public string BottomAnchorPointLineStyle { get; set; } = "0";
        [Category("Bottom anchor point")] public int BottomAnchorPointWeight { get; set; } = 5;

        [Category("Insertion point")] public string InsertionAnchorPointLevelName { get; set; } = "Cell Insertion";
        [Category("Insertion point")] public int InsertionAnchorPointColor { get; set; } = 1;
        [Category("Insertion point")] public string InsertionAnchorPointLineStyle { get; set; } = "0";
        [Category("Insertion point")] public int InsertionAnchorPointWeight { get; set; } = 5;
    }
}
