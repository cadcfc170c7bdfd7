namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// Valid values for the cardinality of a relationship end.
	/// </summary>
	public enum Cardinality
	{
		/// <summary>
		/// Any number of related objects.
		/// </summary>
		Unbounded = 1,
		/// <summary>
		/// A single related object.
		/// </summary>
		One = 2
	}
}
