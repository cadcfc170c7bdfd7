/*
 * Receives text messages through a BRIVABEX MessageWindow linked to an external window handle. It
 * splits each message into a command and data at the first colon and answers with a string reply.
 * Compare settings and string comparisons are answered at once. Commands starting with '?' are
 * instead queued and replayed through a 50 ms Windows Forms timer with a 'MessageTimer_' prefix,
 * which marks them to actually run. RunMessageTimer fills the queue and starts the timer;
 * MessageTimer_Tick drains one entry per tick and stops the timer on the last one.
 */
#region USING DIRECTIVES

using System;
using System.Windows.Forms;
using System.Diagnostics;
using BRIVABEX.Messaging;

#endregion

namespace APP
{
    #region CLASS :: ApplicationMessages

    class ApplicationMessages
    {
        #region VARIABLES

        internal Application App;
        internal BRIVABEX.Messaging.MessageWindow Messenger;
        internal System.Windows.Forms.Timer MessageTimer;
        /// <summary>
        /// Created only when a deferral arrives while the timer is stopped, so it is null until the
        /// first '?' command; the tick handler depends on this order, and it holds because the
        /// timer is started only after an entry is enqueued.
        /// </summary>
        System.Collections.Generic.Queue<string> PendingMessages;
        
        #endregion

        #region CONSTRUCTOR METHOD

        internal ApplicationMessages(Application app, IntPtr dll_window_handle)
        {
			this.App = app;
			this.Messenger = new BRIVABEX.Messaging.MessageWindow();
			this.Messenger.ExternalWindowHandle = dll_window_handle;
			this.Messenger.ReceivedMessageEvent += new ReceivedMessageDelegate(Messenger_ReceivedMessageEvent);
            // Sends an empty message first, then the handshake, which carries this window's own
            // handle as its data.
            this.Messenger.SendMessage("");
			this.Messenger.SendMessage("FinishHandshake:" + this.Messenger.Handle.ToString());
			// The timer is created stopped; only RunMessageTimer starts it.
			this.MessageTimer = new System.Windows.Forms.Timer();
			this.MessageTimer.Interval = 50;
			this.MessageTimer.Tick += new EventHandler(MessageTimer_Tick);
        }

        #endregion

        #region EVENT :: Messenger_ReceivedMessageEvent

        /// <summary>
        /// The string returned here is the handler's reply to the incoming message: whatever
        /// RunMessage produces, which is empty for unknown commands.
        /// </summary>
        private string Messenger_ReceivedMessageEvent(string message)
        {
            return this.RunMessage(message);
        }

        #endregion
        
        #region EVENT :: MessageTimer_Tick

        private void MessageTimer_Tick(object sender, EventArgs e)
        {
            // Stopped before the last pending deferral runs, so each runs once instead of
            // repeating every 50 ms.
            string pending = this.PendingMessages.Dequeue();
            if (this.PendingMessages.Count == 0)
                this.MessageTimer.Stop();

            this.RunMessage(pending);
        }
        
        #endregion
        #region method :: RunMessageTimer
		
		private string RunMessageTimer(string message_data)
		{
			// Pending commands are queued, so a second deferral before the tick waits for a
			// later tick instead of replacing the first.
			this.MessageTimer.Tag = "MessageTimer_" + message_data;
			// A stopped timer means the previous queue has been drained, so a fresh queue replaces
			// it; while the timer is running, the new entry joins the existing queue.
			if (!this.MessageTimer.Enabled)
				this.PendingMessages = new System.Collections.Generic.Queue<string>();
			// The full original text is queued, so data after the first colon survives, and the
			// prefix makes the later RunMessage call take the run branch.
			this.PendingMessages.Enqueue("MessageTimer_" + message_data);
			this.MessageTimer.Start();
			
			return "";
		}
		#endregion


        #region METHOD :: RunMessage

        internal string RunMessage(string message_data)
        {
            string message = "";
            string data = "";
            // Splits at the first colon only: 'SetCompareValue:C:\a.dgn' gives message
            // 'SetCompareValue' and data 'C:\a.dgn'. Without a colon the whole text is the message
            // and data stays empty.
            int pos = message_data.IndexOf(":");
            if (pos >= 0)
            {
                message = message_data.Substring(0, pos);
                data = message_data.Substring(pos + 1);
            }
            else
            { message = message_data; }


			bool run_from_timer = false;
			// The prefix is 13 characters, so 'MessageTimer_?DIALOG' becomes '?DIALOG' with
			// run_from_timer set. The bare prefix on its own is left unchanged and matches no
			// command.
			if (message.StartsWith("MessageTimer_") && (message.Length > 13))
			{
				message = message.Substring(13);
				run_from_timer = true;
			}
            
			if (message == "ExitInstance")
            {
                App.ExitInstance();
                return "";
            }
            if (message == "SetCompareValue")
            {
                App.CompareValue = data;
                return "";
            }
            if (message == "SetCompareAsFilename")
            {
                // Case-insensitive match on TRUE; any other text, including empty data, sets
                // false.
                if (data.ToUpper() == "TRUE")
                    App.CompareAsFilename = true;
                else
                    App.CompareAsFilename = false;
                return "";
            }
            if (message == "StringCompare")
            {
                bool result = false;
                if (App.CompareAsFilename)
                {
                    result = BRIVABEX.Helpers.StringHelper.CompareFilename(App.CompareValue, data);
                }
                else
                {
                    result = BRIVABEX.Helpers.StringHelper.Compare(App.CompareValue, data, true , false , true);
                }
                // The reply is 'true' or 'false' in lower case, using the value and mode stored
                // earlier by the two Set messages.
                return result.ToString().ToLower();
            }

            

			#region MESSAGE :: DEFERRED MESSAGES
			if (message == "?DIALOG") 
			{ 
				if (run_from_timer) 
				{
                    // A new dialog is made only when none exists or the old one is hidden, so a
                    // visible dialog is left as it is.
                    if (App.RefToolsDialog == null || (App.RefToolsDialog.Visible == false))
                    {
                        App.RefToolsDialog = new APP.Dialogs.RefTools.RefTools(this.App);
                        App.RefToolsDialog.StartPosition = FormStartPosition.Manual;
                        // The dialog is shown off-screen first and moved into view only after its
                        // handle has been sent with SetAppWindowOwned.
                        App.RefToolsDialog.SetDesktopLocation(-1000, -1000);
                        App.RefToolsDialog.Show();

                        App.SendMessage("SetAppWindowOwned:" + App.RefToolsDialog.Handle.ToString());
                        App.RefToolsDialog.SetDesktopLocation(160, 100);
                    }

					return ""; 
				} 
				else 
				{ 
					// On first arrival the command is queued and an empty reply goes back at once;
					// the dialog is built on a later tick.
					return this.RunMessageTimer(message_data); 
				}
			}

			if (message == "?CMBATCH-STARTUP") 
			{ 
				if (run_from_timer) 
				{ 
					this.App.Process.CMBATCH_STARTUP.ReceivedMessage();
					return ""; 
				} 
				else 
				{ 
					return this.RunMessageTimer(message_data); 
				}
			}
			if (message == "?CMBATCH-PROCESS") 
			{ 
				if (run_from_timer) 
				{ 
					this.App.Process.CMBATCH_PROCESS.ReceivedMessage();
					return ""; 
				} 
				else 
				{ 
					return this.RunMessageTimer(message_data); 
				}
			}
            if (message == "?CMBATCH-FINISH")
            {
                if (run_from_timer)
                {
                    this.App.Process.CMBATCH_FINISH.ReceivedMessage();
                    return "";
                }
                else
                {
                    return this.RunMessageTimer(message_data);
                }
            }

			#endregion // MESSAGE :: DEFERRED MESSAGES


			// Unrecognised commands get an empty reply.
			return "";
        }
        
        #endregion
    }

    #endregion
}
