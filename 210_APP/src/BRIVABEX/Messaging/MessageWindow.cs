using System;
using System.Text;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace BRIVABEX.Messaging
{
    /// <summary>
    /// Hidden window used for WM_COPYDATA messages with MicroStation. Each payload is ANSI text
    /// starting with SEND:, POST: or REPLY:. SEND expects a REPLY back while the SendMessage call
    /// is still in progress.
    /// </summary>
    internal class MessageWindow : NativeWindow, IDisposable
    {
        [StructLayout(LayoutKind.Sequential)]
        private struct COPYDATASTRUCT
        {
            internal IntPtr dwData;					//AN 'Integer sized' VARIABLE CONVERTED FROM A WINDOW HANDLE (NOT ACTUALLY DATA)
            internal int cbData;					//SIZE OF THE MESSAGE STRING
            internal IntPtr lpData;					//ACTUAL DATA (THIS IS THE IMPORTANT ONE)
        }

        internal event ReceivedMessageDelegate ReceivedMessageEvent;

        [DllImport("user32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto)]
        private static extern IntPtr SendMessage(IntPtr hwnd, int msg, IntPtr wparam, IntPtr lparam);

        [DllImport("user32.Dll", CharSet = System.Runtime.InteropServices.CharSet.Auto)]
        private static extern IntPtr PostMessage(IntPtr hwnd, int msg, IntPtr wparam, IntPtr lparam);


        //WINDOWS CONSTANTS
        private const int WM_COPYDATA = 0x4a;
        private const int WS_CHILD = 0x40000000;
        private const int WS_VISIBLE = 0x10000000;
        private const int WM_ACTIVATEAPP = 0x1c;

        //SET TO HANDLE OF EXTERNAL PROCESS WINDOW
        internal IntPtr ExternalWindowHandle = IntPtr.Zero;

        internal string ResponseData = "";
        private bool WaitingForResponse = false;

        internal MessageWindow()
        {
            // create the handle for our window
            CreateParams sysParams = new CreateParams();
            CreateHandle(sysParams);
        }

        public void Dispose()
        {
            if (Handle != IntPtr.Zero)
            {
                DestroyHandle();
            }
        }

        /// <summary>
        /// The sender's handle is taken from WParam on every message. Replies and later sends then
        /// go to whichever window wrote last.
        /// </summary>
        [System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name="FullTrust")]
        protected override void WndProc(ref Message m)
        {
            if (m.Msg == WM_COPYDATA)
            {
                string message = "";

                //SAVE THE EXTERNAL APPLICATION'S HANDLE (IN WPARAM)
                ExternalWindowHandle = m.WParam;

                //GET THE MESSAGE
                COPYDATASTRUCT	cds = (COPYDATASTRUCT)m.GetLParam(typeof(COPYDATASTRUCT));
                byte[] byt = new byte[cds.cbData];
                Marshal.Copy(cds.lpData, byt, 0, cds.cbData);

                // Encoding.Default is the ANSI code page, which matches StringToHGlobalAnsi on the
                // sending side. The trailing NULs the sender adds are removed.
                string data = Encoding.Default.GetString(byt).TrimEnd(new char[] { '\0', '\n' });

                //HANDLE MESSAGE
                if (WaitingForResponse)
                {
                    // While waiting, any incoming message clears the wait. A message without
                    // "REPLY:" leaves ResponseData as "", which callers see as an empty reply.
                    if ((data.Length >= 6) && (data.Substring(0, 6) == "REPLY:"))
                    {
                        ResponseData = "";
                        if (data.Length > 6)
                        {
                            ResponseData = data.Substring(6);
                            ResponseData = ResponseData.Trim();
                        }
                    }
                    WaitingForResponse = false;
                }
                else
                {
                    if (data.Length >= 5)
                    {
                        if (data.Substring(0, 5) == "POST:")
                        {
                            //FIRE THE MESSAGE RECEIVED EVENT
                            if (data.Length > 5)
                            {
                                message = data.Substring(5).Trim();
                                if (message.Length > 0)
                                {
                                    if (ReceivedMessageEvent != null)
                                    {
                                        ReceivedMessageEvent(message);
                                    }
                                }
                            }
                        }
                        else if (data.Substring(0, 5) == "SEND:")
                        {
                            //FIRE THE MESSAGE RECEIVED EVENT
                            message = "";
                            if (data.Length > 5)
                            {
                                message = data.Substring(5).Trim();
                            }
                            // A SEND always gets a reply, even an empty one, so the other side is
                            // never left waiting for it.
                            if ((message.Length > 0) && (ReceivedMessageEvent != null))
                            {
                                string response = ReceivedMessageEvent(message);
                                PostReplyMessage(response);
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

            // pass message on to default window procedure
            base.WndProc(ref m);
        }

        private void PostReplyMessage(string message)
        {
            // SETUP THE DATA STRUCTURE TO SEND AS THE MESSAGE DATA
            string data = "REPLY:" + message;
            COPYDATASTRUCT cds;
            cds.dwData = this.Handle;							//UNIQUE NUMBER OF OUR WINDOW (HANDLE)
            data += '\0';										//MUST APPEND NULL TO STRING SO C++ CAN READ IT
            // The ANSI byte count, not the char count, since a character may take two bytes. With the
            // NUL already appended, cbData is one byte more than the string, covering the terminator
            // that StringToHGlobalAnsi adds.
            cds.cbData = Encoding.Default.GetByteCount(data) + 1;						//LENGTH OF STRING (INCLUDING NULL)
            cds.lpData = Marshal.StringToHGlobalAnsi(data);

            ResponseData = "";
            WaitingForResponse = false;

            //COPY CDS STRUCTURE TO UNMANAGED MEMORY
            IntPtr ptrCopyData = Marshal.AllocHGlobal(Marshal.SizeOf(cds));
            Marshal.StructureToPtr(cds, ptrCopyData, true);

            //send the message
            SendMessage(ExternalWindowHandle, WM_COPYDATA, this.Handle, ptrCopyData);

            //  free the COPYDATASTRUCT memory
            Marshal.FreeHGlobal(cds.lpData);

            //  free the space allocated for the struct in HG
            Marshal.FreeHGlobal(ptrCopyData);
        }

        /// <summary>
        /// This works as a synchronous round trip only because the Win32 SendMessage waits until
        /// the other side returns, and that side's REPLY arrives through WndProc before then. If no
        /// reply comes, this returns "".
        /// </summary>
        internal string SendMessage(string message)
        {
            // SETUP THE DATA STRUCTURE TO SEND AS THE MESSAGE DATA
            string data = "SEND:" + message;
            COPYDATASTRUCT cds;
            cds.dwData = this.Handle;							//UNIQUE NUMBER OF OUR WINDOW (HANDLE)
            data += '\0';										//MUST APPEND NULL TO STRING SO C++ CAN READ IT
            cds.cbData = Encoding.Default.GetByteCount(data) + 1;						//LENGTH OF STRING (INCLUDING NULL)
            cds.lpData = Marshal.StringToHGlobalAnsi(data);

            //SET WAITING FOR RESPONSE AND RESPONSE MESSAGE
            ResponseData = "";
            WaitingForResponse = true;

            // COPY CDS STRUCTURE TO UNMANAGED MEMORY
            IntPtr ptrCopyData = Marshal.AllocHGlobal(Marshal.SizeOf(cds));
            Marshal.StructureToPtr(cds, ptrCopyData, true);

            //send the message
            SendMessage(ExternalWindowHandle, WM_COPYDATA, this.Handle, ptrCopyData);
            WaitingForResponse = false;

            //  free the COPYDATASTRUCT memory
            Marshal.FreeHGlobal(cds.lpData);

            //  free the space allocated for the struct in HG
            Marshal.FreeHGlobal(ptrCopyData);

            return ResponseData;
        }

        internal void PostMessage(string message)
        {
            // SETUP THE DATA STRUCTURE TO SEND AS THE MESSAGE DATA
            string data = "POST:" + message;
            COPYDATASTRUCT cds;
            cds.dwData = this.Handle;							//UNIQUE NUMBER OF OUR WINDOW (HANDLE)
            data += '\0';										//MUST APPEND NULL TO STRING SO C++ CAN READ IT
            cds.cbData = Encoding.Default.GetByteCount(data) + 1;						//LENGTH OF STRING (INCLUDING NULL)
            cds.lpData = Marshal.StringToHGlobalAnsi(data);

            ResponseData = "";
            WaitingForResponse = false;

            //COPY CDS STRUCTURE TO UNMANAGED MEMORY
            IntPtr ptrCopyData = Marshal.AllocHGlobal(Marshal.SizeOf(cds));
            Marshal.StructureToPtr(cds, ptrCopyData, true);

            //send the message
            SendMessage(ExternalWindowHandle, WM_COPYDATA, this.Handle, ptrCopyData);

            //  free the COPYDATASTRUCT memory
            Marshal.FreeHGlobal(cds.lpData);

            //  free the space allocated for the struct in HG
            Marshal.FreeHGlobal(ptrCopyData);
        }

    }
}
