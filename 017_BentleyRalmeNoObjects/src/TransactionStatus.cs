namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// Valid values for the status of a transaction.
	/// </summary>
	public enum TransactionStatus
	{
		/// <summary>
		/// The transaction is processing.
		/// </summary>
		Processing = 0,
		/// <summary>
		/// The transaction was interrupted by the check stop callback.
		/// </summary>
		InterruptedByCheckStop = 1,
		/// <summary>
		/// The transaction was interrupted by a circular dependency.
		/// </summary>
		InterruptedByCircularDependency = 2,
		CircularDependency = InterruptedByCircularDependency,
		Error = 3,
		NoEdits = 4
	}
}
