/*
 * Drives the adhoc manager's forms from code. A Ustation.ModalDriver intercepts MessageBoxEx boxes
 * and EditForm windows, and reflection helpers read private fields and call private handlers as if
 * buttons were clicked. Each case starts the program through Start, which also builds an
 * ApplicationMessages without running its constructor. Host replies are fed through Deliver, which
 * plays RunMessage's two-step dispatch by hand. Forms are disposed in Close inside finally, and
 * the driver is disposed in Dispose.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Reflection;
using System.Runtime.Serialization;
using System.Windows.Forms;
using System.Xml;
using APP;
using APP.Adhocs.Forms;
using BRIVABEX.Dialogs.MessageBoxEx;
using Xunit;

// The Adhoc Manager: its no-argument start, MainForm's jobs on the elements the host hands it (started with a zero
// handle, so the window-message link stays down and the host's replies are empty), and RunMessage's branches.
public class AdhocsTests : IDisposable
{
    /// <summary>
    /// Reaches public and private, instance and static members alike.
    /// </summary>
    private const BindingFlags Any = BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic;
    private readonly Ustation.ModalDriver driver = new Ustation.ModalDriver();
    /// <summary>
    /// Holds the texts of the program's message boxes in the order they appeared.
    /// </summary>
    private readonly List<string> boxes = new List<string>();
    /// <summary>
    /// Replaced per case. The driver's handler calls it through this field, so the latest value
    /// applies.
    /// </summary>
    private Action<EditForm> edit = f => { };

    private const string OneElement =
        "<Elements><Element id=\"7\"><Adhocs><Adhoc name=\"Owner\" type=\"Text\" value=\"DOT\" /></Adhocs></Element></Elements>";

    public AdhocsTests()
    {
        // The program's own message box: note its text and press OK.
        driver.On<MessageBoxEx>(box => { boxes.Add(box.Text); box.Close("OK"); });
        driver.On<EditForm>(f => edit(f));
    }

    public void Dispose() => driver.Dispose();

    private static object Call(object target, string method, params object[] args)
    {
        // A Type target means a static method, which is invoked with a null instance.
        Type type = target as Type ?? target.GetType();
        // First looks up the overload whose parameters match the arguments' runtime types, with a
        // null argument counting as object, then falls back to a lookup by name alone.
        return type.GetMethod(method, Any, null, Array.ConvertAll(args, a => a?.GetType() ?? typeof(object)), null)?.Invoke(target is Type ? null : target, args)
            ?? type.GetMethod(method, Any).Invoke(target is Type ? null : target, args);
    }

    private static T Field<T>(object target, string name) => (T)target.GetType().GetField(name, Any).GetValue(target);

    /// <summary>
    /// Invokes an event handler with a null sender and empty arguments.
    /// </summary>
    private static void Click(object form, string handler) => form.GetType().GetMethod(handler, Any).Invoke(form, new object[] { null, EventArgs.Empty });

    [Fact]
    public void Main_without_arguments_shows_the_version_box()
    {
        // With empty arguments, only the version box is shown, and the driver records its text.
        typeof(ApplicationStartupForm).GetMethod("Main", Any).Invoke(null, new object[] { new string[0] });
        Assert.Equal(new[] { BRIVABEX.Versioning.VersionInformation.FullVersion }, driver.Messages);
    }

    private APP.Application Start(out ApplicationStartupForm startup, out ApplicationMessages messages)
    {
        // The "0" argument is the zero host handle.
        startup = new ApplicationStartupForm(new[] { "0" });
        var app = new APP.Application(startup);
        Assert.True(driver.Messages.Count == 0, string.Join("|", driver.Messages));
        app.LoadMainForm();
        Assert.True(app.MainForm != null, string.Join("|", driver.Messages));
        Click(app.MainForm, "MainForm_Activated");
        // The window-message link (user32) can't be made here: the dispatcher is built without it.
        messages = (ApplicationMessages)FormatterServices.GetUninitializedObject(typeof(ApplicationMessages));
        // Only App and MessageTimer are set, because the skipped constructor leaves every field at
        // its default.
        messages.App = app;
        messages.MessageTimer = new Timer();
        return app;
    }

    private static void Close(APP.Application app, ApplicationStartupForm startup)
    {
        // Disposes the child, main and startup forms in that order. The null checks cover cases
        // that never opened a child or main form.
        app.ChildForm?.Dispose();
        app.MainForm?.Dispose();
        startup.Dispose();
    }

    private static DataTable Adhocs(APP.Application app) => app.AdhocsDataSet.Tables["Adhocs"];

    // The host's answer to a selection, as RunMessage receives it: deferred through the message timer first.
    private static void Deliver(ApplicationMessages messages, string message)
    {
        // The first pass answers empty and parks the command in the timer's Tag with a
        // MessageTimer_ prefix. The timer is then stopped so it cannot fire, and the tagged
        // command is run directly in its place.
        Assert.Equal("", messages.RunMessage(message));
        Assert.Equal("MessageTimer_" + message, messages.MessageTimer.Tag);
        messages.MessageTimer.Stop();
        messages.RunMessage((string)messages.MessageTimer.Tag);
    }

    [Fact]
    public void Selected_element_fills_the_grid_and_add_new_edit_and_set_write_the_adhocs_back()
    {
        var app = Start(out var startup, out var messages);
        try
        {
            // One element with the adhoc Owner: its adhocs fill the grid, and one box reports the
            // count.
            Deliver(messages, "FinishCommand_SelectElements:" + OneElement);
            Assert.Single(boxes);
            Assert.Contains("(1) element with adhoc attributes", boxes[0]);
            Assert.Equal("Owner", Adhocs(app).Rows[0]["AdhocName"]);

            // Add New opens the edit form on the new row; OK writes its fields.
            edit = f =>
            {
                Field<TextBox>(f, "txtName").Text = "Route";
                Field<ComboBox>(f, "cboType").Text = "Text";
                Field<TextBox>(f, "txtValue").Text = "SR 7";
                Click(f, "btnOK_Click");
            };
            Click(app.MainForm, "btnAddNew_Click");
            var form = Assert.IsType<EditForm>(app.ChildForm);
            // The form's Load handler and the edit are run directly on the child form. OK then
            // adds the row and closes the child.
            Call(form, "EditForm_Load", null, EventArgs.Empty);
            edit(form);
            Assert.Equal(2, Adhocs(app).Rows.Count);
            Assert.Equal("SR 7", Adhocs(app).Rows[1]["AdhocValue"]);
            Assert.Null(app.ChildForm);

            // Set (Append) puts the grid's adhocs on the selected element and sends it to the host.
            Click(app.MainForm, "btnSave_Click");
            XmlDocument saved = Field<XmlDocument>(app.MainForm, "SelectedElementsDoc");
            // The saved document is marked Append and holds both adhocs, with Owner first and the
            // new Route second.
            Assert.Equal("Append", saved.DocumentElement.GetAttribute("save_mode"));
            XmlNodeList adhocs = saved.SelectNodes("/Elements/Element/Adhocs/Adhoc");
            Assert.Equal(2, adhocs.Count);
            Assert.Equal("Route", ((XmlElement)adhocs[1]).GetAttribute("name"));
            Assert.Contains("Saved changes to () elements", boxes[1]);

            // Cancel reloads the element as the host gave it.
            Click(app.MainForm, "btnCancel_Click");
            Assert.Equal(1, Adhocs(app).Rows.Count);

            Click(app.MainForm, "btnClearAdhocs_Click");
            Assert.Equal(0, Adhocs(app).Rows.Count);
        }
        finally { Close(app, startup); }
    }

    [Fact]
    public void Elements_whose_adhocs_differ_leave_the_grid_empty()
    {
        var app = Start(out var startup, out var messages);
        try
        {
            // Two elements whose adhocs have different names share none, so the grid stays empty.
            Deliver(messages, "FinishCommand_SelectElements:<Elements>"
                + "<Element id=\"1\"><Adhocs><Adhoc name=\"A\" type=\"Text\" value=\"1\" /></Adhocs></Element>"
                + "<Element id=\"2\"><Adhocs><Adhoc name=\"B\" type=\"Text\" value=\"2\" /></Adhocs></Element></Elements>");
            Assert.Contains("(2) elements with", boxes[0]);
            Assert.Equal(0, Adhocs(app).Rows.Count);

            // Copy's answer (an element's adhocs) fills the grid without changing the selection.
            Deliver(messages, "FinishCommand_GetElementAdhocs:" + OneElement);
            Assert.Equal("DOT", Adhocs(app).Rows[0]["AdhocValue"]);
            // The selection still holds both elements.
            Assert.Equal(2, Field<XmlDocument>(app.MainForm, "SelectedElementsDoc").SelectNodes("/Elements/Element").Count);

            // A new design file drops the selection.
            Deliver(messages, "SystemNewDesignFile");
            Assert.Null(Field<XmlDocument>(app.MainForm, "SelectedElementsDoc"));
        }
        finally { Close(app, startup); }
    }

    [Fact]
    public void Unreadable_selection_leaves_no_selection()
    {
        var app = Start(out var startup, out var messages);
        try
        {
            // An Elements root with no children is taken as no selection, and the saved XML is
            // left empty.
            Deliver(messages, "FinishCommand_SelectElements:<Elements />");
            Assert.Null(Field<XmlDocument>(app.MainForm, "SelectedElementsDoc"));
            Assert.Equal("", Field<string>(app.MainForm, "SavedElementsXml"));
        }
        finally { Close(app, startup); }
    }

    [Fact]
    public void RunMessage_exit_closes_the_program_and_unknown_commands_answer_empty()
    {
        var app = Start(out var startup, out var messages);
        try
        {
            Assert.Equal("", messages.RunMessage("NoSuchCommand"));
            // An unknown command returns empty without starting the message timer.
            Assert.False(messages.MessageTimer.Enabled);
            startup.Show();
            // ExitApplication disposes the startup form.
            messages.RunMessage("ExitApplication");
            Assert.True(startup.IsDisposed);
        }
        finally { Close(app, startup); }
    }
}
