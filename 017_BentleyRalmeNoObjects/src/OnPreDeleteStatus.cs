namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// Specifies whether to perform OnDelete or not;
	/// </summary>
	public enum OnPreDeleteStatus
	{
		//
		// Summary:
		//     Prevent deleting association or cascade.
		PreventDefaultAction,
		//
		// Summary:
		//     Specifies that the default action for the On Predelete operation is to remove
		//     object from parent's list (i.e. deleting association or cascade)
		DoDefaultAction
	}
}
