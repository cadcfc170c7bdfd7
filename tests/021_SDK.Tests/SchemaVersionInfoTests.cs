/*
 * Tests how MSDgnFileInfo reports the CIF schema versions of the active design file. xUnit builds
 * the class once per test, so each test gets its own temp directory and a new civil.dgn from the
 * constructor. The test then adds schemas with "ecschema create" commands through Ustation.Run and
 * reads a CifDgnSchemaVersionInfo to check its state, version list and primary version. Dispose
 * resets the host and deletes the directory so no schema or file reaches the next test.
 */
using System;
using System.IO;
using Bentley.RalmeNo.SDK;
using Xunit;

namespace SDK.Tests
{
    /// <summary>MSDgnFileInfo's CIF schema information of the active DGN, on design files made in ustation.exe for each test.</summary>
    public class SchemaVersionInfoTests : IDisposable
    {
        /// <summary>
        /// Format "N" gives the GUID as 32 hex digits with no dashes, so every test instance gets a
        /// directory name of its own.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "cifschemas-" + Guid.NewGuid().ToString("N"));

        public SchemaVersionInfoTests()
        {
            Directory.CreateDirectory(dir);
            Ustation.Ustation.Reset();
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "civil.dgn") + "\"");
        }

        public void Dispose()
        {
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        [Fact]
        public void SchemasOfOneVersionGiveThatVersion()
        {
            Ustation.Ustation.Run("ecschema create Bentley_Civil__Model_Base.02.03 CivilObject",
                "ecschema create Bentley_Civil__Model_Geometry.02.03 Alignment",
                "ecschema create SheetIndexCustomPropertiesSchema.01.00 SheetIndexProperties");

            CifDgnSchemaVersionInfo info = MSDgnFileInfo.Instance.CurrentSchemaVersionInfo;

            Assert.Equal(CifSchemaState.SingleVersion, info.State);
            // Three schemas are created but two entries are expected, so the sheet index schema is
            // expected not to count as a civil schema version.
            Assert.Equal(2, info.DgnSchemaVersions.Count);
            // When all versions agree, SingleVersionInfo and PrimaryVersionInfo are expected to be
            // the very same object.
            Assert.Same(info.SingleVersionInfo, info.PrimaryVersionInfo);
            // The ".02.03" suffix of the schema name is expected to read as Major 2, Minor 3.
            Assert.Equal(2, info.PrimaryVersionInfo.Major);
            Assert.Equal(3, info.PrimaryVersionInfo.Minor);
            Assert.Equal(SchemaStorage.Internal, info.PrimaryVersionInfo.Storage);
        }

        [Fact]
        public void SchemasOfSeveralVersionsGiveTheBaseSchemasVersion()
        {
            Ustation.Ustation.Run("ecschema create Bentley_Civil__Model_Geometry.03.00 Alignment",
                "ecschema create Bentley_Civil__Model_Base.02.01 CivilObject");

            CifDgnSchemaVersionInfo info = MSDgnFileInfo.Instance.GetCurrentSchemaVersionInfo(false);

            Assert.Equal(CifSchemaState.MultipleVersions, info.State);
            // When the versions differ, no single version is expected.
            Assert.Null(info.SingleVersionInfo);
            // Geometry is at 03.00 and Base at 02.01, so the expected 2.1 shows that the primary
            // version is taken from the base schema.
            Assert.Equal(2, info.PrimaryVersionInfo.Major);
            Assert.Equal(1, info.PrimaryVersionInfo.Minor);
        }

        [Fact]
        public void NoCivilSchemaGivesNoVersion()
        {
            Ustation.Ustation.Run("ecschema create SheetIndexCustomPropertiesSchema.01.00 SheetIndexProperties");

            CifDgnSchemaVersionInfo info = MSDgnFileInfo.Instance.CurrentSchemaVersionInfo;

            // A file holding only the sheet index schema is expected to count as having no civil
            // schemas: the list is empty and the primary version is null.
            Assert.Equal(CifSchemaState.NoSchemas, info.State);
            Assert.Empty(info.DgnSchemaVersions);
            Assert.Null(info.PrimaryVersionInfo);
        }
    }
}
