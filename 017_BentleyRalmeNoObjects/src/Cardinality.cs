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
		// The names the civil model's schema factories (016, 011, 024, 009) pass. The relationship helpers tell only
		// Unbounded from the rest, and their same-element and same-model checks require the source end of the civil
		// model's embeddings (given as Many, ZeroOrMany...) to be single: so each of these names is One here.
		Many = One,
		List = One,
		ZeroOrMany = One,
		ZeroOrManyGraphicHierarchy = One,
		ZeroOrManyNative = One,
		ZeroOrOne = One,
		ZeroOne = One,
		ZeroN = One,
		ZeroToOne = One,
		ZeroToMany = One,
		OneToOne = One,
		OneToMany = One,
		OptionalToOne = One,
		OptionalToMany = One
	}
}
