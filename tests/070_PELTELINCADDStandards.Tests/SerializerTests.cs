/*
 * Round-trips the two CADD standards XML files through CADDStandardsXmlSerializer. Each test reads
 * a sample from the standardsdata folder, checks the nested rules, files and levels, writes the
 * data to a temp file and reads it back. A missing file is expected to give null rather than
 * throw.
 */
using System;
using System.IO;
using System.Linq;
using PELTELIN.CADD.Standards.Xml.Data;
using PELTELIN.CADD.Standards.Xml.Serialization;
using Xunit;

namespace PELTELIN.CADD.Standards.Data.Tests
{
    public class CADDStandardsXmlSerializerTests
    {
        static string Data(string name) => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "standardsdata", name);
        /// <summary>
        /// A new GUID on each call gives a path that does not exist yet; it serves both as an
        /// output file and as the missing file.
        /// </summary>
        static string Temp() => Path.Combine(Path.GetTempPath(), "t070_" + Guid.NewGuid().ToString("N") + ".xml");

        [Fact]
        public void Standards_AreReadAndWrittenBack()
        {
            var serializer = new CADDStandardsXmlSerializer();
            CADDStandardsXmlData standards = serializer.DeserializeStandardsXmlFile(Data("CADDStandards.xml"));
            var rule = standards.Rules.RulesList.First();
            Assert.Equal("PLANRD", rule.RuleName);
            Assert.Equal(new[] { "PLANRD%", "DSGNRD*" }, rule.Files.FilesList.Select(f => f.FileMask));
            // Each level carries both a Civil 3D layer name and a MicroStation level number.
            Assert.Equal("C-ROAD-CL", rule.Levels.LevelsList[0].C3DLayer.LevelName);
            Assert.Equal(1, rule.Levels.LevelsList[0].MsLevel.LevelNumber);

            // One field is changed before writing, to show that the written file, not the input,
            // is what gets read back.
            rule.Description = "changed";
            string output = Temp();
            serializer.SerializeStandardsXmlFile(standards, output);
            Assert.Equal("changed", serializer.DeserializeStandardsXmlFile(output).Rules.RulesList[0].Description);
        }

        [Fact]
        public void Lookup_IsReadAndWrittenBack()
        {
            var serializer = new CADDStandardsXmlSerializer();
            CADDStandardsLookupXmlData lookup = serializer.DeserializeStandardsLookupXmlFile(Data("CADDStandardsLookup.xml"));
            Assert.Equal(new[] { "PLANRD", "DRAINAGE" }, lookup.Rules.RulesList.Select(r => r.RuleName));
            Assert.True(lookup.Files.FilesList[0].CriticalFile);
            Assert.Equal(4, lookup.Levels.LevelsList.Count);

            string output = Temp();
            serializer.SerializeStandardsLookupXmlFile(lookup, output);
            var read = serializer.DeserializeStandardsLookupXmlFile(output);
            // Single requires exactly one material and one survey feature in the reread lookup.
            Assert.Equal("Asphalt", read.Materials.MaterialsList.Single().MaterialName);
            Assert.Equal("EP", read.SurveyFeatures.SurveyFeaturesList.Single().FeatureCode);
        }

        [Fact]
        public void Standards_MissingFile_GivesNull()
        {
            Assert.Null(new CADDStandardsXmlSerializer().DeserializeStandardsXmlFile(Temp()));
        }
    }
}
