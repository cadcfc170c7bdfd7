/*
 * A dialog that lists the components of the open index and writes index workbooks for those the
 * user leaves checked. The list is filled on Load from ComponentReports.GetComponents, with every
 * entry checked. Generate collects the checked names, refuses an empty selection with a message,
 * passes the names to ComponentReports.CreateComponentReports and then closes. Activation and
 * closing are reported to the application.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace BRIVABEX.SheetInfo.ChildForms
{
    /// <summary>
    /// The File menu's Generate Component Index Files dialog (declared nowhere; written from its call and
    /// Excel.ComponentReports, whose entry points it calls): the components of the open index's sheets, all checked;
    /// Generate writes the checked components' index workbooks (ComponentReports.CreateComponentReports) and closes.
    /// </summary>
    internal class GenerateComponentIndexFiles : System.Windows.Forms.Form
    {
        private Application App;
        internal CheckedListBox lstComponents;
        internal Button btnGenerate;
        internal Button btnCancel;

        internal GenerateComponentIndexFiles(Application app)
        {
            App = app;
            lstComponents = new CheckedListBox();
            btnGenerate = new Button();
            btnCancel = new Button();
            SuspendLayout();
            lstComponents.Location = new Point(12, 12);
            lstComponents.Size = new Size(300, 200);
            // CheckOnClick makes one click toggle an entry's check box instead of first selecting
            // the entry.
            lstComponents.CheckOnClick = true;
            lstComponents.Name = "lstComponents";
            btnGenerate.Location = new Point(156, 220);
            btnGenerate.Size = new Size(75, 26);
            btnGenerate.Name = "btnGenerate";
            btnGenerate.Text = "&Generate";
            btnGenerate.Click += new EventHandler(btnGenerate_Click);
            btnCancel.Location = new Point(237, 220);
            btnCancel.Size = new Size(75, 26);
            btnCancel.Name = "btnCancel";
            btnCancel.Text = "&Cancel";
            btnCancel.Click += new EventHandler(btnCancel_Click);
            // No AcceptButton is set, so Enter does not start generation; Esc still cancels.
            CancelButton = btnCancel;
            ClientSize = new Size(324, 256);
            Controls.Add(lstComponents);
            Controls.Add(btnGenerate);
            Controls.Add(btnCancel);
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.Manual;
            Name = "GenerateComponentIndexFiles";
            Text = "Generate Component Index Files";
            Load += new EventHandler(GenerateComponentIndexFiles_Load);
            Activated += new EventHandler(GenerateComponentIndexFiles_Activated);
            Closed += new EventHandler(GenerateComponentIndexFiles_Closed);
            ResumeLayout(false);
        }

        private void GenerateComponentIndexFiles_Load(object sender, EventArgs e)
        {
            // Load runs before the form is first shown, so the list reflects the components at
            // that moment; each name is added checked, and a name returned twice is listed twice.
            lstComponents.Items.Clear();
            foreach (string name in BRIVABEX.SheetInfo.Excel.ComponentReports.GetComponents())
                lstComponents.Items.Add(name, true);
        }

        private void btnGenerate_Click(object sender, EventArgs e)
        {
            // CheckedItems keeps list order, so the names go out top to bottom; for example, with
            // three components and the second unchecked, the first and third are sent.
            string[] names = lstComponents.CheckedItems.Cast<object>().Select(o => o.ToString()).ToArray();
            if (names.Length == 0)
            {
                App.ShowMessageBox("Check the components to generate index files for.");
                return;
            }
            // The reports are written before Close, so the dialog stays up while they run and
            // stays open if the call throws.
            BRIVABEX.SheetInfo.Excel.ComponentReports.CreateComponentReports(names);
            Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void GenerateComponentIndexFiles_Activated(object sender, EventArgs e)
        {
            App.ChildFormActivated();
        }

        private void GenerateComponentIndexFiles_Closed(object sender, EventArgs e)
        {
            App.ChildFormClosed();
        }
    }
}
