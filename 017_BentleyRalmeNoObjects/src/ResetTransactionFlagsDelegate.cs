namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A delegate to reset the transaction flags of an instance.
	/// </summary>
	/// <param name="instance">The instance.</param>
	public delegate void ResetTransactionFlagsDelegate(object instance);
}
