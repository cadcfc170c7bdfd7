namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A delegate to interrupt ReleaseConnection. This delegate is called just once when the object is released the first time for one object space.
	/// </summary>
	/// <param name="instance"></param>
	public delegate void DisposeDelegate(object instance);
}
