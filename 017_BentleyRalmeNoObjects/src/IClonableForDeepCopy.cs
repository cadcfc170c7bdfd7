namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// An interface that allows customization for clone to deep copy an object.
	/// </summary>
	public interface IClonableForDeepCopy
	{
		/// <summary>
		/// Gets the clone for deep copy.
		/// </summary>
		/// <returns>The clone of the deep copy object</returns>
		object GetCloneForDeepCopy();
	}
}
