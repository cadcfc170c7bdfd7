using System;
using System.Windows.Forms;

namespace BelneVel
{
	/// <summary>
	/// Shows a wait cursor until disposed, so wrap long work in a using block.
	/// </summary>
	public class WaitCursor : IDisposable
	{
		/// <summary>
		/// Passing true for appStarting shows the busy-arrow cursor. Passing true for
		/// applicationCursor also sets the Windows Forms application-wide wait flag.
		/// </summary>
		public WaitCursor(bool appStarting = false, bool applicationCursor = false)
		{
			// Change the cursor to wait cursor
			Cursor.Current = appStarting == true ? Cursors.AppStarting : Cursors.WaitCursor;

			if (applicationCursor)
			{
				// Tells the application's cursor to change to a wait cursor 
				Application.UseWaitCursor = true;
			}
		}
		/// <summary>
		/// Dispose always resets the application-wide flag, even when this instance never set it.
		/// </summary>
		public void Dispose()
		{
			// Change the cursor to the default arrow cursor
			Cursor.Current = Cursors.Default;

			// Set back the cursor of the application to be normal once the wait time is over
			Application.UseWaitCursor = false;
		}
	}
}
