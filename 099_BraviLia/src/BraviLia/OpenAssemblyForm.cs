/*
 * A non-dockable top-level form that hosts a supplied OpenAssembly panel. When the form closes,
 * the panel's path is copied into the public path field. That field stays an empty string until
 * the form has closed.
 */
using BM = Bentley.MstnPlatformNET.WinForms;
using System.Windows.Forms;
using WF = System.Windows.Forms;

namespace BraviLia
{
    public partial class OpenAssemblyForm : BM.Adapter
    {
        public string path = string.Empty;
        public APP.PeltelinSigns.Forms.OpenAssembly opn;

        public OpenAssemblyForm(APP.PeltelinSigns.Forms.OpenAssembly _opn)
        {
            InitializeComponent();
            AttachAsTopLevelForm(SignsApp.App, true);
            NETDockable = false;
            opn = _opn;
            this.ehOpenAssembly.Child = opn;
            this.ehOpenAssembly.Visible = true;
        }

        private void OpenAssemblyForm_FormClosed(object sender, FormClosedEventArgs e)
        {
            path = opn.path;
        }
    }
}
