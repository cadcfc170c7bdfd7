using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Bentley.DgnPlatformNET;
using Bentley.Host;
using Bentley.MstnPlatformNET;
using PELTELIN.CADD.Common.Xml;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ORDGeotechnicalTools.Tests
{
    /// <summary>
    /// The ORDGeotechTools add-in loaded into ustation.exe (mdl load ORDGeotechTools) and its key-ins typed into the
    /// host's dispatch, on a design file with the levels and text style the settings name and a borehole XML file made
    /// for each test; its forms are answered through their controls and button handlers. Not run here: plan placement of a
    /// located boring (its latitude/longitude come from the geographic engine, native), stations on alignments and terrain
    /// surfaces (the civil model's), section labels (the cones are seen through reference attachments, which the host
    /// stand-in's files do not hold) and the Test key-in (it needs an alignment).
    /// </summary>
    public class GeotechKeyinTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "geotech194-" + Guid.NewGuid().ToString("N"));
        private readonly string xml;

        public GeotechKeyinTests()
        {
            Directory.CreateDirectory(dir);
            xml = Path.Combine(dir, "borings.xml");
            BoreHolesXMLData data = new BoreHolesXMLData();
            BoreHole b1 = new BoreHole { BoreholeId = "B-1", Type = "SPT" };
            b1.Location.Northing = "200";
            b1.Location.Easting = "100";
            b1.Location.Elevation = "50";
            b1.Strata.Add(new Stratum { StratumId = "2", Depth = 12, SoilDescription = "Clay" });
            b1.Strata.Add(new Stratum { StratumId = "1", Depth = 5, SoilDescription = "Sand" });
            b1.Description.ZeroHourWaterDepth = "4";
            BoreHole b3 = new BoreHole { BoreholeId = "B-3" };
            b3.Location.Northing = "300";
            b3.Location.Easting = "100";
            data.BoreHoles.Add(b1);
            data.BoreHoles.Add(new BoreHole { BoreholeId = "B-2" });
            data.BoreHoles.Add(b3);
            BoreHolesXMLData.SerializeBoreHolesXMLFile(data, xml);
            Ustation.Ustation.Reset();
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "geotech.cel") + "\"", "model create 24hr-WaterElev", "place line -0.5,0 0.5,0",
                "model create Pile", "place line -0.5,0 0.5,0", "file save",
                "file new \"" + Path.Combine(dir, "site.dgn") + "\"", "level create Core", "level create TextGeotech", "level create Geotech_Strata_em",
                "level create Geotech_Misc_em", "level create Piles", "textstyle create \"PELTELIN (Small)\" 2 2", "mdl load ORDGeotechTools");
        }

        public void Dispose()
        {
            foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
                form.Dispose();
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        private static T Field<T>(object form, string name) => ModalDriver.Field<T>(form, name);

        private static List<ElementData> Elements(string type) => HostRuntime.ActiveModel.Elements.Where(e => e.Type == type).ToList();

        /// <summary>Runs the key-in and returns the placement form it opened.</summary>
        private static Form Open(string keyin)
        {
            Ustation.Ustation.Run("ORDGeotechTools " + keyin);
            return Application.OpenForms.OfType<FormPlaceBoreInPlan>().Single();
        }

        /// <summary>Places the XML file's borings through the placement form (its Place button).</summary>
        private void Place(Form form, bool group = false)
        {
            Field<TextBox>(form, "textBoxXmlFile").Text = xml;
            Field<CheckBox>(form, "checkBoxGroupElements").Checked = group;
            Field<TextBox>(form, "textBoxGroupName").Text = "Borings";
            ModalDriver.Call(form, "buttonPlace_Click", null, EventArgs.Empty);
        }

        /// <summary>The rows the error form lists (borehole: error).</summary>
        private static List<string> ListedErrors()
        {
            FormDataErrors form = Application.OpenForms.OfType<FormDataErrors>().Single();
            return Field<DataGridView>(form, "dataGridViewErrors").DataSource is List<DataErrors> rows ? rows.Select(r => r.Borehole + ": " + r.Error).ToList() : null;
        }

        /// <summary>In a 3D model, each stratum of a located boring becomes a cylinder of the bore diameter from the
        /// stratum above down to its depth, with its Lithography item; each water level a disc with its WaterTable item;
        /// borings without a location or an elevation are listed instead; what was drawn goes into the named group.</summary>
        [Fact]
        public void PlaceBoreInModel_PlacesStrataCylindersAndWaterDiscs()
        {
            Ustation.Ustation.Run("model 3d");
            Form form = Open("PlaceBoreInModel");
            Place(form, true);

            Assert.True(form.IsDisposed);
            double uor = HostRuntime.ActiveModel.UorPerMaster;
            List<ElementData> cones = Elements("Cone");
            Assert.Equal(new[] { "Geotech_Strata_em 1 50 45 2.5", "Geotech_Strata_em 2 45 38 2.5", "Geotech_Misc_em  46 45.5 5" },
                cones.Select(c => c.Level + " " + (c.Values.ContainsKey("Lithography.Stratum") ? c.Values["Lithography.Stratum"] : "") + " " +
                    c.Points[0].Z / uor + " " + c.Points[1].Z / uor + " " + c.Number("TopRadius") / uor));
            Assert.All(cones, c => Assert.Equal(100 * uor, c.Points[0].X));
            Assert.Equal("Sand", cones[0].Values["Lithography.SoilDescription"]);
            Assert.Equal("ZeroHourWater", cones[2].Values["WaterTable.Type"]);
            Assert.Equal(cones.Select(c => c.Id), new NamedGroupCollection(Session.Instance.GetActiveDgnModel()).FindByName("Borings").MemberIds);
            Assert.Equal(new[] { "B-2: Incomplete Location information", "B-3: No elevation provided" }, ListedErrors());
        }

        /// <summary>Plan placement asks for a coordinate system and a 2D model, model placement for a 3D model: each
        /// warns and opens no form otherwise.</summary>
        [Fact]
        public void Placements_InTheWrongModel_WarnAndOpenNoForm()
        {
            using (ModalDriver driver = new ModalDriver())
            {
                Ustation.Ustation.Run("ORDGeotechTools PlaceBoreInPlan", "ORDGeotechTools PlaceBoreInModel",
                    "geocoordinate assign FL83-EF", "model 3d", "ORDGeotechTools PlaceBoreInPlan");
                Assert.Equal(new[] {
                    "Current model has no coordinate system applied, please apply coordinate system and rerun command",
                    "Current model is a 2D model, please change to a 3D model and rerun command",
                    "Current model is a 3D model, please change to a 2D plan model and rerun command" }, driver.Messages);
            }
            Assert.Empty(Application.OpenForms.OfType<FormPlaceBoreInPlan>());
        }

        /// <summary>In a 2D model with a coordinate system the key-in opens the placement form (the surface choice off, the
        /// file having no terrain surface); the borings without a location are listed and nothing is drawn for them,
        /// after the borehole item type is made in the file.</summary>
        [Fact]
        public void PlaceBoreInPlan_OpensTheFormAndListsBoringsWithoutALocation()
        {
            BoreHolesXMLData data = new BoreHolesXMLData();
            data.BoreHoles.Add(new BoreHole { BoreholeId = "B-2" });
            data.BoreHoles.Add(new BoreHole { BoreholeId = "B-4", Station = "12+00" });
            BoreHolesXMLData.SerializeBoreHolesXMLFile(data, xml);
            Ustation.Ustation.Run("geocoordinate assign FL83-EF");
            Form form = Open("PlaceBoreInPlan");
            Assert.False(Field<RadioButton>(form, "radioButtonUseSurface").Enabled);

            Place(form);

            Assert.Equal(new[] { "B-2: Incomplete Location information", "B-4: Incomplete Location information" }, ListedErrors());
            Assert.Empty(HostRuntime.ActiveModel.Elements);
            Assert.NotNull(Bentley.DgnPlatformNET.DgnEC.ItemTypeLibrary.FindByName("PELTELINGeotechData", Session.Instance.GetActiveDgnFile()).GetItemTypeByName("Borehole"));
        }

        /// <summary>A named boundary that a borehole crosses has its bottom edge lowered to the clearance below the
        /// borehole's bottom; one it does not cross stays, as does the model's element count (the search shapes go).</summary>
        [Fact]
        public void AdjustGeotechNameBoundaries_LowersBoundariesCrossedByABoreholeBelowIt()
        {
            Ustation.Ustation.Run("model 3d");
            Place(Open("PlaceBoreInModel"));
            Ustation.Ustation.Run("place shape 0,200,40 200,200,40 200,200,60 0,200,60", "place shape 0,500,40 200,500,40 200,500,60 0,500,60");
            List<ElementData> shapes = Elements("Shape");
            shapes[0].Values["NamedBoundary"] = "NB-1";
            shapes[1].Values["NamedBoundary"] = "NB-2";
            int count = HostRuntime.ActiveModel.Elements.Count;

            using (ModalDriver driver = new ModalDriver().On<FormAdjustNamedBoundaries>(f =>
            {
                Field<TextBox>(f, "textBoxBottomClearance").Text = "5";
                Field<Button>(f, "buttonOK").PerformClick();
            }))
            {
                Ustation.Ustation.Run("ORDGeotechTools AdjustGeotechNameBoundaries");
                Assert.Equal(new[] { "Named boundaries have been adjusted" }, driver.Messages);
            }

            double uor = HostRuntime.ActiveModel.UorPerMaster;
            Assert.Equal(new[] { 33.0, 33, 60, 60, 33 }, shapes[0].Points.Select(p => Math.Round(p.Z / uor, 6)));
            Assert.Equal(new[] { 40.0, 40, 60, 60, 40 }, shapes[1].Points.Select(p => Math.Round(p.Z / uor, 6)));
            Assert.Equal(count, HostRuntime.ActiveModel.Elements.Count);
        }

        /// <summary>Without borehole elements in the model nothing is adjusted.</summary>
        [Fact]
        public void AdjustGeotechNameBoundaries_WithoutBoreholes_SaysSo()
        {
            using (ModalDriver driver = new ModalDriver().On<FormAdjustNamedBoundaries>(f => Field<Button>(f, "buttonOK").PerformClick()))
            {
                Ustation.Ustation.Run("ORDGeotechTools AdjustGeotechNameBoundaries");
                Assert.Equal(new[] { "No borehole elements found in active model" }, driver.Messages);
            }
        }

        /// <summary>From the drawing models checked in the sheet selector (it lists the drawing models only), the text and
        /// cells on the geotech text level and the water cells go; other elements, and unchecked sheets, stay.</summary>
        [Fact]
        public void RemoveLabels_DeletesTheLabelsOfTheCheckedSheets()
        {
            List<string> offered = null;
            Ustation.Ustation.Run("attach library \"" + Path.Combine(dir, "geotech.cel") + "\"");
            foreach (string sheet in new[] { "XS-1", "XS-2" })
                Ustation.Ustation.Run("model create drawing " + sheet, "active level TextGeotech", "place text 0,0 B-1", "active level Piles",
                    "place text 0,5 Keep", "active cell 24hr-WaterElev", "place cell", "point absolute 1,1", "active cell Pile", "point absolute 2,2", "reset");
            using (ModalDriver driver = new ModalDriver().On<FormSheetSelector>(f =>
            {
                CheckedListBox sheets = Field<CheckedListBox>(f, "checkedListBoxSheets");
                offered = sheets.Items.Cast<string>().ToList();
                sheets.SetItemChecked(0, true);
                Field<Button>(f, "buttonOK").PerformClick();
            }))
            {
                Ustation.Ustation.Run("ORDGeotechTools RemoveLabels");
                Assert.Equal(new[] { "1 models proccessed" }, driver.Messages);
            }

            Assert.Equal(new[] { "XS-1", "XS-2" }, offered);
            Func<string, string> left = sheet => string.Join(",", HostRuntime.ActiveDesign.FindModel(sheet).Elements.Select(e => e.Type + ":" + e.Level));
            Assert.Equal("Text:Piles,Cell:Piles", left("XS-1"));
            Assert.Equal("Text:TextGeotech,Text:Piles,Cell:Piles,Cell:Piles", left("XS-2"));
        }

        /// <summary>The section labeler offers the drawing models; a checked sheet is made active and labels only the
        /// borehole cones seen in it through a reference attachment: cones placed in the sheet itself get no labels.</summary>
        [Fact]
        public void SectionLabeler_LabelsNoConePlacedInTheSheetItself()
        {
            Ustation.Ustation.Run("model create drawing XS-1", "model 3d");
            Place(Open("PlaceBoreInModel"));
            List<string> offered = null;
            using (ModalDriver driver = new ModalDriver().On<FormSheetSelector>(f =>
            {
                CheckedListBox sheets = Field<CheckedListBox>(f, "checkedListBoxSheets");
                offered = sheets.Items.Cast<string>().ToList();
                Field<CheckBox>(f, "checkBoxSelectAll").Checked = true;
                Field<Button>(f, "buttonOK").PerformClick();
            }))
            {
                Ustation.Ustation.Run("ORDGeotechTools SectionLabeler");
                Assert.Empty(driver.Messages);
            }

            Assert.Equal(new[] { "XS-1" }, offered);
            Assert.Equal("XS-1", HostRuntime.ActiveModel.Name);
            Assert.Equal(new[] { "Cone", "Cone", "Cone" }, HostRuntime.ActiveModel.Elements.Select(e => e.Type));
        }

        /// <summary>The AttachItemType key-in draws three lines and gives the first two the GeotechData item (the second
        /// with its Name set); the library is written to the file.</summary>
        [Fact]
        public void AttachItemType_GivesTwoOfThreeNewLinesTheItem()
        {
            string output = Ustation.Ustation.Run("ORDGeotechTools AttachItemType");

            Assert.DoesNotContain("Key-in failed", output);
            List<ElementData> lines = Elements("Line");
            Assert.Equal(3, lines.Count);
            Assert.Equal(new[] { "name", "Name property 2", null }, lines.Select(l => l.Values.TryGetValue("ItemType.Name", out string v) ? v : null));
            Assert.NotNull(Bentley.DgnPlatformNET.DgnEC.ItemTypeLibrary.FindByName("GeotechData", Session.Instance.GetActiveDgnFile()));
        }

        /// <summary>The Test3 key-in only looks up an item type library: it changes nothing.</summary>
        [Fact]
        public void Test3_ChangesNothing()
        {
            string output = Ustation.Ustation.Run("ORDGeotechTools Test3");

            Assert.DoesNotContain("Key-in failed", output);
            Assert.Empty(HostRuntime.ActiveModel.Elements);
        }

        /// <summary>A station's text gives its leading number (plus signs dropped): letters before it are skipped, and it
        /// ends at a second decimal point or a letter after a digit.</summary>
        [Fact]
        public void StripStationAlphaChars_KeepsTheLeadingNumber()
        {
            Func<string, string> strip = station => (string)typeof(FormPlaceBoreInPlan).Assembly.GetType("ORDGeotechnicalTools.Helper")
                .GetMethod("StripStationAlphaChars").Invoke(null, new object[] { station });

            Assert.Equal("1234.5", strip(" A 12+34.5B7"));
            Assert.Equal("12.3", strip("12.3.4"));
            Assert.Equal("", strip("PC"));
        }
    }
}
