/*
 * Exchanges text messages with one external window over WM_COPYDATA, through a hidden native
 * window created in the constructor. Every payload is ANSI text with a prefix: "POST:" needs no
 * answer, "SEND:" expects one, and "REPLY:" carries it. Incoming SEND and POST payloads are handed
 * to ReceivedMessageEvent, and for SEND its return value goes back as a reply. Outgoing
 * SendMessage sets WaitingForResponse and blocks in the Win32 SendMessage while the other side's
 * REPLY arrives re-entrantly in WndProc, then returns ResponseData. The WParam of the last
 * incoming message becomes the target of all later outgoing messages.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using System.Security.Permissions;

namespace BRIVABEX.Messaging
{
    internal delegate string ReceivedMessageDelegate(string message);

    internal class MessageWindow : NativeWindow, IDisposable    
    {
        // constants
        const int WM_COPYDATA = 0x004A;
        const int WS_CHILD = 0x40000000;
        const int WS_VISIBLE = 0x10000000;
        const int WM_ACTIVATEAPP = 0x001C;

        // external native window handle
        internal IntPtr ExternalWindowHandle = (System.IntPtr)0;

        // events
        internal event ReceivedMessageDelegate ReceivedMessageEvent;

        bool WaitingForResponse;                    // when true the external native window is blocked waiting for a Reply
        internal String ResponseData = "";          // contains the response returned from external native window

        // COPYDATASTUCT extended struct
        struct COPYDATASTRUCT
        {
            internal IntPtr dwData;
            internal int cbData;
            internal IntPtr lpData;
        }

        // DLL imports
        [DllImport("user32.dll", EntryPoint = "SendMessage", CharSet = CharSet.Auto)]
        private static extern IntPtr SendMessage(IntPtr hwnd, int msg, IntPtr wparam, IntPtr lparam);

        [DllImport("user32.Dll", EntryPoint = "PostMessage", CharSet = CharSet.Auto)]
        private static extern IntPtr PostMessage(IntPtr hwnd, int msg, IntPtr wparam, IntPtr lparam);

        // constructors
        internal MessageWindow()
        {
            // Default CreateParams, with no style or parent; the handle is what the external side
            // addresses and what goes out as WParam.
            CreateParams cp = new CreateParams();
            this.CreateHandle(cp);
        }

        // destructors
        public void Dispose()
        {
            if (this.Handle != (System.IntPtr)0)
            {
                this.DestroyHandle();
            }
        }

        // window procedure
        [PermissionSet(SecurityAction.Demand, Name = "FullTrust")]
        protected override void WndProc(ref System.Windows.Forms.Message m)
        {
            string MessageString;
            String MessageType;
            COPYDATASTRUCT cdata;
            byte[] b;

            if (m.Msg == WM_COPYDATA)
            {   // reveived a message
                MessageString = "";

                // The sender puts its own window handle in WParam, so each incoming message
                // changes where replies and later sends go.
                ExternalWindowHandle = (System.IntPtr)m.WParam;
                cdata = (COPYDATASTRUCT)m.GetLParam(typeof(COPYDATASTRUCT));
                b = new Byte[cdata.cbData];
                System.Runtime.InteropServices.Marshal.Copy(cdata.lpData, b, 0, cdata.cbData);
                // Decoded with the default code page, then stripped of trailing NULs and newlines,
                // which removes the terminators the sending side appends.
                MessageType = System.Text.Encoding.Default.GetString(b);

                MessageType = MessageType.TrimEnd(new char[] { '\0', '\n' });

                // While SendMessage is blocked, any incoming message ends the wait. Only a
                // "REPLY:" prefix fills ResponseData, so "REPLY:" alone or a non-reply leaves it
                // empty, and a non-reply is otherwise dropped.
                if (WaitingForResponse)
                {   // waiting for external window's reply
                    if (MessageType.Length >= 6 && MessageType.Substring(0, 6) == "REPLY:")
                    {
                        ResponseData = "";
                        if (MessageType.Length > 6)
                        {
                            ResponseData = MessageType.Substring(6);
                            ResponseData = ResponseData.Trim();
                        }
                    }

                    WaitingForResponse = false;
                    return;
                }
                else
                {   // is a message that did not result from or require an external window's response

                    if (MessageType.Length >= 5)
                    {
                        if (MessageType.Substring(0, 5) == "POST:")
                        {   // post message
                            if (MessageType.Length > 5)
                            {
                                MessageString = MessageType.Substring(5).Trim();
                                if (MessageString.Length > 0)
                                {
                                    // POST payloads that trim to empty are dropped, and the
                                    // handler's return value is ignored.
                                    if (ReceivedMessageEvent != null)
                                    {
                                        ReceivedMessageEvent(MessageString);
                                    }
                                }
                            }
                        }
                        else if (MessageType.Substring(0, 5) == "SEND:")
                        {
                            MessageString = "";
                            if (MessageType.Length > 5)
                            {
                                MessageString = MessageType.Substring(5).Trim();
                            }

                            if (MessageString.Length > 0 && ReceivedMessageEvent != null)
                            {   // send message                                
                                // With several subscribers the delegate returns the last handler's
                                // string. An empty payload or no subscriber still gets an empty
                                // REPLY, so the sender always receives an answer.
                                string reply = ReceivedMessageEvent(MessageString);
                                PostReplyMessage(reply);
                            }
                            else
                            {
                                PostReplyMessage("");
                            }
                        }
                    }
                }
                return;
            }

            base.WndProc(ref m);    // all other messages
        }

        private void PostReplyMessage(string message)
        {   // post reply message to external windows
            string MessageString = "REPLY:" + message;

            ResponseData = "";
            WaitingForResponse = false;

            COPYDATASTRUCT cdata;
            cdata.dwData = this.Handle;
            MessageString = MessageString + '\0';
            // Counts the appended '\0' plus one byte for the terminator StringToHGlobalAnsi adds.
            // For example, "REPLY:ok" is 8 characters, 9 with '\0', so cbData is 10 for a
            // single-byte code page.
            cdata.cbData = Encoding.Default.GetByteCount(MessageString) + 1;
            cdata.lpData = Marshal.StringToHGlobalAnsi(MessageString);
            IntPtr cptr = Marshal.AllocHGlobal(Marshal.SizeOf(cdata));
            Marshal.StructureToPtr(cdata, cptr, true);

            // Win32 SendMessage returns only after the receiver has handled WM_COPYDATA, which is
            // why both unmanaged blocks can be freed right after it.
            SendMessage((IntPtr)this.ExternalWindowHandle, WM_COPYDATA, this.Handle, cptr);

            Marshal.FreeHGlobal(cdata.lpData);
            Marshal.FreeHGlobal(cptr);
        }

        internal string SendMessage(String message)
        {   // send message to external window - wait for response!
            String MessageString = "SEND:" + message;

            ResponseData = "";
            // Set before sending so that a REPLY arriving during the blocking call below is
            // captured by WndProc. It is cleared afterwards whether or not a reply came, and an
            // empty string is returned when none did.
            WaitingForResponse = true;

            COPYDATASTRUCT cdata;
            cdata = new COPYDATASTRUCT();
            cdata.dwData = this.Handle;
            MessageString = MessageString + '\0';
            cdata.cbData = Encoding.Default.GetByteCount(MessageString) + 1;
            cdata.lpData = Marshal.StringToHGlobalAnsi(MessageString);
            IntPtr cptr = Marshal.AllocHGlobal(Marshal.SizeOf(cdata));
            Marshal.StructureToPtr(cdata, cptr, true);

            SendMessage((IntPtr)this.ExternalWindowHandle, WM_COPYDATA, this.Handle, cptr);
            WaitingForResponse = false;

            Marshal.FreeHGlobal(cdata.lpData);
            Marshal.FreeHGlobal(cptr);

            return ResponseData;
        }

        internal void PostMessage(string message)
        {   // post message to external window
            string MessageString = "POST:" + message;

            ResponseData = "";
            WaitingForResponse = false;

            COPYDATASTRUCT cdata;
            cdata.dwData = this.Handle;
            MessageString = MessageString + '\0';
            cdata.cbData = Encoding.Default.GetByteCount(MessageString) + 1;
            cdata.lpData = Marshal.StringToHGlobalAnsi(MessageString);
            IntPtr cptr = Marshal.AllocHGlobal(Marshal.SizeOf(cdata));
            Marshal.StructureToPtr(cdata, cptr, true);

            // Also goes through the synchronous Win32 SendMessage; only the POST: prefix tells the
            // receiver not to answer.
            SendMessage((IntPtr)this.ExternalWindowHandle, WM_COPYDATA, this.Handle, cptr);

            Marshal.FreeHGlobal(cdata.lpData);
            Marshal.FreeHGlobal(cptr);
        }
    }
}
