// Stand-in for Autodesk.AutoCAD.DatabaseServices.AttributeReference: an attribute's text on a block reference
// (a single line of text owned by the reference).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class AttributeReference : DBText
    {
        public AttributeReference() { }
    }
}
