namespace Bentley.RalmeNo.Objects.Engine
{
	/// <summary>
	/// Valid values for the kind of modification made to a relationship list.
	/// </summary>
	internal enum ListModificationType
	{
		/// <summary>
		/// An item was added.
		/// </summary>
		Added = 0,
		/// <summary>
		/// An item was removed.
		/// </summary>
		Removed = 1
	}
}
