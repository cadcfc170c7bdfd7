/*
 * Tests the terrain import/export manager singleton with its built-in providers plus one test
 * provider. SurveyCsvProvider registers itself in its constructor. Providers() has the plug-in
 * manager locate that class before asking the manager for its provider dictionary, so every test
 * starts from the same set. The tests cover the provider count and names, which provider a file is
 * offered to, the file-dialog filter, first-wins registration and removal, and the default unit
 * list. The manager is shared process state, so the tests sit in one collection, and the removal
 * test registers the provider again at the end.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Bentley.RalmeNo;
using Bentley.RalmeNo.TerrainModel.ImportExport;
using Bentley.TerrainModelNET;
using Bentley.TerrainModelNET.Formats;
using Xunit;

namespace Bentley.RalmeNo.TerrainModel.ImportExport.Tests
{
    // A provider plug-in of the test's own: registers itself when the manager builds its plug-ins.
    [DTMImportExportProvider(Name = "Survey CSV", Description = "Survey CSV", FileFilter = "*.csv", CanImport = true)]
    public class SurveyCsvProvider : DTMImportExportProvider
    {
        /// <summary>
        /// The constructor passes the name, description and filter to the base and then registers
        /// with the manager, so creating an instance is enough to add it;
        /// ARegisteredNameIsKeptAndCanBeRemoved relies on this.
        /// </summary>
        public SurveyCsvProvider()
            : base("Survey CSV", "Survey CSV", "*.csv")
        {
            DTMImportExportManager.Instance.RegisterProvider(this);
        }

        public override bool CanImport
        {
            get { return true; }
        }

        public override DTM ImportDTM(DTMImportExportDescription description)
        {
            // No test here calls import or export; only registration and lookup are exercised.
            throw new NotSupportedException();
        }

        public override void ExportDTM(DTM exportedDtm, string fileName, string surfaceName, bool isMetric, FileUnit FileUnit, FileUnit sourceUnit)
        {
            throw new NotSupportedException();
        }
    }

    // The manager is one per process: these run one at a time.
    [Collection("import export manager")]
    public class ImportExportManagerTests
    {
        /// <summary>
        /// These are the thirteen built-in names expected to be present. With 18 providers in all,
        /// five come from elsewhere, and Survey CSV is one of them.
        /// </summary>
        private static readonly string[] BuiltIn =
        {
            "XYZ", "Lidar", "InRoadsDTM", "LandXML", "DDF File", "TIF File", "DTED0 File", "DTED1 File", "DTED2 File",
            "USG DEM File", "Spot Dimap File", "Erdas IMG File", "HGT File",
        };

        private static Dictionary<string, DTMImportExportProvider> Providers()
        {
            // Plug-in classes are located before the manager first builds its providers.
            PlugInManager.Instance.LocatePlugInClasses(new[] { typeof(SurveyCsvProvider) });
            return DTMImportExportManager.Instance.GetProviders();
        }

        [Fact]
        public void TheManagerListsItsOwnProvidersAndThePlugIns()
        {
            Dictionary<string, DTMImportExportProvider> providers = Providers();

            Assert.Equal(18, providers.Count);
            Assert.All(BuiltIn, name => Assert.True(providers.ContainsKey(name), name));
            Assert.IsType<SurveyCsvProvider>(providers["Survey CSV"]);
            Assert.True(DTMImportExportManager.Instance.ProviderExists("XYZ"));
        }

        [Fact]
        public void AFileIsOfferedByTheProvidersThatReadItsKind()
        {
            Providers();
            string file = Path.Combine(Path.GetTempPath(), "023-ground-" + Guid.NewGuid() + ".xyz");
            // Three points, one per line as "x y z", give the XYZ provider data to read.
            File.WriteAllText(file, "0 0 10\n10 0 11\n0 10 12\n");
            try
            {
                // Of all the providers, only XYZ is expected to claim a .xyz file, and the
                // description is named after the file without its extension.
                DTMImportExportDescription description = Assert.Single(DTMImportExportManager.Instance.GetSurfaceNames(file));

                Assert.Equal(Path.GetFileNameWithoutExtension(file), description.Name);
                Assert.Equal("XYZ", description.Provider.Name);
                Assert.Equal(DTMImportExportDescription.DTMDataState.SourceData, description.DataState);
            }
            finally
            {
                File.Delete(file);
            }
            // Once the file is deleted, the manager is expected to return null for it rather than
            // an empty list.
            Assert.Null(DTMImportExportManager.Instance.GetSurfaceNames(file));
        }

        [Fact]
        public void TheFileDialogFilterListsEveryImportKindAfterTheCombinedEntry()
        {
            Providers();

            string filter = DTMImportExportManager.Instance.GetFileDialogFilterString(true, "All terrain files");
            // The filter is comma separated. Entry 0 holds every import pattern joined by ';',
            // entry 1 is the combined label, and then each pattern is followed by its label, as in
            // "*.xyz" then "XYZ (*.xyz)".
            string[] parts = filter.Split(',');

            Assert.Contains("*.xyz", parts[0].Split(';'));
            Assert.Contains("*.las", parts[0].Split(';'));
            Assert.Equal("All terrain files", parts[1]);
            // Starting at index 2 skips the combined pattern and its label, so the match is the
            // per-provider entry.
            int xyz = Array.IndexOf(parts, "*.xyz", 2);
            Assert.Equal("XYZ (*.xyz)", parts[xyz + 1]);
        }

        [Fact]
        public void ARegisteredNameIsKeptAndCanBeRemoved()
        {
            Dictionary<string, DTMImportExportProvider> providers = Providers();
            DTMImportExportProvider csv = providers["Survey CSV"];

            // A second provider of a registered name is ignored: the first stays.
            new SurveyCsvProvider();
            // A second provider under a registered name is expected to be ignored. providers is
            // read after the call, so the test also expects GetProviders to hand back the
            // manager's own dictionary, which changes along with it.
            Assert.Same(csv, providers["Survey CSV"]);

            DTMImportExportManager.Instance.UnRegisterProvider("Survey CSV");
            Assert.False(DTMImportExportManager.Instance.ProviderExists("Survey CSV"));
            // Removing a name that is not registered is expected not to throw.
            DTMImportExportManager.Instance.UnRegisterProvider("No such provider");

            // Registered again, as the other tests expect it.
            SurveyCsvProvider again = new SurveyCsvProvider();
            // The new instance is expected to be found under the name, so a name can be registered
            // again after it has been removed.
            Assert.Same(again, providers["Survey CSV"]);
        }

        [Fact]
        public void AProviderWithoutFileUnitsOffersEveryUnitWithItsName()
        {
            DTMImportExportProvider xyz = Providers()["XYZ"];

            DTMImportExportProvider.ValidUnitsForImport units = xyz.GetValidFileUnits("ground.xyz");

            // Nine units are expected, with FileUnit.None first and its text "Unknown". The texts
            // line up with the units by index, so a unit's text is looked up through its index in
            // ValidUnits.
            Assert.Equal(9, units.ValidUnits.Length);
            Assert.Equal(FileUnit.None, units.ValidUnits[0]);
            Assert.Equal("Unknown", units.ValidUnitText[0]);
            Assert.Equal("SurveyFeet", units.ValidUnitText[Array.IndexOf(units.ValidUnits, FileUnit.USsurveyFoot)]);
        }
    }
}
