using System;
using Bentley.MstnPlatformNET.WinForms;

namespace MDLAddinKeyin
{
    /// <summary>
    /// The Delete Short Elements dialog: the minimum length and which element kinds to check. Delete hands the form to
    /// whoever listens on DeleteButtonPushed (the add-in's key-in command).
    /// </summary>
    public partial class MainForm : Adapter
    {
        public static event EventHandler<CustomEventArgs> DeleteButtonPushed;

        public MainForm()
        {
            InitializeComponent();
        }

        private void buttonDelete_Click(object sender, EventArgs e)
        {
            DeleteButtonPushed?.Invoke(this, new CustomEventArgs { Name = textBoxLength.Text });
        }

        private void buttonClose_Click(object sender, EventArgs e)
        {
            Close();
        }
    }
}
