namespace Peltelin.Dialogs.MessageBoxEx
{
	/// <summary>
	/// Creates the message boxes Application.ShowMessageBox fills and shows (declared nowhere in this part).
	/// </summary>
	internal class MessageBoxExManager
	{
		/// <summary>A new, empty box; the name is kept as the box's Name (the application passes null).</summary>
		internal static MessageBoxEx CreateMessageBox(string name)
		{
			MessageBoxEx box = new MessageBoxEx();
			if (name != null) box.Name = name;
			return box;
		}
	}
}
