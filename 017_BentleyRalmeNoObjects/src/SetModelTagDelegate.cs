namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A delegate to set the model tag of an entity lightweight instance.
	/// </summary>
	/// <param name="instance">The instance.</param>
	/// <param name="modelTag">The model tag.</param>
	public delegate void SetModelTagDelegate(object instance, uint modelTag);
}
