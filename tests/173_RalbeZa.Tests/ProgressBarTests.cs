using System;
using System.Reflection;
using System.Windows.Forms;
using Acad;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace RalbeZa.Tests
{
    /// <summary>The progress window the subassembly search shows on its own thread (the palette itself is WPF and
    /// does not run under Mono): the user's close command asks for confirmation; a close by code does not.</summary>
    public class ProgressBarTests
    {
        /// <summary>What the window manager's close button sends: the system close command, then WM_CLOSE.</summary>
        static void UserClose(Form form)
        {
            var wndProc = typeof(Form).GetMethod("WndProc", BindingFlags.Instance | BindingFlags.NonPublic);
            wndProc.Invoke(form, new object[] { Message.Create(form.Handle, 0x0112, (IntPtr)0xF060, IntPtr.Zero) });
            wndProc.Invoke(form, new object[] { Message.Create(form.Handle, 0x0010, IntPtr.Zero, IntPtr.Zero) });
        }

        [Fact]
        public void UserClose_AnsweredNoKeepsTheWindowOpenAndYesClosesIt()
        {
            string answer = "No";
            using (var driver = new ModalDriver().OnMessageBox(text => answer == "No" ? DialogResult.No : DialogResult.Yes))
            using (var form = new frmProgressBar())
            {
                form.Show();
                UserClose(form);
                Assert.False(form.IsDisposed);
                Assert.True(form.Visible);

                answer = "Yes";
                UserClose(form);
                Assert.True(form.IsDisposed || !form.Visible);
                Assert.Equal(new[] { "Are you sure you want to close?", "Are you sure you want to close?" }, driver.Messages);
            }
        }

        [Fact]
        public void CloseByCodeClosesWithoutAsking()
        {
            using (var driver = new ModalDriver().OnMessageBox(text => DialogResult.No))
            using (var form = new frmProgressBar())
            {
                form.Show();
                form.Close();
                Assert.True(form.IsDisposed || !form.Visible);
                Assert.Empty(driver.Messages);
            }
        }
    }
}
