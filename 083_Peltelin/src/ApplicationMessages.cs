/*
 * Connects the application to an external window through a MessageWindow and sends it a handshake
 * that carries this side's own window handle. Each text message received afterwards is split into
 * a name and an argument. The name then triggers an Application action or is passed to a tool's
 * handler, whose reply text is returned.
 */
using System;

using Peltelin.Messaging;

namespace Peltelin
{
    public class ApplicationMessages
    {
        internal Application App;
        internal MessageWindow Messenger;

        internal ApplicationMessages(Application app, IntPtr dll_window_handle)
        {
            App = app;

            Messenger = new MessageWindow();
            Messenger.ReceivedMessageEvent += new ReceivedMessageDelegate(Messenger_ReceivedMessageEvent);
            Messenger.ExternalWindowHandle = dll_window_handle;

            // An empty message goes out first, then FinishHandshake with this window's handle so
            // the other side can address its replies here.
            Messenger.SendMessage("");
            Messenger.SendMessage("FinishHandshake:" + Messenger.Handle.ToString());
        }

        string Messenger_ReceivedMessageEvent(string message)
        {
            return RunMessage(message);
        }

        internal string RunMessage(string message)
        {
            string msg = "";
            string arg = "";
            // Splits at the first colon only, so "DrainageCMD:a:b" gives msg "DrainageCMD" and arg
            // "a:b"; with no colon the whole text is the name and arg stays empty.
            int loc = message.IndexOf(":");
            if (loc >= 0)
            {
                msg = message.Substring(0, loc);
                arg = message.Substring(loc + 1);
            }
            else
            {
                msg = message;
            }

            if (msg == "?CMBATCH-STARTUP")
            {
                App.ReceivedMessage_BatchStartup();
                return "";
            }

            if (msg == "?CMBATCH-PROCESS")
            {
                App.ReceivedMessage_BatchProcess();
                return "";
            }

            if (msg == "ExitApplication")
            {
                App.ExitApplication();
                return "";
            }

            if (msg == "Reload")
            {
                App.LoadMainForm(arg);
                return "";
            }

            if (msg == "SystemEvent_NewDesignFile")
            {
                // The event is forwarded only when an Embankment object exists; otherwise it is
                // dropped and an empty reply is returned.
                if (App.Embankment != null)
                {
                    App.Embankment.Messenger_MessageReceivedEvent("SystemEvent_NewDesignFile");
                }
                return "";
            }

            if (msg == "PlaceXSCellsCMD")
            {
                return App.PlaceXSCells.Messenger_MessageReceivedEvent(arg);
            }

            if (msg == "DigitizerCMD")
            {
                return App.Digitizer.Messenger_MessageReceivedEvent(arg);
            }

            if (msg == "EmbankmentCMD")
            {
                return App.Embankment.Messenger_MessageReceivedEvent(arg);
            }

            if (msg == "DrainageCMD")
            {
                return App.Drainage.Messenger_MessageReceivedEvent(arg);
            }

            // Unrecognized names get an empty reply, the same reply as the action messages above.
            return "";
        }
    }
}
