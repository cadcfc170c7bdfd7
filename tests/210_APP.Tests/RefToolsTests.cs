/*
 * Tests the RefTools.net add-in in three ways. A load through the host's mdl key-in without a
 * controlling window must produce exactly one message and open no RefTools dialog. A message
 * dispatcher, created without running its constructor, is driven through RunMessage to set and
 * apply the string-compare settings. Further messages show the RefTools dialog in two steps and
 * close it again. The host is reset before and after each test.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Bentley.Host;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

// RefTools.net: loaded through ustation.exe's mdl load it starts only for a controlling window ("hwnd,flag" as third
// command-line word); the window-message link (user32) can't be made here, so the messages are fed to RunMessage of a
// dispatcher built without its window.
public class RefToolsTests : IDisposable
{
    private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RefTools.net.dll");

    public RefToolsTests() => Ustation.Ustation.Reset();

    public void Dispose() => Ustation.Ustation.Reset();

    /// <summary>
    /// GetUninitializedObject runs no constructor or field initializers, so only App and
    /// MessageTimer hold values.
    /// </summary>
    private static APP.ApplicationMessages Messages(APP.Application app)
    {
        var messages = (APP.ApplicationMessages)System.Runtime.Serialization.FormatterServices
            .GetUninitializedObject(typeof(APP.ApplicationMessages));
        messages.App = app;
        messages.MessageTimer = new Timer();
        return messages;
    }

    [Fact]
    public void Load_without_a_controlling_window_reports_it_and_starts_nothing()
    {
        using (var driver = new Ustation.ModalDriver())
        {
            HostRuntime.Keyin("mdl load \"" + AddIn + "\"");
            var clock = System.Diagnostics.Stopwatch.StartNew();
            // Pumps Windows messages for up to 3 seconds, until the add-in's report arrives.
            while (clock.ElapsedMilliseconds < 3000 && driver.Messages.Count == 0)
            {
                Application.DoEvents();
                System.Threading.Thread.Sleep(10);
            }
            Assert.Single(driver.Messages);
        }
        Assert.Empty(Application.OpenForms.OfType<APP.Dialogs.RefTools.RefTools>());
    }

    [Fact]
    public void String_compare_uses_the_compare_value_with_wildcards_or_as_a_file_name()
    {
        var messages = Messages(new APP.Application());
        // With "*.dgn" set, "  Plan.DGN " matches, so surrounding blanks and letter case do not
        // matter; a .dwg name does not match.
        Assert.Equal("", messages.RunMessage("SetCompareValue:*.dgn"));
        Assert.Equal("true", messages.RunMessage("StringCompare:  Plan.DGN "));
        Assert.Equal("false", messages.RunMessage("StringCompare:plan.dwg"));

        Assert.Equal("", messages.RunMessage("SetCompareAsFilename:True"));
        Assert.True(messages.App.CompareAsFilename);
        // Only "True" turns the flag on; "yes" leaves it off.
        messages.RunMessage("SetCompareAsFilename:yes");
        Assert.False(messages.App.CompareAsFilename);
        Assert.Equal("", messages.RunMessage("NoSuchMessage:x"));
    }

    [Fact]
    public void Dialog_is_deferred_then_shown_and_takes_modify_reference_tabs_and_exit_closes_it()
    {
        var app = new APP.Application();
        var messages = Messages(app);
        // ?DIALOG returns "" and only arms the timer, tagged with the message to run later; the
        // test stops the timer and sends that tagged message itself.
        Assert.Equal("", messages.RunMessage("?DIALOG"));
        Assert.Equal("MessageTimer_?DIALOG", messages.MessageTimer.Tag);
        Assert.Null(app.RefToolsDialog);
        messages.MessageTimer.Stop();

        messages.RunMessage("MessageTimer_?DIALOG");
        var dialog = app.RefToolsDialog;
        try
        {
            Assert.True(dialog.Visible);
            dialog.btnAddModifyReference.PerformClick();
            // Modify Reference adds a second tab page whose first control is the ModifyReference
            // view.
            Assert.Equal(2, dialog.tabControl1.TabPages.Count);
            Assert.IsType<APP.Dialogs.RefTools.FileOperations.ModifyReference>(dialog.tabControl1.TabPages[1].Controls[0]);

            // The controller's ExitInstance closes the dialog (the unload key-in needs the loaded add-in).
            app.AddIn = null;
            messages.RunMessage("ExitInstance");
            Assert.Null(app.RefToolsDialog);
            Assert.True(dialog.IsDisposed || !dialog.Visible);
        }
        finally { dialog.Dispose(); }
    }
}
