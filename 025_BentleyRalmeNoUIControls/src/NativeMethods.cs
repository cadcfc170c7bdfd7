/*
 * Declares user32 imports for waiting on handles or input messages and for reading and moving the
 * text caret, plus a point struct for caret positions.
 */
using System;
using System.Runtime.InteropServices;

namespace Bentley.RalmeNo.UI.Controls
	{
	/// <summary>
	/// NativeMethods uses PInvoke.
	/// </summary>
	internal sealed class NativeMethods
	{
		/// <summary>
		/// The private constructor keeps this holder of static imports from being instantiated.
		/// </summary>
		private NativeMethods()
		{
		}
		
		[DllImport("user32.dll")]
		public static extern int MsgWaitForMultipleObjects(int nCount, IntPtr pHandles, [MarshalAs(UnmanagedType.Bool)] bool bWaitAll, int dwMilliseconds, int dwWakeMask);

		[DllImport("user32")]
		public static extern int GetCaretPos(ref POINT lpPoint);

		[DllImport("user32")]
		public static extern int SetCaretPos(int x, int y);

		/// <summary>
		/// Field order x then y matches the Win32 point layout that GetCaretPos fills.
		/// </summary>
		public struct POINT
		{
			public int x;
			public int y;
		}
	}
}
