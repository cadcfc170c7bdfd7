namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// Valid values for the result of a repair.
	/// </summary>
	public enum ReparationStatus
	{
		/// <summary>
		/// Nothing was repaired.
		/// </summary>
		None = 0,
		/// <summary>
		/// Repaired successfully.
		/// </summary>
		Success = 1,
		/// <summary>
		/// The object has to be deleted.
		/// </summary>
		ToDelete = 2
	}
}
