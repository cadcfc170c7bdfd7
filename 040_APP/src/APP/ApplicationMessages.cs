/*
 * Links this UI application to an external window through a MessageWindow. The constructor points
 * the messenger at the handle it is given, subscribes to incoming messages and sends a two-part
 * handshake that carries its own handle. Each received message goes to RunMessage, which splits it
 * at the first colon into a command and data, calls the matching Application member and returns a
 * string reply. Unknown commands get an empty reply. SendMessage and PostMessage forward outgoing
 * text and do nothing when there is no messenger.
 */
using System;
using System.Windows.Forms;
using BRIVABEX.Helpers;
using BRIVABEX.Dialogs;
using BRIVABEX.Messaging;
using DevComponents.DotNetBar2.Controls;

namespace APP
{
    /// <summary>
    /// Every command handler dereferences App, so it must be non-null before any message arrives.
    /// </summary>
    internal class ApplicationMessages
    {
        internal Application App;
        internal MessageWindow Messenger = null;

        internal ApplicationMessages(Application app, IntPtr dll_window_handle)
        {
            this.App = app;
            this.Messenger = new MessageWindow();
            this.Messenger.ExternalWindowHandle = dll_window_handle;
            // The handler is attached before the handshake is sent, so messages that arrive during
            // or after the handshake reach RunMessage.
            this.Messenger.ReceivedMessageEvent += new ReceivedMessageDelegate(Messenger_ReceivedMessageEvent);

            // --Send handshake.
            this.Messenger.SendMessage("");
            // The second handshake message gives the other side this window's handle as decimal
            // text after "FinishHandshake:".
            this.Messenger.SendMessage("FinishHandshake:" + this.Messenger.Handle.ToString());
        }

        /// <summary>
        /// The string returned here is the reply to the sender, taken unchanged from RunMessage.
        /// </summary>
        string Messenger_ReceivedMessageEvent(string message)
        {
            return this.RunMessage(message);
        }

        /// <summary>
        /// Returns whatever Messenger.SendMessage returns, or "" when there is no messenger.
        /// </summary>
        internal string SendMessage(string message)
        {
            if (this.Messenger == null) return "";
            return this.Messenger.SendMessage(message);
        }

        /// <summary>
        /// This is the fire-and-forget counterpart of SendMessage, so it has no reply to return.
        /// </summary>
        internal void PostMessage(string message)
        {
            if (this.Messenger == null) return;
            this.Messenger.PostMessage(message);
        }


        internal string RunMessage(string message)
        {
            string command = "";
            string data = "";
            int max;

            // Only the first colon splits the message, so the data may itself contain colons. For
            // example, "CMD_BRADELIO_UI_RUN:a:b" gives command "CMD_BRADELIO_UI_RUN" and data
            // "a:b". A message with no colon becomes the whole command, with empty data.
            max = message.IndexOf(":");
            if (max >= 0)
            {
                command = message.Substring(0, max);
                data = message.Substring(max + 1);
            }
            else
            {
                command = message;
            }


            // Commands are matched exactly and case-sensitively, and anything unmatched falls
            // through to an empty reply.
            if (command == "ExitApplication")
            {
                // --Exit CAD User-Interface.
                this.App.ExitApplication();
                return "";
            }
            else if (command == "CMD_BRADELIO_UI_RELOAD")
            {
                // --Reload UI from XML and show.
                this.App.ReloadCADInterface();
                return "";
            }
            else if (command == "CMD_BRADELIO_UI_RELOAD_DEFAULTS")
            {
                // --Delete current setting values and reload UI from XML and show using defaults.
                this.App.ActiveToolbarsList = "";
                this.App.ActiveTreeViewsList = "";
                this.App.UserSettings.Delete();
                this.App.ReloadCADInterface();
                return "";
            }
            else if (command == "CMD_BRADELIO_UI_RELOAD_POSITIONS")
            {
                // --Reload UI positions.
                this.App.ReloadCADInterfacePositions();
                return "";
            }
            else if (command == "CMD_BRADELIO_UI_RUN")
            {
                string key = data;

                // --Run command using predefined system message functions.
                this.App.Run(key);
                return "";
            }
            else if (command == "CMD_BRADELIO_UI_TOOLBARS_ACTIVE")
            {
                string active = data;
                this.App.Toolbars.SetActiveToolbars(active);
                return "";
            }
            else if (command == "CMD_BRADELIO_UI_TREEVIEWS_ACTIVE")
            {
                string active = data;
                this.App.TreeViews.SetActiveTreeViews(active);
                return "";
            }
            else if (command == "CMD_BRADELIO_UI_SETTINGS_SHOW")
            {
                // --Show Settings tab.
                this.App.UserSettings.ShowSettingsDocument();
                return "";
            }
            else if (command == "CMD_BRADELIO_UI_CONFIG_SET")
            {
                // --Set Config Value in User Settings.
                this.App.Workspace.SetConfigValue(data);

                return "";
            }
            else if (command == "CMD_BRADELIO_UI_CONFIG_SHOW")
            {
                // --Show Config Values.
                string name = data;
                string value = this.App.GetConfigValue(name);
                string expanded = this.App.ExpandConfigValue(name);

                // The reply has two labelled blocks; for example, name "X" gives
                // "[X]:\n<value>\n\n[Expanded]:\n<expanded>".
                return
                    "[" + name + "]:\n" + value + "\n\n" +
                    "[Expanded]:\n" + expanded;
            }
            else if (command == "StartBrowserCommand")
            {
                string config_url = data.Trim();
                // Empty data is replaced by the configured default only while the browser shows a
                // blank page; otherwise the empty string is passed on.
                if (config_url == "" && this.App.Browser.BlankPage)
                {
                    config_url = this.App.ExpandConfigValue("BRADELIO_UI_BROWSER_DEFAULT");
                }

                config_url = config_url.Trim();
                // Expansion is skipped when the URL is empty after trimming.
                if (config_url.Length > 0)
                {
                    // --Expand configuration variables if any exist.
                    config_url = this.App.ExpandConfigExpression(config_url);
                }

                string result = this.App.Browser.StartBrowserCommand(config_url);
                // When autohide is off, an empty result is turned into "Cancel Autohide", while a
                // non-empty result is returned unchanged. The tab list and tree view commands
                // below follow the same rule.
                if (result == "" && !this.App.UseAutohide) result = "Cancel Autohide";
                return result;
            }
            else if (command == "StartTabListCommand")
            {
                string result = this.App.TabList.StartTabListCommand();
                if (result == "" && !this.App.UseAutohide) result = "Cancel Autohide";
                return result;
            }
            else if (command == "StartTreeViewCommand")
            {
                string result = this.App.TreeViews.StartTreeViewCommand(data);
                if (result == "" && !this.App.UseAutohide) result = "Cancel Autohide";
                return result;
            }
            else if (command == "StartKeyinCommand")
            {
                // Keyin results are returned as they are, without the autohide substitution.
                string result = this.App.Keyin.StartKeyinCommand(data);
                return result;
            }
            else if (command == "GetKeyinWindowHandle")
            {
                return this.App.Keyin.Handle.ToString();
            }
            else if (command == "GetKeyinFromShortcut")
            {
                string result = this.App.Toolbars.GetKeyinFromShortcut(data);
                return result;
            }
            else if (command == "CommandCleanup")
            {
                // Each window is null-checked, so cleanup still runs when some windows were never
                // created.
                if (this.App.Browser != null) this.App.Browser.Hide();
                if (this.App.TabList != null) this.App.TabList.Hide();
                if (this.App.TreeViews != null) this.App.TreeViews.HideTreeViews();
                if (this.App.Keyin != null) this.App.Keyin.Hide();
                return "";
            }


            else return "";
        }

    }
}
