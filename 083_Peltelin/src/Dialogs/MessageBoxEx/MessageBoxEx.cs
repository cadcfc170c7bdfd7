namespace Peltelin.Dialogs.MessageBoxEx
{
	/// <summary>
	/// The message box Application.ShowMessageBox fills and shows (declared nowhere in this part): BRIVABEX.Common's
	/// MessageBoxEx, which the other helper programs show, with the icon named by this part's MessageBoxExIcon.
	/// </summary>
	internal class MessageBoxEx : BRIVABEX.Dialogs.MessageBoxEx.MessageBoxEx
	{
		public new MessageBoxExIcon Icon
		{
			get { return (MessageBoxExIcon)(int)base.Icon; }
			set { base.Icon = (BRIVABEX.Dialogs.MessageBoxEx.MessageBoxExIcon)(int)value; }
		}
	}
}
