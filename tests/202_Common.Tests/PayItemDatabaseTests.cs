using System;
using System.IO;
using System.Linq;
using Common;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Common.Tests
{
    /// <summary>
    /// The pay-item catalogue and AEC merge database the add-ins' placements read (202's cell groups, 216's signals,
    /// 197's stripes): where they are looked for, what is loaded, and the unit a pay item is measured in. The host's
    /// configuration variables are set through ustation.exe's key-ins.
    /// </summary>
    public class PayItemDatabaseTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "common-" + Guid.NewGuid().ToString("N"));

        public PayItemDatabaseTests()
        {
            Directory.CreateDirectory(dir);
            Ustation.Ustation.Reset();
            PayItemDBUtility.masterListOfCategories.Clear();
            PayItemDBUtility.aecdb = null;
        }

        public void Dispose()
        {
            Environment.SetEnvironmentVariable("PELTELIN_ORGANIZATION_2024", null);
            PayItemDBUtility.masterListOfCategories.Clear();
            PayItemDBUtility.aecdb = null;
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        private static void WriteCatalogue(string path)
        {
            File.WriteAllText(path,
                "<PayitemDatabase>" +
                "<Category Title=\"Signals\">" +
                "<PayItem><Attributes><Id>0632 7 1</Id><Description>SIGNAL CABLE (632 7 1)</Description><Block>CABLE</Block></Attributes></PayItem>" +
                "<Category Title=\"Poles\"><PayItem><Attributes><Id>0649 21 10</Id><Description>MAST ARM (649 21 10)</Description></Attributes></PayItem></Category>" +
                "</Category>" +
                "<Category Title=\"Pavement Markings\"><Category Title=\"Pavement Markers\">" +
                "<PayItem><Attributes><Id>0706 1 3</Id><Description>RPM (706 1 3)</Description></Attributes></PayItem>" +
                "</Category></Category>" +
                "</PayitemDatabase>");
        }

        private static void WriteAecMerge(string path)
        {
            File.WriteAllText(path,
                "<PayItemReference>" +
                "<PayItem><PayItemID><ID>0632 7 1</ID></PayItemID><PayItemDescription>SIGNAL CABLE</PayItemDescription><UnitOfMeasure units=\"LF\" /></PayItem>" +
                "<PayItem><PayItemID><ID>0649 21 10</ID></PayItemID><PayItemDescription>MAST ARM</PayItemDescription><UnitOfMeasure units=\"EA\" /></PayItem>" +
                "</PayItemReference>");
        }

        /// <summary>With the standards and asset-manager folders defined, both databases load from there; categories are
        /// flattened parent first, the markers found under their category, units read from the AEC merge database, and an
        /// unknown pay item measured "EA".</summary>
        [Fact]
        public void DefinedFolders_LoadCatalogueAndUnits()
        {
            WriteCatalogue(Path.Combine(dir, "payitemdb.xml"));
            WriteAecMerge(Path.Combine(dir, "AECMERGE.XML"));
            Ustation.Ustation.Run("define PELTELIN_STANDARDSDATA " + dir, "define PELTELIN_ASSETMANAGER " + dir);

            PayitemDatabase pid = PayItemDBUtility.InitializePayItemDatabase();
            PayItemDBUtility.InitializeControls();

            Assert.Equal(new[] { "Signals", "Poles", "Pavement Markings", "Pavement Markers" },
                PayItemDBUtility.masterListOfCategories.Select(c => c.Title));
            Assert.Equal("MAST ARM (649 21 10)", pid.GetPayItem(" 0649 21 10 ").Description);
            Assert.Equal("0706 1 3", pid.GetMarkers().Single().attributes.Id);
            Assert.Equal("LF", PayItemDBUtility.GetUnitOfMeasureFromAECMerge("0632 7 1"));
            Assert.Equal("EA", PayItemDBUtility.GetUnitOfMeasureFromAECMerge("9999 9 9"));
        }

        /// <summary>Without the standards folder, a database is found under the organisation folder (the environment's
        /// PELTELIN_ORGANIZATION_2024) only when the file is there.</summary>
        [Fact]
        public void DatabaseLocation_FallsBackToOrganisationFolder()
        {
            Environment.SetEnvironmentVariable("PELTELIN_ORGANIZATION_2024", dir + Path.DirectorySeparatorChar);
            Assert.Equal(string.Empty, PayItemDBUtility.GetDatabaseLocation("payitemdb.xml"));

            Directory.CreateDirectory(Path.Combine(dir, "PELTELIN", "StandardsData"));
            WriteCatalogue(Path.Combine(dir, "PELTELIN", "StandardsData", "payitemdb.xml"));
            string found = PayItemDBUtility.GetDatabaseLocation("payitemdb.xml");

            Assert.True(File.Exists(found));
            Assert.Equal("Signals", PayItemDBUtility.SetActivePID(found).Categories.First().Title);
        }
    }
}
