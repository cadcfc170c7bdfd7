/*
 * Wraps SendMessage and the constants for WM_UPDATEUISTATE calls.
 */
using System;
using System.Runtime.InteropServices;

namespace App
{
    class Win32
    {
        [DllImport("user32.dll", EntryPoint = "SendMessage")]
        public static extern int SendMessage(IntPtr hWnd, uint msg, int wParam, int lParam);

        public const int WM_UPDATEUISTATE = 0x128;
        public const int UIS_SET = 1;
        public const int UIS_CLEAR = 2;
        public const int UISF_HIDEFOCUS = 0x1;

        public static int MakeParam(int loWord, int hiWord)
        {
            // Packs two words into one parameter, so MakeParam(UIS_SET, UISF_HIDEFOCUS) gives
            // 0x10001.
            return (hiWord << 16) | (loWord & 0xffff);
        }
    }
}
