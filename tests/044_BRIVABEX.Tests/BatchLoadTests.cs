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
}
