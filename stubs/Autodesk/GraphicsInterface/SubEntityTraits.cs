// Stand-in for Autodesk.AutoCAD.GraphicsInterface.SubEntityTraits: the colour and look of what is drawn next.
namespace Autodesk.AutoCAD.GraphicsInterface
{
    public class SubEntityTraits
    {
        public short Color { get; set; } = 256;
        public FillType FillType { get; set; } = FillType.FillNever;
        public Autodesk.AutoCAD.DatabaseServices.LineWeight LineWeight { get; set; } = Autodesk.AutoCAD.DatabaseServices.LineWeight.ByLayer;
    }
}
