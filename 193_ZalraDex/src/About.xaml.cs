using System;
using System.Windows;

namespace ZalraDex {
    public partial class About : Window {
        public About() {
            InitializeComponent();
        }
        private void Window_Initialized(object sender, EventArgs e) {
            var ai = new AssemblyInfo();
            lblName.Content = ai.Title;
            // Only the version label gets a text prefix.
            lblVersion.Content = "Version " + ai.AssemblyVersion;
            lblCopyright.Content = ai.Copyright;
            lblCompany.Content = ai.Company;
            txtBlockDesc.Text = ai.Description;
        }
    }
}
