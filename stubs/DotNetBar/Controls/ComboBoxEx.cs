// Stand-in for DevComponents.DotNetBar.Controls.ComboBoxEx: a combo box whose ComboItem items may show an image of
// its image list.
namespace DevComponents.DotNetBar.Controls
{
    public class ComboBoxEx : System.Windows.Forms.ComboBox
    {
        public System.Windows.Forms.ImageList Images { get; set; }
    }
}
