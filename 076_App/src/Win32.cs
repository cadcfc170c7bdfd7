/*
 * Win32 SendMessage import, with constants for building a WM_UPDATEUISTATE message.
 */
using System.Runtime.InteropServices;


namespace App {
	internal class Win32 {
		
		[DllImport("user32.dll")]
		public static extern int SendMessage(System.IntPtr hWnd, uint msg, int wParam, int lParam);

		public const int WM_UPDATEUISTATE = 0x128;
		public const int UIS_SET = 1;
		public const int UIS_CLEAR = 2;
		public const int UISF_HIDEFOCUS = 0x1;


		/// <summary>
		/// Packs two 16-bit halves into one int; for example, MakeParam(UIS_SET, UISF_HIDEFOCUS)
		/// gives 0x00010001.
		/// </summary>
		public static int MakeParam(int loWord, int hiWord) {
			return (hiWord << 16) | (loWord & 0xffff);
		}

	}
}
