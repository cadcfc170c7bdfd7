namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// Valid values for the type of a transaction.
	/// </summary>
	public enum TransactionType
	{
		/// <summary>
		/// A regular action.
		/// </summary>
		Action = 0,
		/// <summary>
		/// An undo.
		/// </summary>
		Reverse = 1,
		/// <summary>
		/// A redo.
		/// </summary>
		Reinstate = 2,
		Virtual = 3,
		Physical = 4
	}
}
