namespace Peltelin.Dialogs.MessageBoxEx
{
	/// <summary>
	/// The icon a MessageBoxEx shows (declared nowhere in this part): the names of MessageBoxIcon, which
	/// Application.ShowMessageBox maps to this enum by name, in BRIVABEX.Common's MessageBoxExIcon's order.
	/// </summary>
	internal enum MessageBoxExIcon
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
