/*
 * Tests that loading the civil model yields one schema ending in "Base" and one ending in
 * "ContentManagement", each with the expected entity, aspect and relationship classes, and that
 * cloning an instance keeps its property values.
 */
using System.Linq;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Xunit;

namespace BentleyRalmeNo.Tests
{
    // The civil model's loader, as the domain model manager loads it: both schemas are built from the binders and
    // their relationships, and each gets its heavyweight schema.
    public class CivilModelLoaderTests
    {
        [Fact]
        public void LoadBuildsTheBaseAndContentManagementSchemas()
        {
            // GetInstance returns the loader whose Load fills the Schemas list read below.
            CivilModelLoader loader = CivilModelLoader.GetInstance();
            loader.Load(true);

            // Single fails the test unless exactly one loaded schema ends with each suffix.
            IECSchema baseSchema = loader.Schemas.Single(s => s.Name.EndsWith("Base"));
            IECSchema content = loader.Schemas.Single(s => s.Name.EndsWith("ContentManagement"));
            string[] baseClasses = baseSchema.GetClasses().Select(c => c.Name).ToArray();
            string[] contentClasses = content.GetClasses().Select(c => c.Name).ToArray();

            Assert.Contains("Entity", baseClasses);
            Assert.Contains("EnhancedRule", baseClasses);
            Assert.Contains("QualifiedRelationEmbedding", baseClasses);
            Assert.Contains("Component__Entity_Embedding", baseClasses);
            Assert.Contains("ObjectSettings", contentClasses);
            Assert.Contains("GeometryAspect", contentClasses);
            Assert.Contains("Category___ObjectSettings", contentClasses);
            Assert.Contains("AnnotationGroupReference__RoleSetOverrides", contentClasses);
            // The cast holds only if the base schema is a ModelLightweightSchema, and its
            // heavyweight counterpart must have been built.
            Assert.NotNull(((ModelLightweightSchema)baseSchema).HeavyweightSchemaForExplicitClasses.Schema);
        }

        [Fact]
        public void ClonedInstanceKeepsTheValues()
        {
            var itemType = new ECClass("KerbItem");
            itemType.Add(new ECProperty("Material", Bentley.ECObjects.ECObjects.StringType));
            IECInstance original = itemType.CreateInstance();
            // The clone is checked on the same string property that is set here.
            original["Material"].StringValue = "Granite";

            Assert.Equal("Granite", CustomPropertiesProxy.CloneInstance(original)["Material"].StringValue);
        }
    }
}
