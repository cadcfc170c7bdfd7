/*
 * Drives the cell web browser add-in through the Ustation dispatch and inspects the
 * PELTELINCellWebBrowser forms it leaves in Application.OpenForms. Each test starts from a reset
 * session with the add-in loaded. Dispose closes and disposes any browser still open, then resets
 * again, so the next test's single-window checks start from none. The add-in's static
 * IsWindowRunning flag is read by reflection to compare its own record of an open window with the
 * forms actually open. Parallel runs are off because the session and the open-form list are
 * process-wide.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Ustation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PELTELIN.ORD.CellWebBrowser.Tests
{
    /// <summary>The browse key-ins typed into ustation.exe's dispatch. Mono's WebBrowser opens but renders nothing.</summary>
    public class CellWebBrowserTests : IDisposable
    {
        /// <summary>
        /// The add-in DLL is looked up in the test output folder, so it must be copied there beside
        /// the tests.
        /// </summary>
        private static string AddIn => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PELTELIN.ORD.CellWebBrowser.dll");

        public CellWebBrowserTests()
        {
            Ustation.Ustation.Reset();
            // The path is quoted so a folder with spaces still reaches the load command as one
            // argument.
            Ustation.Ustation.Run("mdl load \"" + AddIn + "\"");
        }

        public void Dispose()
        {
            // Browsers() returns an array copy, so closing forms inside the loop doesn't change
            // the collection being walked.
            foreach (PELTELINCellWebBrowser form in Browsers())
            {
                form.Close();
                form.Dispose();
            }
            Ustation.Ustation.Reset();
        }

        private static PELTELINCellWebBrowser[] Browsers()
        {
            return Application.OpenForms.OfType<PELTELINCellWebBrowser>().ToArray();
        }

        private static bool IsWindowRunning()
        {
            // The field is static, hence the null target; the cast assumes it holds a bool.
            return (bool)typeof(PELTELINCellWebBrowser).Assembly.GetType("PELTELIN.ORD.CellWebBrowser.KeyinCommands")
                .GetField("IsWindowRunning").GetValue(null);
        }

        [Theory]
        [InlineData("BrowseRoadway", "Roadway.html")]
        [InlineData("BrowseRightOfWay", "RightOfWay.html")]
        [InlineData("BrowseStructures", "Structures.html")]
        [InlineData("BrowsePhotogrammetry", "Photogrammetry.html")]
        public void BrowseKeyin_OpensTheBrowserOnItsPage(string keyin, string page)
        {
            string output = Ustation.Ustation.Run("CellWebBrowser " + keyin);

            Assert.DoesNotContain("Key-in failed", output);
            // Assert.Single fails if the key-in opened no window or more than one.
            PELTELINCellWebBrowser browser = Assert.Single(Browsers());
            Assert.Equal(page, browser.Page);
            Assert.True(browser.Visible);
            Assert.True(IsWindowRunning());
        }

        [Fact]
        public void BrowseKeyin_RepointsTheOpenBrowserAndClosingLetsANewOneOpen()
        {
            Ustation.Ustation.Run("CellWebBrowser BrowseRoadway");
            PELTELINCellWebBrowser first = Assert.Single(Browsers());

            Ustation.Ustation.Run("CellWebBrowser BrowseStructures");
            // A second browse key-in reuses the open window and only changes its page.
            Assert.Same(first, Assert.Single(Browsers()));
            Assert.Equal("Structures.html", first.Page);

            first.Close();
            first.Dispose();
            // Closing the form clears the add-in's flag, which is what lets the next key-in build
            // a new window.
            Assert.False(IsWindowRunning());
            Ustation.Ustation.Run("CellWebBrowser BrowseRightOfWay");
            Assert.NotSame(first, Assert.Single(Browsers()));
        }

        [Fact]
        public void Navigating_IsCancelledOnceAfterACommandLink()
        {
            Ustation.Ustation.Run("CellWebBrowser BrowseRoadway");
            PELTELINCellWebBrowser browser = Assert.Single(Browsers());
            FieldInfo navigate = typeof(PELTELINCellWebBrowser).GetField("navigate", BindingFlags.Instance | BindingFlags.NonPublic);
            // Sets the private navigate flag to false before the two navigations, so the first
            // event meets that state.
            navigate.SetValue(browser, false);

            WebBrowserNavigatingEventArgs afterCommand = new WebBrowserNavigatingEventArgs(new Uri("file:///cell/bradelio:place cell"), "");
            // The handler is called by name with a null sender; the second navigation passing
            // shows the cancel applies to just one navigation.
            ModalDriver.Call(browser, "CellBrowser_Navigating", null, afterCommand);
            WebBrowserNavigatingEventArgs next = new WebBrowserNavigatingEventArgs(new Uri("file:///cell/Structures.html"), "");
            ModalDriver.Call(browser, "CellBrowser_Navigating", null, next);

            Assert.True(afterCommand.Cancel);
            Assert.False(next.Cancel);
        }
    }
}
