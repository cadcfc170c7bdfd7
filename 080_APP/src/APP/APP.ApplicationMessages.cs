/*
 * Bridges string commands between this application and an external window whose handle it is
 * given, using a message window that handshakes by sending its own handle. Every incoming message
 * goes through RunMessage, which splits it into a command and parameters and either acts at once
 * or defers the work. A deferred message is re-queued with a "MessageTimer_" prefix, and a 50 ms
 * timer replays it later through RunMessage, where the prefix marks it as ready to run. The queue
 * and the timer are the shared state that links deferral and replay.
 */
using System;
using System.Windows.Forms;

using BRIVABEX.Messaging;

namespace APP
{
    public class ApplicationMessages
    {
        internal Application App;
        internal MessageWindow Messenger;
        internal Timer MessageTimer;
        System.Collections.Generic.Queue<string> PendingMessages;

        public ApplicationMessages(Application app,IntPtr dll_window_handle)
        {
            this.App = app;

            // Create message window
            this.Messenger = new MessageWindow();
            this.Messenger.ExternalWindowHandle = dll_window_handle;
            this.Messenger.ReceivedMessageEvent += new ReceivedMessageDelegate(Messenger_ReceivedMessageEvent);
            Messenger.SendMessage("");
            // The handshake carries this message window's own handle as its parameter text.
            string message = "FinishHandshake:" + Messenger.Handle.ToString();
            Messenger.SendMessage(message);

            // Create a timer for message delays
            this.MessageTimer = new Timer();
            // Queued messages are replayed one per 50 ms tick.
            MessageTimer.Interval = 50;
            MessageTimer.Tick+=new EventHandler(MessageTimer_Tick);

        }

        /// <summary>
        /// Fires once per deferred message; stopping before the last one runs keeps a slow handler
        /// from being re-entered by the next tick.
        /// </summary>
        private void MessageTimer_Tick(object sender, EventArgs e)
        {
            string pending = PendingMessages.Dequeue();
            if (PendingMessages.Count == 0) MessageTimer.Stop();
            RunMessage(pending);
        }

        string Messenger_ReceivedMessageEvent(string message)
        {
            // Whatever RunMessage returns becomes the reply to the sender of the message.
            return RunMessage(message);
        }
        
        internal string SendMessage(string message)
        {
            // With no messenger the reply is "", the same value RunMessage gives for commands it
            // ignores.
            if (Messenger == null)
            {
                return "";
            }
            return Messenger.SendMessage(message);
        }
        internal void PostMessage(string message)
        {
            if (Messenger == null)
            {
                return;
            }
            Messenger.PostMessage(message);
        }

        string RunMessageTimer(string message_data)
        {
            MessageTimer.Tag = "MessageTimer_" + message_data;
            // The queue is replaced only while the timer is idle, so messages arriving while a
            // batch is pending join that same queue.
            if (!MessageTimer.Enabled) PendingMessages = new System.Collections.Generic.Queue<string>();
            PendingMessages.Enqueue("MessageTimer_" + message_data);
            MessageTimer.Start();
            return "";
        }

        internal string RunMessage(string message_data)
        {
            string command = "";
            string parameters = "";
            // The split is at the first colon: "EndCommand_MatchExisting:a:b" gives the command
            // "EndCommand_MatchExisting" and the parameters "a:b", and with no colon the
            // parameters stay "".
            int pos = message_data.IndexOf(":");
            if (pos >= 0)
            {
                command = message_data.Substring(0, pos);
                parameters = message_data.Substring(pos + 1);
            }
            else
            {
                command = message_data;
            }
            bool has_timer = false;
            // The prefix "MessageTimer_" is 13 characters long, so a bare prefix with nothing
            // after it keeps its full text as the command and matches nothing.
            if (command.StartsWith("MessageTimer_") && command.Length > 13)
            {
                command = command.Substring(13);
                has_timer = true;
            }

            if (command == "ExitApplication")
            {
                App.ExitApplication();
                return "";
            }
            else if (command == "EndCommand_MatchExisting")
            {
                if (has_timer == true)
                {
                    App.MainForm.EndCommand_MatchExisting(parameters);
                    return "";
                }
                // On first arrival the command is only queued and "" is returned at once, so the
                // sender gets its reply before the form does the work on a later timer tick.
                return RunMessageTimer(message_data);
            }
            return "";
        }
    }
}
