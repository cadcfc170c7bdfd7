namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A delegate to set a date on an instance.
	/// </summary>
	/// <param name="instance">The instance.</param>
	/// <param name="date">The date.</param>
	public delegate void SetDateDelegate(object instance, double date);
}
