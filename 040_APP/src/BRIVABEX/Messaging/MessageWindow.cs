using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Text;

namespace BRIVABEX.Messaging 
	{
	internal class MessageWindow: NativeWindow, IDisposable
		{
		internal delegate string ReceivedMessageDelegate(string message);
		internal event ReceivedMessageDelegate ReceivedMessageEvent;

		internal IntPtr ExternalWindowHandle = IntPtr.Zero;
		internal string ResponseData = "";
        
		[DllImport("user32.dll",CharSet=CharSet.Auto)] 
		private static extern IntPtr SendMessage(
			IntPtr hwnd, // handle to destination window 
			int msg, // message 
			IntPtr wparam, // first message parameter 
			IntPtr lparam // second message parameter 
			);

		[DllImport("user32.Dll",CharSet=CharSet.Auto)]
        private static extern IntPtr PostMessage( 
			IntPtr hwnd, // handle to destination window 
			int msg, // message 
			IntPtr wparam, // first message parameter 
			IntPtr lparam // second message parameter 
			);

		private const int WM_COPYDATA = 0x4A;
		private const int WS_CHILD = 0x40000000;
		private const int WS_VISIBLE = 0x10000000;
		private const int WM_ACTIVATEAPP = 0x1C;

		private struct COPYDATASTRUCT
			{
			internal IntPtr dwData;
			internal int cbData;
			internal IntPtr lpData;
			}
		
		private bool WaitingForResponse = false;

		internal MessageWindow():base()
			{
			CreateParams cp = new CreateParams();
			CreateHandle(cp);
			} 

		

		public void Dispose()
			{
			if(Handle!=IntPtr.Zero)
				DestroyHandle();
			}


		[System.Security.Permissions.PermissionSetAttribute(System.Security.Permissions.SecurityAction.Demand,Name="FullTrust")]
		protected override void WndProc(ref Message m)
			{
			if(m.Msg==WM_COPYDATA) 
				{
				string incommingMessage = "";

				ExternalWindowHandle = m.WParam;

				COPYDATASTRUCT mystr = new COPYDATASTRUCT();
				Type mytype= mystr.GetType();
				mystr = (COPYDATASTRUCT)m.GetLParam(mytype);
				byte[] buffer = new byte[mystr.cbData];
				Marshal.Copy( mystr.lpData,buffer,0, mystr.cbData );
				string str = Encoding.Default.GetString(buffer);
				str = str.TrimEnd('\0','\n');
				
				if(WaitingForResponse)
					{
					// this is a response to our earlier message or independent message request
					if( (str.Length >= 6) && (str.Substring(0,6) == "REPLY:") )
						{
						ResponseData = "";
						if(str.Length > 6)
							{
							ResponseData = str.Substring(6);
							ResponseData = ResponseData.Trim();
							}
						}
					WaitingForResponse = false;
					}
				else
					{
					// is this a "post" message
					if(str.Length >= 5)
						{
						if( str.Substring(0,5) == "POST:" )
							{
							if(str.Length > 5)
								{
								incommingMessage = str.Substring(5).Trim();
								if(incommingMessage.Length >0)
									{
									if(ReceivedMessageEvent!=null)
										ReceivedMessageEvent(incommingMessage);
									}
								}
							}
						else if( str.Substring(0,5) == "SEND:" )
							{
							incommingMessage = "";
							if(str.Length > 5)
								incommingMessage = str.Substring(5).Trim();
							
							if(incommingMessage.Length > 0 && ReceivedMessageEvent!=null)
								{
								string returnMessage = ReceivedMessageEvent(incommingMessage);
								PostReplyMessage(returnMessage);
								}
							else
								PostReplyMessage("");
							}
						}
					}
				}
			else
				base.WndProc(ref m);
			}

		private void PostReplyMessage(string message)
			{
			string str = "REPLY:" + message;
			 
			ResponseData = "";
			WaitingForResponse = false;

			COPYDATASTRUCT mystr = new COPYDATASTRUCT();
			mystr.dwData = this.Handle;
			str += "\0";
			mystr.cbData = Encoding.Default.GetByteCount(str) + 1;
			mystr.lpData = Marshal.StringToHGlobalAnsi(str);
			IntPtr myptr = Marshal.AllocHGlobal(Marshal.SizeOf(mystr));
			Marshal.StructureToPtr(mystr,myptr,true);
			SendMessage( ExternalWindowHandle,WM_COPYDATA,this.Handle,myptr);
			Marshal.FreeHGlobal(mystr.lpData);
			Marshal.FreeHGlobal(myptr);

			}

		internal string SendMessage(string message)
			{
			string str = "SEND:" + message;
			ResponseData = "";
			WaitingForResponse = true;

			COPYDATASTRUCT mystr = new COPYDATASTRUCT();
			mystr.dwData = this.Handle;
			str += "\0";
			mystr.cbData = Encoding.Default.GetByteCount(str) + 1;
			mystr.lpData = Marshal.StringToHGlobalAnsi(str);
			IntPtr myptr = Marshal.AllocHGlobal(Marshal.SizeOf(mystr));
			Marshal.StructureToPtr(mystr,myptr,true);
			SendMessage( ExternalWindowHandle,WM_COPYDATA ,this.Handle,myptr);
			WaitingForResponse = false;

			Marshal.FreeHGlobal(mystr.lpData);
			Marshal.FreeHGlobal(myptr);

			return ResponseData;
			}

		internal void PostMessage(string message)
			{
			string str = "POST:" + message;
			
			ResponseData = "";
			WaitingForResponse = false;

			COPYDATASTRUCT mystr = new COPYDATASTRUCT();
			mystr.dwData = this.Handle;
			str += "\0";
			mystr.cbData = Encoding.Default.GetByteCount(str) + 1;
			mystr.lpData = Marshal.StringToHGlobalAnsi(str);
			IntPtr myptr = Marshal.AllocHGlobal(Marshal.SizeOf(mystr));
			Marshal.StructureToPtr(mystr,myptr,true);

			SendMessage( ExternalWindowHandle,WM_COPYDATA,this.Handle,myptr);
			Marshal.FreeHGlobal(mystr.lpData);
			Marshal.FreeHGlobal(myptr);
			}
		}

	}
