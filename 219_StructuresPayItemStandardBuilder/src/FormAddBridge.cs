using System;
using System.Windows.Forms;

namespace StructuresPayItemStandardBuilder
{
    /// <summary>
    /// Asks for the number of a bridge to add to the tree. MainForm reads textBoxBridgeNumber after OK.
    /// </summary>
    public partial class FormAddBridge : Form
    {
        public FormAddBridge()
        {
            InitializeComponent();
        }
    }
}
