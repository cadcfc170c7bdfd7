/*
 * Bridges messages between this application and an external window whose handle is passed in at
 * construction, and turns each received string into an action on the Application. The constructor
 * wires two MessageWindow instances to one handler, then sends handshake messages that pass their
 * handles across through the first one. RunMessage splits each message at its first colon into a
 * command and its data. Some commands run at once and may return a string reply. Others are first
 * queued with a "MessageTimer_" prefix and run again from a 50 ms WinForms timer tick, so their
 * work happens on a later tick.
 */
using System;

namespace BRIVABEX
{
    /// <summary>
    /// Holds the application reference, the two message windows and the deferral queue. Both
    /// windows share one handler, so a command behaves the same whichever window delivered it.
    /// </summary>
    public class ApplicationMessages
    {
        internal Application App;

        /// <summary>
        /// Talks to the external window and carries both the handshake and the handle of
        /// XMessenger.
        /// </summary>
        internal BRIVABEX.Messaging.MessageWindow Messenger;
        /// <summary>
        /// Second window with no external handle set here; its handle is sent out so the other side
        /// can address it, and its messages reach the same handler.
        /// </summary>
        internal BRIVABEX.Messaging.MessageWindow XMessenger;
        System.Windows.Forms.Timer MessageTimer;
        /// <summary>
        /// Strings waiting for the timer, each already carrying the "MessageTimer_" prefix. Null
        /// until the first deferral, and replaced with a new empty queue whenever a deferral
        /// arrives while the timer is stopped.
        /// </summary>
        System.Collections.Generic.Queue<string> PendingMessages;

        //--------------------------------

        internal ApplicationMessages(Application app, System.IntPtr dll_window_handle)
        {
            this.App = app;

            //--------------------------------

            this.Messenger = new BRIVABEX.Messaging.MessageWindow();
            this.Messenger.ExternalWindowHandle = dll_window_handle;
            this.Messenger.ReceivedMessageEvent +=
                new BRIVABEX.Messaging.ReceivedMessageDelegate(Messenger_ReceivedMessageEvent);

            //-----Start handshaking routine to send Handle and External Window Handle----
            this.Messenger.SendMessage("");
            //-----Send message to finish handshaking routine-----

            this.Messenger.SendMessage("FinishHandshake:" + this.Messenger.Handle.ToString());

            //-------

            this.XMessenger = new BRIVABEX.Messaging.MessageWindow();
            this.XMessenger.ReceivedMessageEvent +=
                new BRIVABEX.Messaging.ReceivedMessageDelegate(Messenger_ReceivedMessageEvent);

            // Sent through Messenger, so the external side learns XMessenger's handle only after
            // the handshake above.
            this.Messenger.SendMessage("SetXMessenger:" + this.XMessenger.Handle.ToString());


            //-------

            this.MessageTimer = new System.Windows.Forms.Timer();
            // The timer fires about 50 ms after Start and runs one pending message per tick. The
            // tick handler stops it before running the last pending message.
            this.MessageTimer.Interval = 50;
            this.MessageTimer.Tick += new EventHandler(MessageTimer_Tick);
        }

        //----------------------------------------

        private string Messenger_ReceivedMessageEvent(string message)
        {
            // The returned string goes back through the delegate as the reply; deferred commands
            // reply with an empty string.
            return RunMessage(message);
        }

        /// <summary>
        /// Because the timer is stopped before the last entry runs, a deferral made while that
        /// entry runs finds Enabled false and starts a new queue.
        /// </summary>
        private void MessageTimer_Tick(object sender, EventArgs e)
        {
            // Pending messages are queued, so a second deferral before the tick waits for a later
            // tick instead of replacing the first.
            string pending = this.PendingMessages.Dequeue();
            if (this.PendingMessages.Count == 0)
            {
                this.MessageTimer.Stop();
            }
            RunMessage(pending);
        }

        /// <summary>
        /// Defers a command by queuing the full original text behind the "MessageTimer_" prefix,
        /// including any colon and data, then starting the timer and replying "" at once. For
        /// "?RELOAD" the queue gets "MessageTimer_?RELOAD"; on the tick RunMessage strips the
        /// prefix and runs the reload branch.
        /// </summary>
        private string RunMessageTimer(string message_data)
        {
            this.MessageTimer.Tag = "MessageTimer_" + message_data;
            if (!this.MessageTimer.Enabled)
            {
                // A fresh queue is made only when the timer is stopped, which is also when the
                // tick handler has taken the last entry of the previous queue.
                this.PendingMessages = new System.Collections.Generic.Queue<string>();
            }
            this.PendingMessages.Enqueue("MessageTimer_" + message_data);
            this.MessageTimer.Start();
            return "";
        }

        /// <summary>
        /// Parses and dispatches one command. Branches are checked in order and the first matching
        /// name returns; unknown names reply with an empty string.
        /// </summary>
        internal string RunMessage(string message_data)
        {
            string message = "";
            string msg_data = "";
            // Only the first colon splits, so data that contains colons, such as XML, stays whole
            // in msg_data. "?DIALOG:a:b" gives message "?DIALOG" and data "a:b"; with no colon the
            // whole string is the command and the data is empty.
            int colon = message_data.IndexOf(':');
            if (colon >= 0)
            {
                message = message_data.Substring(0, colon);
                msg_data = message_data.Substring(colon + 1);
            }
            else
            {
                message = message_data;
            }

            //----------

            bool runNextCycle = false;
            // "MessageTimer_" is 13 characters, and stripping it marks the command as coming from
            // the timer. A bare "MessageTimer_" is left as it is and matches no command. Commands
            // that never defer, such as "ShowMainForm", still run normally with the prefix.
            if (message.StartsWith("MessageTimer_"))
            {
                if(message.Length > 13)
                {
                    message = message.Substring(13);
                    runNextCycle = true;
                }
            }

            //----------

            if (message == "ExitInstance")
            {
                this.App.ExitInstance();
                return "";
            }

            //-------------------

            if (message == "?DIALOG")
            {
                // The first pass only defers; the timer pass asks the Application to handle
                // "ShowMainForm".
                if (runNextCycle)
                {
                    this.App.RunMessage("ShowMainForm");
                    return "";
                }
                else
                {
                    return this.RunMessageTimer(message_data);
                }
            }

            //-------------------

            if (message == "?RELOAD")
            {
                if (runNextCycle)
                {
                    // The form is hidden while sheets reload. It is shown again afterwards even
                    // when clearing or loading throws, because the catch swallows the error.
                    this.App.HideMainForm();

                    try
                    {
                        this.App.MainForm.SingleView.ClearAll();
                        this.App.MainForm.ActivateSheetEditTab();
                        this.App.MainForm.SingleView.LoadSheets();
                    }
                    catch { }

                    this.App.ShowMainForm();
                    return "";
                }
                else
                {
                    return this.RunMessageTimer(message_data);
                }
            }

            //-------------------

            if (message == "?CMBATCH-STARTUP")
            {
                if (runNextCycle)
                {
                    this.App.Process.CMBATCH_STARTUP.ReceivedMessage();
                    return "";
                }
                else
                {
                    return this.RunMessageTimer(message_data);
                }
            }

            //-------------------
            
            if (message == "?CMBATCH-LANDSCAPE")
            {
                if (runNextCycle)
                {
                    // The flag is set before running the same startup step that "?CMBATCH-STARTUP"
                    // uses.
                    this.App.Process.StartedByLandscape = true;
                    this.App.Process.CMBATCH_STARTUP.ReceivedMessage();
                    return "";
                }
                else
                {
                    return this.RunMessageTimer(message_data);
                }
            }

            //-------------------

            if (message == "?CMBATCH-PROCESS")
            {
                if (runNextCycle)
                {
                    this.App.Process.CMBATCH_PROCESS.ReceivedMessage();
                    return "";
                }
                else
                {
                    return this.RunMessageTimer(message_data);
                }
            }

            //-------------------

            if (message == "?CMBATCH-FINISH")
            {
                if (runNextCycle)
                {
                    this.App.Process.CMBATCH_FINISH.ReceivedMessage();
                    return "";
                }
                else
                {
                    return this.RunMessageTimer(message_data);
                }
            }

            //-------------------

            if (message == "SystemEvent_SYSTEM_NEW_DESIGN_FILE")
            {
                if (runNextCycle)
                {
                    // Both system events defer the same action, which is clearing the single view.
                    this.App.MainForm.SingleView.ClearAll();
                    return "";
                }
                else
                {
                    return this.RunMessageTimer(message_data);
                }
            }

            //-------------------

            if (message == "SystemEvent_SYSTEM_MODEL_CHANGE") 
            {
                if (runNextCycle)
                {
                    this.App.MainForm.SingleView.ClearAll();
                    return "";
                }
                else
                {
                    return this.RunMessageTimer(message_data);
                }
            }

            //-------------------

            if (message == "ShowWorkingDialog")
            {
                // Each request builds a new dialog wrapper and replaces the reference the
                // Application holds.
                this.App.WorkingDialog =
                    new BRIVABEX.Dialogs.WorkingDialog.WorkingDialogThreadWrapper();
                this.App.WorkingDialog.Show();

                return "";
            }

            //-------------------

            if (message == "CloseWorkingDialog")
            {
                // If no dialog was ever shown, the reference is null and nothing is closed.
                if (this.App.WorkingDialog != null)
                { 
                    this.App.WorkingDialog.Close(); 
                }

                return "";
            }

            //-------------------

            if (message == "ShowMainForm")
            {
                this.App.ShowMainForm();
                return "";
            }

            //-------------------

            if (message == "CreateSingleDesignFileIndex")
            {
                this.App.Process.SingleDesignFileIndex.Create(msg_data);

                return "";
            }

            //-------------------

            if (message == "SetUserSheetSymbology")
            {
                // Symbology is added only while the sheet border definitions dialog exists and is
                // visible; otherwise the data is dropped.
                if (this.App.MainForm.SheetBorderDefinitionsDialog != null &&
                    this.App.MainForm.SheetBorderDefinitionsDialog.Visible == true)
                {
                    this.App.MainForm.SheetBorderDefinitionsDialog.AddNew(msg_data);
                }

                return "";
            }

            //-------------------

            if (message == "LoadSheetInfoAllModels")
            {
                // Runs at once, and its result string is returned to the sender as the reply.
                return this.App.Index.Create.LoadDgnMetadataAllModels();
            }

            //-------------------

            if (message == "GetSheetNumberFromSheetXml")
            {
                string sheet_number = "";

                try
                {
                    System.Xml.XmlDocument sheetDoc = new System.Xml.XmlDocument();
                    // msg_data must be an XML document with a SheetMetadata root. A parse error or
                    // any failure in the wrapper ends in the catch, and the reply is an empty
                    // string.
                    sheetDoc.LoadXml(msg_data);

                    System.Xml.XmlNode sheetNode =
                        sheetDoc.SelectSingleNode("/SheetMetadata");

                    BRIVABEX.SheetInfo.XmlWrappers.DgnMetadata.SheetNodeWrapper wrapper =
                        new BRIVABEX.SheetInfo.XmlWrappers.DgnMetadata.SheetNodeWrapper(this.App, sheetNode);

                    sheet_number = wrapper.GetSheetNumber1();
                }
                catch { }

                return sheet_number;
            }

            return "";
        }
    }
}
