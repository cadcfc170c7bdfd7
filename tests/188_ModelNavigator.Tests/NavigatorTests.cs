/*
 * Tests the ModelNavigator dialog opened by its key-in. The constructor builds a file with Default
 * plus Sheet1 (a sheet), Draw1 (a drawing) and Design2, makes Default active, loads the add-in,
 * and takes the single FormNavigator it opened. The helpers reach the form's private controls by
 * field name through ModalDriver.Field. The tests click buttons and tick boxes, then check the
 * combo's items and the host's active model. Dispose closes the form before resetting the host.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Bentley.Host;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ModelNavigator.Tests
{
    /// <summary>The ModelNavigator Dialog key-in typed into ustation.exe's dispatch, on a file of three models made for each test.</summary>
    public class NavigatorTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "modelnav-" + Guid.NewGuid().ToString("N"));
        private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ModelNavigator.dll");
        /// <summary>
        /// Set once in the constructor and shared by every helper and test.
        /// </summary>
        private readonly Form form;

        public NavigatorTests()
        {
            Directory.CreateDirectory(dir);
            Ustation.Ustation.Reset();
            // Each "model type" key-in comes right after the model it types; Default and Design2
            // are left as design models, and Default is made active again before loading.
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "models.dgn") + "\"",
                "model create Sheet1", "model type Sheet", "model create Draw1", "model type Drawing", "model create Design2",
                "model active Default", "mdl load \"" + AddIn + "\"");
            string output = Ustation.Ustation.Run("ModelNavigator Dialog");
            Assert.DoesNotContain("Key-in failed", output);
            // Single fails the setup if the key-in opened no navigator or more than one.
            form = Application.OpenForms.OfType<FormNavigator>().Single();
        }

        public void Dispose()
        {
            form.Close();
            form.Dispose();
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        /// <summary>
        /// Each helper looks the control up again by field name on every use.
        /// </summary>
        private ComboBox Combo => ModalDriver.Field<ComboBox>(form, "comboBoxModelNames");
        private string[] Listed => Combo.Items.Cast<string>().ToArray();
        private CheckBox Box(string name) => ModalDriver.Field<CheckBox>(form, name);
        private void Click(string button) => ModalDriver.Field<Button>(form, button).PerformClick();

        [Fact]
        public void Dialog_ListsTheModelsOfTheTickedTypes()
        {
            // Models are listed in creation order, and the combo selects the active model,
            // Default.
            Assert.Equal(new[] { "Default", "Sheet1", "Draw1", "Design2" }, Listed);
            Assert.Equal("Default", Combo.SelectedItem);

            Box("checkBoxDesign").Checked = false;
            // Clearing the design box removes Default and Design2 and keeps the sheet and drawing
            // models.
            Assert.Equal(new[] { "Sheet1", "Draw1" }, Listed);
        }

        [Fact]
        public void Buttons_ActivateTheNextPreviousFirstAndLastModel()
        {
            // From Default, Next activates Sheet1; Last then reaches Design2, where Next is
            // disabled; Previous steps back to Draw1 and First returns to Default, where Previous
            // is disabled.
            Click("buttonNext");
            Assert.Equal("Sheet1", HostRuntime.ActiveModel.Name);
            Click("buttonLastModel");
            Assert.Equal("Design2", HostRuntime.ActiveModel.Name);
            Assert.False(ModalDriver.Field<Button>(form, "buttonNext").Enabled);
            Click("buttonPrevious");
            Assert.Equal("Draw1", HostRuntime.ActiveModel.Name);
            Click("buttonFirstModel");
            Assert.Equal("Default", HostRuntime.ActiveModel.Name);
            Assert.False(ModalDriver.Field<Button>(form, "buttonPrevious").Enabled);
        }

        [Fact]
        public void FirstAndPrevious_OnAnEmptyList_DoNothing()
        {
            // The new file has only the design model Default, so clearing the design box leaves
            // the list empty while the form stays open.
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "other.dgn") + "\"");
            Box("checkBoxDesign").Checked = false;
            Assert.Empty(Listed);

            Click("buttonPrevious");
            Click("buttonFirstModel");
            // With nothing listed, both buttons leave no selection (-1) and the active model
            // unchanged.
            Assert.Equal(-1, Combo.SelectedIndex);
            Assert.Equal("Default", HostRuntime.ActiveModel.Name);
        }

        [Fact]
        public void ClearingTheDesignBox_ActivatesTheFirstListedModel()
        {
            Box("checkBoxDesign").Checked = false;
            // Once Default is dropped, Sheet1 is the first listed model and becomes active.
            Assert.Equal("Sheet1", HostRuntime.ActiveModel.Name);
        }

        [Fact]
        public void ClearingTheLastTickedBox_IsRefusedWithAMessage()
        {
            Box("checkBoxDesign").Checked = false;
            Box("checkBoxDrawing").Checked = false;
            // Only the sheet box is still ticked, so clearing it must be refused; ModalDriver
            // records the message box shown inside this block.
            using (ModalDriver driver = new ModalDriver())
            {
                Box("checkBoxSheet").Checked = false;
                Assert.Equal(new[] { "At least one model type must be selected" }, driver.Messages);
            }
            // After the refusal the box is ticked again.
            Assert.True(Box("checkBoxSheet").Checked);
        }

        [Fact]
        public void HostEvents_ModelActivatedSelectsIt_ModelRestoredTicksItsType_FileOpenedRefills()
        {
            Ustation.Ustation.Run("model active Draw1");
            Assert.Equal("Draw1", Combo.SelectedItem);

            Box("checkBoxSheet").Checked = false;
            // The sheet type is unticked, yet restoring Sheet1 by undo ticks it again so the model
            // can be listed.
            Ustation.Ustation.Run("model delete Sheet1", "undo");
            Assert.True(Box("checkBoxSheet").Checked);
            Assert.Contains("Sheet1", Listed);

            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "other.dgn") + "\"");
            // A new file refills the list with only its own Default model.
            Assert.Equal(new[] { "Default" }, Listed);
        }
    }
}
