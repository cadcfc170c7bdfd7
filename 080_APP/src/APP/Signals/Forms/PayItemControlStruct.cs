/*
 * A plain value holder that groups one form control's id, value, type, widget objects and XML
 * definition nodes.
 */
using System.Windows.Forms;
using System.Xml;

namespace APP.Signals.Forms
{
	internal struct PayItemControlStruct
	{
		public string ControlID;
		public string ControlValue;
		public Control ControlObject;

		public Button ControlButton;
		
		public string ControlType;
		public XmlNode ControlNode;
		public XmlNode OptionsNode;
		public string TagCell;

	}
}
