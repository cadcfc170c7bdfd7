using System.Linq;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Model;
using Xunit;

namespace GeometryModel.Tests
{
    // The "Geometry" schema as a model loader builds it on the civil model: its factory's class groups and relationships.
    public class SchemaFactoryTests
    {
        private class GeometryLoader : ModelLoader
        {
            public GeometryLoader() : base(new Bentley.RalmeNo.GeometryModel.EC.SchemaFactory()) { }
        }

        [Fact]
        public void LoadBuildsTheGeometrySchemaWithEachGroupAndItsRelationships()
        {
            // The models the geometry model extends: the civil model and the terrain filters its relationships name.
            CivilModelLoader.GetInstance().Load(true);
            Bentley.RalmeNo.GraphicalFiltersModel.EC.FilterGroupModelLoader.GetInstance().Load(true);
            Bentley.RalmeNo.TMGraphicalFiltersModel.EC.DTMFilterGroupModelModelLoader.GetInstance().Load(true);
            var loader = new GeometryLoader();
            loader.Load(true);

            IECSchema schema = loader.Schemas.Single();
            string[] names = schema.GetClasses().Select(c => c.Name).ToArray();
            Assert.Equal("LW_Geometry", schema.Name);
            // One class of each group AddDomainClasses adds by name, each registered once.
            foreach (string name in new[] { "GeometricModel", "SpeedTable", "SpeedTableRule", "SuperElevationSectionNamedEntity",
                "SuperTransitionEntity", "CantEntity", "CantRule", "SightVisibilitySectionNamedEntity", "KeyStationListEntity",
                "KeyStationListRule", "DTMSlopeTraceComponent", "DTMPondAnalysisComponent", "DTMEntityBySelectedElementsSource" })
                Assert.Single(names, name);
            // The base and the rule relationships, added after the classes.
            foreach (string name in new[] { "GeometricSpace__GeometricEntity", "SpeedTable__SpeedSection", "CantEntity__CantStationPoint",
                "SuperElevation__SuperElevationRule", "DTMSlopeTraceComponent__GeometryAspect" })
                Assert.IsAssignableFrom<IECRelationshipClass>(schema[name]);
        }
    }
}
