// Stand-in for Autodesk.AutoCAD.DatabaseServices.AttributeReference: an attribute's text on a block reference
// (a single line of text owned by the reference).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class AttributeReference : DBText
    {
        public AttributeReference() { }

        private string tag = "";
        private AttachmentPoint justify = AttachmentPoint.BaseLeft;
        public string Tag { get => tag; set { RecordChange(); tag = value ?? ""; } }
        /// <summary>The point of the text at its position.</summary>
        public AttachmentPoint Justify { get => justify; set { RecordChange(); justify = value; } }

        /// <summary>Takes the definition's text and its look, placed by the block reference's transform.</summary>
        public void SetAttributeFromBlock(AttributeDefinition attributeDefinition, Geometry.Matrix3d blockTransform)
        {
            var xAxis = blockTransform.Transform(new Geometry.Vector3d(1, 0, 0));
            TextString = attributeDefinition.TextString;
            Tag = attributeDefinition.Tag;
            Position = blockTransform.Transform(attributeDefinition.Position);
            Rotation = attributeDefinition.Rotation + System.Math.Atan2(xAxis.Y, xAxis.X);
            Height = attributeDefinition.Height * xAxis.Length;
            TextStyleId = attributeDefinition.TextStyleId;
            HorizontalMode = attributeDefinition.HorizontalMode;
            VerticalMode = attributeDefinition.VerticalMode;
            WidthFactor = attributeDefinition.WidthFactor;
            Layer = attributeDefinition.Layer;
        }
    }
}
