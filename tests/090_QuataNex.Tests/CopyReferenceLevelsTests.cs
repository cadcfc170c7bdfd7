/*
 * Runs the QuataNex Dialog key-in in the ustation host to copy elements from chosen levels of an
 * attached reference into the active model. The constructor writes ref.dgn with three levels,
 * lines on two of them, then starts a new active file, sets _DGNDIR and _USTN_CONFIGURATION to the
 * test folder and loads the add-in. Open attaches ref.dgn under a logical name, keys in the dialog
 * and keeps its form. Tests call the form's handlers through ModalDriver.Call and read its
 * controls through Field, while a ModalDriver answers message boxes and file dialogs and records
 * their text.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Bentley.GeometryNET;
using Bentley.Host;
using Ustation;
using Xunit;
using ComApp = Bentley.MstnPlatformNET.InteropServices.Utilities;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace QuataNex.Tests
{
    /// <summary>
    /// The QuataNex Dialog key-in typed into ustation.exe's dispatch, over an active file whose default model has ref.dgn
    /// attached (logical name "ref1"; levels Walls with two lines, Doors with one, Spare with none); _DGNDIR is the test's folder.
    /// </summary>
    public class CopyReferenceLevelsTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "quatanex-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Null when the key-in shows no dialog, because Open uses SingleOrDefault.
        /// </summary>
        private CopyLevelReferenceForm form;

        public CopyReferenceLevelsTests()
        {
            Directory.CreateDirectory(dir);
            DesignData reference = DesignData.CreateNew(Path.Combine(dir, "ref.dgn"));
            reference.AddLevel("Walls");
            reference.AddLevel("Doors");
            // Spare gets no elements, so it should be left out of the level lists.
            reference.AddLevel("Spare");
            Line(reference.Models[0], "Walls", 0);
            Line(reference.Models[0], "Walls", 1);
            Line(reference.Models[0], "Doors", 2);
            // The reference is saved before the host starts, so the attach in Open can read it.
            DesignFileFormat.Save(reference, reference.Path);

            Ustation.Ustation.Reset();
            // Both folder variables end with a slash. LevelList.mll is expected to appear directly
            // in the test folder.
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "active.dgn") + "\"", "define _DGNDIR " + dir + "/",
                "define _USTN_CONFIGURATION " + dir + "/", "mdl load \"" + typeof(CopyLevelReferenceForm).Assembly.Location + "\"");
        }

        public void Dispose()
        {
            // ToList copies the collection first, because disposing a form removes it from
            // OpenForms during the loop.
            foreach (Form open in Application.OpenForms.Cast<Form>().ToList())
                open.Dispose();
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        /// <summary>
        /// Each line runs from x 0 to 10000 at height y, and the distinct y values let the copy
        /// test tell the copied elements apart.
        /// </summary>
        private static void Line(ModelData model, string level, double y)
        {
            ElementData line = new ElementData { Type = "Line", Level = level };
            line.Points.Add(new DPoint3d(0, y, 0));
            line.Points.Add(new DPoint3d(10000, y, 0));
            model.Add(line);
        }

        /// <summary>Keys in QuataNex Dialog with ref.dgn attached under the logical name; the window it shows.</summary>
        private CopyLevelReferenceForm Open(ModalDriver driver, string logicalName = "ref1")
        {
            // One zero point is passed for both origin arguments by ref.
            Bentley.Interop.MicroStationDGN.Point3d origin = new Bentley.Interop.MicroStationDGN.Point3d();
            // The attachment is made before the key-in, because the dialog reads the attachments
            // when it opens. An empty logical name is one test's case.
            ComApp.ComApp.ActiveModelReference.Attachments.Add(Path.Combine(dir, "ref.dgn"), null, logicalName, "", ref origin, ref origin, true, true);
            string output = Ustation.Ustation.Run("QuataNex Dialog");
            Assert.DoesNotContain("Key-in failed", output);
            // SingleOrDefault throws if more than one dialog is open.
            form = Application.OpenForms.OfType<CopyLevelReferenceForm>().SingleOrDefault();
            return form;
        }

        private T Field<T>(string name) => ModalDriver.Field<T>(form, name);

        private List<string> Items(string listBox) => Field<ListBox>(listBox).Items.Cast<string>().ToList();

        private void Pick(string listBox, string item)
        {
            ListBox list = Field<ListBox>(listBox);
            // Clears the selection first so exactly one item is selected. An item not in the list
            // gives index -1, and selecting it throws.
            list.ClearSelected();
            list.SetSelected(list.Items.IndexOf(item), true);
        }

        [Fact]
        public void Dialog_ListsTheReferencesLevelsInUseAndMakesTheLevelList()
        {
            using (ModalDriver driver = new ModalDriver())
            {
                Open(driver);
                // A normal open shows no message box.
                Assert.Empty(driver.Messages);
            }
            Assert.True(File.Exists(Path.Combine(dir, "LevelList.mll")));
            // Each entry is the logical name, a space, and the level name in doubled quotes. The
            // entries are sorted, and Spare is absent because no element uses it.
            Assert.Equal(new[] { "ref1 \"\"Doors\"\"", "ref1 \"\"Walls\"\"" }, Items("listBoxAvailableLevels"));
            // The reference's full path, two backslashes, then the logical name.
            Assert.Equal(new[] { Path.Combine(dir, "ref.dgn") + "\\\\ref1" }, Items("listBoxLogicalNames"));
            Assert.Equal(Path.Combine(dir, "active.dgn"), Field<TextBox>("txtBoxFileName").Text);
        }

        [Fact]
        public void Copy_CopiesTheChosenLevelsElementsIntoTheActiveModel()
        {
            // Answers Yes to the confirmation and OK to every other box, such as the copy count.
            using (ModalDriver driver = new ModalDriver().OnMessageBox(text => text.StartsWith("Are you sure") ? DialogResult.Yes : DialogResult.OK))
            {
                Open(driver);
                Pick("listBoxAvailableLevels", "ref1 \"\"Walls\"\"");
                // Handlers are called directly with a null sender, as a button click would call
                // them.
                ModalDriver.Call(form, "buttonAddToProcess_Click", null, EventArgs.Empty);
                Assert.Equal(new[] { "ref1 \"\"Walls\"\"" }, Items("listBoxLevelsToProcess"));
                // Adding a level moves it out of the available list.
                Assert.Equal(new[] { "ref1 \"\"Doors\"\"" }, Items("listBoxAvailableLevels"));

                ModalDriver.Call(form, "buttonCopy_Click", null, EventArgs.Empty);

                // The confirmation comes first, then the count: the two Walls lines.
                Assert.Equal(new[] { "Are you sure you want to copy your selection(s)?", "2 elements have been copied. " }, driver.Messages);
            }
            ModelData active = HostRuntime.ActiveModel;
            Assert.Equal(new[] { "Walls", "Walls" }, active.Elements.Select(e => e.Level));
            // Elements are copied in the reference's order, at y 0 and then y 1.
            Assert.Equal(new[] { 0.0, 1.0 }, active.Elements.Select(e => e.Points[0].Y));
            // The reference's level is turned off (global display); the lists are filled again.
            Assert.False(LevelDefinition.Of(AttachmentData.Of(active).Single().Design.FindLevel("Walls")).Displayed);
            // After the copy the process list is emptied and the available list is filled again
            // with both levels.
            Assert.Empty(Items("listBoxLevelsToProcess"));
            Assert.Equal(new[] { "ref1 \"\"Doors\"\"", "ref1 \"\"Walls\"\"" }, Items("listBoxAvailableLevels"));
        }

        [Fact]
        public void Copy_WithGlobalDisplayUnchecked_LeavesTheReferenceLevelShownThoughAListSelectionChanged()
        {
            using (ModalDriver driver = new ModalDriver().OnMessageBox(text => text.StartsWith("Are you sure") ? DialogResult.Yes : DialogResult.OK))
            {
                Open(driver);
                Pick("listBoxAvailableLevels", "ref1 \"\"Walls\"\"");
                ModalDriver.Call(form, "buttonAddToProcess_Click", null, EventArgs.Empty);
                // Unchecking the box and then changing the list selection must not check it again.
                Field<CheckBox>("checkBoxTurnOffGlobalDisplay").Checked = false;
                Pick("listBoxAvailableLevels", "ref1 \"\"Doors\"\"");
                Assert.False(Field<CheckBox>("checkBoxTurnOffGlobalDisplay").Checked);

                ModalDriver.Call(form, "buttonCopy_Click", null, EventArgs.Empty);
            }
            ModelData active = HostRuntime.ActiveModel;
            Assert.Equal(2, active.Elements.Count);
            // With the box unchecked, the reference's Walls level stays displayed.
            Assert.True(LevelDefinition.Of(AttachmentData.Of(active).Single().Design.FindLevel("Walls")).Displayed);
        }

        [Fact]
        public void Copy_Declined_CopiesNothing()
        {
            // Every message box answers No, so the confirmation is declined.
            using (ModalDriver driver = new ModalDriver().OnMessageBox(text => DialogResult.No))
            {
                Open(driver);
                Pick("listBoxAvailableLevels", "ref1 \"\"Doors\"\"");
                ModalDriver.Call(form, "buttonAddToProcess_Click", null, EventArgs.Empty);
                ModalDriver.Call(form, "buttonCopy_Click", null, EventArgs.Empty);
                // Only the confirmation appears; with no copy there is no count message.
                Assert.Single(driver.Messages);
            }
            Assert.Empty(HostRuntime.ActiveModel.Elements);
        }

        [Fact]
        public void SaveSettingsThenImportLevels_RestoresTheProcessListAndLocksTheAvailableList()
        {
            string mll = Path.Combine(dir, "mine.mll");
            // The file dialog always returns this path, for both the save and the import.
            using (ModalDriver driver = new ModalDriver().OnFileDialog(d => mll))
            {
                Open(driver);
                Pick("listBoxAvailableLevels", "ref1 \"\"Walls\"\"");
                ModalDriver.Call(form, "buttonAddToProcess_Click", null, EventArgs.Empty);
                ModalDriver.Call(form, "buttonSaveSettings_Click", null, EventArgs.Empty);
                Assert.Equal(new[] { "Level File Saved" }, driver.Messages);
                // The saved file holds one process-list entry per line.
                Assert.Equal(new[] { "ref1 \"\"Walls\"\"" }, File.ReadAllLines(mll));

                Pick("listBoxLevelsToProcess", "ref1 \"\"Walls\"\"");
                ModalDriver.Call(form, "buttonRemoveFromProcess_Click", null, EventArgs.Empty);
                Assert.Empty(Items("listBoxLevelsToProcess"));

                // Import reads mine.mll back into the emptied process list.
                ModalDriver.Call(form, "buttonImportLevels_Click", null, EventArgs.Empty);
            }
            Assert.Equal(new[] { "ref1 \"\"Walls\"\"" }, Items("listBoxLevelsToProcess"));
            // After an import the available list and Save are disabled, and Copy is enabled.
            Assert.False(Field<ListBox>("listBoxAvailableLevels").Enabled);
            Assert.False(Field<Button>("buttonSaveSettings").Enabled);
            Assert.True(Field<Button>("buttonCopy").Enabled);
        }

        [Fact]
        public void Search_SelectsTheMatchingAvailableLevels()
        {
            using (ModalDriver driver = new ModalDriver())
                Open(driver);
            TextBox search = Field<TextBox>("textBoxAvailLevelsSearch");

            // "WALL" matches "Walls", so the search ignores case and matches part of the name.
            search.Text = "WALL";
            Assert.Equal(new[] { "ref1 \"\"Walls\"\"" }, Field<ListBox>("listBoxAvailableLevels").SelectedItems.Cast<string>());
            Assert.Equal("1 item(s) found.", Field<Label>("labelItemsFound").Text);

            // Clearing the search also clears the selection.
            search.Text = "";
            Assert.Empty(Field<ListBox>("listBoxAvailableLevels").SelectedItems);
        }

        [Fact]
        public void Dialog_WithoutALogicalName_SaysSoAndCloses()
        {
            using (ModalDriver driver = new ModalDriver())
            {
                // An empty logical name should make the dialog refuse to stay open.
                Open(driver, "");
                Assert.Equal("The Logical Name of the Reference File is not set. Please add the Logical Name for the attached Reference File.", driver.Messages.First());
            }
            Assert.Empty(Application.OpenForms.OfType<CopyLevelReferenceForm>().Where(f => f.Visible));
        }

        [Fact]
        public void Close_ClosesTheWindowOnceShown()
        {
            // The driver is disposed once Open returns, before the close is tried.
            using (ModalDriver driver = new ModalDriver())
                Open(driver);
            // The window manager activates the shown window (Close closes the active form) before the user clicks.
            for (int i = 0; i < 100 && Form.ActiveForm != form; i++) { Application.DoEvents(); System.Threading.Thread.Sleep(20); }
            ModalDriver.Call(form, "buttonClose_Click", null, EventArgs.Empty);
            Assert.True(form.IsDisposed);
        }

        [Fact]
        public void About_ShowsTheAboutBox()
        {
            using (ModalDriver driver = new ModalDriver().On<AboutBox>(about => about.Close()))
            {
                Open(driver);
                // Both sender and event args are null; the handler must not need them.
                ModalDriver.Call(form, "AboutLinkLabel_LinkClicked", null, null);
                // The driver records the About box it closed, so one shown box means one entry.
                Assert.Single(driver.Forms.OfType<AboutBox>());
            }
        }
    }
}
