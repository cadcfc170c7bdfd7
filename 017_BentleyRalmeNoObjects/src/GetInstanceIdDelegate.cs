namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A delegate to get the instance id string of an entity lightweight instance(not IMSDynamicEntity instance). The instance id decides which schema manages the instance. It manages also attachment and detachment of associated object. For fileshcema model, the file name must not contains dash character(-). The must no more than 128 characters.
	/// </summary>
	/// <param name="instance">The instance.</param>
	/// <returns>The instance of the object.</returns>
	public delegate string GetInstanceIdDelegate(object instance);
}
