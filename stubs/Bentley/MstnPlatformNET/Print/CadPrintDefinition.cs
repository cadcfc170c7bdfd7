// Stand-in for the host's design-file print definition (Bentley.MstnPlatformNET.Print.CadPrintDefinition): the source
// file and master model it prints, its paper form, print size and raster flag. Maximize fits the print size to the form
// (the form's name gives its size, e.g. "24X36" is 36 x 24; an unknown name keeps the size).
namespace Bentley.MstnPlatformNET.Print
{
    public class CadPrintDefinition : IPrintDefinition
    {
        public CadPrintDefinition(string name, FileSpec sourceFspec, string masterModelName)
        {
            Name = name;
            SourceFspec = sourceFspec;
            MasterModelName = masterModelName;
        }

        public string Name { get; }
        public FileSpec SourceFspec { get; }
        public string MasterModelName { get; }
        public IPrinterForm PrinterForm { get; set; }
        public double SizeX { get; set; }
        public double SizeY { get; set; }
        public bool IsRasterized { get; set; } = true;
        public IPrintStyle PrintStyle { get; set; }

        public void Maximize()
        {
            string[] sides = PrinterForm == null ? new string[0] : PrinterForm.Name.ToUpperInvariant().Split('X');
            if (sides.Length == 2 && double.TryParse(sides[0], out double a) && double.TryParse(sides[1], out double b))
            {
                SizeX = System.Math.Max(a, b);
                SizeY = System.Math.Min(a, b);
            }
        }
    }
}
