/*
 * Exercises the Signals program in-process: Main with no arguments, the toolbar and Place New form
 * built from the settings, and ApplicationMessages.RunMessage. Start builds the application as the
 * startup form would with host handle "0", loads the main form and fires its Activated handler.
 * The tests then set private controls and call private handlers by reflection through Call and
 * Field. Close disposes the child, main and startup forms in that order. A ModalDriver per test
 * answers message boxes and records their texts, so a test can check that none appeared.
 */
using System;
using System.Collections;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using System.Windows.Forms;
using APP;
using APP.Signals.Forms;
using Xunit;

// The Signals program: its no-argument start, the toolbar and Place New form on the shipped Peltelin.Signals.xml
// (started without a host window, so the window-message link to the host stays down), and RunMessage's branches.
public class SignalsTests : IDisposable
{
    // Answers any message box a step opens (a hang otherwise); the tests check it stays unused where none is due.
    private readonly Ustation.ModalDriver driver = new Ustation.ModalDriver();

    public void Dispose() => driver.Dispose();

    /// <summary>
    /// All four flags together let Call and Field find private handlers and fields as well as
    /// static ones.
    /// </summary>
    private const BindingFlags Any = BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic;

    private static object Call(object target, string method, params object[] args)
    {
        // A Type target means a static call: the method is found on that type and invoked with a
        // null instance; otherwise it is found on the object's runtime type. A missing name gives
        // a null and a NullReferenceException, and an overloaded name makes GetMethod throw.
        Type type = target as Type ?? target.GetType();
        return type.GetMethod(method, Any).Invoke(target is Type ? null : target, args);
    }

    /// <summary>
    /// Looks up only the runtime type's own fields, so a private field declared on a base class is
    /// not found.
    /// </summary>
    private static T Field<T>(object target, string name) => (T)target.GetType().GetField(name, Any).GetValue(target);

    [Fact]
    public void Main_without_arguments_shows_the_version_box()
    {
        // The string array is wrapped in an object array so Invoke passes it as Main's one
        // argument instead of spreading it.
        Call(typeof(ApplicationStartupForm), "Main", new object[] { new string[0] });
        // The version text is the only message box the no-argument start shows.
        Assert.Equal(new[] { BRIVABEX.Versioning.VersionInformation.FullVersion }, driver.Messages);
    }

    // The program as the startup form creates it, with a zero host handle: settings load, no host link.
    private APP.Application Start(out ApplicationStartupForm startup)
    {
        startup = new ApplicationStartupForm(new[] { "0" });
        var app = new APP.Application(startup);
        // No message box may open while the application is constructed or its main form loads; on
        // failure the recorded texts are joined into the assertion message.
        Assert.Empty(driver.Messages);
        Assert.Null(app.Messages);
        app.LoadMainForm();
        Assert.True(driver.Messages.Count == 0, string.Join("|", driver.Messages));
        // Fires the toolbar's Activated handler as showing the form would, before the tests read
        // its controls.
        Call(app.MainForm, "MainToolbar_Activated", null, EventArgs.Empty);
        return app;
    }

    private static void Close(APP.Application app, ApplicationStartupForm startup)
    {
        // Null-conditional because a test may finish without a child form ever opening.
        app.ChildForm?.Dispose();
        app.MainForm?.Dispose();
        startup.Dispose();
    }

    [Fact]
    public void Place_new_builds_the_pay_item_controls_and_tag_from_the_settings()
    {
        var app = Start(out var startup);
        try
        {
            ComboBox categories = Field<ComboBox>(app.MainForm, "cboCategories");
            Assert.Equal(new[] { "Signal Heads", "Poles" }, categories.Items.Cast<string>());
            Assert.Equal("Peltelin.Signals.01.02.03", app.MainForm.Text);

            categories.SelectedIndex = 0;
            // Index 0 is "Signal Heads"; Place New then opens a PlaceNew child whose title names
            // the category and its cell library.
            Call(app.MainForm, "btnPlaceNew_Click", null, EventArgs.Empty);
            PlaceNew place = Assert.IsType<PlaceNew>(app.ChildForm);
            Call(place, "PlaceNew_Activated", null, EventArgs.Empty);
            Assert.Equal("Signal Heads (Signals.cel)", place.Text);

            ComboBox payItems = Field<ComboBox>(place, "cboPayItems");
            Assert.Equal(2, payItems.Items.Count);
            payItems.SelectedIndex = 0;
            ArrayList controls = Field<ArrayList>(place, "PayItemControls");
            // The chosen pay item builds three controls: the sections list, the arrows list and,
            // at index 2, a text box.
            Assert.Equal(3, controls.Count);

            ComboBox sections = (ComboBox)((PayItemControlStruct)controls[0]).ControlObject;
            ComboBox arrows = (ComboBox)((PayItemControlStruct)controls[1]).ControlObject;
            Button placeCell = Field<Button>(place, "btnPlaceCell");

            // The arrows list is filtered on SECTIONS=5: empty for 3 sections, and the cell can't be placed.
            sections.SelectedIndex = 0;
            Assert.Empty(arrows.Items);
            Assert.False(placeCell.Enabled);

            sections.SelectedIndex = 1;
            // With the tag template SH-SECTIONS-ARROWS, picking 5 sections and then left arrows
            // fills the tag as SH-5-L.
            Assert.Equal(new[] { "Left arrows", "Right arrows" }, arrows.Items.Cast<string>());
            arrows.SelectedIndex = 0;
            Assert.Equal("SH-5-L", Field<string>(place, "PayItemTagString"));
            Assert.Equal("SIGHEAD5_T", Field<string>(place, "PayItemTagCell"));
            Assert.True(placeCell.Enabled);
            // The option's untagged cell has its own button.
            Assert.True(((PayItemControlStruct)controls[0]).ControlButton.Visible);
        }
        finally { Close(app, startup); }
    }

    [Fact]
    public void Place_new_puts_the_text_box_value_into_the_tag()
    {
        var app = Start(out var startup);
        try
        {
            // A pay item whose tag also names its text box.
            ((System.Xml.XmlElement)app.Settings.Doc.SelectSingleNode("//PayItem[@tag='SH-SECTIONS-ARROWS']")).SetAttribute("tag", "SH-SECTIONS-ARROWS-COUNT");
            Field<ComboBox>(app.MainForm, "cboCategories").SelectedIndex = 0;
            Call(app.MainForm, "btnPlaceNew_Click", null, EventArgs.Empty);
            PlaceNew place = Assert.IsType<PlaceNew>(app.ChildForm);
            Call(place, "PlaceNew_Activated", null, EventArgs.Empty);
            Field<ComboBox>(place, "cboPayItems").SelectedIndex = 0;
            ArrayList controls = Field<ArrayList>(place, "PayItemControls");
            ((ComboBox)((PayItemControlStruct)controls[0]).ControlObject).SelectedIndex = 1;
            ((ComboBox)((PayItemControlStruct)controls[1]).ControlObject).SelectedIndex = 0;

            TextBox count = (TextBox)((PayItemControlStruct)controls[2]).ControlObject;
            count.Text = "2";
            // The Leave handler is called directly with the text box as sender, since no focus
            // change happens here.
            Call(place, "txtControl_Leave", count, EventArgs.Empty);

            // SH-SECTIONS-ARROWS-COUNT with 5, left and 2 becomes SH-5-L-2.
            Assert.Equal("SH-5-L-2", Field<string>(place, "PayItemTagString"));
        }
        finally { Close(app, startup); }
    }

    private static ApplicationMessages Messages(APP.Application app)
    {
        // The window-message link (user32) can't be made here: the dispatcher is built without it.
        var messages = (ApplicationMessages)FormatterServices.GetUninitializedObject(typeof(ApplicationMessages));
        messages.App = app;
        messages.MessageTimer = new Timer();
        return messages;
    }

    [Fact]
    public void RunMessage_match_existing_is_deferred_then_opens_the_matched_pay_item()
    {
        var app = Start(out var startup);
        try
        {
            ApplicationMessages messages = Messages(app);
            // The match request opens nothing at once: RunMessage answers empty, stores the
            // prefixed message on the timer's Tag and starts the timer.
            Assert.Equal("", messages.RunMessage("EndCommand_MatchExisting:MASTARM = 7"));
            Assert.Null(app.ChildForm);
            Assert.Equal("MessageTimer_EndCommand_MatchExisting:MASTARM = 7", messages.MessageTimer.Tag);
            Assert.True(messages.MessageTimer.Enabled);
            // Stopping the timer keeps it from firing on its own; the next line replays its
            // message by hand.
            messages.MessageTimer.Stop();

            messages.RunMessage("MessageTimer_EndCommand_MatchExisting:MASTARM = 7");
            // The tag MASTARM = 7 selects category 1, "Poles", and opens Place New on pay item 0.
            Assert.Equal(1, Field<ComboBox>(app.MainForm, "cboCategories").SelectedIndex);
            PlaceNew place = Assert.IsType<PlaceNew>(app.ChildForm);
            Call(place, "PlaceNew_Activated", null, EventArgs.Empty);
            Assert.Equal(0, Field<ComboBox>(place, "cboPayItems").SelectedIndex);
        }
        finally { Close(app, startup); }
    }

    [Theory]
    [InlineData("MASTARM")]          // no '='
    [InlineData("NOSUCH = 1")]       // unknown tag
    [InlineData("MASTARM = ")]       // blank id
    public void Match_existing_with_a_bad_tag_string_opens_nothing(string tag)
    {
        var app = Start(out var startup);
        try
        {
            // Called directly on the main form, without the timer round-trip.
            app.MainForm.EndCommand_MatchExisting(tag);
            Assert.Null(app.ChildForm);
        }
        finally { Close(app, startup); }
    }

    [Fact]
    public void RunMessage_exit_closes_the_program_and_unknown_commands_answer_empty()
    {
        var app = Start(out var startup);
        try
        {
            ApplicationMessages messages = Messages(app);
            // An unknown command answers empty and leaves the startup form open.
            Assert.Equal("", messages.RunMessage("NoSuchCommand:x"));
            Assert.False(startup.IsDisposed);
            startup.Show();
            // ExitApplication disposes the startup form; Close's later Dispose on it does nothing
            // more.
            messages.RunMessage("ExitApplication");
            Assert.True(startup.IsDisposed);
        }
        finally { Close(app, startup); }
    }
}
