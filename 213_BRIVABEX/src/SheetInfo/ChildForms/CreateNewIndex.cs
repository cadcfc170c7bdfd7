/*
 * A dialog that creates either a project index or a component index and then opens it. Two radio
 * buttons choose the type, and the label shows the path the application holds for that type,
 * reread on each switch. Create checks that the path is set, closes the dialog and runs the
 * Process_CreateIndex batch through LaunchProcess.StartAndWait with the type and path. It then
 * opens the index in the main form only if a file now exists at that path. Callers may preselect
 * the component type with SelectComponentIndex before showing the dialog.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace BRIVABEX.SheetInfo.ChildForms
{
    /// <summary>
    /// The File menu's New dialog (declared nowhere; written from its calls): a new project index (the project's
    /// ProjectIndexPath) or component index (ComponentIndexPath; SelectComponentIndex chooses it); Create indexes the
    /// design files in a batch run (LaunchProcess.StartAndWait, which the batch's start-up reads as an index of that
    /// type at that path) and opens the new index in the navigator.
    /// </summary>
    internal class CreateNewIndex : System.Windows.Forms.Form
    {
        private Application App;
        internal RadioButton rdoProject;
        internal RadioButton rdoComponent;
        internal Label lblPath;
        internal Button btnCreate;
        internal Button btnCancel;

        internal CreateNewIndex(Application app)
        {
            App = app;
            rdoProject = new RadioButton();
            rdoComponent = new RadioButton();
            lblPath = new Label();
            btnCreate = new Button();
            btnCancel = new Button();
            SuspendLayout();
            rdoProject.Location = new Point(12, 12);
            rdoProject.Size = new Size(150, 20);
            rdoProject.Text = "Project index";
            rdoProject.Name = "rdoProject";
            rdoProject.Checked = true;
            // The handler is attached after Checked is set to true, so that setting raises no
            // event; the constructor's last line fills the path label instead.
            rdoProject.CheckedChanged += new EventHandler(rdo_CheckedChanged);
            rdoComponent.Location = new Point(170, 12);
            rdoComponent.Size = new Size(150, 20);
            rdoComponent.Text = "Component index";
            rdoComponent.Name = "rdoComponent";
            rdoComponent.CheckedChanged += new EventHandler(rdo_CheckedChanged);
            lblPath.Location = new Point(12, 40);
            lblPath.Size = new Size(400, 32);
            lblPath.Name = "lblPath";
            btnCreate.Location = new Point(256, 80);
            btnCreate.Size = new Size(75, 26);
            btnCreate.Name = "btnCreate";
            btnCreate.Text = "C&reate";
            btnCreate.Click += new EventHandler(btnCreate_Click);
            btnCancel.Location = new Point(337, 80);
            btnCancel.Size = new Size(75, 26);
            btnCancel.Name = "btnCancel";
            btnCancel.Text = "&Cancel";
            btnCancel.Click += new EventHandler(btnCancel_Click);
            AcceptButton = btnCreate;
            CancelButton = btnCancel;
            ClientSize = new Size(424, 116);
            Controls.Add(rdoProject);
            Controls.Add(rdoComponent);
            Controls.Add(lblPath);
            Controls.Add(btnCreate);
            Controls.Add(btnCancel);
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.Manual;
            Name = "CreateNewIndex";
            Text = "New Index";
            Activated += new EventHandler(CreateNewIndex_Activated);
            Closed += new EventHandler(CreateNewIndex_Closed);
            ResumeLayout(false);
            // Fills the label with the project path for the initial project choice; without this
            // call the label stays empty until the user switches type.
            rdo_CheckedChanged(this, EventArgs.Empty);
        }

        /// <summary>
        /// The returned word doubles as the batch's type argument and, lowercased, as the type
        /// named in the missing-path message.
        /// </summary>
        internal string IndexType { get { return rdoComponent.Checked ? "Component" : "Project"; } }

        internal string IndexPath { get { return rdoComponent.Checked ? App.ComponentIndexPath : App.ProjectIndexPath; } }

        internal void SelectComponentIndex()
        {
            rdoComponent.Checked = true;
        }

        /// <summary>
        /// Switching radio buttons raises CheckedChanged on both buttons, so the label is set twice
        /// with the same, newly chosen path.
        /// </summary>
        private void rdo_CheckedChanged(object sender, EventArgs e)
        {
            lblPath.Text = IndexPath;
        }

        private void btnCreate_Click(object sender, EventArgs e)
        {
            string type = IndexType;
            string path = IndexPath;
            // A null, empty or all-blank path keeps the dialog open with a message naming the
            // type, for example "The component index path is not set."
            if (path == null || path.Trim() == "")
            {
                App.ShowMessageBox("The " + type.ToLower() + " index path is not set.");
                return;
            }
            Close();
            App.LaunchProcess.StartAndWait(false, "Process_CreateIndex", type, path, "");
            // If the batch left no file at the path, nothing is opened and no message is shown.
            if (!File.Exists(path)) return;
            if (type == "Component") App.MainForm.OpenComponentIndex();
            else App.MainForm.OpenProjectIndex();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void CreateNewIndex_Activated(object sender, EventArgs e)
        {
            App.ChildFormActivated();
        }

        private void CreateNewIndex_Closed(object sender, EventArgs e)
        {
            App.ChildFormClosed();
        }
    }
}
