namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// Valid values for the state of the transient mode.
	/// </summary>
	public enum TransientModeState
	{
		/// <summary>
		/// The transient mode was started.
		/// </summary>
		Started = 0,
		/// <summary>
		/// The transients were persisted.
		/// </summary>
		Persisted = 1,
		/// <summary>
		/// The transients were released.
		/// </summary>
		Cancelled = 2
	}
}
