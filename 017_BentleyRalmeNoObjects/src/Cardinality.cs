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
		One = 2,
		// The names the civil model's schema factories (016, 011, 024, 009) pass: each is one of the two values above,
		// which is all the relationship helpers tell apart.
		Many = Unbounded,
		ZeroOrMany = Unbounded,
		ZeroOrManyGraphicHierarchy = Unbounded,
		ZeroOrManyNative = Unbounded,
		ZeroOrOne = One,
		ZeroOne = One
	}
}
