/*
 * Windows Forms host whose constructor subscribes to the mouse-move event of the WPF content in
 * userform1 and writes the element under the pointer to the debug output.
 */
using System;
using System.Windows.Forms;

namespace DalvoLor
{
    public partial class MainForm : Form
    {
        
        public MainForm()
        {
            InitializeComponent();
            userform1.UI.MouseMove += new System.Windows.Input.MouseEventHandler(MainForm_MouseMove);
        }

        private void MainForm_Load(object sender, EventArgs e)
        {

        }
        private void MainForm_MouseMove(object sender,System.Windows.Input.MouseEventArgs e)
        {
            try
            {
                System.Diagnostics.Debug.WriteLine(e.MouseDevice.DirectlyOver.ToString());
            }
            catch (Exception)
            {

                throw;
            }
        }
    }
}
