using System.Linq;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.GraphicalFiltersModel.EC;
using Bentley.RalmeNo.Model;
using Xunit;

// The loader and the filter binders build the same model's schema, which is not safe to build from two threads.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GraphicalFiltersModel.Tests
{
    // The graphical filter model's loader, on the civil model it extends: the "FilterGroups" schema holds the filter
    // classes (their array properties made on the lightweight array type) and their relationships.
    public class FilterGroupModelLoaderTests
    {
        [Fact]
        public void LoadBuildsTheFilterGroupsSchema()
        {
            CivilModelLoader.GetInstance().Load(true);
            FilterGroupModelLoader loader = FilterGroupModelLoader.GetInstance();
            loader.Load(true);

            IECSchema schema = loader.Schemas.Single();
            string[] classes = schema.GetClasses().Select(c => c.Name).ToArray();
            Assert.Contains("Filter", classes);
            Assert.Contains("FilterGroupModel", classes);
            Assert.Contains("FilterGroup__Filter", classes);
            Assert.NotNull(schema["Filter"].Properties(true).FirstOrDefault(p => p.Name == "TypesFilter"));
        }
    }
}
