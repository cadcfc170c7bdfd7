using System;
using System.IO;
using System.Linq;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.Host;
using Bentley.MstnPlatformNET;
using Xunit;

namespace Signals.Tests
{
    /// <summary>
    /// 216's add-in (Signals) loaded into ustation.exe on a design file, a cell library and standards files made for each
    /// test: the item types it makes at load, and its placement tools on the design file.
    /// </summary>
    public class SignalsAddInTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "signals-" + Guid.NewGuid().ToString("N"));
        private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Signals.dll");

        public SignalsAddInTests()
        {
            Directory.CreateDirectory(dir);
            File.WriteAllText(Path.Combine(dir, "AECMERGE.XML"), "<PayItemReference><PayItem><PayItemID><ID>0653 1 11</ID></PayItemID><PayItemDescription>SIGNAL HEAD</PayItemDescription><UnitOfMeasure units=\"AS\" /></PayItem></PayItemReference>");
            File.WriteAllText(Path.Combine(dir, "SignalCellMapping.xml"), "<SignalCellMapping><SignalCellType Name=\"Traffic Signals\"><SignalCell Name=\"SignalHead\" Description=\"3 section head\" /></SignalCellType></SignalCellMapping>");
            Ustation.Ustation.Reset();
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "Signalization.cel") + "\"", "model create SignalHead", "place line -1,0 1,0", "file save",
                "file new \"" + Path.Combine(dir, "site.dgn") + "\"",
                "define PELTELIN_STANDARDSDATA \"" + dir + "\"", "define PELTELIN_ASSETMANAGER \"" + dir + "\"");
        }

        public void Dispose()
        {
            Environment.CurrentDirectory = Path.GetTempPath();
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        /// <summary>Sets one of the add-in's user settings (the place panel's choices the placement tools read).</summary>
        private static void Set(string name, object value)
        {
            Type settings = typeof(Program).Assembly.GetType("Signals.Properties.Settings");
            settings.GetProperty(name).SetValue(settings.GetProperty("Default").GetValue(null), value);
        }

        private void LoadWithSignalChosen()
        {
            Ustation.Ustation.Run("mdl load \"" + AddIn + "\"");
            // The libraries are named by file name alone: the host finds them in the working folder.
            Environment.CurrentDirectory = dir;
            Set("PayItemType", (int)PayItemType.TrafficSignals);
            Set("CellName", "SignalHead");
            Set("PayItemId", "0653 1 11");
            Set("PayItemDescription", "SIGNAL HEAD");
            Set("Category", "Signals");
            Set("Subcategory", "Heads");
            Set("QuantityFactor", 2);
            Set("ExtraLength", 0.0);
            Set("RotationAngle", 90.0);
            Set("LevelName", "Default");
            PlaceSignalForm.AdditionalSignalPayItems.Clear();
        }

        /// <summary>Loading the add-in makes its item type library in the active file: the signal type with its pay-item
        /// array of the "Struct" type and the label type, and reads the AEC merge database the asset-manager folder holds.</summary>
        [Fact]
        public void MdlLoad_CreatesTheSignalAndLabelItemTypes()
        {
            string output = Ustation.Ustation.Run("mdl load \"" + AddIn + "\"");

            Assert.DoesNotContain("failed", output);
            ItemTypeLibrary library = ItemTypeLibrary.FindByName("Signals", Session.Instance.GetActiveDgnFile());
            Assert.NotNull(library);
            ItemType signal = library.GetItemTypeByName("Signal");
            CustomProperty payItems = signal.GetPropertyByName("PayItems");
            Assert.True(payItems.IsArray);
            Assert.Equal("Struct", payItems.CustomType.Name);
            Assert.NotNull(library.GetItemTypeByName("Label").GetPropertyByName("BorderStyle"));
            Assert.Equal("AS", Program.aecdb.payItems.Single(p => p.payItemID.ID == "0653 1 11").unitOfMeasure.units);
        }

        /// <summary>The place panel's Place starts the signal tool: each data point places the chosen cell from the
        /// signal library, turned by the chosen angle, each with the signal item type holding the chosen pay item (its unit
        /// from the AEC merge database) and the extra pay items after it.</summary>
        [Fact]
        public void PlaceSignal_PlacesTheCellWithItsPayItems()
        {
            LoadWithSignalChosen();
            PlaceSignalForm.AdditionalSignalPayItems.Add(new SignalPayItem { PayItemNumber = "0653 1 12", PayItemDescription = "BACKPLATE", QuantityFactor = 1, ExtraLength = 0.5 });

            Program.Microstation.CommandState.StartPrimitive(new Draw.PlaceSignal(), false);
            string output = Ustation.Ustation.Run("point absolute 10,20", "point absolute 30,20");

            Assert.DoesNotContain("failed", output);
            ElementData[] cells = HostRuntime.ActiveModel.Elements.Where(e => e.Type == "Cell").ToArray();
            double uor = HostRuntime.ActiveModel.UorPerMaster;
            Assert.Equal(new[] { "10,20,90", "30,20,90" }, cells.Select(c => Math.Round(c.Points[0].X / uor, 3) + "," + Math.Round(c.Points[0].Y / uor, 3) + "," + Math.Round(c.Number("angle"), 3)));
            ElementData cell = cells[1];
            Assert.Equal("SignalHead", cell.Values["name"]);
            Assert.Equal("AS", cell.Values["Signal.UnitOfMeasure"]);
            Assert.Equal("2", cell.Values["Signal.PayItems"]);
            Assert.Equal("0653 1 11", cell.Values["Signal.PayItems[0].PayItemNumber"]);
            Assert.Equal("2", cell.Values["Signal.PayItems[0].QuantityFactor"]);
            Assert.Equal("0653 1 12", cell.Values["Signal.PayItems[1].PayItemNumber"]);
        }

        /// <summary>Mast arms: the tool makes the file's definition of the library's parametric mast-arm cell and places
        /// it at the data point, turned by the chosen angle, its arm lengths and radii the chosen feet in metres, with the
        /// signal item type.</summary>
        [Fact]
        public void PlaceMastArmAssembly_PlacesTheParametricCellWithTheChosenDimensions()
        {
            string library = Path.Combine(dir, "Mastarms.cel");
            Ustation.Ustation.Run("file new \"" + library + "\"", "model create MastArm", "place line 0,0 0,10", "file save",
                "file open \"" + Path.Combine(dir, "site.dgn") + "\"");
            DesignData cells = DesignFileFormat.Load(library);
            cells.Properties["ParametricCell:MastArm"] = "rotation=0;ArmLengthX=30;ArmLengthY=30;ColWidth=1;ArmRadiusX=0.1;ArmRadiusY=0.1;PipeRadius=0.2";
            DesignFileFormat.Save(cells, library);
            LoadWithSignalChosen();
            Set("PayItemType", (int)PayItemType.MastArms);
            Set("CellName", "MastArm");
            Set("ArmLengthX", "20");
            Set("ArmLengthY", "10");
            Set("RotationAngle", 30.0);

            Draw.PlaceMastArmAssembly.InstallNewInstance();
            Ustation.Ustation.Run("point absolute 40,50");

            ElementData arm = Assert.Single(HostRuntime.ActiveModel.Elements, e => e.Type == "ParametricCell");
            double uor = HostRuntime.ActiveModel.UorPerMaster;
            Assert.Equal(40, arm.Points[0].X / uor, 3);
            Assert.Equal(50, arm.Points[0].Y / uor, 3);
            Assert.Equal(30, arm.Number("angle"), 3);
            Assert.Equal(6.096, arm.Number("param:ArmLengthX"), 6);
            Assert.Equal(3.048, arm.Number("param:ArmLengthY"), 6);
            Assert.Equal("0653 1 11", arm.Values["Signal.PayItems[0].PayItemNumber"]);
        }

        /// <summary>The EditSignal key-in starts the signal pick: a data point on an element that holds no signal item
        /// picks nothing (the edit window opens only for a signal).</summary>
        [Fact]
        public void EditSignal_PicksOnlySignals()
        {
            Ustation.Ustation.Run("mdl load \"" + AddIn + "\"", "place line 0,0 10,0");

            string output = Ustation.Ustation.Run("Signals EditSignal", "point absolute 5,0");

            Assert.Contains("Tool installed: EditSignal", output);
            Assert.Null(Draw.EditSignal.SelectedElement);
        }

        /// <summary>Save Pattern: the place panel's choices (as a temporary signal) are saved under the name in the
        /// standards folder's SignalDatabase.xml, with their pay items, and found again by that name; a name that is part
        /// of a saved one is a new pattern.</summary>
        [Fact]
        public void SignalPatternDatabase_SavesThePanelChoicesUnderTheName()
        {
            string file = Path.Combine(dir, "SignalDatabase.xml");
            File.WriteAllText(file, "<SignalPatternDatabase />");
            Ustation.Ustation.Run("mdl load \"" + AddIn + "\"");
            Set("SignalDatabaseLocation", "");
            SignalItemType signal = SignalItemType.CreateTemporary(new SignalTemporaryProperties
            {
                PayItemType = PayItemType.TrafficSignals, Category = "Signals", SubCategory = "Heads", CellName = "SignalHead", RotationAngle = 45,
                PayItemNumber = "0653 1 11", PayItemDescription = "SIGNAL HEAD", QuantityFactor = 2,
                PayItems = { new SignalPayItem { PayItemNumber = "0653 1 11", QuantityFactor = 2 }, new SignalPayItem { PayItemNumber = "0653 1 12", QuantityFactor = 1 } },
            });

            Assert.Equal(System.Windows.Forms.DialogResult.OK, SignalPatternDatabase.Instance.SaveSignalPattern("Corner", signal));

            string saved = File.ReadAllText(file);
            Assert.Contains("<Name>Corner</Name>", saved);
            Assert.Contains("<CellName>SignalHead</CellName>", saved);
            SignalPattern pattern = SignalPatternDatabase.Instance.GetPattern("Corner");
            Assert.Equal(new[] { "0653 1 11", "0653 1 12" }, pattern.PayItems.Select(p => p.PayItemNumber));
            Assert.Equal(45, pattern.RotationAngle);
            using (Ustation.ModalDriver driver = new Ustation.ModalDriver().OnMessageBox(m => System.Windows.Forms.DialogResult.Yes))
            {
                SignalPatternDatabase.Instance.SaveSignalPattern("Corn", signal);
                Assert.Empty(driver.Messages);
            }
            Assert.Equal(new[] { "Corner", "Corn" }, SignalPatternDatabase.Instance.SignalPatterns.Select(p => p.Name));
        }

        /// <summary>A linear pay item (conduit): the tool takes data points and, at reset, places the line string through
        /// them with the signal item type holding the chosen pay item.</summary>
        [Fact]
        public void PlaceLinearElement_PlacesTheLineStringAtReset()
        {
            LoadWithSignalChosen();
            Set("PayItemType", (int)PayItemType.Conduit);

            Draw.PlaceLinearElement.InstallNewInstance();
            Ustation.Ustation.Run("point absolute 0,0", "point absolute 30,0");
            Assert.DoesNotContain(HostRuntime.ActiveModel.Elements, e => e.Type == "LineString");
            Ustation.Ustation.Run("point absolute 30,40", "reset");

            ElementData conduit = Assert.Single(HostRuntime.ActiveModel.Elements, e => e.Type == "LineString");
            double uor = HostRuntime.ActiveModel.UorPerMaster;
            Assert.Equal(new[] { "0,0", "30,0", "30,40" }, conduit.Points.Select(p => Math.Round(p.X / uor, 3) + "," + Math.Round(p.Y / uor, 3)));
            Assert.Equal("0653 1 11", conduit.Values["Signal.PayItems[0].PayItemNumber"]);
        }

        /// <summary>Select Item (a linear pay item): the picked line takes the signal item type with the chosen pay item.</summary>
        [Fact]
        public void AttachItemTypeElement_GivesThePickedLineThePayItem()
        {
            LoadWithSignalChosen();
            Set("PayItemType", (int)PayItemType.Cable);
            Ustation.Ustation.Run("place line 0,0 10,0");

            Draw.AttachItemTypeElement.InstallNewInstance();
            Ustation.Ustation.Run("point absolute 5,0");

            ElementData line = Assert.Single(HostRuntime.ActiveModel.Elements, e => e.Type == "Line");
            Assert.Equal("0653 1 11", line.Values["Signal.PayItems[0].PayItemNumber"]);
            Assert.Equal("Signals", line.Values["Signal.Category"]);
        }

        /// <summary>Place Label: a data point picks a signal, the next places its label there: a cell of an oval border and
        /// the pay-item numbers as text (in the label style; a quantity factor above one adds its REQ. count), with the
        /// label item type naming the signal.</summary>
        [Fact]
        public void PlaceLabel_LabelsThePickedSignalWithItsPayItems()
        {
            LoadWithSignalChosen();
            Ustation.Ustation.Run("textstyle create Label 0.5 0.5");
            Set("LabelTextStyleName", "Label");
            Set("LabelBorderStyle", (uint)BorderStyle.Oval);
            Set("LabelSpacing", 1.5);
            Set("LabelLayer", "Default");
            Program.Microstation.CommandState.StartPrimitive(new Draw.PlaceSignal(), false);
            Ustation.Ustation.Run("point absolute 10,20");
            ElementData signal = Assert.Single(HostRuntime.ActiveModel.Elements, e => e.Type == "Cell");

            Draw.PlaceLabel.InstallNewInstance();
            Ustation.Ustation.Run("point absolute 10,20", "point absolute 40,60");

            ElementData label = Assert.Single(HostRuntime.ActiveModel.Elements, e => e.Type == "Cell" && e.Values["name"] == "SignalLabel");
            Assert.Equal(signal.Id.ToString(), label.Values["Label.Id"]);
            var members = CellChildren.Of(label);
            Assert.Contains(members, m => m.Type == "ComplexShape");
            Assert.Contains(members, m => TextData.Lines(m).Contains("0653 1 11  2 REQ."));
        }

        /// <summary>Place Label on a signal that already has one, in a file whose element ids pass the 32-bit range: the
        /// old label (found by the signal id it keeps) is deleted once the question is answered OK, and the new one placed.</summary>
        [Fact]
        public void PlaceLabel_ReplacesTheLabelOfASignalWithA64BitId()
        {
            LoadWithSignalChosen();
            Ustation.Ustation.Run("textstyle create Label 0.5 0.5");
            Set("LabelTextStyleName", "Label");
            Set("LabelLayer", "Default");
            HostRuntime.ActiveModel.Design.NextElementId = 3000000000;
            Program.Microstation.CommandState.StartPrimitive(new Draw.PlaceSignal(), false);
            Ustation.Ustation.Run("point absolute 10,20");
            Draw.PlaceLabel.InstallNewInstance();
            Ustation.Ustation.Run("point absolute 10,20", "point absolute 40,60");

            using (new Ustation.ModalDriver())
            {
                Draw.PlaceLabel.InstallNewInstance();
                Ustation.Ustation.Run("point absolute 10,20", "point absolute 40,80");
            }

            ElementData label = Assert.Single(HostRuntime.ActiveModel.Elements, e => e.Type == "Cell" && e.Values["name"] == "SignalLabel");
            Assert.Equal(80, label.Points[0].Y / HostRuntime.ActiveModel.UorPerMaster, 3);
        }
    }
}
