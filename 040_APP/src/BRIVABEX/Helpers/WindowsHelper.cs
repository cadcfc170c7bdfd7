using System;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace BRIVABEX.Helpers
	{
	internal class WindowsHelper
		{
		private const uint  MOUSEEVENTF_LEFTDOWN  = 0x02;
		private const uint  MOUSEEVENTF_LEFTUP    = 0x04;

		internal WindowsHelper()
			{
			}
		[DllImport("user32.dll")]
		private static extern void mouse_event(uint dwFlags, uint dx, uint dy, uint dwData, IntPtr dwExtraInfo);
		
		internal static void SendMouseClick( Point location)
			{
			Cursor.Position = location;
			mouse_event( MOUSEEVENTF_LEFTDOWN, 0,0,0,IntPtr.Zero);
			mouse_event( MOUSEEVENTF_LEFTUP, 0,0,0,IntPtr.Zero);

			}
		internal static void SendMouseUp()
			{
			mouse_event( MOUSEEVENTF_LEFTUP, 0,0,0,IntPtr.Zero);
			}
		}
	}
