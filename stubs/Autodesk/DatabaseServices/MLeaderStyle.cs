// Stand-in for Autodesk.AutoCAD.DatabaseServices.MLeaderStyle: a named multileader style (kept in the drawing's
// multileader style dictionary).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class MLeaderStyle : DBObject
    {
        public string Name { get; set; } = "";
    }
}
