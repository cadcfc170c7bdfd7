using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Acad;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace SheetSetOrganizer.Tests
{
    /// <summary>
    /// The older organizer program run from its Main: each test answers the main window once it is shown (through
    /// the window's own message loop), then closes it, which ends Main.
    /// </summary>
    public class OrganizerProgramTests
    {
        private static readonly Assembly Program = typeof(SheetSetOrganizer.MainMenu).Assembly;

        /// <summary>Runs Main; the action gets the shown main window and its driver, and the window is closed after it.</summary>
        private static void RunProgram(Action<MainMenu, ModalDriver> action)
        {
            Exception failure = null;
            using (var driver = new ModalDriver())
            {
                driver.On<MainMenu>(form => form.BeginInvoke((Action)(() =>
                {
                    try { action(form, driver); }
                    catch (Exception e) { failure = e; }
                    finally
                    {
                        foreach (var f in Application.OpenForms.Cast<Form>().Where(f => f != form).ToList()) f.Dispose();
                        form.Close();
                    }
                })));
                var main = Program.GetType("SheetSetOrganizer.Program").GetMethod("Main", BindingFlags.Static | BindingFlags.NonPublic);
                main.Invoke(null, new object[] { new string[0] });
            }
            if (failure != null) throw new Exception("The main window's handler failed", failure);
        }

        private static T F<T>(object o, string name) => ModalDriver.Field<T>(o, name);

        [Fact]
        public void Main_ShowsTheOrganizerWindow_WithTheProjectMenusDisabledUntilAProjectIsOpen()
        {
            string title = null;
            bool plotEnabled = true, openEnabled = false;
            string[] menus = null;
            RunProgram((form, driver) =>
            {
                title = form.Text;
                menus = F<MenuStrip>(form, "menuStrip1").Items.Cast<ToolStripItem>().Select(i => i.Text.Replace("&", "")).ToArray();
                plotEnabled = F<ToolStripMenuItem>(form, "allSheetsToolStripMenuItem").Enabled;
                openEnabled = F<ToolStripMenuItem>(form, "projectToolStripMenuItem").Enabled;
            });
            Assert.Equal(new[] { "File", "Plot", "Create", "View", "Revisions", "Tools", "Settings", "Help" }, menus);
            Assert.False(plotEnabled);
            Assert.True(openEnabled);
            Assert.NotEmpty(title);
        }
    }
}
