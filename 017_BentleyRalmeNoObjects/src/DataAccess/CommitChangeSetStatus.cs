namespace Bentley.RalmeNo.Objects.DataAccess
{
	/// <summary>
	/// Valid values for the status of a commit process.
	/// </summary>
	public enum CommitChangeSetStatus
	{
		/// <summary>
		/// Committed successfully.
		/// </summary>
		Success = 0,
		/// <summary>
		/// Cancelled by dynamic operation.
		/// </summary>
		TransactionCancelled = 1
	}
}
