/*
 * Checks that the project-id XML reader fills every group of its data object from a file, derives
 * the segment fields, writes a file that reads back, and throws on a missing file. Each test
 * writes the fixed sample document into its own temp folder and loads it with
 * LoadProjectIdXMLFile. The serialize test loads, writes to a sub folder and loads the written
 * file again, so reading and writing are checked as one round trip.
 */
using System;
using System.IO;
using System.Xml.Linq;
using WeldaNia;
using Xunit;

namespace WeldaNia.Tests
{
    // One class: the reader keeps its state in static fields, so these tests must not run side by side.
    public class ProjectIdXMLTests : IDisposable
    {
        /// <summary>
        /// A new folder per test instance, so written files never meet.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "weldania_" + Guid.NewGuid().ToString("N"));

        public ProjectIdXMLTests() { Directory.CreateDirectory(dir); }
        /// <summary>
        /// Errors during cleanup are swallowed so they cannot fail a test that passed.
        /// </summary>
        public void Dispose() { try { Directory.Delete(dir, true); } catch { } }

        /// <summary>
        /// Three segments cover a short section, a long section with a one-digit county, and a
        /// county number the list lacks.
        /// </summary>
        private const string ProjectIdXml = @"<?xml version=""1.0""?>
<PELTELINProjectID>
  <Identification>
    <Financial>
      <Item>12345</Item>
      <Segment>1</Segment>
      <PhaseGroup>5</PhaseGroup>
      <PhaseType>2</PhaseType>
      <Sequence>1</Sequence>
    </Financial>
    <FederalAidNumber>
      <FANType>A</FANType>
      <FANImprovement>B</FANImprovement>
      <FANRoute>C</FANRoute>
    </FederalAidNumber>
    <Contract>
      <Date>
        <Year>2024</Year>
        <Month>5</Month>
        <Day>17</Day>
      </Date>
      <Number>T1234</Number>
      <Consultant>ACME</Consultant>
    </Contract>
    <Usage>Design</Usage>
    <PeddsKey>K1</PeddsKey>
  </Identification>
  <Location>
    <Segments>
      <Segment>
        <EndMilePost>3.750</EndMilePost>
        <BegMilePost>1.250</BegMilePost>
        <SectionSubSection>1234</SectionSubSection>
        <County>16</County>
      </Segment>
      <Segment>
        <EndMilePost>9.0</EndMilePost>
        <BegMilePost>4.0</BegMilePost>
        <SectionSubSection>12345678</SectionSubSection>
        <County>7</County>
      </Segment>
      <Segment>
        <EndMilePost>10.0</EndMilePost>
        <BegMilePost>9.5</BegMilePost>
        <SectionSubSection>999999</SectionSubSection>
        <County>99</County>
      </Segment>
    </Segments>
    <StateRoads>
      <SRNumber>60</SRNumber>
      <SRNumber>570</SRNumber>
    </StateRoads>
    <Designation>Urban</Designation>
  </Location>
  <Disciplines>
    <Administration>Y</Administration>
    <Roadway>Y</Roadway>
    <Utilities>N</Utilities>
  </Disciplines>
  <BridgeIdentification>
    <Bridge>
      <Over>Creek</Over>
      <On>SR 60</On>
      <Number>160001</Number>
    </Bridge>
  </BridgeIdentification>
  <Description>
    <Comments>None</Comments>
    <General>Widening</General>
    <KeyWords>road</KeyWords>
  </Description>
  <Management>
    <ProjectBy>
      <Vendor>V1</Vendor>
      <Firm>Design Firm</Firm>
    </ProjectBy>
    <ProfessionalOfRecord>
      <Name>JANE DOE, 123456</Name>
      <AreaOfResponsibility>Roadway</AreaOfResponsibility>
    </ProfessionalOfRecord>
    <ProfessionalOfRecord>
      <Name>JOHN ROE, 654321</Name>
      <AreaOfResponsibility>Signing</AreaOfResponsibility>
    </ProfessionalOfRecord>
    <PELTELINManager>Pat Manager</PELTELINManager>
  </Management>
</PELTELINProjectID>";

        /// <summary>
        /// Written under a fixed name, the same name the serializer is expected to write.
        /// </summary>
        private string WriteProjectId()
        {
            string path = Path.Combine(dir, "ProjectId.xml");
            File.WriteAllText(path, ProjectIdXml);
            return path;
        }

        [Fact]
        public void LoadProjectIdXMLFile_ReadsEveryGroup()
        {
            ProjectIdXMLData d = ProjectIdXMLUtilities.LoadProjectIdXMLFile(WriteProjectId());

            Assert.Equal("12345", d.Identification.Financial.Item);
            Assert.Equal("1", d.Identification.Financial.Segment);
            Assert.Equal("5", d.Identification.Financial.PhaseGroup);
            Assert.Equal("2", d.Identification.Financial.PhaseType);
            Assert.Equal("1", d.Identification.Financial.Sequence);
            Assert.Equal("C", d.Identification.FederalAidNumber.FANRoute);
            Assert.Equal("2024", d.Identification.Contract.Date.Year);
            Assert.Equal("17", d.Identification.Contract.Date.Day);
            Assert.Equal("T1234", d.Identification.Contract.Number);
            Assert.Equal("ACME", d.Identification.Contract.Consultant);
            Assert.Equal("Design", d.Identification.Usage);
            Assert.Equal("K1", d.Identification.PeddsKey);
            Assert.Equal("Urban", d.Location.Designation);
            // Repeated SRNumber elements become a list in document order.
            Assert.Equal(new[] { "60", "570" }, d.Location.StateRoads.SRNumber);
            Assert.Equal("Y", d.Disciplines.Roadway);
            Assert.Equal("N", d.Disciplines.Utilities);
            // BridgeIdentification reads as a list of bridges, here with one entry.
            Assert.Single(d.BridgeIdentification);
            Assert.Equal("160001", d.BridgeIdentification[0].Number);
            Assert.Equal("SR 60", d.BridgeIdentification[0].On);
            Assert.Equal("Widening", d.Description.General);
            Assert.Equal("Design Firm", d.Management.ProjectBy.Firm);
            // Each repeated ProfessionalOfRecord element becomes its own entry, in order.
            Assert.Equal(2, d.Management.ProfessionalOfRecord.Count);
            Assert.Equal("Signing", d.Management.ProfessionalOfRecord[1].AreaOfResponsibility);
            Assert.Equal("Pat Manager", d.Management.PELTELINManager);
        }

        [Fact]
        public void Segments_SectionIsCutOrPaddedToSixAndCountyNameComesFromTheEmbeddedList()
        {
            ProjectIdXMLData d = ProjectIdXMLUtilities.LoadProjectIdXMLFile(WriteProjectId());

            Assert.Equal(3, d.Location.Segments.Segment.Count);
            var s0 = d.Location.Segments.Segment[0];
            Assert.Equal("1.250", s0.BegMilePost);
            // "1234" is padded on the right to six as "123400"; Section takes the first three
            // digits and SubSection the last three.
            Assert.Equal("123400", s0.SectionSubSection);
            Assert.Equal("123", s0.Section);
            Assert.Equal("400", s0.SubSection);
            // The county number is looked up in a list embedded in the library to give the name.
            Assert.Equal("Polk", s0.CountyName);

            var s1 = d.Location.Segments.Segment[1];
            // "12345678" is cut to its first six digits.
            Assert.Equal("123456", s1.SectionSubSection);
            // A one-digit county "7" is read back as "07".
            Assert.Equal("07", s1.County);
            Assert.Equal("Hendry", s1.CountyName);

            // A number the list lacks keeps the placeholder name.
            Assert.Equal("County Name", d.Location.Segments.Segment[2].CountyName);
        }

        [Fact]
        public void SerializeProjectIdXMLData_WritesProjectIdXmlThatReadsBack()
        {
            ProjectIdXMLData d = ProjectIdXMLUtilities.LoadProjectIdXMLFile(WriteProjectId());
            string outDir = Path.Combine(dir, "out");
            Directory.CreateDirectory(outDir);

            // Takes the output folder, not a file path.
            ProjectIdXMLUtilities.SerializeProjectIdXMLData(d, outDir);

            // The output path is joined with a backslash, as the code has it.
            string written = outDir + @"\ProjectId.xml";
            Assert.Equal("PELTELINProjectID", XDocument.Load(written).Root.Name.LocalName);
            ProjectIdXMLData back = ProjectIdXMLUtilities.LoadProjectIdXMLFile(written);
            Assert.Equal("12345", back.Identification.Financial.Item);
            Assert.Equal("1", back.Identification.Financial.Sequence);
            Assert.Equal("5", back.Identification.Contract.Date.Month);
            Assert.Equal(3, back.Location.Segments.Segment.Count);
            // The county name is derived again on the second load, not just copied from the first.
            Assert.Equal("Polk", back.Location.Segments.Segment[0].CountyName);
            Assert.Equal(new[] { "60", "570" }, back.Location.StateRoads.SRNumber);
            Assert.Single(back.BridgeIdentification);
            Assert.Equal(2, back.Management.ProfessionalOfRecord.Count);
            Assert.Equal("Pat Manager", back.Management.PELTELINManager);
        }

        [Fact]
        public void LoadProjectIdXMLFile_MissingFileThrows()
        {
            // ThrowsAny also accepts subclasses such as FileNotFoundException.
            Assert.ThrowsAny<IOException>(() => ProjectIdXMLUtilities.LoadProjectIdXMLFile(Path.Combine(dir, "none.xml")));
        }
    }
}
