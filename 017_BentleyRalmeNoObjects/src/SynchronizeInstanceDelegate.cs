namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A delegate to synchronize an object with a new state.
	/// </summary>
	/// <param name="targetObject">The object to update.</param>
	/// <param name="newStateObject">The object holding the new state.</param>
	public delegate void SynchronizeInstanceDelegate(object targetObject, object newStateObject);
}
