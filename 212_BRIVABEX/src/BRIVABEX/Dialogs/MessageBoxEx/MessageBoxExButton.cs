/*
 * Holds the settings for one message-box button: its caption, a value string, help text and a
 * cancel flag. Each is kept in a private field behind a plain get/set property with no checks, so
 * unset strings stay null and the flag stays false.
 */
using System.Windows.Forms;
using BRIVABEX.Helpers;

namespace BRIVABEX.Dialogs.MessageBoxEx
{
	internal class MessageBoxExButton
	{		
		private string _text;
		private string _value;
		private string _helpText;
		private bool _isCancelButton;
		
		internal string Text
		{
			set
			{
				this._text = value;
			}
			get
			{
				return this._text;
			}
		}
		
		internal string Value
		{
			set
			{
				this._value = value;
			}
			get
			{
				return this._value;
			}
		}
		
		internal string HelpText
		{
			set
			{
				this._helpText = value;
			}
			get
			{
				return this._helpText;
			}
		}
		
		internal bool IsCancelButton
		{
			set
			{
				this._isCancelButton = value;
			}
			get
			{
				return this._isCancelButton;
			}
		}
	}
}
