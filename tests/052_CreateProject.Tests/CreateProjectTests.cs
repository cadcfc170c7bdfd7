/*
 * Tests the CreateProject library against a fake installation. Installation builds template
 * folders in a temp root and writes the registry values that point the library at them, and Serve
 * stands in for the financial-management service with a one-request HttpListener. The FM tests
 * check how a financial project number is split into a JSON POST, and how the answer is parsed and
 * round-tripped through a file. The others cover work-set and project creation from the templates,
 * filling work-set properties from a ProjectPropertiesXmlData, and reading and writing the
 * platforms list. Every test constructor touches Installation, so the registry is written before
 * any library call.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using Bentley.Host;
using CreateProject;
using Microsoft.Win32;
using PELTELIN.CADD.Common.Xml;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace CreateProject.Tests
{
    /// <summary>
    /// The installation the library reads from the machine registry once (the environment classes keep what they read):
    /// the CONNECT work-set folder with its template work set, and the Civil 3D project template.
    /// </summary>
    internal static class Installation
    {
        /// <summary>
        /// One root per process, removed at process exit.
        /// </summary>
        public static readonly string Root = Path.Combine(Path.GetTempPath(), "createproject-" + Guid.NewGuid().ToString("N"));
        public static readonly string Worksets = Path.Combine(Root, "Worksets", "PELTELIN");
        /// <summary>
        /// The template work set whose folder CreateConnectProject copies into each new project.
        /// </summary>
        public static readonly string WorksetTemplate = Path.Combine(Root, "Workspaces", "PELTELIN", "WorkSets", "0_WORKSET_TEMPLATE");
        public static readonly string Civil3DTemplate = Path.Combine(Root, "Local", "PELTELIN Project Template");

        static Installation()
        {
            Directory.CreateDirectory(Path.Combine(WorksetTemplate, "Data"));
            File.WriteAllText(Path.Combine(WorksetTemplate, "Data", "seed.txt"), "workset seed");
            Directory.CreateDirectory(Worksets);
            // The .cfg and .dgnws beside the work sets are copied under the new work set's name,
            // as the first work-set test checks.
            File.WriteAllText(Path.Combine(Worksets, "0_WORKSET_TEMPLATE.cfg"), "# work set");
            // The template work set's properties, empty until a project fills them.
            DesignData dgnws = DesignData.CreateNew(Path.Combine(Worksets, "0_WORKSET_TEMPLATE.dgnws"));
            // The property names UpdateConnectProperties fills; empty strings mark them as present
            // but unfilled.
            foreach (string name in new[] { "WorkSetDescription", "FinancialProjectNumber", "District", "CountyNames", "MilePosts", "StateRoadNumbers", "ContractDate" })
                dgnws.Properties[name] = "";
            // Written through the design file format, so DesignFileFormat.Load can read the copies
            // back.
            DesignFileFormat.Save(dgnws, dgnws.Path);
            Directory.CreateDirectory(Path.Combine(Civil3DTemplate, "Data"));
            File.WriteAllText(Path.Combine(Civil3DTemplate, "Data", "PELTELIN SURVEYING.dst"), "sheet set");
            // CreateSubKey opens the key when it already exists, so a later run overwrites these
            // values.
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\PELTELIN\PELTELIN_CONNECT_2026"))
            {
                key.SetValue("PELTELIN_ORGANIZATION_2026", Root + "/Organization-Civil\\");
                key.SetValue("PELTELIN_WORKSETS_2026", Root + "/Worksets/");
            }
            // Names the Local folder under which the project template folder sits.
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\PELTELIN\PELTELIN2026.C3D"))
                key.SetValue("PELTELIN2026.C3D.LOCAL", Path.Combine(Root, "Local"));
            AppDomain.CurrentDomain.ProcessExit += (s, e) => Directory.Delete(Root, true);
        }
    }

    public class CreateProjectTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "createproject-" + Guid.NewGuid().ToString("N"));

        public CreateProjectTests()
        {
            Directory.CreateDirectory(dir);
            // Touching Installation.Root runs its static constructor before the test calls the
            // library.
            RuntimeHelpers();
        }

        public void Dispose()
        {
            // Clears any design the library left in the host.
            HostRuntime.Reset();
            Directory.Delete(dir, true);
        }

        /// <summary>The installation is in place before the library first reads the registry.</summary>
        private static void RuntimeHelpers() => Assert.True(Directory.Exists(Installation.Root));

        /// <summary>Serves the financial-management service on this machine (the address the resources name) for one request.</summary>
        private static Thread Serve(int status, string body, Action<string> request)
        {
            // One fixed local prefix, so only one Serve may listen at a time.
            HttpListener listener = new HttpListener();
            listener.Prefixes.Add("http://localhost:8731/FMService/");
            listener.Start();
            Thread thread = new Thread(() =>
            {
                // Blocks on a background thread until exactly one request arrives.
                HttpListenerContext context = listener.GetContext();
                using (StreamReader reader = new StreamReader(context.Request.InputStream))
                    request(context.Request.HttpMethod + " " + context.Request.ContentType + " " + reader.ReadToEnd());
                byte[] bytes = Encoding.UTF8.GetBytes(body);
                context.Response.StatusCode = status;
                context.Response.ContentLength64 = bytes.Length;
                // No keep-alive and an explicit length let the client read the whole body and
                // close. The listener is then stopped so the next Serve can bind the same prefix.
                context.Response.KeepAlive = false;
                context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                context.Response.Close();
                listener.Stop();
            });
            thread.Start();
            // Callers Join this thread, so the request callback has run before they assert on it.
            return thread;
        }

        /// <summary>
        /// The answer is wrapped in a d object, and its item parts match the number the tests send.
        /// </summary>
        private const string Answer = "{\"d\":{\"__type\":\"FM\",\"Item\":\"433986\",\"ItemSegment\":\"1\",\"PhaseGroup\":\"2\",\"PhaseType\":\"2\"," +
            "\"FinancialProjectSequence\":\"01\",\"Description\":\"SR 60 widening\",\"GeoDistrict\":\"01\",\"Contracts\":[\"T1234\"]," +
            "\"Locations\":[{\"County\":\"16\",\"SectionId\":\"16070\",\"BeginningMilepost\":1.5,\"EndingMilepost\":3.25}]}}";

        [Fact]
        public void GetFMDataByFinancialProjectNumber_PostsTheNumberInItsPartsAndReadsTheProject()
        {
            string request = null;
            Thread server = Serve(200, Answer, r => request = r);

            // 43398612201 is split as item 433986, segment 1, group 2, type 2 and sequence 01:
            // 6+1+1+1+2 = 11 digits.
            FMProjectProperties project = FM.GetFMDataByFinancialProjectNumber("43398612201");
            // The request is recorded on the server thread, so the test waits for it before
            // comparing.
            server.Join();

            Assert.Equal("POST application/json; charset=utf-8 {\"item\": \"433986\", \"segment\": \"1\", \"group\": \"2\", \"type\": \"2\", \"seq\": \"01\"}", request);
            Assert.Equal("SR 60 widening", project.Data.Description);
            Assert.Equal(new[] { "T1234" }, project.Data.Contracts);
            Assert.Equal(3.25, project.Data.Locations.Single().EndingMilepost);
        }

        [Fact]
        public void WriteFMDataToJsonFile_WritesWhatGetFMDataFromJsonFileReadsBack()
        {
            string file = Path.Combine(dir, "fm.json");
            Thread server = Serve(200, Answer, r => { });

            // True means the answer was fetched and written to the file.
            Assert.True(FM.WriteFMDataToJsonFile("43398612201", file));
            server.Join();

            FMProjectProperties read = FM.GetFMDataFromJsonFile(file);
            Assert.Equal("433986", read.Data.Item);
            Assert.Equal("16070", read.Data.Locations[0].SectionId);
        }

        [Fact]
        public void TheService_FailingOrAShortNumber_Throws()
        {
            Thread server = Serve(500, "", r => { });
            // A 500 status comes back to the caller as a WebException.
            Assert.Throws<WebException>(() => FM.GetFMDataByFinancialProjectNumber("43398612201"));
            server.Join();

            // A seven-digit number, shorter than the 11 the split needs, throws
            // ArgumentOutOfRangeException, and no server is started for it.
            Assert.Throws<ArgumentOutOfRangeException>(() => FM.GetFMDataByFinancialProjectNumber("4339861"));
        }

        private static ProjectPropertiesXmlData Properties()
        {
            ProjectPropertiesXmlData properties = new ProjectPropertiesXmlData { ProjectDescription = "SR 60 widening", District = "01" };
            // The same five parts as the service answer, so the joined number is 43398612201.
            properties.FinancialIdentificationNumber = new ProjectPropertiesXmlData.FinancialXmlData { Item = "433986", Segment = "1", PhaseGroup = "2", PhaseType = "2", Sequence = "01" };
            properties.ContractInformation.Date = new DateTime(2026, 3, 4);
            properties.Locations.Location.Add(new ProjectPropertiesXmlData.LocationXmlData { CountyName = "Polk", BeginningMilepost = "1.5", EndingMilepost = "3.25" });
            properties.StateRoads.StateRoad.Add(new ProjectPropertiesXmlData.StateRoadXmlData { StateRoadNumber = "60" });
            return properties;
        }

        [Fact]
        public void CreateConnectProject_CopiesTheTemplateWorkSetAndUpdateConnectPropertiesFillsIt()
        {
            // The work set is named after the last folder of the path (a Windows path).
            string name = "43398612201";
            // The backslash is added by hand so the work-set name can be split off at it, whatever
            // separator Path.Combine uses.
            string project = Path.Combine(dir, "W") + "\\" + name;

            ConnectProject.CreateConnectProject(project);

            Assert.Equal("workset seed", File.ReadAllText(Path.Combine(dir, "W", name, "Data", "seed.txt")));
            Assert.True(File.Exists(Path.Combine(Installation.Worksets, name + ".cfg")));
            string dgnws = Path.Combine(Installation.Worksets, name + ".dgnws");
            Assert.True(File.Exists(dgnws));

            // No path is passed: the work set filled is the one just created, named by the joined
            // financial number.
            ConnectProject.UpdateConnectProperties(Properties());

            DesignData workset = DesignFileFormat.Load(dgnws);
            Assert.Equal("SR 60 widening", workset.Properties["WorkSetDescription"]);
            Assert.Equal(name, workset.Properties["FinancialProjectNumber"]);
            Assert.Equal("Polk", workset.Properties["CountyNames"]);
            // Mileposts come out as begin, " - ", end: 1.5 and 3.25 give "1.5 - 3.25".
            Assert.Equal("1.5 - 3.25", workset.Properties["MilePosts"]);
            Assert.Equal("60", workset.Properties["StateRoadNumbers"]);
            // The contract date is stored in the short date form of the current culture.
            Assert.Equal(new DateTime(2026, 3, 4).ToShortDateString(), workset.Properties["ContractDate"]);
            // The update leaves no active design in the host.
            Assert.Null(HostRuntime.ActiveDesign);
        }

        [Fact]
        public void CreateConnectProject_TwiceForOneWorkSet_Throws()
        {
            string project = Path.Combine(dir, "W") + "\\" + "43398612202";
            ConnectProject.CreateConnectProject(project);

            // A second create for the same work set throws IOException.
            Assert.Throws<IOException>(() => ConnectProject.CreateConnectProject(project));
        }

        [Fact]
        public void Civil3DProjects_AreCopiedFromTheTemplateAndDeleted()
        {
            string project = Path.Combine(dir, "C3D");

            Civil3DProject.CreateCivil3DProject(project);
            Assert.True(File.Exists(Path.Combine(project, "Data", "PELTELIN SURVEYING.dst")));

            // True while the folder exists and is removed; false once it is gone.
            Assert.True(Civil3DProject.DeleteProject(project));
            Assert.False(Directory.Exists(project));
            Assert.False(Civil3DProject.DeleteProject(project));
        }

        [Fact]
        public void UpdateCivil3DSheetSets_WithoutTheHostsCOMConnection_ReportsFailure()
        {
            Civil3DProject.CreateCivil3DProject(Path.Combine(dir, "C3D"));

            // Without the host's COM connection the update returns false instead of throwing.
            Assert.False(Civil3DProject.UpdateCivil3DSheetSets(Path.Combine(dir, "C3D"), Properties(), "Civil 3D 2024"));
        }

        [Fact]
        public void CADDPlatforms_AreReadFromTheLibraryAndWrittenToAndReadFromAFile()
        {
            // The no-argument overload reads the list built into the library.
            CADDPlatformsXml platforms = CADDPlatformsXml.DeserializeCADDPlatformsXml();
            Assert.Equal(new[] { "Autodesk", "Bentley" }, platforms.Companies.Select(c => c.CompanyName));
            Assert.Contains("Civil 3D 2024", platforms.Companies[0].Products.Select(p => p.ProductName));

            string file = Path.Combine(dir, "platforms.xml");
            // Removing the first company leaves only Bentley to write.
            platforms.Companies.RemoveAt(0);
            CADDPlatformsXml.SerializeCADDPlatformsXml(platforms, file);
            Assert.Equal("Bentley", CADDPlatformsXml.DeserializeCADDPlatformsXml(file).Companies.Single().CompanyName);
            // A missing file gives null, not an exception.
            Assert.Null(CADDPlatformsXml.DeserializeCADDPlatformsXml(Path.Combine(dir, "missing.xml")));
        }
    }
}
