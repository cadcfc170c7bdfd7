/*
 * Builds a small domain schema through a model loader and checks how the domain model manager
 * holds it. Loading twice populates the schema only once. The manager and the loader return the
 * same cached schema. The manager, acting as a schema locater, finds that schema by its name and
 * version 1.0.
 */
using System.Linq;
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.DomainModel;
using Bentley.RalmeNo.Objects;
using Xunit;

namespace BentleyRalmeNoDomainModel.Tests
{
    // A model of this assembly, found by the domain model manager as it finds every [ModelLoader] plug-in.
    public class SurveySchemaBuilder : DomainSchemaBuilder
    {
        /// <summary>
        /// Counts PopulateSchema calls; the test expects 1 after two loads.
        /// </summary>
        public int Populations;

        public SurveySchemaBuilder()
            : base("SurveyDomain", 1, 0, new SchemaRevision(2, 1))
        {
        }

        protected override void PopulateSchema(bool notCached)
        {
            Populations++;
            Schema.AddClass(new ECClass("SurveyPoint"));
        }
    }

    [ModelLoader]
    public class SurveyModelLoader : DomainModelLoader
    {
        /// <summary>
        /// Static so the test can read its counter, and so every loader instance shares the one
        /// builder.
        /// </summary>
        public static readonly SurveySchemaBuilder Builder = new SurveySchemaBuilder();

        public SurveyModelLoader()
            : base(new DomainSchemaBuilder[] { Builder })
        {
        }
    }

    public class DomainModelManagerTests
    {
        [Fact]
        public void LoadBuildsTheSchemaOnceCachesItAndLocatesItByName()
        {
            SurveyModelLoader loader = new SurveyModelLoader();
            loader.Load();
            loader.Load(true);

            ModelLightweightSchema schema = DomainModelManager.Instance.GetSchema<SurveySchemaBuilder>();
            Assert.Same(loader.GetSchema<SurveySchemaBuilder>(), schema);
            Assert.Equal(1, SurveyModelLoader.Builder.Populations);
            Assert.Equal(new[] { "SurveyPoint" }, schema.GetClasses().Select(c => c.Name).ToArray());
            Assert.Contains(schema, DomainModelLoader.AllLoadedSchemas);
            // Version 1, 0 with Exact matches the numbers passed to the builder's base
            // constructor.
            Assert.Same(schema, ((IECSchemaLocater)DomainModelManager.Instance).LocateSchema(schema.Name, 1, 0, SchemaMatchType.Exact, null, null));
            Assert.NotNull(schema.HeavyweightSchemaForExplicitClasses.Schema);
        }
    }
}
