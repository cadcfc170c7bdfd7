/*
 * Builds and manages tree view windows described by the template nodes in App.Settings.
 * LoadTreeViews has to run first: it creates TreeViewForms and, for each template node, merges
 * template attributes with per-user overrides and config values, decides whether the view is
 * active from a comma-separated name list, and keeps only forms whose tree loaded. The other
 * methods walk that list: StartTreeViewCommand hands a command to a matching active form,
 * HideTreeViews and CloseTreeViews hide or close each form, and RestorePositions resets sizes and
 * locations from the template. SetActiveTreeViews stores the name list on App, where the next
 * LoadTreeViews reads it before falling back to config. Errors are caught per form, so one failing
 * form does not stop work on the rest.
 */
using System;
using System.Windows.Forms;
using System.Xml;


using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;
using BRIVABEX.Helpers;
using System.Collections;

namespace APP.Bradelio.TreeViews
{
    internal class TreeViews
    {
        /// <summary>
        /// Holds only TreeViewForm instances whose LoadTreeView returned true; it is null until
        /// LoadTreeViews runs.
        /// </summary>
        internal System.Collections.ArrayList TreeViewForms;
        private Application App;

        internal TreeViews(Application app)
        {
            App = app;
        }

        /// <summary>
        /// Matches names case-insensitively after trimming the argument, so " layers " finds a form
        /// named "Layers". TreeViewActive is the text of a bool, "True" or "False", which
        /// upper-cases to the "TRUE" checked below. Returns the first match's result, or "ERROR"
        /// when no active form matches.
        /// </summary>
        internal string StartTreeViewCommand(string treeview_name)
        {
            // In autohide mode the other command windows are hidden before the command starts.
            if (App.UseAutohide)
            {
                App.HideAllCommandWindows();
            }

            treeview_name = treeview_name.Trim().ToUpper();

            foreach (Object object_loopVariable in TreeViewForms)
            {
                try
                {
                    TreeViewForm x = object_loopVariable as TreeViewForm;
                    if (x != null && x.TreeViewName.ToUpper() == treeview_name && x.TreeViewActive.ToUpper() == "TRUE")
                    {
                        return x.StartTreeViewCommand();
                    }
                }
                catch
                {
                }
            }

            return "ERROR";

        }

        internal void HideTreeViews()
        {
            //hide anything that is showing
            foreach (Object object_loopVariable in TreeViewForms)
            {
                // A failure on one form is ignored so the remaining forms are still hidden.
                try
                {
                    TreeViewForm x = object_loopVariable as TreeViewForm;
                    if (x != null)
                    {
                        x.Hide();
                    }
                }
                catch
                {
                }
            }
        }

        internal void CloseTreeViews()
        {
            foreach (Object object_loopVariable in TreeViewForms)
            {
                // Closed forms stay in TreeViewForms; this method does not remove them.
                try
                {
                    TreeViewForm x = object_loopVariable as TreeViewForm;
                    if (x != null)
                    {
                        x.Close();
                    }
                }
                catch
                {
                }
            }
        }

        internal void SetActiveTreeViews(string treeview_list)
        {
            // Only stored here; it takes effect on the next LoadTreeViews call.
            App.ActiveTreeViewsList = treeview_list.Trim();
        }

        internal void LoadTreeViews()
        {
            App.AppendToStartupLog("--------------------------------------------------------------------------------------\r\n");
            App.AppendToStartupLog("-- TreeViews\r\n");
            App.AppendToStartupLog("--------------------------------------------------------------------------------------\r\n");

            try
            {
                // Replaced on every call, so a repeated load drops earlier forms from the list
                // without closing them here.
                TreeViewForms = new System.Collections.ArrayList();

                string menu_masks = "";
                // A list set through SetActiveTreeViews takes precedence; the config value is read
                // only when that is empty.
                if (App.ActiveTreeViewsList != "")
                {
                    menu_masks = App.ActiveTreeViewsList;
                }

                if (menu_masks == "")
                {
                    menu_masks = App.ExpandConfigValue("BRADELIO_UI_TREEVIEWS_ACTIVE").Trim();
                }

                string[] masks = null;
                if (menu_masks != "")
                {
                    // For example "Layers, pipes" becomes ["LAYERS", "PIPES"]; an empty entry such
                    // as in "A,,B" becomes "" and matches nothing, since nameless nodes are
                    // skipped.
                    masks = menu_masks.Split(',');
                    if (masks != null)
                    {
                        for (int i = 0; i <= masks.Length - 1; i++)
                        {
                            masks[i] = masks[i].Trim().ToUpper();
                        }
                    }
                }

                foreach (XmlNode ThisNode in App.Settings.GetTreeViewNodes())
                {
                    try
                    {

                        // Nodes without a name attribute are skipped entirely and produce no form.
                        string treeview_name = XmlHelper.GetAttributeValue(ThisNode, "name");
                        treeview_name = treeview_name.Trim();
                        if (treeview_name == "")
                        {
                            continue;
                        }

                        string search = XmlHelper.GetInnerText(ThisNode, "./Search");
                        string items = XmlHelper.GetInnerText(ThisNode, "./Items");

                        // Template defaults: coordinates and size 0, active true, visible false.
                        int x = XmlHelper.GetAttributeValueAsInt(ThisNode, "x", 0);
                        int y = XmlHelper.GetAttributeValueAsInt(ThisNode, "y", 0);
                        int w = XmlHelper.GetAttributeValueAsInt(ThisNode, "w", 0);
                        int h = XmlHelper.GetAttributeValueAsInt(ThisNode, "h", 0);

                        bool active = XmlHelper.GetAttributeValueAsBool(ThisNode, "active", true);
                        bool visible = XmlHelper.GetAttributeValueAsBool(ThisNode, "visible", false);

                        if (App.UserSettings.Doc != null)
                        {
                            // User values override the template, but only x, y, w and h fall back
                            // to the template values; a missing active or visible attribute
                            // reverts to true and false, not to the template setting.
                            XmlNode user_node = App.UserSettings.GetTreeViewNode(treeview_name);
                            if (user_node != null)
                            {
                                x = XmlHelper.GetAttributeValueAsInt(user_node, "x", x);
                                y = XmlHelper.GetAttributeValueAsInt(user_node, "y", y);
                                w = XmlHelper.GetAttributeValueAsInt(user_node, "w", w);
                                h = XmlHelper.GetAttributeValueAsInt(user_node, "h", h);

                                active = XmlHelper.GetAttributeValueAsBool(user_node, "active", true);
                                visible = XmlHelper.GetAttributeValueAsBool(user_node, "visible", false);
                            }
                        }

                        // A non-empty config value, e.g. BRADELIO_UI_TREEVIEW_LAYERS_SEARCH,
                        // replaces the template text entirely. Otherwise the template text is
                        // expanded as a config expression.
                        string search_key = "BRADELIO_UI_TREEVIEW_" + treeview_name.Trim().ToUpper() + "_SEARCH";
                        string search_val = App.ExpandConfigValue(search_key);
                        if (search_val.Length > 0)
                        {
                            search = search_val;
                        }
                        else
                        {
                            search = App.ExpandConfigExpression(search);
                        }

                        // Same rule as for the search text: a non-empty config value replaces the
                        // template text, otherwise the template text is expanded.
                        string items_key = "BRADELIO_UI_TREEVIEW_" + treeview_name.Trim().ToUpper() + "_ITEMS";
                        string items_val = App.ExpandConfigValue(items_key);
                        if (items_val.Length > 0)
                        {
                            items = items_val;
                        }
                        else
                        {
                            items = App.ExpandConfigExpression(items);
                        }


                        //override active if not found in list
                        if (masks != null && masks.Length > 0)
                        {
                            // Any non-empty mask list overrides both template and user active
                            // flags: with masks ["LAYERS"], "Layers" stays active and every other
                            // view becomes inactive.
                            active = false;
                            foreach (string mask in masks)
                            {
                                if (treeview_name.ToUpper() == mask)
                                {
                                    active = true;
                                    break;
                                }
                            }
                        }


                        // All properties are set before LoadTreeView so that loading works from
                        // the merged values.
                        TreeViewForm a_treeview = new TreeViewForm(App);
                        a_treeview.TreeViewName = treeview_name.Trim();
                        a_treeview.TreeViewSearch = search.Trim();
                        a_treeview.TreeViewItems = items.Trim();
                        a_treeview.TreeViewActive = active.ToString();
                        a_treeview.TreeViewLocation = new System.Drawing.Point(x, y);
                        a_treeview.TreeViewSize = new System.Drawing.Size(w, h);
                        a_treeview.TreeViewVisible = visible;

                        bool tree_loaded = false;
                        // Only active views with non-empty items text are loaded; others are
                        // logged with Loaded False and then discarded.
                        if (active && items != "")
                        {
                            tree_loaded = a_treeview.LoadTreeView();
                        }

                        // Read back after LoadTreeView, so the log shows the values as they stand
                        // after loading rather than the merged inputs.
                        System.Drawing.Point real_location = a_treeview.TreeViewLocation;
                        System.Drawing.Size real_size = a_treeview.TreeViewSize;
                        visible = a_treeview.TreeViewVisible;

                        App.AppendToStartupLog("- - - - - - - - - - - - - - - - - - - -\r\n");
                        App.AppendToStartupLog("-- -- TreeView [" + a_treeview.TreeViewName + "]\r\n");
                        App.AppendToStartupLog("- - - - - - - - - - - - - - - - - - - -\r\n");
                        App.AppendToStartupLog("      Location: ");
                        App.AppendToStartupLog(real_location.ToString() + ", ");
                        App.AppendToStartupLog(real_size.ToString() + ", ");
                        App.AppendToStartupLog("Visible={" + visible.ToString() + "}\r\n");
                        App.AppendToStartupLog("      Search: " + a_treeview.TreeViewSearch + "\r\n");
                        App.AppendToStartupLog("      Items: " + a_treeview.TreeViewItems + "\r\n");
                        App.AppendToStartupLog("      Active: " + a_treeview.TreeViewActive + "\r\n");
                        App.AppendToStartupLog("      Loaded: " + tree_loaded.ToString() + "\r\n");
                        App.AppendToStartupLog("      Found File Paths:\r\n");
                        App.AppendToStartupLog("      >>>>>>>>>>>>>>>>>>>>>>>>>>>\r\n");
                        // Errors while listing FoundFilePaths are ignored so the log closes its
                        // block and the form can still be kept.
                        try
                        {
                            foreach (string s in a_treeview.FoundFilePaths)
                            {
                                App.AppendToStartupLog("          " + s + "\r\n");
                            }
                        }
                        catch
                        {
                        }
                        App.AppendToStartupLog("      <<<<<<<<<<<<<<<<<<<<<<<<<<<\r\n");

                        // Only loaded forms are kept, so the other methods never see a form whose
                        // tree failed to load.
                        if (tree_loaded)
                        {
                            TreeViewForms.Add(a_treeview);
                        }
                    }
                    catch
                    {
                    }
                }
            }
            catch
            {
            }

            // A failure before or around the loop ends the whole load, leaving TreeViewForms with
            // whatever was added so far.
            App.AppendToStartupLog("\r\n");
        }

        /// <summary>
        /// Uses template nodes only, not user overrides. The 100/400 defaults apply only when no
        /// template node exists; once one exists, each missing attribute becomes 0, so a node with
        /// no w gets width 0.
        /// </summary>
        internal void RestorePositions()
        {
            foreach (TreeViewForm x in TreeViewForms)
            {
                //get the default
                int left = 100;
                int top = 100;
                int width = 400;
                int height = 400;
                bool visible = false;

                //look for template coords
                XmlNode awindow_node = App.Settings.GetTreeViewNode(x.TreeViewName);
                if (awindow_node != null)
                {
                    left = XmlHelper.GetAttributeValueAsInt(awindow_node, "x", 0);
                    top = XmlHelper.GetAttributeValueAsInt(awindow_node, "y", 0);
                    width = XmlHelper.GetAttributeValueAsInt(awindow_node, "w", 0);
                    height = XmlHelper.GetAttributeValueAsInt(awindow_node, "h", 0);
                    visible = XmlHelper.GetAttributeValueAsBool(awindow_node, "visible", false);
                }


                x.Size = new System.Drawing.Size(width, height);
                // Placement goes through App with a TopLeft anchor rather than setting Location
                // directly.
                App.SetAnchoredLocation(x, "TopLeft", left, top);

                // Uses the non-short-circuit & on two bools; a form is shown only when autohide is
                // off and the template marks it visible.
                if (!App.UseAutohide & visible)
                {
                    x.Show();
                }
            }

        }



    }
}
