/*
 * Tests the standards core library as it runs when installed, because it finds its data relative
 * to an "apps" folder. InstalledStandards copies the test DLLs and data into a temp layout and
 * creates a separate AppDomain rooted at apps. Probe is created inside that domain, and every call
 * goes through it, returning strings, bools and arrays as plain values. Most classes share one
 * installation as a class fixture, while tests that edit data or need their own domain build a
 * private one. Parallel test runs are turned off for the assembly, so these installs are never
 * built or queried at the same time.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using PELTELIN.CADD.Standards.Core;
using PELTELIN.CADD.Standards.Core.Domain;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PELTELIN.CADD.Standards.Core.Tests
{
    /// <summary>
    /// Runs the library as it is installed: its DLLs in an "apps" folder with the standards data in
    /// a standardsdata folder beside it, loaded in an application domain of its own.
    /// </summary>
    public class InstalledStandards : IDisposable
    {
        /// <summary>
        /// The temp install root: the standards data sits in Root/standardsdata, beside Root/apps.
        /// </summary>
        public readonly string Root;
        public readonly AppDomain Domain;
        public readonly Probe Probe;

        public InstalledStandards()
        {
            string bin = AppDomain.CurrentDomain.BaseDirectory;
            Root = Path.Combine(Path.GetTempPath(), "t071_" + Guid.NewGuid().ToString("N"));
            string apps = Path.Combine(Root, "apps");
            Directory.CreateDirectory(apps);
            Directory.CreateDirectory(Path.Combine(Root, "standardsdata"));
            // Every DLL from the test output, including the library and this test assembly, goes
            // into apps, so the new domain can load Probe.
            foreach (string dll in Directory.GetFiles(bin, "*.dll"))
                File.Copy(dll, Path.Combine(apps, Path.GetFileName(dll)));
            foreach (string xml in Directory.GetFiles(Path.Combine(bin, "standardsdata")))
            {
                File.Copy(xml, Path.Combine(Root, "standardsdata", Path.GetFileName(xml)), true);
                // The library joins the path with backslashes; without MONO_IOMAP they stay in the name.
                File.Copy(xml, Root + "\\standardsdata\\" + Path.GetFileName(xml), true);
            }
            // Setting ApplicationBase to apps makes apps the new domain's base directory, which is
            // what the library uses to find its data.
            Domain = AppDomain.CreateDomain("standards", null, new AppDomainSetup { ApplicationBase = apps });
            // Probe derives from MarshalByRefObject, so this returns a proxy, and each call on it
            // runs inside the installed domain.
            Probe = (Probe)Domain.CreateInstanceAndUnwrap(typeof(Probe).Assembly.FullName, typeof(Probe).FullName);
        }

        public void Dispose()
        {
            // Unloading the domain releases the copied assemblies it loaded.
            AppDomain.Unload(Domain);
        }
    }

    /// <summary>Calls the library inside the installed domain and hands back plain values.</summary>
    public class Probe : MarshalByRefObject
    {
        public string[] FileMasks() => Files.GetFiles().Select(f => f.FileMask).ToArray();
        public bool IsCriticalFile(string name) => Files.IsCriticalFile(name);
        public bool IsValidFileName(string name) => Files.IsValidFileName(name);
        public bool IsFileInCorrectDirectory(string path) => Files.IsFileInCorrectDirectory(path);
        public string GetFileMask(string name) => Files.GetFileMask(name);
        public string GetRuleName(string name) => Files.GetRuleName(name);
        public string GetFileDescription(string path) => Files.GetFileDescription(path);

        /// <summary>
        /// Files.ValidateFiles fills the FileStatus objects in place. Each path's three flags come
        /// back as "name/folder/critical", in input order. Duplicate paths would make ToDictionary
        /// throw.
        /// </summary>
        public string[] ValidateFiles(string[] paths)
        {
            var dict = paths.ToDictionary(p => p, p => new FileStatus());
            Files.ValidateFiles(dict);
            return paths.Select(p => $"{dict[p].ValidFileName}/{dict[p].CorrectFolder}/{dict[p].CriticalFile}").ToArray();
        }

        public string[] LevelNames(bool includeInactive) => Levels.GetLevelNames(includeInactive).ToArray();
        public string[] LevelsByFile(string name, bool includeInactive) => Levels.GetLevelsByFileName(name, includeInactive).Select(l => l.LevelName).ToArray();
        /// <summary>
        /// The overload that takes an explicit path must give the same levels as the default one.
        /// </summary>
        public string[] LevelsByFileFromStandards(string name, bool includeInactive) => Levels.GetLevelsByFileName(name, Utilities.GetStandardsXmlFilePath(), includeInactive).Select(l => l.LevelName).ToArray();
        /// <summary>
        /// Formats each level as "name:number".
        /// </summary>
        public string[] MsLevels() => Levels.GetMsLevels().Select(l => l.LevelName + ":" + l.LevelNumber).ToArray();
        public string[] ConnectLevelsByFile(string name) => Levels.GetConnectLevelsByFileName(name).Select(l => l.LevelName).ToArray();
        public bool IsMsLevelValid(string file, string level) => Levels.IsMsLevelValid(file, level);
        public bool IsConnectLevelValid(string file, string level) => Levels.IsConnectLevelValid(file, level);
        public bool IsCriticalLevel(string level) => Levels.IsCriticalLevel(level);
        /// <summary>
        /// Returns null when no level of that name is found.
        /// </summary>
        public string LevelDescription(string level) => Levels.GetLevel(level)?.Description;

        public string[] C3DLayers() => Layers.GetC3DLayers().Select(l => l.LevelName).ToArray();
        public string[] C3DLayersByFile(string name) => Layers.GetC3DLayersByFileName(name).Select(l => l.LevelName).ToArray();
        public bool IsC3DLayerValid(string file, string layer) => Layers.IsC3DLayerValid(file, layer);
        public bool IsCriticalLayer(string layer) => Layers.IsCriticalLayer(layer);

        /// <summary>
        /// Returns five comma-joined lists in fixed order: line types, DGN libraries with their
        /// level-library flag, materials, line styles, and survey feature codes with their linear
        /// flag.
        /// </summary>
        public string[] Lists() => new[]
        {
            string.Join(",", C3DLineTypes.GetC3DLineTypes().Select(x => x.LineTypeName)),
            string.Join(",", DgnLibraries.GetDgnLibraries().Select(x => x.FileName + ":" + x.IsLevelLibrary)),
            string.Join(",", Materials.GetMaterials().Select(x => x.MaterialName)),
            string.Join(",", MsLineStyles.GetMsLineStyles().Select(x => x.LineStyleName)),
            string.Join(",", SurveyFeatures.GetSurveyFeatures().Select(x => x.FeatureCode + ":" + x.IsLinear)),
        };

        public string StandardsPath() => Utilities.GetStandardsXmlFilePath();
    }

    public class FilesTests : IClassFixture<InstalledStandards>
    {
        private readonly Probe p;
        /// <summary>
        /// The fixture is shared by every test in the class, so these tests must not change its
        /// data files.
        /// </summary>
        public FilesTests(InstalledStandards s) { p = s.Probe; }

        [Fact]
        public void Files_AreListedAndCheckedAgainstTheStandards()
        {
            // The masks come back in the order of the standards data.
            Assert.Equal(new[] { "PLANRD%", "DSGNRD*", "DRAIN#PLANDR" }, p.FileMasks());
            Assert.True(p.IsCriticalFile("PLANRD01.dgn"));
            Assert.False(p.IsCriticalFile("DSGNRD01.dgn"));
            Assert.Equal("PLANRD", p.GetRuleName("PLANRD01.dgn"));
            Assert.Equal("DRAINAGE", p.GetRuleName("PLANDR02.dgn"));
            // The description is found from the file name inside a full path.
            Assert.Equal("Roadway plan sheets", p.GetFileDescription("/p/roadway/PLANRD01.dgn"));
        }

        [Fact]
        public void FileMasks_FollowThePercentHashStarAndPrefixRules()
        {
            // "%": digits must start right where the mask's "%" stood.
            Assert.Equal("PLANRD%", p.GetFileMask("planrd01.dgn"));
            Assert.False(p.IsValidFileName("PLANRDX1.dgn"));
            // "*": a prefix.
            Assert.Equal("DSGNRD*", p.GetFileMask("DSGNRD_anything.dgn"));
            // "#": only the text after it counts.
            Assert.Equal("DRAIN#PLANDR", p.GetFileMask("PLANDR02.dgn"));
            // A leading "b" or "w" and its digits are skipped.
            Assert.Equal("DSGNRD*", p.GetFileMask("b12DSGNRD.dgn"));
            // A name that matches no mask gives an empty string, not null.
            Assert.Equal("", p.GetFileMask("README.txt"));
        }

        [Fact]
        public void Folders_MatchTheDisciplineOrItsShortName()
        {
            // A capitalised "Roadway" folder still counts as correct.
            Assert.True(p.IsFileInCorrectDirectory("/p/Roadway/PLANRD01.dgn"));
            Assert.False(p.IsFileInCorrectDirectory("/p/drainage/PLANRD01.dgn"));
            // A file that matches no mask is never in a correct folder.
            Assert.False(p.IsFileInCorrectDirectory("/p/roadway/README.txt"));
            // This is called directly, not through Probe, so it runs in the test's own domain.
            Assert.Equal("const", Files.GetAlternateDisciplineFolder("Construction"));
        }

        [Fact]
        public void ValidateFiles_SetsNameFolderAndCriticalFlags()
        {
            var result = p.ValidateFiles(new[] { "/p/Roadway/PLANRD01.dgn", "/p/drainage/DSGNRD1.dgn", "/p/x/readme.txt" });
            // PLANRD01 in Roadway passes all three checks. DSGNRD1 has a valid name but sits in
            // drainage and is not critical. readme.txt fails every check.
            Assert.Equal(new[] { "True/True/True", "True/False/False", "False/False/False" }, result);
        }

        [Fact]
        public void CriticalFileWrittenAsOne_AndALowerCaseFolder_CountAsGetFilesAndIsFileInCorrectDirectoryTakeThem()
        {
            // A private install, so rewriting its lookup file leaves the shared fixture untouched;
            // disposing it unloads its domain.
            using (var s = new InstalledStandards())
            {
                // Both copies of the lookup file are rewritten, so the edit holds whichever path
                // the library opens.
                foreach (string lookup in new[] { Path.Combine(s.Root, "standardsdata", "CADDStandardsLookup.xml"), s.Root + "\\standardsdata\\CADDStandardsLookup.xml" })
                    File.WriteAllText(lookup, File.ReadAllText(lookup).Replace("<CriticalFile>true</CriticalFile>", "<CriticalFile>1</CriticalFile>"));

                Assert.True(s.Probe.IsCriticalFile("PLANRD01.dgn"));
                // A lower-case "roadway" folder together with the "1" flag gives all three checks
                // true.
                Assert.Equal(new[] { "True/True/True" }, s.Probe.ValidateFiles(new[] { "/p/roadway/PLANRD01.dgn" }));
            }
        }
    }

    public class LevelsAndLayersTests : IClassFixture<InstalledStandards>
    {
        private readonly Probe p;
        public LevelsAndLayersTests(InstalledStandards s) { p = s.Probe; }

        [Fact]
        public void Levels_AreListedWithAndWithoutInactive()
        {
            // OldText is inactive, so it appears only when inactive levels are included.
            Assert.Equal(new[] { "RoadCL", "RoadEOP", "OldText", "DrainPipe" }, p.LevelNames(true));
            Assert.Equal(new[] { "RoadCL", "RoadEOP", "DrainPipe" }, p.LevelNames(false));
            // Only levels of PLANRD01's rule are returned.
            Assert.Equal(new[] { "RoadCL", "RoadEOP" }, p.LevelsByFile("PLANRD01.dgn", false));
            Assert.Equal(new[] { "DrainPipe" }, p.LevelsByFile("PLANDR01.dgn", true));
            Assert.Equal(new[] { "RoadCL", "RoadEOP" }, p.LevelsByFileFromStandards("PLANRD01.dgn", false));
            Assert.Contains("RoadCL:1", p.MsLevels());
            // No entry has an empty level name.
            Assert.DoesNotContain(p.MsLevels(), l => l.StartsWith(":"));
            // The Connect levels include the inactive OldText.
            Assert.Contains("OldText", p.ConnectLevelsByFile("PLANRD01.dgn"));
            // Lookup by level name ignores case.
            Assert.Equal("Edge of pavement", p.LevelDescription("roadeop"));
        }

        [Fact]
        public void LevelValidity_DependsOnTheFilesRuleAndTheHostsLevelName()
        {
            Assert.True(p.IsMsLevelValid("PLANRD01.dgn", "RoadCL"));
            // No MicroStation level name for this one.
            Assert.False(p.IsMsLevelValid("PLANRD01.dgn", "OldText"));
            Assert.True(p.IsConnectLevelValid("PLANRD01.dgn", "OldText"));
            // A level of another rule.
            Assert.False(p.IsConnectLevelValid("PLANRD01.dgn", "DrainPipe"));
            // A file that matches no mask has no valid levels.
            Assert.False(p.IsMsLevelValid("README.txt", "RoadCL"));
            // Critical when any one of its by-level flags is set.
            Assert.True(p.IsCriticalLevel("RoadEOP"));
            Assert.False(p.IsCriticalLevel("DrainPipe"));
        }

        [Fact]
        public void Layers_AreListedAndChecked()
        {
            // Only levels that name a Civil 3D layer are layers.
            Assert.Equal(new[] { "RoadCL", "RoadEOP", "DrainPipe" }, p.C3DLayers());
            // The C3D layers for PLANRD01 are limited to its own rule.
            Assert.Equal(new[] { "RoadCL", "RoadEOP" }, p.C3DLayersByFile("PLANRD01.dgn"));
            Assert.True(p.IsC3DLayerValid("PLANRD01.dgn", "RoadCL"));
            Assert.False(p.IsC3DLayerValid("PLANRD01.dgn", "OldText"));
            // DrainPipe names a layer but belongs to the drainage rule.
            Assert.False(p.IsC3DLayerValid("PLANRD01.dgn", "DrainPipe"));
            // A critical layer needs all three by-level flags.
            Assert.True(p.IsCriticalLayer("RoadCL"));
            Assert.False(p.IsCriticalLayer("RoadEOP"));
        }

        [Fact]
        public void StyleLists_AreRead()
        {
            // The sample holds one entry of each style kind; Probe.Lists sets the order.
            Assert.Equal(new[] { "DASHED", "Levels.dgnlib:True", "Asphalt", "Centerline", "EP:True" }, p.Lists());
        }
    }

    public class UtilitiesTests
    {
        [Fact]
        public void StandardsPath_WithoutAnAppsFolder_Throws()
        {
            // The test output folder has no "apps" in its path.
            Assert.ThrowsAny<ArgumentException>(() => Utilities.GetStandardsXmlFilePath());
        }

        [Fact]
        public void StandardsPath_IsBesideTheAppsFolder()
        {
            // Inside an install, the path is Root joined with backslashes to standardsdata and
            // CADDStandards.xml, matching the second copy the fixture makes.
            using (var s = new InstalledStandards())
                Assert.Equal(s.Root + "\\standardsdata\\CADDStandards.xml", s.Probe.StandardsPath());
        }
    }
}
