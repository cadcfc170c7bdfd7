/*
 * Hosts an embedded web browser with a toolbar, an address combo and a File menu, and places the
 * form from saved settings. Addresses arrive through StartBrowserCommand, which holds the text on
 * a timer so that ParseAndNavigate runs on the next tick. ParseAndNavigate picks a web address or
 * an existing file, splits off a trailing "#bookmark", and hands the result to Navigate. A
 * bookmark waits in NAVIGATE_TO_BOOKMARK: Navigated adds it to the address shown, and
 * DocumentCompleted scrolls to the matching anchor and then clears it. Links using the "bradelio:"
 * scheme are cancelled in Navigating and sent to the application as keyins. Closing the form only
 * hides it unless the application is exiting.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace APP.Bradelio.Browser
{
    internal partial class BrowserForm : Form
    {
        /// <summary>
        /// Requested visibility read from settings by LoadBrowser; it is not kept in step with Show
        /// or Hide afterwards.
        /// </summary>
        internal bool BrowserVisible = false;

        /// <summary>
        /// Becomes true at the first Navigated event; until then, empty status text is ignored so
        /// the " Blank Page" label stays.
        /// </summary>
        internal bool DocumentLoaded = false;
        internal string ApplicationWindow = "0";
        internal Point BrowserLocation = new Point(0,0);
        internal Size BrowserSize = new Size(0,0);
        /// <summary>
        /// True until Navigate runs for the first time. While it is true, an address of two or
        /// fewer characters loads a blank page instead of keeping the current one.
        /// </summary>
        internal bool BlankPage = true;
        /// <summary>
        /// Cleared by the second and later calls to Navigate; Navigated reads it when handling
        /// "mailto:" addresses.
        /// </summary>
        internal bool PreviousPageWasBlank = true;
        /// <summary>
        /// Bookmark waiting to be applied: set by ParseAndNavigate, added to the address in
        /// Navigated, consumed and cleared in DocumentCompleted.
        /// </summary>
        string NAVIGATE_TO_BOOKMARK = "";

        private Application App;


        ////////////////////////////////////////////////////////////////////
        #region INTERNAL ROUTINES
        internal BrowserForm(Application app)
        {
            App = app;
            InitializeComponent();
            
            // These handlers are attached after InitializeComponent, because the controls they use
            // are created there.
            webBrowser1.StatusTextChanged += new EventHandler(this.webBrowser1_StatusTextChanged);
            webBrowser1.Navigating += new WebBrowserNavigatingEventHandler(webBrowser1_Navigating);
            webBrowser1.Navigated += new WebBrowserNavigatedEventHandler(webBrowser1_Navigated);            

            bAddress.ComboBoxEx.KeyDown += new KeyEventHandler(ComboKeyDown);
            bAddress.ComboBoxEx.SelectedIndexChanged += new EventHandler(ComboSelectionChanged);

            // Opens the File drop-down about 50 ms after a click on the menu title; see
            // MNU_File_Click.
            MenuPopupTimer = new Timer();
            MenuPopupTimer.Interval = 50;
            MenuPopupTimer.Enabled = false;
            MenuPopupTimer.Tick += new EventHandler(MenuPopupTimer_Tick);

            // Defers navigation by about 50 ms so that it runs from a timer tick and not inside
            // the combo or caller event.
            StartBrowserCommandTimer = new Timer();
            StartBrowserCommandTimer.Interval = 50;
            StartBrowserCommandTimer.Enabled = false;
            StartBrowserCommandTimer.Tick += new EventHandler(StartBrowserCommandTimer_Tick);
        }

        protected override bool ProcessCmdKey(ref Message m, Keys keyData)
        {
            // Escape goes through Close, so BrowserForm_FormClosing decides whether the form is
            // only hidden.
            if (keyData == Keys.Escape)
            {
                this.Close();
                return true;
            }

            return base.ProcessCmdKey(ref m, keyData);
        }
        #endregion
        ////////////////////////////////////////////////////////////////////
        #region POSITION ROUTINES
        internal void LoadBrowser()
        {
            App.AppendToStartupLog("--------------------------------------------------------------------------------------\r\n");
            App.AppendToStartupLog("-- Browser\r\n");
            App.AppendToStartupLog("--------------------------------------------------------------------------------------\r\n");
            try
            {
                int Settings_X = 0;
                int Settings_Y = 0;
                int Settings_Width = 0;
                int Settings_Height = 0;
                bool Settings_Visible = false;

                // Per-user settings come first. Shared settings are read only when the user store
                // returns false.
                if (!App.UserSettings.GetBrowserFormSettings(ref Settings_X, ref Settings_Y, ref Settings_Width, ref Settings_Height, ref Settings_Visible))
                {
                    App.Settings.GetBrowserFormSettings(ref Settings_X, ref Settings_Y, ref Settings_Width, ref Settings_Height, ref Settings_Visible);
                }

                BrowserLocation = new Point(Settings_X, Settings_Y);
                BrowserSize = new Size(Settings_Width, Settings_Height);
                BrowserVisible = Settings_Visible;

                // The form's handle is passed to the application so the form becomes owned by it
                // and pinned at its top-left corner.
                App.SendMessage("SetAppWindowOwned:" + this.Handle.ToString());
                App.SendMessage("AddPinnedWindow:" + this.Handle.ToString() + ",TopLeft");

                // Size is set before placement, so SetAnchoredLocation works with the final size.
                Size = BrowserSize;
                App.SetAnchoredLocation(this, "TopLeft", BrowserLocation.X, BrowserLocation.Y);

                if (!App.UseAutohide && BrowserVisible)
                    Show();
            }
            catch { }

            App.AppendToStartupLog("      Location: ");
            App.AppendToStartupLog(BrowserLocation.ToString() + ", ");
            App.AppendToStartupLog(BrowserSize.ToString() + ", ");
            App.AppendToStartupLog("Visible={" + BrowserVisible.ToString() + "}" + "\r\n\r\n");
        }

        internal void RestorePosition()
        {
            // These defaults are kept only if GetBrowserFormSettings leaves the ref values
            // unchanged. Unlike LoadBrowser, per-user settings are not read here.
            int Settings_X = 100;
            int Settings_Y = 100;
            int Settings_Width = 400;
            int Settings_Height = 400;
            bool Settings_Visible = false;

            App.Settings.GetBrowserFormSettings(ref Settings_X, ref Settings_Y, ref Settings_Width, ref Settings_Height, ref Settings_Visible);

            Size = new Size(Settings_Width, Settings_Height);
            App.SetAnchoredLocation(this, "TopLeft", Settings_X, Settings_Y);

            // The non-short-circuit & gives the same result as && here, because both operands are
            // plain bools.
            if (!App.UseAutohide & Settings_Visible)
                Show();
            else
                return;
        }

        private void BrowserForm_VisibleChanged(object sender, EventArgs e)
        {
            try
            {
                // A drop-down that is left open would otherwise stay on screen after the form is
                // hidden.
                if (!this.Visible)
                    MNU_File.HideDropDown();
            }
            catch { }
        }


        #endregion
        ////////////////////////////////////////////////////////////////////
        #region NAVIGATION EVENTS
        private void webBrowser1_StatusTextChanged(object sender, EventArgs e)
        {
            // Before the first page has arrived, empty status text is ignored, so the label keeps
            // " Blank Page".
            if (!DocumentLoaded && webBrowser1.StatusText == "")
                return;

            lblStatus.Text = " " + webBrowser1.StatusText;
        }

        private void ComboKeyDown(object sender, KeyEventArgs e)
        {
            // Only Return starts navigation; other keys just edit the combo text.
            if (e.KeyCode == Keys.Return)
                this.StartBrowserCommand(bAddress.ControlText);
        }

        private void ComboSelectionChanged(object sender, EventArgs e)
        {
            // Picking a history entry navigates at once, using the combo's current text.
            this.StartBrowserCommand(bAddress.ControlText);
        }

        /**********************************************************************/
        internal string StartBrowserCommand(string url)
        {
            // The address rides on the timer's Tag. A second call before the tick replaces it, so
            // only the latest address is navigated. The returned empty string carries no result.
            StartBrowserCommandTimer.Tag = url;
            StartBrowserCommandTimer.Start();
            return "";
        }

        private void StartBrowserCommandTimer_Tick(object sender, EventArgs e)
        {
            // The timer is stopped first so each request fires only once.
            StartBrowserCommandTimer.Stop();

            if (App.UseAutohide)
            {
                if (App.TabList != null)
                    App.TabList.Hide();

                if (App.TreeViews != null)
                    App.TreeViews.HideTreeViews();
            }

            // In autohide mode the tab list and tree views are hidden before the page is shown.
            this.ParseAndNavigate(StartBrowserCommandTimer.Tag.ToString());
        }

        /**********************************************************************/
        private void ParseFileUrlBookmark(ref string url, out string page_bookmark)
        {
            // A bookmark is split off only when the last "#" comes after the last "." and is not
            // the first character. For example, "C:\docs\page.htm#intro" becomes
            // "C:\docs\page.htm" with bookmark "intro". "C:\a#b\page.htm" stays whole, because its
            // "#" comes before the dot. A trailing "#" is removed and leaves an empty bookmark.
            page_bookmark = "";

            string file_url = url;
            int hash_position = url.LastIndexOf("#");
            int dot_position = url.LastIndexOf(".");

            if (hash_position > 0 && hash_position > dot_position)
            {
                //remove page_bookmark
                file_url = url.Substring(0, hash_position);

                //extract page_bookmark
                if (url.Length > hash_position + 1)
                    page_bookmark = url.Substring(hash_position + 1);
            }

            url = file_url;
        }

        private void ParseFileUrlPrefix(ref string url, out string url_prefix, out bool mhtml_tag, out bool file_tag)
        {
            url_prefix = "";
            mhtml_tag = false;
            file_tag = false;

            string file_url = url;
            // The prefix tests are case-insensitive, but the returned prefix keeps the caller's
            // casing.
            string url_tmp = url.ToUpper();

            // "MHTML:FILE:" must be tested before "MHTML:", or it would be taken as a plain MHTML
            // prefix. It cannot match "FILE:", because it starts with "MHTML".
            if (url_tmp.StartsWith("FILE:"))
            {
                url_prefix = url.Substring(0, 5);
                file_url = url.Substring(5);

                file_tag = true;
            }
            else if (url_tmp.StartsWith("MHTML:FILE:"))
            {
                url_prefix = url.Substring(0, 11);
                file_url = url.Substring(11);

                file_tag = true;
                mhtml_tag = true;
            }
            else if (url_tmp.StartsWith("MHTML:"))
            {
                url_prefix = url.Substring(0, 6);
                file_url = url.Substring(6);

                mhtml_tag = true;
            }

            if (file_tag && file_url.IndexOf(':') >= 0)   //strip leading "/" or "\" before a path that holds a colon
            {
                file_url = file_url.TrimStart(new char[] { '/', '\\' });
            }

            url = file_url;
        }

        /**********************************************************************/
        private string ParseAndNavigate(string url)
        {
            // A bookmark left from an earlier request is dropped before this one is parsed.
            NAVIGATE_TO_BOOKMARK = "";
            try
            {
                string url1 = url.Trim();

                // Two or fewer characters, after trimming, count as no address.
                if (url1.Length <= 2)
                {
                    //nothing to search, load blank page
                    if (BlankPage)
                    {
                        this.Navigate("");
                        return "";
                    }

                    //do not reload the current webpage if it is not blank
                    this.Show();
                    this.Focus();
                    this.webBrowser1.Focus();
                    return "";
                }

                int hash_position = -1;
                int dot_position = -1;

                //take the first legitimate url
                if (url1.IndexOf(";") >= 0)
                {
                    bool first_item_is_legit = false;
                    string[] items = url1.Split(new char[] { ';' });

                    foreach (string t in items)
                    {
                        try
                        {
                            string t_upper = t.ToUpper();

                            if (t_upper.StartsWith("HTTP://"))
                            {
                                url1 = t;
                                first_item_is_legit = true;
                                break;
                            }
                            else if (t_upper.StartsWith("WWW."))
                            {
                                url1 = t;
                                first_item_is_legit = true;
                                break;
                            }
                            else //FILE
                            {
                                string t1 = t;

                                hash_position = t1.LastIndexOf("#");
                                dot_position = t1.LastIndexOf(".");

                                if (hash_position > 0 && hash_position > dot_position)
                                {
                                    t1 = t1.Substring(0, hash_position);
                                }

                                // The bookmark is removed only for the existence test. url1 keeps
                                // the full item, and the bookmark is parsed again below.
                                if (System.IO.File.Exists(t1))
                                {
                                    url1 = t;
                                    first_item_is_legit = true;
                                    break;
                                }
                            }
                        }
                        catch { }
                    }

                    if (!first_item_is_legit)
                    {
                        this.Navigate("");
                        return "";
                    }
                }

                string url_upper = url1.ToUpper();

                //url
                if (url_upper.StartsWith("HTTP://"))
                {
                    this.Navigate(url1);
                    return "";
                }

                //url
                if (url_upper.StartsWith("WWW."))
                {
                    this.Navigate(url1);
                    return "";
                }

                string page_bookmark = "";
                this.ParseFileUrlBookmark(ref url1, out page_bookmark);

                // This uppercase copy is not read again below.
                url_upper = url1.ToUpper();

                string url_prefix = "";
                bool mhtml_tag;
                bool file_tag;
                this.ParseFileUrlPrefix(ref url1, out url_prefix, out mhtml_tag, out file_tag);

                // The first two characters are kept as they are, and doubled slashes are collapsed
                // only after them. For example, "\\srv\\d\a.htm" keeps its leading "\\" and
                // becomes "\\srv\d\a.htm". If fewer than two characters remain, Substring throws
                // and the catch below loads the blank page.
                url1 = url1.Substring(0, 2) + url1.Substring(2).Replace("//", "/");
                url1 = url1.Substring(0, 2) + url1.Substring(2).Replace("\\\\", "\\");

                // Any path that does not resolve to an existing file shows the blank page instead
                // of an error page.
                if (url1 == "" || !System.IO.File.Exists(url1))
                {
                    this.Navigate("");
                    return "";
                }

                // The bookmark is stored before Navigate, so that Navigated and DocumentCompleted
                // can find it.
                if(page_bookmark != "")
                    NAVIGATE_TO_BOOKMARK = page_bookmark;

                this.Navigate(url1);

                return "";
            }
            catch { this.Navigate(""); }

            return "";
        }

        private void Navigate(string url)
        {
            try
            {
                // The form is shown before every navigation, including navigation to the blank
                // page.
                this.Show();

                string url1 = url.Trim();

                // An empty address is sent to the browser as "ABOUT:BLANK".
                if (url1 == "")
                    url1 = "ABOUT:BLANK";

                // Only the first navigation shows " Connecting..."; every later one clears
                // PreviousPageWasBlank instead.
                if (BlankPage)
                    lblStatus.Text = " Connecting...";
                else
                    this.PreviousPageWasBlank = false;

                try
                {
                    // The combo is set here only for the blank page. Other addresses reach the
                    // combo from webBrowser1_Navigated.
                    if (url1.ToUpper() == "ABOUT:BLANK")
                        bAddress.ControlText = url1;

                    webBrowser1.Navigate(url1);
                }
                catch { }

                // BlankPage is cleared even if the browser call above threw.
                BlankPage = false;
            }
            catch { }

            try
            {
                this.Focus();
            }
            catch { }
        }

        private void webBrowser1_Navigating(object sender, WebBrowserNavigatingEventArgs e)
        {
            try
            {
                string url = e.Url.ToString();
                // Links whose scheme is "bradelio:" never load as pages. They run application
                // commands, but only when the page holding the link passes the licensing check on
                // its own HTML.
                if (url.ToUpper().StartsWith("BRADELIO:"))
                {
                    if (App.Licensing.ValidateHtmlDocument(webBrowser1.DocumentText))
                    {
                        // The scheme and its colon are dropped, then one leading slash if present.
                        // For example "bradelio:/zoom%20in" runs "zoom in".
                        // Only "%20" is unescaped. Other escapes reach the command as written.
                        if (url.Length > 9)
                        {
                            // Nine characters is the length of "bradelio:", so a link with nothing
                            // after the scheme does nothing.
                            string url1 = url.Substring(9);
                            if (url1.StartsWith("/"))
                                url1 = url1.Substring(1);
                            url1 = url1.Replace("%20", " ");

                            App.SendAppKeyin(url1);

                            // The click is counted under the file name of the page holding the
                            // link, not under the command.
                            string page_name = System.IO.Path.GetFileName(webBrowser1.Url.ToString());
                            App.UpdateClickCount("HTM", page_name);
                        }
                    }
                    else
                    {
                        // A page that fails the check triggers the default command instead of the
                        // keyin.
                        App.PostMessage("StartDefaultCommand");
                    }

                    // Every "bradelio:" link is cancelled, whether or not the page passed the
                    // check.
                    e.Cancel = true;
                    return;
                }
            }
            catch
            {
                // On this path, e.Cancel is not set.
                App.PostMessage("StartDefaultCommand");
                return;
            }
        }

        private void webBrowser1_Navigated(object sender, WebBrowserNavigatedEventArgs e)
        {
            try
            {
                string url1 = e.Url.ToString().Trim();

                // The pending bookmark is added to the displayed address, so the combo and its
                // history show "page#bookmark".
                if (NAVIGATE_TO_BOOKMARK != "")
                    url1 = url1 + "#" + NAVIGATE_TO_BOOKMARK;

                string url2 = url1.ToUpper();

                this.DocumentLoaded = true;

                if (url2.StartsWith("MAILTO:"))
                {
                    // A "mailto:" address is navigated again only while PreviousPageWasBlank is
                    // still true. It is never added to the address history.
                    if (PreviousPageWasBlank)
                        this.Navigate(url1);

                    return;
                }

                bool comboentry_found = false;

                // Entries are compared trimmed and case-insensitively, so "C:\A.HTM" matches
                // "c:\a.htm ". Items are read as strings, and a non-string item throws into the
                // catch below. The blank-page test sits inside the loop, so with an empty list
                // "about:blank" is still added.
                foreach (string t in this.bAddress.Items)
                {
                    string comboentry1 = t.Trim().ToUpper();

                    if (url2 == "ABOUT:BLANK")
                    {
                        comboentry_found = true;
                        break;
                    }

                    if (url2 == comboentry1)
                    {
                        comboentry_found = true;
                        break;
                    }
                }

                // The blank page never overwrites the address text.
                if (url2 != "ABOUT:BLANK")
                    bAddress.ControlText = url1;

                if (!comboentry_found)
                    bAddress.Items.Add(url1);
            }
            catch
            {
                App.PostMessage("StartDefaultCommand");
            }
        }
        #endregion
        ////////////////////////////////////////////////////////////////////
        #region BOOKMARK ROUTINES
        private HtmlElement GetBookmarkElement(HtmlElement current_element, string bookmark_name)
        {
            // Depth-first search for an <a> element whose name attribute equals the bookmark,
            // ignoring case. A null element or any DOM error yields null.
            try
            {
                if (current_element.TagName.ToUpper() == "A" && current_element.GetAttribute("name").ToUpper() == bookmark_name.ToUpper())
                    return current_element;

                foreach (HtmlElement e in current_element.All)
                {
                    HtmlElement test_element = GetBookmarkElement(e, bookmark_name);
                    if (test_element != null)
                        return test_element;
                }
            }
            catch { }

            return null;
        }

        private void webBrowser1_DocumentCompleted(object sender, WebBrowserDocumentCompletedEventArgs e)
        {
            // Runs once per completed document. The bookmark is cleared whether or not a matching
            // anchor is found.
            if (NAVIGATE_TO_BOOKMARK != "")
            {
                HtmlElement found_element = GetBookmarkElement(this.webBrowser1.Document.Body, NAVIGATE_TO_BOOKMARK);

                if (found_element != null)
                    found_element.ScrollIntoView(true);

                NAVIGATE_TO_BOOKMARK = "";
            }
        }

        #endregion
        ////////////////////////////////////////////////////////////////////
        #region FORM EVENTS
        private void BrowserForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Only while the application is exiting does the form really close; otherwise it is
            // hidden and the close is cancelled.
            if (App.ExitingApplication)
                return;

            this.Hide();
            e.Cancel = true;

            // In autohide mode, hiding the browser also posts the default command.
            if (App.UseAutohide)
                App.PostMessage("StartDefaultCommand");
        }
        #endregion
        ////////////////////////////////////////////////////////////////////
        #region WEB BROWSER EVENTS
        private void PageBack()
        {
            // Failures, such as having no history to go back to, are swallowed. The same holds for
            // each wrapper below.
            try { webBrowser1.GoBack(); }
            catch (Exception) { }
        }

        private void PageForward()
        {
            try { webBrowser1.GoForward(); }
            catch (Exception) { }
        }

        private void PageRefresh()
        {
            try { webBrowser1.Refresh(); }
            catch (Exception) { }
        }

        private void PageStop()
        {
            try { webBrowser1.Stop(); }
            catch (Exception) { }
        }

        private void PageSearch()
        {
            try { webBrowser1.GoSearch(); }
            catch (Exception) { }
        }

        private void PageHome()
        {
            try { webBrowser1.GoHome(); }
            catch (Exception) { }
        }

        private void PagePrint()
        {
            try { webBrowser1.ShowPrintDialog(); }
            catch (Exception) { }
        }

        private void PagePrintPreview()
        {
            try { webBrowser1.ShowPrintPreviewDialog(); }
            catch (Exception) { }
        }
        #endregion
        ////////////////////////////////////////////////////////////////////
        #region MENU AND TOOLBAR EVENTS

        private void MNU_File_Back_Click(object sender, EventArgs e)
        {
            this.PageBack();
        }

        private void MNU_File_Forward_Click(object sender, EventArgs e)
        {
            this.PageForward();
        }

        private void MNU_File_Refresh_Click(object sender, EventArgs e)
        {
            this.PageRefresh();
        }

        private void MNU_File_Stop_Click(object sender, EventArgs e)
        {
            this.PageStop();
        }

        private void MNU_File_Search_Click(object sender, EventArgs e)
        {
            this.PageSearch();
        }

        private void MNU_File_Home_Click(object sender, EventArgs e)
        {
            this.PageHome();
        }

        private void MNU_File_Print_Click(object sender, EventArgs e)
        {
            this.PagePrint();
        }

        private void MNU_File_PrintPreview_Click(object sender, EventArgs e)
        {
            this.PagePrintPreview();
        }

        private void MNU_File_Close_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void BarItemClick(object sender, EventArgs e)
        {
            try
            {
                DevComponents.DotNetBar.BaseItem Item = sender as DevComponents.DotNetBar.BaseItem;
                // Dispatch uses the item's Name, not its Text or GlobalName. Names without a case
                // here are ignored.
                if (Item == null) return;

                switch (Item.Name)
                {
                    case "bBack":
                        this.PageBack();
                        break;

                    case "bForward":
                        this.PageForward();
                        break;

                    case "bStop":
                        this.PageStop();
                        break;

                    case "bRefresh":
                        this.PageRefresh();
                        break;

                    case "bSearch":
                        this.PageSearch();
                        break;
                    case "bHome":
                        this.PageHome();
                        break;
                }
            }
            catch { }
        }

        private Timer MenuPopupTimer;

        private void MNU_File_Click(object sender, EventArgs e)
        {
            // The drop-down is opened from a timer tick, 50 ms later, and only when the menu title
            // is not already pressed.
            if (!MNU_File.Pressed)
                MenuPopupTimer.Start();
        }

        private Timer StartBrowserCommandTimer;

        private void MenuPopupTimer_Tick(object sender, EventArgs e)
        {
            MenuPopupTimer.Stop();
            MNU_File.ShowDropDown();
        }
        #endregion
    }
}
