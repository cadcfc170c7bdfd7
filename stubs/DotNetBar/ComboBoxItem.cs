// Stand-in for DevComponents.DotNetBar.ComboBoxItem: a combo box on a bar (its ComboBoxEx holds the items).
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public class ComboBoxItem : BaseItem
    {
        private readonly Controls.ComboBoxEx comboBox = new Controls.ComboBoxEx();

        public Controls.ComboBoxEx ComboBoxEx { get { return comboBox; } }
        public ComboBox.ObjectCollection Items { get { return comboBox.Items; } }
        public string ControlText { get { return comboBox.Text; } set { comboBox.Text = value; } }
        public int ItemHeight { get { return comboBox.ItemHeight; } set { comboBox.ItemHeight = value; } }
        public int DropDownHeight { get { return comboBox.DropDownHeight; } set { comboBox.DropDownHeight = value; } }
        public ComboBoxStyle DropDownStyle { get { return comboBox.DropDownStyle; } set { comboBox.DropDownStyle = value; } }
    }
}
