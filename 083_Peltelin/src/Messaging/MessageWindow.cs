/*
 * Hidden native window that exchanges text with another process's window through WM_COPYDATA,
 * where each payload is an ANSI string starting with SEND:, POST: or REPLY:. Outgoing calls pack
 * the string into a COPYDATASTRUCT and deliver it to ExternalWindowHandle with the blocking Win32
 * SendMessage. Incoming text is decoded in WndProc: a REPLY completes a pending send, and SEND or
 * POST text goes to ReceivedMessageEvent, whose return value for SEND is sent back as a REPLY.
 * WaitingForResponse and ResponseData are shared between the outgoing calls and WndProc.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;

namespace Peltelin.Messaging
{
    internal class MessageWindow : NativeWindow, IDisposable
    {
        private const int WM_COPYDATA = 0x004A;
        private const int WS_CHILD = 0x40000000;
        private const int WS_VISIBLE = 0x10000000;
        private const int WM_ACTIVATEAPP = 28;

        [DllImport("user32.dll", CharSet = CharSet.Auto)]
        private static extern IntPtr SendMessage(IntPtr hwnd, int msg, IntPtr wparam, IntPtr lparam);

        [DllImport("user32.Dll", CharSet = CharSet.Auto)]
        static extern IntPtr PostMessage(IntPtr hwnd, int msg, IntPtr wparam, IntPtr lparam);

        /// <summary>
        /// Raised for incoming SEND and POST text; its return value becomes the reply for SEND and
        /// is ignored for POST.
        /// </summary>
        internal event ReceivedMessageDelegate ReceivedMessageEvent;

        /// <summary>
        /// Overwritten with the wParam of every incoming WM_COPYDATA (the outgoing calls here put
        /// their own handle in that slot), and every outgoing message is sent to it.
        /// </summary>
        internal IntPtr ExternalWindowHandle = new IntPtr(0);
        internal string ResponseData = "";
        /// <summary>
        /// True only during an outgoing SEND, so the next incoming message is read as its reply.
        /// </summary>
        private bool WaitingForResponse;

        /// <summary>
        /// Sequential layout matching the Win32 COPYDATASTRUCT: a caller value, a byte count and a
        /// pointer to the bytes.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        private struct COPYDATASTRUCT
        {
            internal IntPtr dwData;
            internal int cbData;
            internal IntPtr lpData;
        }

        /// <summary>
        /// Default CreateParams give a window with no style or parent, so it is never shown and
        /// serves only as a message target.
        /// </summary>
        internal MessageWindow()
        {
            CreateParams cp = new CreateParams();
            CreateHandle(cp);
        }

        #region IDisposable implementation

        public void Dispose()
        {
            if (this.Handle != IntPtr.Zero)
            {   // Destroy the handle
                this.DestroyHandle();
            }
        }

        #endregion

        /// <summary>
        /// Only WM_COPYDATA is handled here, and it is never passed to the base procedure. The
        /// payload is copied out using cbData, decoded with the system ANSI code page and trimmed
        /// of trailing nulls and newlines. For example, REPLY: 42 followed by two nulls leaves
        /// ResponseData as 42.
        /// </summary>
        [System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name="FullTrust")]
        protected override void WndProc(ref Message m)
        {
            if (m.Msg == WM_COPYDATA)
            {
                string message_text = "";
                ExternalWindowHandle = m.WParam;
                COPYDATASTRUCT mystr = (COPYDATASTRUCT)m.GetLParam(typeof(COPYDATASTRUCT));
                byte[] bytes = new byte[mystr.cbData];
                Marshal.Copy(mystr.lpData, bytes, 0, mystr.cbData);
                string sData = System.Text.Encoding.Default.GetString(bytes);
                sData = sData.TrimEnd("\0\n".ToCharArray());

                // While a send is pending, the next message ends the wait; if that message is not
                // a REPLY it is dropped and ResponseData stays empty.
                if (WaitingForResponse)
                {
                    // Get the response value for a SendMessage call
                    if (sData.Length >= 6 && sData.Substring(0, 6) == "REPLY:")
                    {
                        ResponseData = "";
                        if (sData.Length > 6)
                        {
                            ResponseData = sData.Substring(6);
                            ResponseData = ResponseData.Trim();
                        }
                    }
                    WaitingForResponse = false;
                }
                else
                {
                    // The message is for us and it is NOT a response reply
                    if (sData.Length >= 5)
                    {
                        // This is a message from another process
                        if (sData.Substring(0, 5) == "POST:")
                        {
                            // POST text (anything under five characters never gets this far) is
                            // passed to the handler, whose return value is discarded, and no reply
                            // is sent.
                            if (sData.Length > 5)
                            {
                                message_text = sData.Substring(5).Trim();
                                if ((message_text.Length > 0) && (ReceivedMessageEvent != null))
                                {
                                    ReceivedMessageEvent(message_text);
                                }
                            }
                        }

                        // This is a message from another process
                        if (sData.Substring(0, 5) == "SEND:")
                        {
                            // A SEND gets a REPLY carrying the handler's result, or an empty reply
                            // when the text is empty or nobody is subscribed.
                            message_text = "";
                            if (sData.Length > 5)
                            {
                                message_text = sData.Substring(5).Trim();
                            }
                            if ((message_text.Length > 0) && (ReceivedMessageEvent != null))
                            {
                                string reply_message = ReceivedMessageEvent(message_text);
                                PostReplyMessage(reply_message);
                                return;
                            }
                            PostReplyMessage("");
                        }
                    }
                }
                // No further processing
                return;
            }
            // Pass all other messages to the base wndproc
            base.WndProc(ref m);
        }

        /// <summary>
        /// Sends a REPLY: message to ExternalWindowHandle, using the same packing as the outgoing
        /// calls below.
        /// </summary>
        private void PostReplyMessage(string message)
        {
            string message_text = "REPLY:" + message;
            ResponseData = "";
            WaitingForResponse = false;
            COPYDATASTRUCT mystr = new COPYDATASTRUCT();
            mystr.dwData = this.Handle;
            message_text = message_text + '\0';
            // cbData is the string's byte count plus one while the string already ends in a null, so two
            // terminators are counted; the receiver trims trailing nulls.
            mystr.cbData = Encoding.Default.GetByteCount(message_text) + 1;
            mystr.lpData = Marshal.StringToHGlobalAnsi(message_text);
            IntPtr ptrCopyData = Marshal.AllocHGlobal(Marshal.SizeOf(mystr));
            Marshal.StructureToPtr(mystr, ptrCopyData, true);
            // Freeing both buffers right after this call is possible because the Win32 SendMessage
            // returns only after the receiver has processed the message.
            SendMessage(ExternalWindowHandle, WM_COPYDATA, this.Handle, ptrCopyData);
            Marshal.FreeHGlobal(mystr.lpData);
            Marshal.FreeHGlobal(ptrCopyData);
        }

        /// <summary>
        /// Blocks in the Win32 SendMessage. The other side's REPLY arrives as a WM_COPYDATA that
        /// WndProc handles during that call and stores in ResponseData. That text is returned, or
        /// an empty string when no REPLY came.
        /// </summary>
        internal string SendMessage(string message)
        {
            string message_text = "SEND:" + message;
            ResponseData = "";
            WaitingForResponse = true;
            COPYDATASTRUCT mystr = new COPYDATASTRUCT();
            mystr.dwData = this.Handle;
            message_text = message_text + '\0';
            mystr.cbData = Encoding.Default.GetByteCount(message_text) + 1;
            mystr.lpData = Marshal.StringToHGlobalAnsi(message_text);
            IntPtr ptrCopyData = Marshal.AllocHGlobal(Marshal.SizeOf(mystr));
            Marshal.StructureToPtr(mystr, ptrCopyData, true);
            SendMessage(ExternalWindowHandle, WM_COPYDATA, this.Handle, ptrCopyData);
            WaitingForResponse = false;
            Marshal.FreeHGlobal(mystr.lpData);
            Marshal.FreeHGlobal(ptrCopyData);
            return ResponseData;
        }

        /// <summary>
        /// Same packing as SendMessage but with a POST: prefix and no wait for a reply; delivery
        /// still goes through the blocking Win32 SendMessage.
        /// </summary>
        internal void PostMessage(string message)
        {
            string message_text = "POST:" + message;
            ResponseData = "";
            WaitingForResponse = false;
            COPYDATASTRUCT mystr = new COPYDATASTRUCT();
            mystr.dwData = this.Handle;
            message_text = message_text + '\0';
            mystr.cbData = Encoding.Default.GetByteCount(message_text) + 1;
            mystr.lpData = Marshal.StringToHGlobalAnsi(message_text);
            IntPtr ptrCopyData = Marshal.AllocHGlobal(Marshal.SizeOf(mystr));
            Marshal.StructureToPtr(mystr, ptrCopyData, true);
            SendMessage(ExternalWindowHandle, WM_COPYDATA, this.Handle, ptrCopyData);
            Marshal.FreeHGlobal(mystr.lpData);
            Marshal.FreeHGlobal(ptrCopyData);
        }
    }
}
