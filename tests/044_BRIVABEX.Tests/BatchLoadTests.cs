using System;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using Bentley.Host;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

// The batch processor loaded through ustation.exe's mdl load. It starts a batch only for the controlling window whose
// handle is its third command-line word ("hwnd,flag"); without one, or when that window can't be reached (the
// window-message link needs user32, which isn't here), it quits the host.
public class BatchLoadTests : IDisposable
{
    private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BRIVABEX.Batch.net.dll");

    public BatchLoadTests() => Ustation.Ustation.Reset();

    public void Dispose() => Ustation.Ustation.Reset();

    // Loads the add-in and lets its 50 ms start timer run; returns what the host printed.
    private static string Load(string arguments)
    {
        TextWriter previous = HostRuntime.Out;
        var output = new StringWriter();
        HostRuntime.Out = output;
        try
        {
            HostRuntime.Keyin(("mdl load \"" + AddIn + "\" " + arguments).Trim());
            var clock = Stopwatch.StartNew();
            while (clock.ElapsedMilliseconds < 3000 && !output.ToString().Contains("Quit"))
            {
                Application.DoEvents();
                System.Threading.Thread.Sleep(10);
            }
        }
        finally { HostRuntime.Out = previous; }
        return output.ToString();
    }

    [Theory]
    [InlineData("")]                 // no messaging argument
    [InlineData("BATCH 0,0")]        // a zero handle
    [InlineData("BATCH none,0")]     // not a handle
    public void Load_without_a_controlling_window_quits_the_host(string arguments)
    {
        string output = Load(arguments);
        Assert.Contains("Loaded BRIVABEX.Batch.net", output);
        Assert.Contains("Quit", output);
    }

    [Fact]
    public void Load_with_a_handle_tries_the_handshake_and_quits_when_it_fails()
    {
        // The handshake is a window message to the handle: it can't be sent here, so startup fails as with an
        // unreachable controller, before any settings are read or temp folder is made.
        string output = Load("BATCH 12345,0");
        Assert.Contains("Quit", output);
    }

    // ustation.exe itself, as the README starts it: while it waits for input it keeps the window messages flowing,
    // so the add-in's start timer ticks (without a controlling window it quits the host).
    [Fact]
    public void Load_in_the_host_program_runs_the_start_timer_while_waiting_for_input()
    {
        string root = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."));
        var info = new ProcessStartInfo("mono", "\"" + root + "/stubs/ustation/bin/Debug/net48/ustation.exe\" -c \"mdl load " + AddIn + "\"")
            { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true };
        using (var p = Process.Start(info))
        {
            System.Threading.Thread.Sleep(3000);
            p.StandardInput.Close();
            Assert.Contains("Quit", p.StandardOutput.ReadToEnd());
        }
    }
}

// The batch's end as the controlling window asks for it (RunMessage "BatchExit", deferred through the message
// timer): the process log and the HTML summary report are written beside the batch, then the host quits.
public class BatchExitTests : IDisposable
{
    private readonly string dir = Path.Combine(Path.GetTempPath(), "batch-" + Guid.NewGuid().ToString("N"));
    private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BRIVABEX.Batch.net.dll");

    public BatchExitTests()
    {
        Directory.CreateDirectory(dir);
        Ustation.Ustation.Reset();
        // The add-in as the host made it (it quits at once: no controlling window).
        Ustation.Ustation.Run("mdl load \"" + AddIn + "\"");
    }

    public void Dispose()
    {
        Ustation.Ustation.Reset();
        Directory.Delete(dir, true);
    }

    private static BRIVABEX.Messaging.ApplicationMessages Messages(BRIVABEX.Application app)
    {
        // The window-message link (user32) can't be made here: the dispatcher is built without it.
        var messages = (BRIVABEX.Messaging.ApplicationMessages)System.Runtime.Serialization.FormatterServices
            .GetUninitializedObject(typeof(BRIVABEX.Messaging.ApplicationMessages));
        messages.App = app;
        messages.MessageTimer = new Timer();
        return messages;
    }

    [Fact]
    public void Batch_exit_writes_the_process_log_and_summary_report()
    {
        var app = new BRIVABEX.Application();
        app.SettingsDocument = new BRIVABEX.App.Xml.BatchSettingsDocumentWrapper(app);
        app.SettingsDocument.LoadDocument();      // the embedded template: a new, untitled batch
        app.SettingsDocument.SetDesignFiles("Folder", dir);
        app.ProcessDocument = new BRIVABEX.App.Xml.BatchProcessDocumentWrapper(app);
        app.ProcessDocument.LoadDocument();
        app.FilesToProcess = new BRIVABEX.App.Methods.FilesToProcess(app);
        app.Processing = new BRIVABEX.App.Methods.Processing(app);

        string v7 = Path.Combine(dir, "old.dgn"), failed = Path.Combine(dir, "locked.dgn");
        app.ProcessDocument.AppendSkippedFile(v7, "V7 Design File");
        app.ProcessDocument.CreateFileNode(failed);
        app.ProcessDocument.AppendFileNode();     // the host has no such current file: an error
        app.FilesToProcess.TotalFileCount = 2;

        var messages = Messages(app);
        Assert.Equal("", messages.RunMessage("BatchExit"));
        Assert.Equal("MessageTimer_BatchExit", messages.MessageTimer.Tag);
        messages.MessageTimer.Stop();

        TextWriter previous = HostRuntime.Out;
        var output = new StringWriter();
        HostRuntime.Out = output;
        try { messages.RunMessage("MessageTimer_BatchExit"); }
        finally { HostRuntime.Out = previous; }
        Assert.Contains("Quit", output.ToString());

        string log = File.ReadAllText(Path.Combine(dir, "Untitled.Process.xml"));
        Assert.Contains("status=\"skipped\"", log);
        Assert.Contains("status=\"error\"", log);
        string report = File.ReadAllText(Path.Combine(dir, "Untitled.Process.Summary.htm"));
        Assert.Contains("Files found: 2", report);
        Assert.Contains("Skipped: 1", report);
        Assert.Contains("Errors: 1", report);
        Assert.Contains("Files processed: 1", report);
        Assert.Contains("<td>" + v7 + "</td>", report);
        Assert.Contains("<td>" + failed + "</td>", report);
        Assert.DoesNotContain("[[", report);
    }

    [Fact]
    public void Collecting_files_passes_over_a_subfolder_that_cannot_be_listed()
    {
        var app = new BRIVABEX.Application();
        app.SettingsDocument = new BRIVABEX.App.Xml.BatchSettingsDocumentWrapper(app);
        app.SettingsDocument.LoadDocument();
        app.SettingsDocument.SetDesignFiles("Folder", dir);
        app.SettingsDocument.SetDesignFiles("Subfolders", "true");
        app.FilesToProcess = new BRIVABEX.App.Methods.FilesToProcess(app);
        app.ProcessingDialog = new BRIVABEX.Dialogs.BatchProcessingDialogThreadWrapper();
        // A subfolder whose contents can't be listed (another process's mapped files: denied even to root here).
        Process.Start("ln", "-s /proc/1/map_files \"" + Path.Combine(dir, "locked") + "\"").WaitForExit();
        Assert.Throws<UnauthorizedAccessException>(() => Directory.GetFiles(Path.Combine(dir, "locked")));

        app.FilesToProcess.LoadFiles();
        Assert.Equal(0, app.FilesToProcess.TotalFileCount);
    }

    [Fact]
    public void Reprocessing_passes_over_logged_files_unless_their_status_flag_is_set()
    {
        var app = new BRIVABEX.Application();
        app.SettingsDocument = new BRIVABEX.App.Xml.BatchSettingsDocumentWrapper(app);
        app.SettingsDocument.LoadDocument();
        app.SettingsDocument.SetDesignFiles("Folder", dir);
        app.ProcessDocument = new BRIVABEX.App.Xml.BatchProcessDocumentWrapper(app);
        app.ProcessDocument.LoadDocument();
        string skipped = Path.Combine(dir, "a.dgn"), error = Path.Combine(dir, "b.dgn");
        app.ProcessDocument.AppendSkippedFile(skipped, "V7 Design File");
        app.ProcessDocument.CreateFileNode(error);
        app.ProcessDocument.AppendFileNode();

        // The template's flags: errors are processed again, skipped files are not; unlogged files are.
        Assert.False(app.ProcessDocument.AllowFileReprocess(skipped));
        Assert.True(app.ProcessDocument.AllowFileReprocess(error));
        Assert.True(app.ProcessDocument.AllowFileReprocess(Path.Combine(dir, "new.dgn")));
        app.SettingsDocument.SetReprocessingFlag("skipped", true);
        Assert.True(app.ProcessDocument.AllowFileReprocess(skipped));
    }
}
