/*
 * Holds the data for one button of a custom message box: its caption text, a value string, help
 * text and a flag marking it as the cancel button. Each is a plain read/write property with no
 * validation, so callers fill them in after construction.
 */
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
            get
            {
                return this._text;
            }
            set
            {
                this._text = value;
            }
        }
        internal string Value
        {
            get
            {
                return this._value;
            }
            set
            {
                this._value = value;
            }
        }
        internal string HelpText
        {
            get
            {
                return this._helpText;
            }
            set
            {
                this._helpText = value;
            }
        }
        internal bool IsCancelButton
        {
            get
            {
                return this._isCancelButton;
            }
            set
            {
                this._isCancelButton = value;
            }
        }

        /// <summary>
        /// All fields keep their defaults here: the three strings start as null and IsCancelButton
        /// as false.
        /// </summary>
        public MessageBoxExButton()
        {
        }
    }
}
