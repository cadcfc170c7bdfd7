namespace Bentley.RalmeNo.Objects.Engine
{
	/// <summary>
	/// This enum is used to track the state of an <see cref="Instance"/>.
	/// </summary>
	internal enum InstanceState
	{
		/// <summary>
		/// MappingKeyCoding for new Instances that were added to the Connection.
		/// </summary>
		Inserted,
		/// <summary>
		/// MappingKeyCoding for Instances that were not changed and were read from the Database.
		/// </summary>
		Unchanged,
		/// <summary>
		/// MappingKeyCoding for Instances that were updated since they were loaded from the Database.
		/// </summary>
		Updated,
		/// <summary>
		/// MappingKeyCoding for Instances that were deleted from the Connection, but exist in the Database.
		/// </summary>
		Deleted,
		BulkInserted,
	}
}
