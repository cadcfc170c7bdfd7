namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A delegate to obtain moder tag of an entity lightweight instance. Model tag would be used as RootModelId if there is no GetRootModelDelegate delegate defined for an ECClass.
	/// </summary>
	/// <param name="instance">The instance of an entity lightweight instance.</param>
	/// <returns>The model tag.</returns>
	public delegate uint GetModelTagDelegate(object instance);
}
