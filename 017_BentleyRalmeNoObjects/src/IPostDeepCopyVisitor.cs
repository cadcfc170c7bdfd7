namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// An interface that is called on each copied object after a deep copy.
	/// </summary>
	public interface IPostDeepCopyVisitor
	{
		/// <summary>
		/// Visits a copied object.
		/// </summary>
		/// <param name="copyObject">The copy.</param>
		/// <param name="sourceObject">The object it was copied from.</param>
		void Visit(object copyObject, object sourceObject);
	}
}
