// Stand-in for Autodesk.Windows.RibbonTextBox: a text box on the ribbon.
namespace Autodesk.Windows
{
    public class RibbonTextBox : RibbonItem
    {
        public string TextValue { get; set; }
    }
}
