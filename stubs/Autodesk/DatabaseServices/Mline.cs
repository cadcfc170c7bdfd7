// Stand-in for Autodesk.AutoCAD.DatabaseServices.Mline: a multiline.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Mline : Entity
    {
        public Mline() { }
    }
}
