/*
 * The tests drive the survey reference attach dialog through its own handlers and fields, using
 * ModalDriver, against a fresh temporary workset root. The constructor writes a survey design file
 * under that root and defines _USTN_WORKSETROOT, so the browse handler has a folder to start in.
 * Dispose resets the host and deletes the folder.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace SurveyReferenceAttach.Tests
{
    /// <summary>The survey reference dialog (nothing in the tree opens it: its add-in is not here), driven through its handlers.</summary>
    public class AttachSurveyReferencesTests : IDisposable
    {
        /// <summary>
        /// Each test instance gets its own folder, since xUnit builds a new instance per test.
        /// </summary>
        private readonly string root = Path.Combine(Path.GetTempPath(), "surveyref-" + Guid.NewGuid().ToString("N"));
        private readonly string survey;

        public AttachSurveyReferencesTests()
        {
            Directory.CreateDirectory(Path.Combine(root, "survey"));
            survey = Path.Combine(root, "survey", "survey.dgn");
            File.WriteAllText(survey, "design");
            Ustation.Ustation.Reset();
            // Browse opens the file dialog in this root's survey folder, as asserted at 51.
            Ustation.Ustation.Run("define _USTN_WORKSETROOT " + root);
        }

        public void Dispose()
        {
            Ustation.Ustation.Reset();
            Directory.Delete(root, true);
        }

        private static CheckBox Box(Form form, string name) => ModalDriver.Field<CheckBox>(form, "checkBox" + name);
        private static Button AttachButton(Form form) => ModalDriver.Field<Button>(form, "buttonAttach");

        [Fact]
        public void BrowseThenAttach_ReturnsTheFileAndTheNamesNotAlreadyAttached()
        {
            using (FormAttachSurveyReferences form = new FormAttachSurveyReferences(new List<string> { "gdtm", "Utex" }))
            {
                // Names passed in count as already attached whatever their case: that box is
                // disabled, unchecked or labelled "- exists".
                Assert.False(Box(form, "GDTM").Enabled);
                Assert.False(Box(form, "GDTM").Checked);
                Assert.Equal("UTEX - exists", Box(form, "UTEX").Text);
                Assert.True(Box(form, "DREX").Enabled);

                string initialDirectory = null;
                // The fake file dialog records where it opened and returns the survey path as the
                // chosen file.
                using (new ModalDriver().OnFileDialog(d => { initialDirectory = d.InitialDirectory; return survey; }))
                    ModalDriver.Call(form, "buttonBrowse_Click", null, EventArgs.Empty);

                Assert.Equal(root + "\\survey", initialDirectory);
                Assert.True(AttachButton(form).Enabled);
                ModalDriver.Call(form, "buttonAttach_Click", null, EventArgs.Empty);

                // Only DREX and TOPO come back, since GDTM and UTEX were passed in as existing.
                Assert.Equal(new[] { "DREX", "TOPO" }, form.attachmentNames);
                Assert.Equal(survey, form.referenceFilename);
                Assert.Equal(DialogResult.OK, AttachButton(form).DialogResult);
            }
        }

        [Fact]
        public void Attach_StaysDisabledWithoutAnExistingFileOrWithoutAChoice()
        {
            using (FormAttachSurveyReferences form = new FormAttachSurveyReferences(new List<string>()))
            {
                TextBox file = ModalDriver.Field<TextBox>(form, "textBoxSurveyFilename");
                // A path to a file that does not exist keeps Attach disabled even with boxes
                // checked.
                file.Text = Path.Combine(root, "missing.dgn");
                Assert.False(AttachButton(form).Enabled);

                foreach (string name in new[] { "DREX", "GDTM", "TOPO" })
                    Box(form, name).Checked = false;
                // UTEX is still checked, so an existing file is enough to enable Attach.
                file.Text = survey;
                Assert.True(AttachButton(form).Enabled);

                Box(form, "UTEX").Checked = false;
                // Setting the text again makes the dialog check once more, now with no box
                // checked.
                file.Text = "";
                file.Text = survey;
                Assert.False(AttachButton(form).Enabled);
            }
        }
    }
}
