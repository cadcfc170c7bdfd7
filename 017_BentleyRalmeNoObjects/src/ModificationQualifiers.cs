namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// Modification Qualifiers
	/// </summary>
	public enum ModificationQualifiers : long
	{
		/// <summary>
		/// Geometry/normal changes.
		/// </summary>
		None = 0,
		/// <summary>
		/// Presentation changes - Graphic Model preferences etc.
		/// </summary>
		Presentation = 1,
		/// <summary>
		/// Applications data changes - syntactic annotation, PropertyString Items, etc.
		/// </summary>
		ApplicationData = 2,
		/// <summary>
		/// Applications data changes - syntactic annotation, PropertyString Items, etc.
		/// </summary>
		EmbeddedObject = 3,
		/// <summary>
		/// Relationship changes.
		/// </summary>
		Relationship = 4,
		/// <summary>
		/// These values are sequential, not flags: ORing Presentation and ApplicationData gives 3,
		/// which reads as EmbeddedObject.
		/// </summary>
		ForPresentationSynchronization = 5
	}
}
