// The save-pattern dialog PlaceSignalForm and EditSignalForm open: it asks for a pattern
// name and saves the given signal under it in the signal pattern database (which asks before overwriting).
using System;
using System.Windows.Forms;

namespace Signals
{
    /// <summary>
    /// The caller reads DialogResult and, if needed, PatternName. OK is set only after the database
    /// save returned OK.
    /// </summary>
    internal class SaveSignalPatternForm : Form
    {
        /// <summary>
        /// Handed to the pattern database with the name on each save attempt.
        /// </summary>
        private readonly SignalItemType signalItemType;
        private readonly TextBox textName = new TextBox();
        private readonly Button buttonSave = new Button();
        private readonly Button buttonCancel = new Button();

        /// <summary>
        /// The controls are built in code. Cancel closes through its DialogResult alone, while Save
        /// has none, so buttonSave_Click decides whether the dialog closes.
        /// </summary>
        public SaveSignalPatternForm(SignalItemType signalItemType)
        {
            this.signalItemType = signalItemType;
            Text = "Save Signal Pattern";
            ClientSize = new System.Drawing.Size(320, 70);
            Label label = new Label { Text = "Pattern name:", Location = new System.Drawing.Point(8, 10), AutoSize = true };
            textName.Location = new System.Drawing.Point(95, 7);
            textName.Width = 215;
            buttonSave.Text = "Save";
            buttonSave.Location = new System.Drawing.Point(150, 38);
            buttonSave.Click += buttonSave_Click;
            buttonCancel.Text = "Cancel";
            buttonCancel.Location = new System.Drawing.Point(235, 38);
            buttonCancel.DialogResult = DialogResult.Cancel;
            Controls.Add(label);
            Controls.Add(textName);
            Controls.Add(buttonSave);
            Controls.Add(buttonCancel);
            // Enter triggers Save and Escape triggers Cancel.
            AcceptButton = buttonSave;
            CancelButton = buttonCancel;
        }

        /// <summary>
        /// Lets the caller prefill a name. The getter returns the text untrimmed, while the save
        /// trims it.
        /// </summary>
        internal string PatternName
        {
            get { return textName.Text; }
            set { textName.Text = value; }
        }

        internal void buttonSave_Click(object sender, EventArgs e)
        {
            // A blank name does nothing and leaves the dialog open.
            if (string.IsNullOrWhiteSpace(textName.Text))
                return;
            // Any result other than OK, such as a declined overwrite, keeps the dialog open so
            // another name can be entered.
            if (SignalPatternDatabase.Instance.SaveSignalPattern(textName.Text.Trim(), signalItemType) != DialogResult.OK)
                return;
            DialogResult = DialogResult.OK;
            Close();
        }
    }
}
