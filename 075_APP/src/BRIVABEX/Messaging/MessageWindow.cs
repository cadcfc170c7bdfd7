/*
 * Exchanges text with another window through WM_COPYDATA, using a hidden native window. A prefix
 * marks each packet: "SEND:" expects an answer, "POST:" does not, and "REPLY:" carries an answer
 * back. Incoming SEND and POST text goes to ReceivedMessageEvent, and a SEND handler's return
 * value is sent back as a REPLY. Outgoing packets go to ExternalWindowHandle, which is overwritten
 * with the sender of each received packet. Unless a caller sets that field, this window can only
 * send after a peer has messaged it. WaitingForResponse links SendMessage to WndProc, so that a
 * REPLY arriving during the blocking send fills ResponseData.
 */
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace BRIVABEX.Messaging
{
    /// <summary>
    /// The handler receives trimmed text with the prefix removed. Its return value becomes the
    /// reply to a SEND and is ignored for a POST.
    /// </summary>
    internal delegate string ReceivedMessageDelegate(string message);
    
    internal class MessageWindow : System.Windows.Forms.NativeWindow, System.IDisposable
    {
        // Window to intercept Windows to Windows message with SendMessage/PostMessage function and the
        // WM_COPYDATA message
        
        // Required Constants
        const int WM_COPYDATA = 0x4A;
        const int WS_CHILD = 0x40000000;
        const int WS_VISIBLE = 0x10000000;
        const int WM_ACTIVATEAPP = 0x1c;
        
        // Event for client
        internal event ReceivedMessageDelegate ReceivedMessageEvent;
        
        // Windows API calls
        [DllImport("user32.dll", CharSet = CharSet.Auto)] 
        static extern IntPtr SendMessage(IntPtr hwnd, Int32 msg, IntPtr wparam, IntPtr lparam); 
         
        [DllImport("user32.Dll", CharSet = System.Runtime.InteropServices.CharSet.Auto)] 
        private static extern IntPtr PostMessage(IntPtr hwnd, int msg, IntPtr wparam, IntPtr lparam); 
         
        // Struct for WM_COPYDATA message
        struct COPYDATASTRUCT 
        { 
            internal IntPtr dwData; 
            internal int cbData; 
            internal IntPtr lpData; 
        }
        
        // Private fields
        private bool WaitingForResponse;
        
        // Internal fields
        internal IntPtr ExternalWindowHandle = IntPtr.Zero;
        /// <summary>
        /// Holds the text of the last REPLY received while SendMessage waits. It is reset to "" at
        /// the start of every outgoing packet.
        /// </summary>
        internal string ResponseData = "";
        
        // Constructor
        internal MessageWindow()
        {
            // The handle is created at construction so the window can receive messages at once.
            // Default CreateParams set no style bits.
            CreateParams cpars=new CreateParams();
            CreateHandle(cpars);
        }

        public void Dispose() 
        { 
            // The handle is destroyed only if one exists, so calling Dispose twice does nothing
            // the second time.
            if(this.Handle != IntPtr.Zero) 
            { 
                this.DestroyHandle(); 
            } 
        } 
         
        [System.Security.Permissions.PermissionSetAttribute(System.Security.Permissions.SecurityAction.Demand, Name="FullTrust")] 
        protected override void WndProc(ref System.Windows.Forms.Message m) 
        { 
            if(m.Msg == WM_COPYDATA) 
            { 
                string Text = "";
                
                // Save Window Handle
                ExternalWindowHandle = m.WParam;
                
                // Unpack the Data 
                COPYDATASTRUCT cds = (COPYDATASTRUCT)m.GetLParam(typeof(COPYDATASTRUCT)); 
                // Exactly cbData bytes are copied from the sender's buffer and decoded with the
                // system default encoding. The packets built here end with null bytes, so trailing
                // nulls and newlines are stripped before the prefix checks.
                byte[] buffer = new byte[cds.cbData]; 
                Marshal.Copy(cds.lpData,buffer,0,cds.cbData); 
                string Data = System.Text.Encoding.Default.GetString(buffer); 
                Data=Data.TrimEnd('\0','\n'); 
                 
                // While a send is pending, any incoming packet ends the wait, but only one
                // starting with "REPLY:" sets ResponseData. For example, "REPLY: 42 " yields "42".
                // Any other packet leaves ResponseData as "", and is neither dispatched nor
                // answered.
                if(WaitingForResponse) 
                { 
                    // We're waiting for a reply 
                    if(Data.Length >= 6) 
                    { 
                        if(Data.Substring(0,6) == "REPLY:") 
                        { 
                            ResponseData="";  
                            if(Data.Length > 6) 
                            { 
                                ResponseData=Data.Substring(6); 
                                ResponseData=ResponseData.Trim(); 
                            } 
                        } 
                    } 
                    WaitingForResponse=false; 
                } 
                else 
                { 
                    // Packets shorter than five characters, or with an unknown prefix, are dropped
                    // without a reply.
                    if(Data.Length >= 5) 
                    { 
                        string Command="";
                        
                        Command=Data.Substring(0,5);
                        if(Command == "POST:") 
                        { 
                            // A POST whose text is empty or only whitespace raises no event.
                            if(Data.Length > 5) 
                            { 
                                Text = Data.Substring(5);
                                Text = Text.Trim(); 
                                if(Text.Length > 0) 
                                {
                                    if(ReceivedMessageEvent != null) 
                                    {
                                        ReceivedMessageEvent(Text); 
                                    }
                                } 
                            } 
                        } 
                        else if(Command == "SEND:") 
                        { 
                            string Response;
                            
                            Text="";  
                            if(Data.Length > 5) 
                            { 
                                Text = Data.Substring(5); 
                                Text = Text.Trim(); 
                            } 
                            // A SEND is always answered. It gets the handler's return value, or an
                            // empty REPLY when the text is empty or no handler is attached. With
                            // several handlers attached, the delegate returns the last one's
                            // result.
                            if(Text.Length > 0 && ReceivedMessageEvent != null) 
                            {
                                Response=ReceivedMessageEvent(Text); 
                                PostReplyMessage(Response);
                            } 
                            else 
                            {
                               PostReplyMessage(""); 
                            }
                        } 
                    } 
                } 
                // WM_COPYDATA is fully handled here. Every other message falls through to default
                // processing.
                return; 
            } 
            base.WndProc(ref m); 
        } 

        // Sends a reply message. 
        // Uses COPYDATA structure 
        private void PostReplyMessage(string message) 
        { 
            // Replies clear the pending state so an outgoing REPLY is never itself treated as a
            // wait.
            string Packet="REPLY:"+message;
            
            ResponseData="";
            WaitingForResponse=false;
            
            COPYDATASTRUCT cds; 
            cds.dwData = this.Handle; 
            Packet = Packet+'\0';
            // The packet already ends in '\0', and one more byte is counted for the terminator
            // StringToHGlobalAnsi appends. For example, "REPLY:ok" plus '\0' is 9 bytes, so cbData
            // is 10.
            cds.cbData = System.Text.Encoding.Default.GetByteCount(Packet)+1; 
            cds.lpData = Marshal.StringToHGlobalAnsi(Packet); 

            IntPtr myStructure = Marshal.AllocHGlobal( 
                Marshal.SizeOf(cds)); 
            // The structure is copied into unmanaged memory because WM_COPYDATA takes its address
            // in lParam.
            Marshal.StructureToPtr(cds, myStructure, true);

            // SendMessage blocks until the target window has processed the packet, so both
            // unmanaged blocks can be freed right after it returns.
            SendMessage(ExternalWindowHandle, WM_COPYDATA, this.Handle, myStructure);
            Marshal.FreeHGlobal( cds.lpData ); 
            Marshal.FreeHGlobal( myStructure ); 
        } 
         
        // Sends a message. 
        // Uses COPYDATA structure 
        internal string SendMessage(string message) 
        { 
            string Packet="SEND:"+message;
            
            ResponseData="";
            // The flag is set before sending. The peer's REPLY arrives as a WM_COPYDATA sent back
            // to this thread while it waits inside SendMessage, so WndProc runs and fills
            // ResponseData before the call returns.
            WaitingForResponse=true;
            
            COPYDATASTRUCT cds; 
            cds.dwData = this.Handle; 
            Packet = Packet+'\0';
            cds.cbData = System.Text.Encoding.Default.GetByteCount(Packet)+1; 
            cds.lpData = Marshal.StringToHGlobalAnsi(Packet); 

            IntPtr myStructure = Marshal.AllocHGlobal( 
                Marshal.SizeOf(cds)); 
            Marshal.StructureToPtr(cds, myStructure, true);

            SendMessage(ExternalWindowHandle, WM_COPYDATA, this.Handle, myStructure);
            WaitingForResponse=false;
            Marshal.FreeHGlobal( cds.lpData ); 
            Marshal.FreeHGlobal( myStructure ); 
            
            // Returns "" when no REPLY arrived during the call.
            return ResponseData;
        } 
        
        // Sends a message. 
        // Uses COPYDATA structure 
        internal void PostMessage(string message) 
        { 
            // Uses the same blocking send as SendMessage, but sets no waiting flag, so no answer
            // is collected.
            string Packet="POST:"+message;
            
            ResponseData="";
            WaitingForResponse=false;
            
            COPYDATASTRUCT cds; 
            cds.dwData = this.Handle; 
            Packet = Packet+'\0';
            cds.cbData = System.Text.Encoding.Default.GetByteCount(Packet)+1; 
            cds.lpData = Marshal.StringToHGlobalAnsi(Packet); 

            IntPtr myStructure = Marshal.AllocHGlobal( 
                Marshal.SizeOf(cds)); 
            Marshal.StructureToPtr(cds, myStructure, true);

            SendMessage(ExternalWindowHandle, WM_COPYDATA, this.Handle, myStructure);
            Marshal.FreeHGlobal( cds.lpData ); 
            Marshal.FreeHGlobal( myStructure ); 
        } 
    }  // End of Class 
} // End of Namespace
