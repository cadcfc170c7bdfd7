namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// Delegate for handling TransientModeChanged event.
	/// </summary>
	/// <param name="sender">The sender.</param>
	/// <param name="e">The event arguments.</param>
	public delegate void TransientModeChangedEventHandler(object sender, TransientModeChangedEventArgs e);
}
