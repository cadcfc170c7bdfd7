/*
 * Round-trips a template definition through its library XML, checking that a point with empty
 * style strings and a circular component without material are read back.
 */
using System.Xml;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner;
using Xunit;

namespace GeometryModel.Tests
{
    // A template written to its library XML and read back.
    public class TemplateTests
    {
        [Fact]
        public void PointWithoutStyleAndCircularComponentWithoutMaterialReadBack()
        {
            var template = new TemplateDefinition("Lane");
            // Point P1 at x 1.5, y -0.25, with empty strings and null for the arguments not used
            // here.
            template.TemplatePoints.Add(new TemplatePoint("P1", "", "", false, 1.5, -0.25, 0, "", "", 0, null, null));
            template.AddComponentDefinition(new TemplateComponentDefinition("Pipe", "", "Circular", true, "", "") { Radius = 0.75 });

            // The written document's OuterXml is parsed again by LoadXml.
            TemplateDefinition read = TemplateDefinition.LoadXml(
                TemplateHelpers.SetTemplateDefinitionToXml(new XmlDocument(), template, false).OuterXml);

            Assert.Equal(1.5, read.TemplatePoints[0].X);
            Assert.Equal(0.75, read.TemplateComponentDefinitions[0].Radius);
        }
    }
}
