namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A delegate called when the root of an object has changed.
	/// </summary>
	/// <param name="obj">The object.</param>
	public delegate void RootChangesDelegate(object obj);
}
