// Stand-in for Autodesk.AutoCAD.Windows.Palette: one named page of a palette set.
namespace Autodesk.AutoCAD.Windows
{
    public class Palette
    {
        internal Palette(PaletteSet set, string name) { PaletteSet = set; Name = name; }
        public string Name { get; set; }
        public PaletteSet PaletteSet { get; }
    }
}
