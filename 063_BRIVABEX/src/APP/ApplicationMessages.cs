/*
 * Exchanges string messages with an external window whose handle is passed in, and dispatches the
 * messages it receives to the main form or the application. Commands that update the form are not
 * run at once: RunMessage answers "" straight away and RunMessageTimer queues the text with a
 * "MessageTimer_" prefix. The timer later feeds that text back into RunMessage, where the prefix
 * marks it as ready to run. The queue and the timer are state shared by these methods.
 */
using System;

namespace APP
{
    public class ApplicationMessages
    {
        internal Application App;
        internal BRIVABEX.Messaging.MessageWindow Messenger;
        internal System.Windows.Forms.Timer MessageTimer;
        /// <summary>
        /// Null until the first deferred message; recreated whenever a message is queued while the
        /// timer is stopped.
        /// </summary>
        System.Collections.Generic.Queue<string> PendingMessages;

        public ApplicationMessages(Application app, IntPtr dll_window_handle)
        {
            App = app;

            Messenger = new BRIVABEX.Messaging.MessageWindow();
            Messenger.ExternalWindowHandle = dll_window_handle;
            Messenger.ReceivedMessageEvent += new BRIVABEX.Messaging.ReceivedMessageDelegate(Messenger_ReceivedMessageEvent);

            Messenger.SendMessage("");  //send an empty message first
            // Sends this window's handle as decimal text after "FinishHandshake:", e.g.
            // "FinishHandshake:1234".
            Messenger.SendMessage("FinishHandshake:" + Messenger.Handle.ToString());

            MessageTimer = new System.Windows.Forms.Timer();
            // Form-updating messages are deferred by 50 ms, so the reply to the sender goes back
            // before the work runs. Deferred messages are queued and run one a tick, in order.
            MessageTimer.Interval = 50;
            MessageTimer.Tick += new EventHandler(MessageTimer_Tick);
        }


        private void MessageTimer_Tick(object sender, System.EventArgs e)
        {
            // Stopped before the last pending message runs, so each deferred message runs only once.
            string pending = PendingMessages.Dequeue();
            if (PendingMessages.Count == 0)
                MessageTimer.Stop();

            // The dequeued text still carries the prefix, so RunMessage runs the form method
            // rather than queuing it again.
            RunMessage(pending);
        }

        private string Messenger_ReceivedMessageEvent(string message)
        {
            return RunMessage(message);
        }


        /// <summary>
        /// Returns the other side's reply, or "" when there is no messenger.
        /// </summary>
        internal string SendMessage(string message)
        {
            if (Messenger == null)
                return "";

            return Messenger.SendMessage(message);
        }

        /// <summary>
        /// Like SendMessage, but no reply comes back.
        /// </summary>
        internal void PostMessage(string message)
        {
            if (Messenger == null)
                return;

            Messenger.PostMessage(message);
        }

        private string RunMessageTimer(string message_data)
        {
            // Tag holds only the latest queued message; the queue is what drives the ticks.
            MessageTimer.Tag = "MessageTimer_" + message_data;
            // Messages queued while the timer runs join the same queue, so they run in arrival
            // order, one per 50 ms tick.
            if (!MessageTimer.Enabled)
                PendingMessages = new System.Collections.Generic.Queue<string>();
            PendingMessages.Enqueue("MessageTimer_" + message_data);
            MessageTimer.Start();

            // The sender gets an empty reply at once, before the deferred work runs.
            return "";
        }


        internal string RunMessage(string message_data)
        {
            string message = "";
            string arguments = "";

            // Splits at the first colon only: "FinishCommand_SelectElements:a:b" gives message
            // "FinishCommand_SelectElements" and arguments "a:b". With no colon the whole text is
            // the message and arguments stay "".
            int index = message_data.IndexOf(":");
            if (index >= 0)
            {
                message = message_data.Substring(0, index);
                arguments = message_data.Substring(index + 1);
            }
            else
            {
                message = message_data;
            }

            bool delayedMessage = false;
            if (message.StartsWith("MessageTimer_"))
            {
                // 13 is the length of "MessageTimer_"; the prefix on its own is not stripped and
                // matches no command.
                if (message.Length > 13)
                {
                    message = message.Substring(13);
                    delayedMessage = true;
                }
            }


            // Each form command below works in two steps: without the prefix the full text is
            // queued and "" returned, and with the prefix the form method runs.
            if (message == "SetCommandState")
            {
                if (delayedMessage)
                {
                    App.MainForm.SetCommandState(arguments);
                    return "";
                }
                else
                    return RunMessageTimer(message_data);
            }

            if (message == "CommandCleanup")
            {
                if (delayedMessage)
                {
                    App.MainForm.ClearCommandState();
                    return "";
                }
                else
                    return RunMessageTimer(message_data);
            }


            if (message == "SystemNewDesignFile")
            {
                if (delayedMessage)
                {
                    App.MainForm.SystemNewDesignFile();
                    return "";
                }
                else
                    return RunMessageTimer(message_data);
            }


            if (message == "FinishCommand_GetElementAdhocs")
            {
                if (delayedMessage)
                {
                    App.MainForm.FinishCommand_GetElementAdhocs(arguments);
                    return "";
                }
                else
                    return RunMessageTimer(message_data);
            }


            if (message == "FinishCommand_SelectElements")
            {
                if (delayedMessage)
                {
                    App.MainForm.FinishCommand_SelectElements(arguments);
                    return "";
                }
                else
                    return RunMessageTimer(message_data);
            }



            // Exit runs at once, not through the timer, and it also matches after a prefix has
            // been stripped.
            if (message == "ExitApplication")
            {
                App.ExitApplication();
                return "";
            }

            // Unknown messages are ignored and answered with "".
            return "";
        }
    }
}
