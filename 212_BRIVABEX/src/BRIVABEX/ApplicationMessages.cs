/*
 * Routes text commands from two message windows to actions on the running application, and sends
 * back a string reply. Each message has the form command or command:parameter. The text is split
 * at the first colon and matched against fixed command names in order. Most commands trigger UI,
 * batch-process or index actions and reply with an empty string. Only LoadSheetInfoAllModels and
 * GetSheetNumberFromSheetXml return data. Any command that is not recognised is ignored and
 * answered with an empty string.
 */
using System;
using System.Xml;
using BRIVABEX.Dialogs.WorkingDialog;
using BRIVABEX.Messaging;
using BRIVABEX.Dialogs;

namespace BRIVABEX
{
    /// <summary>
    /// Owns the two message windows and hands each message they receive to RunMessage against the
    /// application passed in at construction.
    /// </summary>
    public class ApplicationMessages
    {
        internal Application App;
        /// <summary>
        /// Gets the external window handle from the constructor. XMessenger is not given a handle
        /// here, but both windows raise the same handler.
        /// </summary>
        internal MessageWindow Messenger;
        internal MessageWindow XMessenger;

        internal ApplicationMessages(Application app, IntPtr dll_window_handle)
        {
            App = app;
            Messenger = new MessageWindow();
            // Whatever string the handler returns is the result of the window's received-message
            // event, so the reply to every command starts in RunMessage.
            Messenger.ReceivedMessageEvent += new ReceivedMessageDelegate(Messenger_ReceivedMessageEvent);

            Messenger.ExternalWindowHandle = dll_window_handle;

            XMessenger = new MessageWindow();
            XMessenger.ReceivedMessageEvent += new ReceivedMessageDelegate(Messenger_ReceivedMessageEvent);
        }

        private string Messenger_ReceivedMessageEvent(string message)
        {
            return RunMessage(message);
        }

        /// <summary>
        /// Matching is exact and case-sensitive. The first command that matches wins, and unknown
        /// commands fall through to the empty reply at the end.
        /// </summary>
        internal string RunMessage(string message)
        {
            string command = "";
            string message_parameter = "";
            // The split uses only the first colon, so a parameter may itself contain colons. For
            // example, "CreateSingleDesignFileIndex:C:\a.dgn" gives the command
            // "CreateSingleDesignFileIndex" and the parameter "C:\a.dgn".
            int pos = message.IndexOf(":");
            if (pos >= 0)
            {
                command = message.Substring(0, pos);
                message_parameter = message.Substring(pos + 1);
            }
            else
            {
                command = message;
            }

            if (command == "?DIALOG")
            {
                // Re-enters the application's own message runner with the ShowMainForm command
                // instead of showing the form directly.
                App.RunMessage("ShowMainForm");
                return "";
            }

            if (command == "?RELOAD")
            {
                // A failure while clearing or reloading the sheets is swallowed. The saved form
                // location is still restored and the main form is still shown.
                try
                {
                    App.MainForm.SingleView.ClearAll();
                    App.MainForm.ActivateSheetEditTab();
                    App.MainForm.SingleView.LoadSheets();
                }
                catch { }
                App.MainFormLocation = App.SavedMainFormLocation;
                App.ShowMainForm();
                return "";
            }

            if (command == "?CMBATCH-STARTUP")
            {
                App.Process.CMBATCH_STARTUP.ReceivedMessage();
                return "";
            }

            if (command == "?CMBATCH-PROCESS")
            {
                App.Process.CMBATCH_PROCESS.ReceivedMessage();
                return "";
            }

            if (command == "?CMBATCH-FINISH")
            {
                App.Process.CMBATCH_FINISH.ReceivedMessage();
                return "";
            }

            if (command == "ExitApplication")
            {
                App.ExitApplication();
                return "";
            }

            if (command == "ShowWorkingDialog")
            {
                App.WorkingDialog = new WorkingDialogThreadWrapper();
                App.WorkingDialog.Show();
                return "";
            }

            if (command == "CloseWorkingDialog")
            {
                if (App.WorkingDialog != null)
                {
                    App.WorkingDialog.Close();
                }
                return "";
            }

            if (command == "SystemEvent_SYSTEM_NEW_DESIGN_FILE" || command == "SystemEvent_SYSTEM_MODEL_CHANGE")
            {
                App.MainForm.SingleView.ClearAll();
                return "";
            }

            // Unlike ExitApplication, this sets AllowClose before exiting, and the existing
            // comment ties that step to closing the main form.
            if (command == "CloseApplication")
            {
                //this closes the main form
                App.MainForm.AllowClose = true;
                App.ExitApplication();
                return "";
            }

            if (command == "ShowMainForm")
            {
                //this shows the main form
                App.ShowMainForm();
                return "";
            }

            if (command == "CreateSingleDesignFileIndex")
            {
                //this creates an index of the current design file
                App.Process.SingleDesignFileIndex.Create(message_parameter);
                return "";
            }

            if (command == "SetUserSheetSymbology")
            {
                // If the definitions dialog does not exist or is hidden, the symbology is dropped
                // without any reply.
                if (App.MainForm.SheetBorderDefinitionsDialog != null)
                {
                    if (App.MainForm.SheetBorderDefinitionsDialog.Visible)
                    {
                        App.MainForm.SheetBorderDefinitionsDialog.AddNew(message_parameter);
                    }
                }
                return "";
            }

            if (command == "LoadSheetInfoAllModels")
            {
                return App.Index.Create.LoadDgnMetadataAllModels();
            }

            if (command == "GetSheetNumberFromSheetXml")
            {
                string sheetnumber = "";
                try
                {
                    // The parameter must be XML whose root is SheetMetadata. Malformed XML or a
                    // missing number makes this reply with an empty string.
                    XmlDocument tempDoc = new XmlDocument();
                    tempDoc.LoadXml(message_parameter);
                    XmlNode node = tempDoc.SelectSingleNode("/SheetMetadata");
                    BRIVABEX.SheetInfo.XmlWrappers.DgnMetadata.SheetNodeWrapper source_sheet = new BRIVABEX.SheetInfo.XmlWrappers.DgnMetadata.SheetNodeWrapper(App, node);
                    sheetnumber = source_sheet.GetSheetNumber1();
                }
                catch { }
                return sheetnumber;
            }

            // Reply for any unrecognised command.
            return "";
        }
    }
}
