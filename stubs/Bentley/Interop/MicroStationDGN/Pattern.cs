// Stand-in for the host's COM area pattern (Bentley.Interop.MicroStationDGN.Pattern) that CreateAreaPattern makes: a
// pattern cell with its row and column spacing, angle and scale.
namespace Bentley.Interop.MicroStationDGN
{
    public class Pattern : global::MicroStationDGN.AreaPattern
    {
        internal Pattern() { }

        public string CellName { get; set; }
        public double RowSpacing { get; set; }
        public double ColumnSpacing { get; set; }
        public double Angle { get; set; }
        public double Scale { get; set; }
    }
}
