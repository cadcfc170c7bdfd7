using System;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using System.Threading.Tasks;
using System.Windows.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

// The sheet navigator program (212's exe half): started by the host's MDL side with its window handle as first
// argument it talks to the host by window messages (user32, not to be had here); without one it shows its About box
// and ends. The host's messages are fed to RunMessage of a dispatcher built without its window.
public class SheetNavigatorProgramTests : IDisposable
{
    private const BindingFlags Any = BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic;
    private readonly Ustation.ModalDriver driver = new Ustation.ModalDriver();
    private BRIVABEX.ApplicationStartupForm startup;

    public void Dispose()
    {
        foreach (Form form in System.Windows.Forms.Application.OpenForms.Cast<Form>().ToList())
            if (form.GetType().Assembly == typeof(BRIVABEX.ApplicationStartupForm).Assembly) form.Dispose();
        startup?.Dispose();
        driver.Dispose();
    }

    // The start as the startup form's timer runs it.
    private BRIVABEX.Application Start(params string[] args)
    {
        startup = new BRIVABEX.ApplicationStartupForm(args);
        var timer = (Timer)typeof(BRIVABEX.ApplicationStartupForm).GetField("StartupTimer", Any).GetValue(startup);
        timer.Stop();
        typeof(BRIVABEX.ApplicationStartupForm).GetMethod("StartupTimer_Tick", Any).Invoke(startup, new object[] { null, EventArgs.Empty });
        return startup.App;
    }

    [Fact]
    public void Start_without_a_host_window_shows_the_about_box_and_ends()
    {
        driver.On<BRIVABEX.SheetInfo.ChildForms.AboutDialog>(about =>
        {
            driver.Messages.Add(about.lblText.Text);
            about.btnOK.PerformClick();
        });
        Start();
        Assert.Equal(new[] { BRIVABEX.Versioning.VersionInformation.FullVersion }, driver.Messages);
        Assert.True(startup.IsDisposed);
    }

    [Fact]
    public void Host_message_reads_a_sheet_number_from_a_sheet_xml()
    {
        driver.On<BRIVABEX.SheetInfo.ChildForms.AboutDialog>(about => about.btnOK.PerformClick());
        var app = Start();
        var messages = (BRIVABEX.ApplicationMessages)FormatterServices.GetUninitializedObject(typeof(BRIVABEX.ApplicationMessages));
        typeof(BRIVABEX.ApplicationMessages).GetField("App", Any).SetValue(messages, app);
        Assert.Equal("B-12", messages.RunMessage("GetSheetNumberFromSheetXml:<SheetMetadata><SheetType>USERVERSION01</SheetType>"
            + "<AdHocPoints><Point><SheetNumber>B-12</SheetNumber></Point></AdHocPoints></SheetMetadata>"));
        Assert.Equal("", messages.RunMessage("NoSuchMessage"));
    }

    // The processing dialog runs on its own thread; closed there after DoModal raised its modal event and before that
    // event's handlers return, it must still release the caller waiting in DoModal.
    [Fact]
    public void Processing_dialog_closed_right_after_its_modal_event_releases_DoModal()
    {
        var wrapper = new BRIVABEX.Dialogs.ProcessingDialog.ProcessingDialogThreadWrapper();
        var dialog = (BRIVABEX.Dialogs.ProcessingDialog.ProcessingDialog)typeof(BRIVABEX.Dialogs.ProcessingDialog.ProcessingDialogThreadWrapper)
            .GetField("Dialog", Any).GetValue(wrapper);
        var closed = new System.Threading.ManualResetEventSlim();
        dialog.ClosedEvent += closed.Set;
        wrapper.Show();
        Assert.True(System.Threading.SpinWait.SpinUntil(() => dialog.IsHandleCreated && dialog.Visible, 5000));
        wrapper.DoModalEvent += () => { wrapper.Close(); closed.Wait(5000); };
        Assert.True(Task.Run(() => wrapper.DoModal()).Wait(5000));
    }
}
