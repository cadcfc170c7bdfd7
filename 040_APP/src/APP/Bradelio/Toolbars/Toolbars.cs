/*
 * Builds one ToolbarForm per toolbar node from App.Settings, merging the shared node, a
 * user-settings node of the same name, and configuration variables named after the toolbar. Only
 * toolbars whose LoadToolbar returns true are kept in ToolbarForms. RefreshToolbars, HideToolbars,
 * CloseToolbars, RestorePositions and GetKeyinFromShortcut all walk that list. LoadToolbars must
 * run first, because ToolbarForms is null until it does. Each toolbar's resolved settings are
 * written to the startup log.
 */
using System;
using System.Drawing;
using System.Xml;
using System.Windows.Forms;
using System.Collections;
using BRIVABEX.Helpers;

namespace APP.Bradelio.Toolbars
{
	internal class Toolbars
	{
		/// <summary>
		/// Null until LoadToolbars runs; after that it holds only the toolbars that loaded, in
		/// settings order.
		/// </summary>
		internal System.Collections.ArrayList ToolbarForms;

		private Application App;
		
		internal Toolbars(Application app)
		{
			App = app;
		}

	    /// <summary>
	    /// The list is read only by the next LoadToolbars; an empty string falls back to
	    /// BRADELIO_UI_TOOLBARS_ACTIVE.
	    /// </summary>
	    internal void SetActiveToolbars(string toolbar_list)
        {
            App.ActiveToolbarsList = toolbar_list;
        }

	    internal void LoadToolbars()
		{
            App.AppendToStartupLog("--------------------------------------------------------------------------------------\r\n");
            App.AppendToStartupLog("-- Toolbars\r\n");
            App.AppendToStartupLog("--------------------------------------------------------------------------------------\r\n");
			
            try
			{
				ToolbarForms = new ArrayList();

                string toolbar_list_string = "";

                // A list set through SetActiveToolbars wins over the configured
                // BRADELIO_UI_TOOLBARS_ACTIVE value.
                if (App.ActiveToolbarsList != "")
                {
                    toolbar_list_string = App.ActiveToolbarsList;
                }

                if (toolbar_list_string == "")
                {
                    toolbar_list_string = App.ExpandConfigValue("BRADELIO_UI_TOOLBARS_ACTIVE").Trim();
                }

				string[] toolbar_list = null;

                if (toolbar_list_string != "")
                {
                    // Entries are trimmed and uppercased so they can be compared below against
                    // each toolbar name.ToUpper().
                    toolbar_list = toolbar_list_string.Split(new char[] { ',' });

                    if (toolbar_list != null)
                    {
                        for (int i = 0; i < toolbar_list.Length; i++)
                        {
                            toolbar_list[i] = toolbar_list[i].Trim().ToUpper();
                        }
                    }
                }

                foreach (XmlNode n in App.Settings.GetToolbarNodes())
				{
					// This inner try makes a failure skip only this toolbar, and nothing is logged
					// for it.
					try
					{
						string name		= XmlHelper.GetAttributeValue(n, "name");
						string search	= XmlHelper.GetInnerText(n, "./Search");
						string items	= XmlHelper.GetInnerText(n, "./Items");
						string anchor	= XmlHelper.GetAttributeValue(n, "anchor");
						int x		    = XmlHelper.GetAttributeValueAsInt(n, "x", 0);
						int y			= XmlHelper.GetAttributeValueAsInt(n, "y", 0);
						string color    = XmlHelper.GetAttributeValue(n, "color");
						string opacity	= XmlHelper.GetAttributeValue(n, "opacity");
						bool active	    = XmlHelper.GetAttributeValueAsBool(n, "active", true);
					
						if (App.UserSettings.Doc != null)
						{
							// A user node replaces anchor, color and opacity outright, even with
							// empty values, which then fall to the defaults below. For x, y and
							// active, the shared values are passed as the fallback.
							XmlNode un = App.UserSettings.GetToolbarNode(name);
							if (un != null)
							{
                                anchor	= XmlHelper.GetAttributeValue(un, "anchor");
                                x		= XmlHelper.GetAttributeValueAsInt(un, "x", x);
                                y		= XmlHelper.GetAttributeValueAsInt(un, "y", y);
                                color	= XmlHelper.GetAttributeValue(un, "color");
                                opacity	= XmlHelper.GetAttributeValue(un, "opacity");
                                active	= XmlHelper.GetAttributeValueAsBool(un, "active", active);
							}
						}
						
						if (anchor == "") anchor = "TOPLEFT";
						if (color == "") color = "BLUE";
						if (opacity == "") opacity = "100";

                        
                        
                        // A configuration variable takes precedence over the XML text. For
                        // example, toolbar "Draw" is overridden by
                        // BRADELIO_UI_TOOLBAR_DRAW_SEARCH. The XML text is expanded only when no
                        // override exists.
                        string var_name1 = "BRADELIO_UI_TOOLBAR_" + name.Trim().ToUpper() + "_SEARCH";
                        string spec_search = App.ExpandConfigValue(var_name1);
                        if (spec_search.Length > 0)
                        {
                            search = spec_search;
                        }
                        else
                        {
                            search = App.ExpandConfigExpression(search);
                        }

                        string var_name2 = "BRADELIO_UI_TOOLBAR_" + name.Trim().ToUpper() + "_ITEMS";
                        string spec_items = App.ExpandConfigValue(var_name2);
                        if (spec_items.Length > 0)
                        {
                            items  = spec_items;
                        }
                        else
                        {
                            items  = App.ExpandConfigExpression(items);
                        }

                        // A non-empty active list overrides every per-toolbar active flag: with
                        // the list "DRAW", toolbar Draw is active and every other toolbar is
                        // inactive, even if its settings say active.
                        if (toolbar_list != null && toolbar_list.Length > 0)
                        {
                            active = false;

                            foreach (string s in toolbar_list)
                            {
                                if (name.ToUpper() == s)
                                {
                                    active = true;
                                    break;
                                }
                            }
                        }


                        ToolbarForm toolbar = new ToolbarForm(App);
                        toolbar.ToolbarName	    = name.Trim();
                        toolbar.ToolbarSearch	= search.Trim();
                        toolbar.ToolbarItems	= items.Trim();
                        toolbar.ToolbarColor	= color.Trim().ToUpper();
                        toolbar.ToolbarOpacity	= opacity.Trim().ToUpper();
                        toolbar.ToolbarAnchor	= anchor.Trim();
                        toolbar.ToolbarActive   = active.ToString();
                        toolbar.ToolbarX    	= x;
                        toolbar.ToolbarY    	= y;
						// Position is set even for toolbars that are not loaded.
						toolbar.SetAnchoredLocation(anchor, x, y);
					
						bool loaded = false;
						// Inactive toolbars and toolbars with empty items are never loaded, so
						// they are logged with Loaded False and left out of ToolbarForms.
						if (active && items != "")
						{
							loaded = toolbar.LoadToolbar();
						}

                        App.AppendToStartupLog("- - - - - - - - - - - - - - - - - - - -\r\n");
                        App.AppendToStartupLog("-- -- Toolbar [" + toolbar.ToolbarName + "]\r\n");
                        App.AppendToStartupLog("- - - - - - - - - - - - - - - - - - - -\r\n");
                        App.AppendToStartupLog("      Location: " + toolbar.Location.ToString() + ", " + toolbar.Size.ToString() + "\r\n");
                        App.AppendToStartupLog("      Search: " + toolbar.ToolbarSearch + "\r\n");
                        App.AppendToStartupLog("      Items: " + toolbar.ToolbarItems + "\r\n");
                        App.AppendToStartupLog("      Color: " + toolbar.ToolbarColor + "\r\n");
                        App.AppendToStartupLog("      Opacity: " + toolbar.ToolbarOpacity + "\r\n");
                        App.AppendToStartupLog("      Anchor: " + toolbar.ToolbarAnchor + "\r\n");
                        App.AppendToStartupLog("      Active: " + toolbar.ToolbarActive + "\r\n");
                        App.AppendToStartupLog("      Loaded: " + loaded.ToString() + "\r\n");
                        App.AppendToStartupLog("      Found File Paths:\r\n");
                        App.AppendToStartupLog("      >>>>>>>>>>>>>>>>>>>>>>>>>>>\r\n");
                        try
                        {
                            // FoundFilePaths has its own guard, so a failure there only cuts the
                            // logged path list short.
                            foreach (string s in toolbar.FoundFilePaths)
                            {
                                App.AppendToStartupLog("          " + s + "\r\n");
                            }
                        }
                        catch { }
                        App.AppendToStartupLog("      <<<<<<<<<<<<<<<<<<<<<<<<<<<\r\n");
                        
                        
                        if (loaded)
						{
							ToolbarForms.Add(toolbar);
						}
					}
					catch { }
				}
			}
			catch
			{
			}

            App.AppendToStartupLog("\r\n");
            
            // Shows each kept toolbar whose ToolbarActive is "True".
            RefreshToolbars();
		}

		internal void RestorePositions()
		{
			foreach (ToolbarForm toolbar in ToolbarForms)
			{
				// These defaults apply only when the settings node is missing; when the node
				// exists but lacks x or y, the value becomes 0, not 100. User settings are not
				// consulted here.
				string anchor = "TopLeft";
				int x = 100;
				int y = 100;

				XmlNode tn = App.Settings.GetToolbarNode(toolbar.ToolbarName);
				if (tn != null)
				{
					anchor	= XmlHelper.GetAttributeValue(tn, "anchor");
					x		= XmlHelper.GetAttributeValueAsInt(tn, "x", 0);
					y		= XmlHelper.GetAttributeValueAsInt(tn, "y", 0);
				}

				toolbar.ToolbarAnchor	= anchor.Trim();
				toolbar.ToolbarX    	= x;
				toolbar.ToolbarY    	= y;

				toolbar.SetAnchoredLocation(anchor, x, y);
			}
		}

		internal void RefreshToolbars()
		{
		    try
		    {
		        foreach (object o in this.ToolbarForms)
		        {
		            try
		            {
		                ToolbarForm tb = (ToolbarForm) o;
		                // ToolbarActive holds bool.ToString(), so "True" lowercases to "true";
		                // Hide followed by Show redisplays the form.
		                if (tb.ToolbarActive.ToLower() == "true")
		                {
		                    tb.Hide();
		                    tb.Show();
		                }
		            }
		            catch { }
		        }
		    }
		    catch
		    {
		    }
		}

        internal void HideToolbars()
        {
            foreach (object o in this.ToolbarForms)
            {
                try
                {
                    ToolbarForm toolbar = o as ToolbarForm;
                    if (toolbar != null)
                    {
                        toolbar.Hide();
                    }
                }
                catch { }
            }
        }
        
        internal void CloseToolbars()
		{
			foreach (object o in this.ToolbarForms)
			{
				try
				{
					ToolbarForm tb = (ToolbarForm) o;
					tb.Close();
				}
				catch {}
			}
		}

		/// <summary>
		/// Searches active toolbars in list order and returns the first menu item whose shortcut
		/// matches. Input "F" matching Shortcut "F" yields Command, while input "F=" matching "F"
		/// plus "=" yields ImageCommand. Under MicroStation the result is prefixed with "CHOOSE
		/// ELEMENT;". With no match, an empty value is passed to ExpandConfigExpression.
		/// </summary>
		internal string GetKeyinFromShortcut(string shortcut)
		{
			string s = shortcut.Trim().ToUpper();
			string value = "";
			bool found = false;

			foreach (ToolbarForm tb in this.ToolbarForms)
			{
				if (tb.ToolbarActive.ToUpper() != "TRUE")
				{
					continue;
				}

				foreach(object o in tb.MenuItems)
				{
					try
					{
						// An entry that is not a MenuItemStruct throws on the cast and is skipped
						// by the catch.
						MenuItemStruct ms = (MenuItemStruct) o;
						string ss = ms.Shortcut.Trim().ToUpper();
						string ss2 = ss + "=";
						
						if (ss == s)
						{
							if(App.IsMicroStation)
							{
								value = "CHOOSE ELEMENT;";
							}
							value += ms.Command;
							found = true;
							break;
						}
	
						if (ss2 == s)
						{
							if(App.IsMicroStation)
							{
								value = "CHOOSE ELEMENT;";
							}
							value += ms.ImageCommand;
							found = true;
							break;
						}
					}
					catch {}
				}
				
				// The search stops at the first toolbar with a match, so an earlier toolbar wins a
				// shared shortcut.
				if (found)
				{
					break;
				}
			}

            // Expansion runs on the combined text, including the MicroStation prefix.
            value = App.ExpandConfigExpression(value);

			return value;
		}
	}
}
