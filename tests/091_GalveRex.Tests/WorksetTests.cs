/*
 * Exercises GalveRex's work set key-ins in the ustation host. Each test writes a project
 * properties XML under W/WorkSets/P1/_meta_info, copies the add-in into a shared lower-case
 * install folder with a template .cfg beside it, resets the host, and defines the work spaces root
 * and name before loading the add-in. Keyin runs one key-in under a fresh ModalDriver and returns
 * the message texts shown, with the host output through its out argument. Tests check that the
 * work set's .dgnws and .cfg are created and that the XML is copied into the .dgnws. They also
 * check the errors for a bad argument, a missing template, a duplicate work set, and zero or
 * several properties files, plus ShowSheetIndexInfo with and without its schema.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Bentley.Host;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GalveRex.Tests
{
    /// <summary>
    /// GalveRex's key-ins typed into ustation.exe's dispatch. The work space (W) and its work set folder W/WorkSets/P1
    /// with _meta_info/projectproperties.xml are made for each test; folders are keyed in with backslashes, as the
    /// code splits them (MONO_IOMAP maps them).
    /// </summary>
    public class WorksetTests : IDisposable
    {
        /// <summary>
        /// The per-test root. InstallFolder is shared by every test and is not deleted; only the
        /// template is removed in Dispose.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "galverex-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// The add-in is installed in a folder whose path is all lower case: the code lower-cases the add-in's own path
        /// to find the template beside it (its rename of the install folder needs backslash paths, so it stays as is).
        /// </summary>
        private static readonly string InstallFolder = Path.Combine(Path.GetTempPath(), "galverex-addin");
        private static string AddIn => Path.Combine(InstallFolder, "galverex.dll");
        /// <summary>
        /// Its content is compared verbatim with the copied work set .cfg.
        /// </summary>
        private static string Template => Path.Combine(InstallFolder, "0_WORKSET_TEMPLATE.cfg");
        private string WorkSets => Path.Combine(dir, "W", "WorkSets");
        private string P1 => Path.Combine(WorkSets, "P1");
        /// <summary>
        /// The backslash form of P1 that the key-ins receive.
        /// </summary>
        private string P1Keyed => P1.Replace('/', '\\');

        public WorksetTests()
        {
            Directory.CreateDirectory(Path.Combine(P1, "_meta_info"));
            // The values in this XML are the ones the populate test expects in the .dgnws: two
            // Location entries, one state road, and the contract and financial fields.
            File.WriteAllText(Path.Combine(P1, "_meta_info", "projectproperties.xml"),
                "<PELTELINProjectProperties><District>5</District><ProjectManager>Pat</ProjectManager><ProjectDescription>SR 40 widening</ProjectDescription>" +
                "<FinancialIdentificationNumber><Item>123456</Item><Segment>1</Segment><PhaseGroup>5</PhaseGroup><PhaseType>2</PhaseType><Sequence>01</Sequence></FinancialIdentificationNumber>" +
                "<ContractInformation><ContractNumber>C-9</ContractNumber><ContractDate>2024-05-01T00:00:00</ContractDate><FirmName>Firm</FirmName><VendorNumber>V1</VendorNumber></ContractInformation>" +
                "<Locations><Location><CountyName>Lake</CountyName><CountyCode>11</CountyCode><Section>110</Section><SectionDescription>North</SectionDescription><BeginningMilepost>1.2</BeginningMilepost><EndingMilepost>3.4</EndingMilepost></Location>" +
                "<Location><CountyName>Polk</CountyName><CountyCode>16</CountyCode><Section>120</Section><SectionDescription>South</SectionDescription><BeginningMilepost>0</BeginningMilepost><EndingMilepost>2</EndingMilepost></Location></Locations>" +
                "<StateRoads><StateRoad><StateRoadNumber>40</StateRoadNumber></StateRoad></StateRoads></PELTELINProjectProperties>");
            Directory.CreateDirectory(InstallFolder);
            // Overwrite is on because the install folder outlives each test. The copy is renamed
            // to a lower-case file name.
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GalveRex.dll"), AddIn, true);
            File.WriteAllText(Template, "# work set template\n");
            Ustation.Ustation.Reset();
            // The work spaces root with a trailing slash plus the name W places the work sets
            // under dir/W/WorkSets.
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "a.dgn") + "\"",
                "define _USTN_WORKSPACESROOT " + dir + "/", "define _USTN_WORKSPACENAME W",
                "mdl load \"" + AddIn + "\"");
        }

        public void Dispose()
        {
            Ustation.Ustation.Reset();
            // File.Delete does not throw for an absent file, which covers the test that deletes
            // the template itself.
            File.Delete(Template);
            Directory.Delete(dir, true);
        }

        /// <summary>
        /// A new driver per key-in means the returned list holds only that key-in's messages.
        /// </summary>
        private static List<string> Keyin(string keyin, out string output)
        {
            using (ModalDriver driver = new ModalDriver())
            {
                output = Ustation.Ustation.Run(keyin);
                return driver.Messages;
            }
        }

        [Fact]
        public void CreatePELTELINWorkset_CreatesTheWorksetAndCopiesTheTemplateCfg()
        {
            string output;
            // No message box means the create succeeded.
            Assert.Empty(Keyin("GalveRex CreatePELTELINWorkset " + P1Keyed, out output));
            Assert.DoesNotContain("Key-in failed", output);

            // The .dgnws is written beside the work set folder and named after it. It holds the
            // work set name and the ProjectDescription as its description.
            DesignData dgnws = DesignFileFormat.Load(Path.Combine(WorkSets, "P1.dgnws"));
            Assert.Equal("P1", dgnws.Properties["WorkSet"]);
            Assert.Equal("SR 40 widening", dgnws.Properties["WorkSet.Description"]);
            Assert.Equal("# work set template\n", File.ReadAllText(Path.Combine(WorkSets, "P1.cfg")));
        }

        [Fact]
        public void PopulatePELTELINWorksetProperties_WritesTheProjectPropertiesIntoTheDgnws()
        {
            string output;
            // Populate writes into the .dgnws, so the work set is created first.
            Keyin("GalveRex CreatePELTELINWorkset " + P1Keyed, out output);

            List<string> messages = Keyin("GalveRex PopulatePELTELINWorksetProperties " + P1Keyed, out output);

            Assert.Equal(new[] { "Workset properties saved" }, messages);
            IDictionary<string, string> p = DesignFileFormat.Load(Path.Combine(WorkSets, "P1.dgnws")).Properties;
            // Values from the two Location entries are joined with commas, in document order.
            Assert.Equal("Lake,Polk", p["WorkSet.Property.CountyNames"]);
            Assert.Equal("11,16", p["WorkSet.Property.CountyNumbers"]);
            // Each milepost pair is begin:end, so 1.2–3.4 and 0–2 give "1.2:3.4,0:2".
            Assert.Equal("1.2:3.4,0:2", p["WorkSet.Property.MilePosts"]);
            // Built as Item-Segment-PhaseGroup+PhaseType-Sequence: 123456, 1, 5 and 2 joined as
            // "52", then 01.
            Assert.Equal("123456-1-52-01", p["WorkSet.Property.FinancialProjectNumber"]);
            Assert.Equal("40", p["WorkSet.Property.StateRoadNumbers"]);
            Assert.Equal("C-9", p["WorkSet.Property.ContractNumber"]);
            Assert.Equal("2024-05-01T00:00:00", p["WorkSet.Property.ContractDate"]);
            Assert.Equal("SR 40 widening", p["WorkSet.Description"]);
        }

        [Fact]
        public void PopulatePELTELINWorksetProperties_NeedsExactlyOneProjectPropertiesFile()
        {
            string output;
            // A second XML file in _meta_info is refused before anything is written.
            File.Copy(Path.Combine(P1, "_meta_info", "projectproperties.xml"), Path.Combine(P1, "_meta_info", "projectproperties2.xml"));
            Assert.Equal(new[] { "Multiple ProjectProperties.xml files located in the the _meta_info folder\r\nWorkset properties cannot be set" },
                Keyin("GalveRex PopulatePELTELINWorksetProperties " + P1Keyed, out output));

            // An empty _meta_info gives the "none found" message.
            Directory.Delete(Path.Combine(P1, "_meta_info"), true);
            Directory.CreateDirectory(Path.Combine(P1, "_meta_info"));
            Assert.Equal(new[] { "No ProjectProperties.xml files found in the the _meta_info folder\r\nWorkset properties cannot be set" },
                Keyin("GalveRex PopulatePELTELINWorksetProperties " + P1Keyed, out output));

            // No _meta_info folder at all: the same message.
            Directory.Delete(Path.Combine(P1, "_meta_info"), true);
            // With no _meta_info folder the key-in still ends with a message and no key-in
            // failure.
            Assert.Equal(new[] { "No ProjectProperties.xml files found in the the _meta_info folder\r\nWorkset properties cannot be set" },
                Keyin("GalveRex PopulatePELTELINWorksetProperties " + P1Keyed, out output));
            Assert.DoesNotContain("Key-in failed", output);
        }

        [Fact]
        public void CreatePELTELINWorkset_OfAnExistingWorkset_SaysSoAndKeepsItsCfg()
        {
            string output;
            Keyin("GalveRex CreatePELTELINWorkset " + P1Keyed, out output);
            // The edited content shows whether a second create overwrites the .cfg.
            File.WriteAllText(Path.Combine(WorkSets, "P1.cfg"), "# edited\n");

            // The second create reports the existing work set and leaves its .cfg alone.
            Assert.Equal(new[] { "Workset could not be created: AlreadyExists" }, Keyin("GalveRex CreatePELTELINWorkset " + P1Keyed, out output));
            Assert.Equal("# edited\n", File.ReadAllText(Path.Combine(WorkSets, "P1.cfg")));
        }

        [Fact]
        public void CreatePELTELINWorkset_NamedLikePartOfItsParentFolder_WritesTheCfgBesideIt()
        {
            // "Sets" is also part of the parent folder's name, WorkSets.
            Directory.Move(P1, Path.Combine(WorkSets, "Sets"));
            string output;
            // The template must land at WorkSets/Sets.cfg, even though "Sets" also appears in the
            // parent folder's name.
            Assert.Empty(Keyin("GalveRex CreatePELTELINWorkset " + Path.Combine(WorkSets, "Sets").Replace('/', '\\'), out output));
            Assert.DoesNotContain("Key-in failed", output);
            Assert.Equal("# work set template\n", File.ReadAllText(Path.Combine(WorkSets, "Sets.cfg")));
        }

        [Fact]
        public void CreatePELTELINWorkset_WithoutFolderOrTemplate_TellsWhyAndCreatesNothing()
        {
            string output;
            // No folder argument at all.
            List<string> messages = Keyin("GalveRex CreatePELTELINWorkset", out output);
            Assert.Single(messages);
            Assert.StartsWith("Valid input parameter not passed with command", messages[0]);

            // With the template gone, creating P1 must report it and write no .cfg.
            File.Delete(Template);
            messages = Keyin("GalveRex CreatePELTELINWorkset " + P1Keyed, out output);
            Assert.Single(messages);
            Assert.StartsWith("Template Cfg file not found", messages[0]);
            Assert.False(File.Exists(Path.Combine(WorkSets, "P1.cfg")));
        }

        [Fact]
        public void ShowSheetIndexInfo_ReadsTheSchema_EndsQuietlyWithoutIt()
        {
            string output;
            // The schema does not exist yet; the key-in must end without a failure.
            Keyin("GalveRex ShowSheetIndexInfo", out output);
            Assert.DoesNotContain("Key-in failed", output);

            // Creates the schema in the active file, then runs the key-in again with it present.
            Ustation.Ustation.Run("ecschema create SheetIndexCustomPropertiesSchema.01.00 SheetIndexProperties");
            Keyin("GalveRex ShowSheetIndexInfo", out output);
            Assert.DoesNotContain("Key-in failed", output);
        }
    }
}
