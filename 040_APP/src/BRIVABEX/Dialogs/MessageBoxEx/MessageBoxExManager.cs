namespace BRIVABEX.Dialogs.MessageBoxEx
{
	/// <summary>
	/// Creates the message boxes the parts' ShowMessageBox methods fill and show.
	/// </summary>
	public class MessageBoxExManager
	{
		/// <summary>
		/// A new, empty box; the name is kept as the box's Name (the parts pass null).
		/// </summary>
		public static MessageBoxEx CreateMessageBox(string name)
		{
			MessageBoxEx box = new MessageBoxEx();
			if (name != null) box.Name = name;
			return box;
		}
	}
}
