namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// Valid values for the status of UOM conversion process
	/// </summary>
	public enum ConversionResult
	{
		/// <summary>
		/// No change.
		/// </summary>
		NoChange = 0,
		/// <summary>
		/// Changed.
		/// </summary>
		Changed = 1
	}
}
