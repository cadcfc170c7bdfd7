/*
 * Tests the common library's XML helpers, borehole copying, pay-item grouping and environment
 * readers against real temp files, the console and the local-machine registry. Each XML test
 * writes data through a utilities object and reads it back inside one using block, then compares
 * fields. Temp folders get a fresh GUID name on every call and are left in place. The registry
 * test writes its keys before any environment class is first used and removes them in a finally
 * block, so the values checked come from what the test wrote.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using Microsoft.Win32;
using PELTELIN.CADD.Common;
using PELTELIN.CADD.Common.Xml.Data;
using Xunit;

namespace PELTELIN.CADD.Common.Tests
{
    public class XmlUtilitiesTests
    {
        /// <summary>
        /// Makes a new folder under the system temp path, named with a 32-digit hex GUID so no two
        /// tests share files; nothing deletes it afterwards.
        /// </summary>
        static string TempDir()
        {
            string d = Path.Combine(Path.GetTempPath(), "t191_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(d);
            return d;
        }

        [Fact]
        public void Manifest_SerializeThenDeserialize_KeepsHeaderAndFileHashes()
        {
            string dir = TempDir();
            string design = Path.Combine(dir, "a.dgn");
            File.WriteAllText(design, "abc");
            string manifestPath = Path.Combine(dir, "manifest.xml");

            var data = new ManifestXMLData();
            // The padded key checks that spaces around the value are trimmed somewhere between
            // writing and reading, since the assertion expects "12345".
            data.ManifestHeaderXMLData.ProjectIdFile.PeddsKey = " 12345 ";
            data.ManifestHeaderXMLData.Processed.ProccesedBy.Name = "Jo";
            // The hash is taken from the file just written, so the expected value depends only on
            // its three bytes of content.
            data.ProjectFiles.Add(new ManifestXMLData.ProjectFile { URL = design, SHA1 = Utilities.GetFormattedSHA1HashCode(design) });

            ManifestXMLData read;
            using (var util = new ManifestXMLUtilities())
            {
                util.SerializeManifestXMLData(data, manifestPath);
                read = util.DeserializeManifestXMLFile(manifestPath);
            }

            Assert.Equal("12345", read.ManifestHeaderXMLData.ProjectIdFile.PeddsKey);
            Assert.Equal("Jo", read.ManifestHeaderXMLData.Processed.ProccesedBy.Name);
            // Exactly one file entry must come back, and its hash is compared in the stored form
            // of uppercase hex byte pairs joined by dashes.
            Assert.Single(read.ProjectFiles);
            // SHA-1 of "abc"
            Assert.Equal("A9-99-3E-36-47-06-81-6A-BA-3E-25-71-78-50-C2-6C-9C-D0-D8-9D", read.ProjectFiles[0].SHA1);
            // Checking the raw file text for the dotted element name pins the shape of the written
            // XML, not just the round trip.
            Assert.Contains("<Project.Files>", File.ReadAllText(manifestPath));
        }

        [Fact]
        public void Manifest_UnknownElement_StopsTheRead()
        {
            string path = Path.Combine(TempDir(), "bad.xml");
            // The manifest type has no Bogus element, and the read must fail rather than skip it.
            File.WriteAllText(path, "<Manifest><Bogus/></Manifest>");
            using (var util = new ManifestXMLUtilities())
            {
                // ThrowsAny passes for InvalidOperationException or any subclass of it.
                Assert.ThrowsAny<InvalidOperationException>(() => util.DeserializeManifestXMLFile(path));
            }
        }

        [Fact]
        public void ProjectIndex_SerializeThenDeserialize_KeepsSheetInfo()
        {
            string path = Path.Combine(TempDir(), "index.xml");
            var data = new ProjectIndexXMLData();
            data.ProjectRootDirectoryPath = @"C:\Projects\12345";
            var fsi = new ProjectIndexXMLData.FileSheetInfoData { Discipline = "roadway", FileName = "PLANRD01", FileExtension = ".dwg" };
            fsi.SheetInfo.SheetNumber = "7";
            data.FileSheetInfo.Add(fsi);

            ProjectIndexXMLData read;
            using (var util = new ProjectIndexXMLUtilities())
            {
                util.SerializeProjectIndexXMLFile(data, path);
                read = util.DeserializeProjectIndexXMLFile(path);
            }

            Assert.Equal(@"C:\Projects\12345", read.ProjectRootDirectoryPath);
            var sheet = Assert.Single(read.FileSheetInfo);
            Assert.Equal("PLANRD01", sheet.FileName);
            Assert.Equal("7", sheet.SheetInfo.SheetNumber);
        }

        [Fact]
        public void SSOManifest_SerializeThenDeserialize_KeepsForeignSheets()
        {
            string path = Path.Combine(TempDir(), "sso.xml");
            var data = new SSOManifestXMLData { ProjectKey = "K1" };
            data.ForeignSheets.ForeignSheetsList.Add(new SSOManifestXMLData.ForeignSheetXMLData { FilePath = @"x\s1.pdf", SheetNumber = "S-1", County = "Leon" });

            SSOManifestXMLData read;
            using (var util = new SSOManifestXMLUtilities())
            {
                util.SerializeSSOManifestXMLFile(data, path);
                read = util.DeserializeSSOManifestXMLFile(path);
            }

            Assert.Equal("K1", read.ProjectKey);
            var sheet = Assert.Single(read.ForeignSheets.ForeignSheetsList);
            Assert.Equal("S-1", sheet.SheetNumber);
            Assert.Equal("Leon", sheet.County);
        }

        [Fact]
        public void SSOManifest_Deserialize_KeepsTheStoredCreationTime()
        {
            string path = Path.Combine(TempDir(), "sso.xml");
            // The file carries its own CreateDateTime, and the read must return that exact text,
            // including the offset and the seven fraction digits, rather than a new time.
            File.WriteAllText(path, "<SSOManifest ProjectKey=\"K1\" CreateDateTime=\"2020-01-02T03:04:05.0000000+00:00\"><ForeignSheets/></SSOManifest>");

            using (var util = new SSOManifestXMLUtilities())
            {
                Assert.Equal("2020-01-02T03:04:05.0000000+00:00", util.DeserializeSSOManifestXMLFile(path).CreateDateTime);
            }
        }
    }

    public class BoreHoleTests
    {
        [Fact]
        public void Copy_KeepsTheLabTestsCustomLabels_InItsOwnList()
        {
            var source = new Xml.BoreHole { BoreholeId = "B-1" };
            var test = new Xml.LabTest { StartDepth = "2.5", SampleType = "SPT" };
            test.CustomLabels.Add(new Xml.BoreHoleCustomLabel { Label = "pH", Value = "6.8" });
            source.LabTests.Add(test);

            // The copy is made before the source label changes to "7.0". The copy still reading
            // "6.8" shows that its lab tests and labels are separate objects, not shared
            // references.
            var copy = new Xml.BoreHole(source);
            test.CustomLabels[0].Value = "7.0";

            var label = Assert.Single(Assert.Single(copy.LabTests).CustomLabels);
            Assert.Equal("pH", label.Label);
            Assert.Equal("6.8", label.Value);
        }
    }

    public class PayItemXmlDataLoaderTests
    {
        /// <summary>
        /// Builds one PayItem element whose id also goes into the description, prefixed with "d",
        /// with LF as the units attribute.
        /// </summary>
        static string PayItem(string id) =>
            "<PayItem><PayItemID><ID>" + id + "</ID></PayItemID><PayItemDescription>d" + id + "</PayItemDescription>" +
            "<UnitOfMeasure units=\"LF\"/><ComputeMethod>Length</ComputeMethod><ComputeMethod3D>None</ComputeMethod3D></PayItem>";

        [Fact]
        public void GetCategorizedPayItems_GroupsByInclusiveIdRanges()
        {
            string dir = Path.Combine(Path.GetTempPath(), "t191_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            string cats = Path.Combine(dir, "categories.xml");
            string aec = Path.Combine(dir, "aecmerge.xml");
            File.WriteAllText(cats,
                "<categories>" +
                "<category type=\"A\" start=\"100\" end=\"399\" title=\"Earthwork\" description=\"E\"/>" +
                "<category type=\"A\" start=\"400\" end=\"499\" title=\"Structures\" description=\"S\"/>" +
                "<category type=\"A\" start=\"450\" end=\"500\" title=\"Overlap\" description=\"O\"/>" +
                "</categories>");
            // The ids test the range edges: 399 ends Earthwork, 400 starts Structures, 499 ends
            // Structures and also falls inside Overlap, and 501 is past every range.
            File.WriteAllText(aec, "<AECMERGE>" + PayItem("0399 1") + PayItem("0400 2") + PayItem("0499 3") + PayItem("0501 4") + "</AECMERGE>");

            List<FloridaCategoriesData> result = PayItemXmlDataLoader.GetCategorizedPayItems(cats, aec);

            // There is one group per category, in file order, even where ranges overlap.
            Assert.Equal(3, result.Count);
            Assert.Equal(new[] { "0399 1" }, result[0].PayItemsList.Select(p => p.PayItemId));
            Assert.Equal(new[] { "0400 2", "0499 3" }, result[1].PayItemsList.Select(p => p.PayItemId));
            // "0499 3" appears in both Structures (400–499) and Overlap (450–500), so an item
            // joins every range that holds it. "0501 4" is in no group at all.
            Assert.Equal(new[] { "0499 3" }, result[2].PayItemsList.Select(p => p.PayItemId));
            // The unit comes from the units attribute of UnitOfMeasure.
            Assert.Equal("LF", result[1].PayItemsList[0].UnitOfMeasure);
        }

        [Fact]
        public void GetCategorizedPayItems_NonNumericRange_Throws()
        {
            string dir = Path.Combine(Path.GetTempPath(), "t191_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            string cats = Path.Combine(dir, "categories.xml");
            string aec = Path.Combine(dir, "aecmerge.xml");
            // A start value that is not a number makes the whole load throw FormatException
            // instead of skipping that category.
            File.WriteAllText(cats, "<categories><category type=\"A\" start=\"x\" end=\"1\" title=\"t\" description=\"d\"/></categories>");
            File.WriteAllText(aec, "<AECMERGE/>");
            Assert.Throws<FormatException>(() => PayItemXmlDataLoader.GetCategorizedPayItems(cats, aec));
        }
    }

    public class EnvironmentTests
    {
        [Fact]
        public void SystemInfo_IsWrittenToTheConsole()
        {
            var info = new SystemInfoUtilities();
            var output = new StringWriter();
            TextWriter old = Console.Out;
            // Output goes to a StringWriter, and the old writer is restored in finally, so a
            // failing call still leaves later tests with the real console.
            Console.SetOut(output);
            try { info.WriteSystemInfoToConsole(); }
            finally { Console.SetOut(old); }

            Assert.Contains("MachineName: " + info.MachineName, output.ToString());
            Assert.Contains("GetEnvironmentVariables: ", output.ToString());
        }

        [Fact]
        public void Environments_ReadTheirRegistrySnapshot()
        {
            // Each key is opened or created and disposed at once, and only the values the checks
            // read are set.
            using (var k = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\PELTELIN\PELTELIN2027.C3D"))
                k.SetValue("PELTELIN2027.C3D.PROJECTS", @"P:\Projects\");
            using (var k = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\PELTELIN\PELTELIN_CONNECT_2026"))
                k.SetValue("PELTELIN_ORGANIZATION_2026", @"C:\CE\Organization-Civil\");
            using (var k = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\PELTELIN\FDOTSS4"))
                k.SetValue("FDOTSS4_SERVER", @"S:\CADD\");
            try
            {
                CheckSnapshots();
            }
            finally
            {
                // Passing false makes DeleteSubKeyTree ignore a missing key, so cleanup still
                // completes if setup stopped partway.
                foreach (string key in new[] { "PELTELIN2027.C3D", "PELTELIN_CONNECT_2026", "FDOTSS4" })
                    Registry.LocalMachine.DeleteSubKeyTree(@"SOFTWARE\PELTELIN\" + key, false);
            }
        }

        // Kept apart so the static classes are first touched after the registry values exist.
        [MethodImpl(MethodImplOptions.NoInlining)]
        static void CheckSnapshots()
        {
            // The value written above comes back unchanged, trailing backslash included.
            Assert.Equal(@"P:\Projects\", PELTELIN2027C3DEnvironment.ProjectsDirectoryReg);
            // Absent values read as empty text, not null.
            Assert.Equal("", PELTELIN2027C3DEnvironment.ProgID);

            // The organization value written above is extended with PELTELIN\APPS\ to give the
            // apps folder.
            Assert.Equal(@"C:\CE\Organization-Civil\PELTELIN\APPS\", PELTELINConnect2026Environment.AppsDirectory);
            // The expected template folder does not begin with the organization value written
            // above.
            Assert.Equal(@"C:\CE\Workspaces\PELTELIN\WorkSets\0_WORKSET_TEMPLATE\", PELTELINConnect2026Environment.WorksetsTemplateDirectory);

            // The release version is the registry key name itself, FDOTSS4.
            Assert.Equal("FDOTSS4", PELTELINMicroStationEnvironment.ReleaseVersion);
            Assert.Equal(@"S:\CADD\", PELTELINMicroStationEnvironment.ServerDirectoryReg);
        }
    }
}
