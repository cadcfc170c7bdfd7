namespace BRIVABEX.Dialogs.MessageBoxEx
{
	/// <summary>
	/// The icon a MessageBoxEx shows. The names are those of MessageBoxIcon, which the parts map to
	/// this enum by name (a name with no counterpart falls back to Information there).
	/// </summary>
	public enum MessageBoxExIcon
	{
		None,
		Hand,
		Question,
		Exclamation,
		Asterisk,
		Stop,
		Error,
		Warning,
		Information
	}
}
