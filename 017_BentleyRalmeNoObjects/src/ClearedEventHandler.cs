using System;

namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// Delegate for Clear event handler.
	/// </summary>
	/// <param name="sender">The sender.</param>
	/// <param name="e">Event arguments.</param>
	public delegate void ClearedEventHandler(object sender, EventArgs e);
}
