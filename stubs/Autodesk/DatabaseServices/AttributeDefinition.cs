// Stand-in for Autodesk.AutoCAD.DatabaseServices.AttributeDefinition: an attribute's template text in a block
// definition; a reference to the block gets an AttributeReference made from it (SetAttributeFromBlock).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class AttributeDefinition : DBText
    {
        public AttributeDefinition() { }

        private string tag = "";
        private bool constant;
        /// <summary>The attribute's name in the block.</summary>
        public string Tag { get => tag; set { RecordChange(); tag = value ?? ""; } }
        /// <summary>A constant attribute keeps the definition's text and gets no reference.</summary>
        public bool Constant { get => constant; set { RecordChange(); constant = value; } }
    }
}
