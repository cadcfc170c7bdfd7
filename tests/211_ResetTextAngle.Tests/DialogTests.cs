/*
 * Each test gets a new temp folder and a fresh design file with two lines, with the ResetTextAngle
 * add-in loaded through a scripted ustation session. The tests check three things: "ResetTextAngle
 * Dialog" installs the tool with a top-most options form whose fields set the tool's static
 * options; "reset" ends the tool, disposes the form and empties the selection; and typing the
 * key-in again disposes the earlier form. Dispose closes any remaining forms, resets the host and
 * deletes the folder.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Bentley.DgnPlatformNET;
using Bentley.Host;
using Ustation;
using Xunit;

namespace ResetTextAngle.Tests
{
    /// <summary>The Reset Text Angle key-in and a reset typed into ustation.exe's dispatch, on a design file made for the test.</summary>
    public class DialogTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "resettextangle-" + Guid.NewGuid().ToString("N"));

        public DialogTests()
        {
            Directory.CreateDirectory(dir);
            Ustation.Ustation.Reset();
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "text.dgn") + "\"", "place line 0,0 1,0", "place line 0,1 1,1",
                "mdl load \"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ResetTextAngle.dll") + "\"");
        }

        public void Dispose()
        {
            foreach (ResetTextAngleForm form in Application.OpenForms.OfType<ResetTextAngleForm>().ToList())
                form.Close();
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        /// <summary>
        /// Reads a public static property of the tool type by name through reflection.
        /// </summary>
        private static object Option(Type tool, string name)
        {
            return tool.GetProperty(name, BindingFlags.Static | BindingFlags.Public).GetValue(null);
        }

        [Fact]
        public void Dialog_InstallsTheToolWithItsOptionsForm_ResetEndsItAndEmptiesTheSelection()
        {
            string output = Ustation.Ustation.Run("ResetTextAngle Dialog");

            DgnElementSetTool tool = Assert.IsAssignableFrom<DgnElementSetTool>(HostRuntime.ActiveTool);
            Assert.Equal("ResetTextAngleTool", tool.GetType().Name);
            Assert.True(tool.DynamicsStarted);
            ResetTextAngleForm form = Assert.Single(Application.OpenForms.OfType<ResetTextAngleForm>());
            // The session output is passed as the assertion message, so a failure shows what the
            // host printed.
            Assert.True(form.Visible && form.TopMost, output);

            // Editing the form's controls is expected to update the tool's static degreesToRotate
            // and viewAngle.
            ModalDriver.Field<TextBox>(form, "textBoxDegrees").Text = "45";
            ModalDriver.Field<CheckBox>(form, "checkBoxViewAngle").Checked = true;
            Assert.Equal(45.0, Option(tool.GetType(), "degreesToRotate"));
            Assert.Equal(true, Option(tool.GetType(), "viewAngle"));

            // Both lines are selected first, so the check below shows that reset empties the
            // selection.
            HostRuntime.Selection.AddRange(HostRuntime.ActiveModel.Elements);
            output = Ustation.Ustation.Run("reset");

            Assert.Null(HostRuntime.ActiveTool);
            Assert.False(tool.DynamicsStarted);
            Assert.True(form.IsDisposed);
            Assert.Empty(Application.OpenForms.OfType<ResetTextAngleForm>());
            Assert.Empty(HostRuntime.Selection);
            Assert.Contains("Tool exited: ResetTextAngleTool", output);
        }

        [Fact]
        public void Dialog_TypedAgain_ClosesTheOptionsFormOfTheToolItReplaces()
        {
            Ustation.Ustation.Run("ResetTextAngle Dialog");
            ResetTextAngleForm first = Assert.Single(Application.OpenForms.OfType<ResetTextAngleForm>());

            Ustation.Ustation.Run("ResetTextAngle Dialog");

            Assert.True(first.IsDisposed);
            Assert.Single(Application.OpenForms.OfType<ResetTextAngleForm>());
        }
    }
}
