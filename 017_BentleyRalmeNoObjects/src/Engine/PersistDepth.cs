namespace Bentley.RalmeNo.Objects.Engine
{
	/// <summary>
	/// Valid values for the persist depth of an object.
	/// </summary>
	internal enum PersistDepth
	{
		/// <summary>
		/// The whole object graph on the itemcatalog level.
		/// </summary>
		ObjectGraph = 1,
		/// <summary>
		/// The single object on the itemcatalog level.
		/// </summary>
		SingleObject = 0
	}
}
