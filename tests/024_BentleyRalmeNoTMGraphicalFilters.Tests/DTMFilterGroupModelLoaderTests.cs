using System.Linq;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.GraphicalFiltersModel.EC;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.TMGraphicalFiltersModel.EC;
using Xunit;

namespace TMGraphicalFiltersModel.Tests
{
    // The terrain filter model's loader, on the graphical filter model it extends: the "DTMFilterGroups" schema holds
    // the terrain filter classes, derived from the graphical filter model's.
    public class DTMFilterGroupModelLoaderTests
    {
        [Fact]
        public void LoadBuildsTheDTMFilterGroupsSchema()
        {
            CivilModelLoader.GetInstance().Load(true);
            FilterGroupModelLoader.GetInstance().Load(true);
            DTMFilterGroupModelModelLoader loader = DTMFilterGroupModelModelLoader.GetInstance();
            loader.Load(true);

            IECSchema schema = loader.Schemas.Single();
            string[] classes = schema.GetClasses().Select(c => c.Name).ToArray();
            Assert.Contains("DTMFilter", classes);
            Assert.Contains("DTMFilterGroupModel", classes);
        }
    }
}
