/*
 * Holds a button's text, value, help text and cancel flag as plain read-write properties, with no
 * checks on the values stored and no behaviour of its own.
 */
namespace Peltelin.Dialogs.MessageBoxEx
{
    internal class MessageBoxExButton
  {

    private string _text;
    private string _value;
    private string _helpText;
	  private bool _isCancelButton;
	 
	   internal string Text{
		 get{	return _text;	}
		 set{	_text = value;	}
	   }
	   internal string Value{
		 get{	return _value;	}
		 set{	_value = value;	}
	   }
	   internal string HelpText{
		 get{	return _helpText;	}
		 set{	_helpText = value;	}
	   }
	   internal bool IsCancelButton{
		 get{	return _isCancelButton;	}
		 set{	_isCancelButton = value;	}
	   }
  }
}
