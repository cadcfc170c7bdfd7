/*
 * Shows the VaryInput dialog modally for a new card, with 6 as the second argument. A queued
 * BeginInvoke fills its minimum, maximum and sets boxes and clicks Save. The test then checks the
 * DialogResult and the resulting VaryLine: the entered B fields are set, while the untouched C
 * fields are flagged blank.
 */
using System.Windows.Forms;
using Ustation;
using Xunit;

namespace Rebar.Tests
{
    /// <summary>The Vary Input dialog, opened as a dialog and answered by ModalDriver.</summary>
    public class VaryInputTests
    {
        [Fact]
        public void SaveKeepsTheEnteredVaryLine()
        {
            using (VaryInput form = new VaryInput(new Card(), 6))
            {
                DialogResult result;
                // Queued so it runs after ShowDialog has started the dialog's loop.
                using (new ModalDriver().On<VaryInput>(f => f.BeginInvoke((MethodInvoker)(() =>
                {
                    ModalDriver.Field<TextBox>(f, "txtbox_BMin").Text = "2.5";
                    ModalDriver.Field<TextBox>(f, "txtbox_BMax").Text = "4.25";
                    ModalDriver.Field<TextBox>(f, "txtbox_Sets").Text = "3";
                    ModalDriver.Field<Button>(f, "btn_Save").PerformClick();
                }))))
                    result = form.ShowDialog();

                Assert.Equal(DialogResult.OK, result);
                Assert.Equal("2.5", form.VaryLine.BMin);
                Assert.Equal("4.25", form.VaryLine.BMax);
                Assert.False(form.VaryLine.isBlankBMax);
                Assert.True(form.VaryLine.isBlankCMin);
                Assert.Equal(3, form.VaryLine.NumberOfSets);
            }
        }
    }
}
