namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// Valid values to record the status of a dependent object regarding the object that has changed.
	/// </summary>
	public enum DependencyChangeStatus
	{
		/// <summary>
		/// The dependent object is not affected.
		/// </summary>
		None = 0,
		/// <summary>
		/// The dependent object is deleted.
		/// </summary>
		Deleted = 1,
		/// <summary>
		/// The dependent object is changed.
		/// </summary>
		Changed = 2,
		/// <summary>
		/// The associated object becomes valid for the dependent object.
		/// </summary>
		Resolved = 3,
		/// <summary>
		/// The associated object becomes invalid for the dependent object.
		/// </summary>
		Unresolved = 4
	}
}
