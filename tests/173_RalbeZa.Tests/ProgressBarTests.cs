using System.Windows.Forms;
using Acad;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace RalbeZa.Tests
{
    /// <summary>The progress window the subassembly search shows on its own thread (the palette itself is WPF and
    /// does not run under Mono): closing it asks for confirmation.</summary>
    public class ProgressBarTests
    {
        [Fact]
        public void Close_AnsweredNoKeepsTheWindowOpenAndYesClosesIt()
        {
            string answer = "No";
            using (var driver = new ModalDriver().OnMessageBox(text => answer == "No" ? DialogResult.No : DialogResult.Yes))
            using (var form = new frmProgressBar())
            {
                form.Show();
                form.Close();
                Assert.False(form.IsDisposed);
                Assert.True(form.Visible);

                answer = "Yes";
                form.Close();
                Assert.True(form.IsDisposed || !form.Visible);
                Assert.Equal(new[] { "Are you sure you want to close?", "Are you sure you want to close?" }, driver.Messages);
            }
        }
    }
}
