/*
 * Opens the ColorPicker dialog over a new design file and drives it only by control positions. The
 * picker is the form's first control; its children are the index editor, a colour display, an OK
 * button and a Cancel button, in that order. Inside the index editor, the first child shows the
 * index as text and the second holds the buttons that change it. Each test resets the host and
 * writes its design into its own temporary folder, which Dispose deletes.
 */
using System;
using System.IO;
using System.Windows.Forms;
using Bentley.DgnPlatformNET;
using Bentley.MstnPlatformNET;
using Bentley.UI.Controls.WinForms;
using PELTELIN.MicroStation.Forms.Dialogs;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PELTELINMicroStationFormsDialogs.Tests
{
    /// <summary>The colour picker dialog on the host's colour control, over a design file opened through ustation.exe.</summary>
    public class ColorPickerTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "colorpicker-" + Guid.NewGuid().ToString("N"));

        public ColorPickerTests()
        {
            Directory.CreateDirectory(dir);
            Ustation.Ustation.Reset();
            Ustation.Ustation.Run("file new \"" + Path.Combine(dir, "colors.dgn") + "\"");
        }

        public void Dispose()
        {
            Ustation.Ustation.Reset();
            Directory.Delete(dir, true);
        }

        private static Control Picker(ColorPicker form) => form.Controls[0];

        [Fact]
        public void Ok_ReturnsThePickedColour()
        {
            using (ColorPicker form = new ColorPicker(new ElementColor(3, Session.Instance.GetActiveDgnModel())))
            {
                form.Show();
                // Index editor control, reached by position.
                Control index = Picker(form).Controls[0].Controls[0];
                Assert.Equal("3", index.Controls[0].Text);
                // Index 3 shows pure red, and after one button click index 4 shows yellow.
                Assert.Equal(System.Drawing.Color.FromArgb(255, 0, 0).ToArgb(), ((ColorDisplay)Picker(form).Controls[1]).Color.ToArgb());

                ((Button)index.Controls[1].Controls[4]).PerformClick();
                Assert.Equal("4", index.Controls[0].Text);
                Assert.Equal(System.Drawing.Color.FromArgb(255, 255, 0).ToArgb(), ((ColorDisplay)Picker(form).Controls[1]).Color.ToArgb());

                ((Button)Picker(form).Controls[2]).PerformClick();
                // After OK the result, the chosen index 4 and the hidden form are read from the
                // form's public fields.
                Assert.Equal(DialogResult.OK, form.dlgResult);
                Assert.Equal(4u, form.returnColor.Index);
                Assert.False(form.Visible);
            }
        }

        [Fact]
        public void Cancel_ClosesWithoutAColour()
        {
            using (ColorPicker form = new ColorPicker(new ElementColor(3, Session.Instance.GetActiveDgnModel())))
            {
                form.Show();
                ((Button)Picker(form).Controls[0].Controls[0].Controls[1].Controls[9]).PerformClick();
                ((Button)Picker(form).Controls[3]).PerformClick();
                Assert.Equal(DialogResult.Cancel, form.dlgResult);
                // Cancel leaves returnColor null even after the index was changed.
                Assert.Null(form.returnColor);
                Assert.False(form.Visible);
            }
        }
    }
}
