namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A delegate to set the instance id string of an entity lightweight instance.
	/// </summary>
	/// <param name="instance">The instance.</param>
	/// <param name="instanceId">The instance id.</param>
	public delegate void SetInstanceIdDelegate(object instance, string instanceId);
}
