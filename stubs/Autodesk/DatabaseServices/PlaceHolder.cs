// Stand-in for Autodesk.AutoCAD.DatabaseServices.PlaceHolder: an empty object that holds a dictionary entry's name
// (a named plot style in ACAD_PLOTSTYLENAME).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class PlaceHolder : DBObject
    {
    }
}
