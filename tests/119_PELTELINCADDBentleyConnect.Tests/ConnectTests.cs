using System;
using System.IO;
using System.Linq;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.DgnPlatformNET.Elements;
using Bentley.MstnPlatformNET;
using PELTELIN.CADD.Bentley.Connect;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PELTELIN.CADD.Bentley.Connect.Tests
{
    /// <summary>The connection library on a design file of the host stand-in, with an item type library made for it.</summary>
    public class ConnectTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "connect-" + Guid.NewGuid().ToString("N"));

        public ConnectTests()
        {
            Directory.CreateDirectory(dir);
            Ustation.Ustation.Reset();
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "connect.dgn") + "\"", "place line 0,0 10,0", "place line 0,5 10,5");
            ItemTypeLibrary library = ItemTypeLibrary.Create("Drainage", Session.Instance.GetActiveDgnFile());
            ItemType pipe = library.AddItemType("Pipe");
            pipe.AddProperty("PayItemNumber").DefaultValue = "0430-175-118";
            ItemType inlet = library.AddItemType("Inlet");
            inlet.AddProperty("PayItemNumber");
            library.Write();
            Element line = Session.Instance.GetActiveDgnModel().GetElements().First();
            new CustomItemHost(line, false).ApplyCustomItem(pipe);
        }

        public void Dispose()
        {
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        /// <summary>Libraries, item types and their pay items (a missing default gives the placeholder message).</summary>
        [Fact]
        public void ItemTypeLibrariesTypesAndPayItems()
        {
            Assert.Equal(new[] { "Drainage" }, ItemTypes.GetItemTypeLibraries().Select(l => l.Name));
            Assert.Equal(new[] { "Pipe", "Inlet" }, ItemTypes.GetItemTypes("Drainage").Select(t => t.Name));
            Assert.Equal(new[] { "0430-175-118" }, ItemTypes.GetItemTypePayItems("Drainage", "Pipe"));
            Assert.Equal(new[] { "Missing PayItem Number for Item Type \"Inlet\"." }, ItemTypes.GetItemTypePayItems("Drainage", "Inlet"));
        }

        /// <summary>Custom schemas of the model and the instances of their classes (the attached pipe only).</summary>
        [Fact]
        public void CustomSchemasAndTheirInstances()
        {
            Assert.Equal(new[] { "DgnCustomItemTypes_Drainage.01.00" }, ItemTypes.GetCustomSchemasNamesForModel());
            Assert.Equal("DgnCustomItemTypes_Drainage", ItemTypes.GetItemTypeSchema("DgnCustomItemTypes_Drainage.01.00").Name);
            Assert.Equal(2, ItemTypes.GetSearchClasses("DgnCustomItemTypes_Drainage.01.00").Length);
            var instance = Assert.Single(ItemTypes.GetItemTypeInstances("DgnCustomItemTypes_Drainage.01.00", false));
            Assert.Equal("Pipe", instance.ClassDefinition.Name);
            Assert.Empty(ItemTypes.GetSearchClasses("NoSuchSchema"));
        }

        /// <summary>A design file with no civil model has no alignments (and none by name).</summary>
        [Fact]
        public void NoCivilModelGivesNoAlignments()
        {
            Assert.Empty(Alignments.GetAlignments());
            Assert.Null(Alignments.GetAlignmentByName("CL-1"));
        }

        /// <summary>The product paths come from the product's machine registry key (absent here: empty).</summary>
        [Fact]
        public void EnvironmentReadsTheProductKey()
        {
            Assert.Equal(string.Empty, ConnectEnvironment.InstallDir);
        }
    }
}
