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
		/// Nothing was repaired (the name the civil model's entities return).
		/// </summary>
		NotRepaired = None,
		/// <summary>
		/// Repaired successfully.
		/// </summary>
		Success = 1,
		/// <summary>
		/// The object has to be deleted.
		/// </summary>
		ToDelete = 2,
		/// <summary>
		/// The object could not be repaired (the names the civil geometry model's entities return).
		/// </summary>
		Failure = 3,
		Failed = Failure,
		ReparationFailure = Failure,
		Impossible = Failure,
		SeriousError = Failure
	}
}
