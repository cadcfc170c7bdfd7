// Stand-in for Autodesk.AutoCAD.DatabaseServices.AttributeDefinition: an attribute's template text in a block
// definition; a reference to the block gets an AttributeReference made from it (SetAttributeFromBlock).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class AttributeDefinition : DBText
    {
        public AttributeDefinition() { }
    }
}
