namespace Bentley.RalmeNo.Objects
{
  /// <summary>
  /// Valid values for the status of OnDelete operation;
  /// </summary>
  public enum OnDeleteStatus
  {
	//
	// Summary:
	//     Specifies that the default action for the On Delete operation is to be performed
	DoDefaultAction,
	//
	// Summary:
	//     Prevent the default action for the On Delete operation
	PreventDefaultAction
  }
}
