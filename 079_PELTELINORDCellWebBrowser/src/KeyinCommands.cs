/*
 * Opens a single shared cell browser window from key-in commands. Each command picks a page
 * resource and passes it to ShowCellWebBrowser. The first call creates, attaches and shows the
 * window. Later calls, while it stays open, load the new page into that same window.
 */
using Bentley.DgnPlatformNET;
using Bentley.MstnPlatformNET;

namespace PELTELIN.ORD.CellWebBrowser
{
    internal class KeyinCommands
    {
        /// <summary>
        /// Set when the window opens and cleared by the window's FormClosed handler; it decides
        /// whether the next call builds a new window or reuses the field below.
        /// </summary>
        public static bool IsWindowRunning = false;
        static PELTELINCellWebBrowser browser;
        public static void BrowseRoadway(string upparsed)
        {
            ShowCellWebBrowser(CellWebBrowser.Properties.Resources.BrowseRoadwayPage);
        }
        public static void BrowseRightOfWay(string upparsed)
        {
            ShowCellWebBrowser(CellWebBrowser.Properties.Resources.BrowseRightOfWayPage);
        }
        public static void BrowseStructures(string upparsed)
        {
            ShowCellWebBrowser(CellWebBrowser.Properties.Resources.BrowseStructuresPage);
        }
        public static void BrowsePhotogrammetry(string upparsed)
        {
            ShowCellWebBrowser(CellWebBrowser.Properties.Resources.BrowsePhotogrammetryPage);
        }
        static void ShowCellWebBrowser(string page)
        {
            if (!IsWindowRunning)
            {
                browser = new PELTELINCellWebBrowser(page);
                browser.AttachAsTopLevelForm(Program.Instance, true);
                browser.Show();
                IsWindowRunning = true;
            }
            else
            {
                if (browser != null)
                {
                    browser.Page = page;
                    browser.LoadPage();
                }
            }
        }
    }
}
