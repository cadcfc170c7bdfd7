using System;
using System.Windows.Forms;

namespace BRIVABEX.Messaging
{
   /// <summary>
   /// The batch processor's link to the controlling window whose handle the add-in was loaded with:
   /// Messenger sends and posts the processor's requests to it (handshake first), and RunMessage
   /// answers the messages it sends back. The batch steps (BatchNext, BatchFinish, BatchExit, sent
   /// when the "DRALELIN BATCH NEXT/EXIT" key-ins run) are deferred by about 50 ms, so the sender's
   /// synchronous call returns before the step opens the next design file.
   /// </summary>
   internal class ApplicationMessages
   {
      internal Application App;
      internal MessageWindow Messenger;
      internal Timer MessageTimer;
      System.Collections.Generic.Queue<String> PendingMessages;

      internal ApplicationMessages(Application app, IntPtr messaging_handle)
      {
         App = app;
         Messenger = new MessageWindow();
         Messenger.ExternalWindowHandle = messaging_handle;
         Messenger.ReceivedMessageEvent += new ReceivedMessageDelegate(RunMessage);
         Messenger.SendMessage("");
         Messenger.SendMessage("FinishHandshake:" + Messenger.Handle.ToString());

         MessageTimer = new Timer();
         MessageTimer.Interval = 50;
         MessageTimer.Tick += new EventHandler(MessageTimer_Tick);
      }

      private void MessageTimer_Tick(object sender, EventArgs e)
      {
         String pending = PendingMessages.Dequeue();
         if (PendingMessages.Count == 0) MessageTimer.Stop();
         RunMessage(pending);
      }

      private String RunMessageTimer(String message)
      {
         MessageTimer.Tag = "MessageTimer_" + message;
         if (!MessageTimer.Enabled) PendingMessages = new System.Collections.Generic.Queue<String>();
         PendingMessages.Enqueue("MessageTimer_" + message);
         MessageTimer.Start();
         return "";
      }

      /// <summary>
      /// "command[:data]"; unknown commands answer empty.
      /// </summary>
      internal String RunMessage(String message)
      {
         String command = message;
         int pos = message.IndexOf(":");
         if (pos >= 0) command = message.Substring(0, pos);

         bool deferred = false;
         if (command.StartsWith("MessageTimer_") && command.Length > 13)
         {
            command = command.Substring(13);
            deferred = true;
         }

         if (command == "BatchNext" || command == "BatchFinish" || command == "BatchExit")
         {
            if (!deferred) return RunMessageTimer(message);

            if (command == "BatchNext") App.Processing.Messenger_BatchNext();
            else if (command == "BatchFinish") App.Processing.Messenger_BatchFinish();
            else App.Processing.Messenger_BatchExit();
         }

         return "";
      }
   }
}
