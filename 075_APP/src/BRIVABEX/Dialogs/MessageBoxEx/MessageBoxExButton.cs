/*
 * Holds four properties of a message-box button (text, value, help text and a cancel flag that
 * starts false), each a plain get/set over its backing field.
 */
namespace BRIVABEX.Dialogs.MessageBoxEx
{
	public class MessageBoxExButton
	{
		private string _text;
		private string _value;
		private string _helpText;
		private bool _isCancelButton = false;

		public string Text
		{
			get { return _text; }
			set { _text = value; }
		}

		public string Value
		{
			get { return _value; }
			set { _value = value; }
		}

		public string HelpText
		{
			get { return _helpText; }
			set { _helpText = value; }
		}

		public bool IsCancelButton
		{
			get { return _isCancelButton; }
			set { _isCancelButton = value; }
		}
	}
}
