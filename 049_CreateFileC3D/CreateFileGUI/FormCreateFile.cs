using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using PELTELIN.CADD.Common.Core;
using PELTELIN.CADD.Standards.Xml.Data;
using PELTELIN.CADD.Standards.Xml.Serialization;

namespace CreateFileGUI
{
    /// <summary>
    /// The create-file dialog: the user picks a project folder, discipline, file group, file type (from the CADD
    /// standards' file rules), county and coordinate system; the dialog names the new file (project\discipline\mask with
    /// the sequence number) and its seed, and raises CreateFileButtonPushed for the Create, Create and Open and Close
    /// buttons. The caller (the host add-in) does the file work. All choice controls are direct children of the form,
    /// found by name by the callers.
    /// </summary>
    public class FormCreateFile : Form
    {
        /// <summary>Raised for every button pushed on any dialog; the sender is the dialog.</summary>
        public static event EventHandler<CustomEventArgs> CreateFileButtonPushed;

        /// <summary>"create", "createopen" or "close": the last button pushed.</summary>
        public string buttonTypePushed = string.Empty;
        /// <summary>The full name of the file to create, as named when the button was pushed.</summary>
        public string outputFilename = string.Empty;
        /// <summary>The seed (MicroStation) or template (AutoCAD) file the new file is copied from, as named when the button was pushed.</summary>
        public string seedFilename = string.Empty;
        private string currentSeed = string.Empty;

        public ComboBox comboBoxProject = new ComboBox { Name = "comboBoxProject" };
        public ComboBox comboBoxDiscipline = new ComboBox { Name = "comboBoxDiscipline", DropDownStyle = ComboBoxStyle.DropDownList };
        public ComboBox comboBoxFileGroup = new ComboBox { Name = "comboBoxFileGroup", DropDownStyle = ComboBoxStyle.DropDownList };
        public DataGridView dataGridViewFileType = new DataGridView { Name = "dataGridViewFileType" };
        public ComboBox comboBoxCounty = new ComboBox { Name = "comboBoxCounty", DropDownStyle = ComboBoxStyle.DropDownList };
        public ComboBox comboBoxCoordinateSystem = new ComboBox { Name = "comboBoxCoordinateSystem", DropDownStyle = ComboBoxStyle.DropDownList };
        public NumericUpDown numericUpDownSequence = new NumericUpDown { Name = "numericUpDownSequence", Minimum = 1, Maximum = 99, Value = 1 };
        public TextBox textBoxFilename = new TextBox { Name = "textBoxFilename", ReadOnly = true };
        public TextBox textBoxAction = new TextBox { Name = "textBoxAction" };
        private readonly Button buttonCreate = new Button { Name = "buttonCreate", Text = "Create" };
        private readonly Button buttonCreateOpen = new Button { Name = "buttonCreateOpen", Text = "Create && Open" };
        private readonly Button buttonClose = new Button { Name = "buttonClose", Text = "Close" };

        private readonly CaddPlatform platform;
        private readonly string seedFolder;
        private readonly List<CADDStandardsXmlData.FileXmlData> files = new List<CADDStandardsXmlData.FileXmlData>();

        /// <summary>The add-in this dialog is attached to as a top-level window (the Bentley callers attach it).</summary>
        public object AttachedAddIn { get; private set; }

        /// <summary>The standards file the file rules were read from.</summary>
        public string StandardsFile { get; private set; }

        /// <summary>
        /// The dialog on the standards installed with the tools (standardsdata beside the apps folder), seeds and
        /// templates beside the standards file.
        /// </summary>
        public FormCreateFile(CaddPlatform caddPlatform, string projectList, string discipline, string fileGroup, string fileType, string county, string activeFile)
            : this(caddPlatform, projectList, discipline, fileGroup, fileType, county, activeFile, InstalledStandardsFile(), string.Empty)
        {
        }

        /// <summary>
        /// The dialog with the saved choices (projectList is '|'-joined, most recent first), the active file, the
        /// standards file and the folder holding the seed files.
        /// </summary>
        public FormCreateFile(CaddPlatform caddPlatform, string projectList, string discipline, string fileGroup, string fileType, string county, string activeFile, string standardsFile, string seedpath)
        {
            platform = caddPlatform;
            StandardsFile = standardsFile ?? string.Empty;
            seedFolder = string.IsNullOrEmpty(seedpath) ? Path.GetDirectoryName(StandardsFile) ?? string.Empty : seedpath;
            BuildLayout();
            ReadStandards();

            foreach (string project in (projectList ?? string.Empty).Split('|'))
                if (project != string.Empty && !comboBoxProject.Items.Contains(project))
                    comboBoxProject.Items.Add(project);
            if (comboBoxProject.Items.Count > 0)
                comboBoxProject.SelectedIndex = 0;

            comboBoxCoordinateSystem.Items.AddRange(new object[] { "None", "FL83-EF", "FL83-WF", "FL83-NF" });
            comboBoxCoordinateSystem.SelectedIndex = 0;
            foreach (CountyData countyData in Counties.GetCounties())
                comboBoxCounty.Items.Add(countyData.Name);
            comboBoxCounty.SelectedIndexChanged += (s, e) => CountyChanged();
            comboBoxCounty.SelectedItem = comboBoxCounty.Items.Cast<string>().FirstOrDefault(c => c.Equals(county ?? string.Empty, StringComparison.OrdinalIgnoreCase));

            foreach (string name in files.Select(f => f.Discipline).Distinct(StringComparer.OrdinalIgnoreCase))
                comboBoxDiscipline.Items.Add(name);
            comboBoxDiscipline.SelectedIndexChanged += (s, e) => DisciplineChanged();
            comboBoxFileGroup.SelectedIndexChanged += (s, e) => FileGroupChanged();
            dataGridViewFileType.SelectionChanged += (s, e) => FileTypeChanged();
            comboBoxProject.TextChanged += (s, e) => UpdateFilenames();
            numericUpDownSequence.ValueChanged += (s, e) => UpdateFilenames();

            SelectItem(comboBoxDiscipline, discipline);
            SelectItem(comboBoxFileGroup, fileGroup);
            foreach (DataGridViewRow row in dataGridViewFileType.Rows)
                if (string.Equals((string)row.Cells[0].Value, fileType, StringComparison.OrdinalIgnoreCase))
                    dataGridViewFileType.CurrentCell = row.Cells[0];
            FileTypeChanged();

            Text = "Create File" + (string.IsNullOrEmpty(activeFile) ? string.Empty : " - " + Path.GetFileName(activeFile));
            buttonCreate.Visible = platform != CaddPlatform.AutoCAD;
            buttonCreate.Click += (s, e) => Push("create");
            buttonCreateOpen.Click += (s, e) => Push("createopen");
            buttonClose.Click += (s, e) => { Push("close"); Close(); };
        }

        /// <summary>Attaches the dialog to the host add-in as one of its top-level windows.</summary>
        public void AttachAsTopLevelForm(object addIn, bool persistPosition)
        {
            AttachedAddIn = addIn;
        }

        /// <summary>Moves on to the next sequence number, so the next file gets the next name (the names of the button just pushed stay).</summary>
        public void IncrementSequenceNumber()
        {
            if (numericUpDownSequence.Value < numericUpDownSequence.Maximum)
                numericUpDownSequence.Value++;
            UpdateFilenames();
        }

        /// <summary>The standards file of the installed tools; empty when the tools are not installed under an apps folder.</summary>
        private static string InstalledStandardsFile()
        {
            try
            {
                return PELTELIN.CADD.Standards.Utilities.GetStandardsXmlFilePath();
            }
            catch (ArgumentOutOfRangeException)
            {
                return string.Empty;
            }
        }

        /// <summary>The active file rules of every active standards rule; none when the file is missing.</summary>
        private void ReadStandards()
        {
            if (!File.Exists(StandardsFile))
                return;
            CADDStandardsXmlData standards = new CADDStandardsXmlSerializer().DeserializeStandardsXmlFile(StandardsFile);
            foreach (CADDStandardsXmlData.RuleXmlData rule in standards.Rules.RulesList.Where(r => !r.Inactive))
                files.AddRange(rule.Files.FilesList.Where(f => !f.Inactive && !string.IsNullOrEmpty(f.Discipline)));
        }

        private static void SelectItem(ComboBox comboBox, string text)
        {
            object item = comboBox.Items.Cast<string>().FirstOrDefault(i => i.Equals(text ?? string.Empty, StringComparison.OrdinalIgnoreCase));
            if (item != null)
                comboBox.SelectedItem = item;
            else if (comboBox.Items.Count > 0)
                comboBox.SelectedIndex = 0;
        }

        private void DisciplineChanged()
        {
            comboBoxFileGroup.Items.Clear();
            foreach (string group in files.Where(f => f.Discipline.Equals(comboBoxDiscipline.Text, StringComparison.OrdinalIgnoreCase))
                                          .Select(f => f.FileGroup ?? string.Empty).Distinct(StringComparer.OrdinalIgnoreCase))
                comboBoxFileGroup.Items.Add(group);
            if (comboBoxFileGroup.Items.Count > 0)
                comboBoxFileGroup.SelectedIndex = 0;
            else
                FileGroupChanged();
        }

        private void FileGroupChanged()
        {
            dataGridViewFileType.Rows.Clear();
            foreach (CADDStandardsXmlData.FileXmlData file in GroupFiles())
                dataGridViewFileType.Rows.Add(file.FileMask, file.Description);
            if (dataGridViewFileType.Rows.Count > 0)
                dataGridViewFileType.CurrentCell = dataGridViewFileType.Rows[0].Cells[0];
            FileTypeChanged();
        }

        private IEnumerable<CADDStandardsXmlData.FileXmlData> GroupFiles()
        {
            return files.Where(f => f.Discipline.Equals(comboBoxDiscipline.Text, StringComparison.OrdinalIgnoreCase)
                                 && (f.FileGroup ?? string.Empty).Equals(comboBoxFileGroup.Text, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>The file rule of the current grid row; null when no row is current.</summary>
        private CADDStandardsXmlData.FileXmlData SelectedFile()
        {
            if (dataGridViewFileType.CurrentRow == null)
                return null;
            return GroupFiles().ElementAtOrDefault(dataGridViewFileType.CurrentRow.Index);
        }

        private void FileTypeChanged()
        {
            CADDStandardsXmlData.FileXmlData file = SelectedFile();
            textBoxAction.Text = file == null ? string.Empty : file.Action ?? string.Empty;
            UpdateFilenames();
        }

        /// <summary>The county's zone becomes the coordinate system.</summary>
        private void CountyChanged()
        {
            CountyData countyData = Counties.GetCountyByName(comboBoxCounty.Text);
            if (countyData != null && comboBoxCoordinateSystem.Items.Contains(countyData.CoordinateSystem))
                comboBoxCoordinateSystem.SelectedItem = countyData.CoordinateSystem;
        }

        /// <summary>
        /// Names the new file (shown in textBoxFilename) and its seed from the current choices: the file mask with its wild cards ('*' and '%'
        /// two digits, '#' one) replaced by the sequence number, in the discipline's folder of the project, with the
        /// platform's extension; the seed is the rule's seed file (its template file for AutoCAD), in the seed folder
        /// unless it is a full path.
        /// </summary>
        private void UpdateFilenames()
        {
            CADDStandardsXmlData.FileXmlData file = SelectedFile();
            if (file == null || comboBoxProject.Text == string.Empty)
            {
                currentSeed = textBoxFilename.Text = string.Empty;
                return;
            }
            int sequence = (int)numericUpDownSequence.Value;
            string name = file.FileMask.Replace("*", sequence.ToString("00")).Replace("%", sequence.ToString("00")).Replace("#", (sequence % 10).ToString());
            string extension = platform == CaddPlatform.AutoCAD ? ".dwg" : ".dgn";
            textBoxFilename.Text = Path.Combine(comboBoxProject.Text, file.Discipline, name + extension);
            string seed = platform == CaddPlatform.AutoCAD && !string.IsNullOrEmpty(file.TemplateFile) ? file.TemplateFile : file.SeedFile ?? string.Empty;
            currentSeed = Path.IsPathRooted(seed) ? seed : Path.Combine(seedFolder, seed);
        }

        /// <summary>
        /// Records the button, puts a newly typed project first in the project list, makes the new file's folder for the
        /// create buttons and raises CreateFileButtonPushed; a create button with no file named only tells the user what to choose.
        /// </summary>
        private void Push(string buttonType)
        {
            buttonTypePushed = buttonType;
            if (comboBoxProject.Text != string.Empty && !comboBoxProject.Items.Contains(comboBoxProject.Text))
                comboBoxProject.Items.Insert(0, comboBoxProject.Text);
            outputFilename = textBoxFilename.Text;
            seedFilename = currentSeed;
            if (buttonType != "close")
            {
                if (outputFilename == string.Empty)
                {
                    MessageBox.Show("Choose a project and a file type to name the new file", "Create File", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return;
                }
                Directory.CreateDirectory(Path.GetDirectoryName(outputFilename));
            }
            CreateFileButtonPushed?.Invoke(this, new CustomEventArgs(buttonType));
        }

        private void BuildLayout()
        {
            ClientSize = new Size(560, 470);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            dataGridViewFileType.AllowUserToAddRows = false;
            dataGridViewFileType.ReadOnly = true;
            dataGridViewFileType.MultiSelect = false;
            dataGridViewFileType.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            dataGridViewFileType.Columns.Add("FileType", "File Type");
            dataGridViewFileType.Columns.Add("Description", "Description");
            dataGridViewFileType.Columns[1].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;

            int y = 12;
            foreach (KeyValuePair<string, Control> pair in new[]
            {
                new KeyValuePair<string, Control>("Project", comboBoxProject),
                new KeyValuePair<string, Control>("Discipline", comboBoxDiscipline),
                new KeyValuePair<string, Control>("File Group", comboBoxFileGroup),
                new KeyValuePair<string, Control>("File Type", dataGridViewFileType),
                new KeyValuePair<string, Control>("County", comboBoxCounty),
                new KeyValuePair<string, Control>("Coordinate System", comboBoxCoordinateSystem),
                new KeyValuePair<string, Control>("Sequence", numericUpDownSequence),
                new KeyValuePair<string, Control>("File Name", textBoxFilename),
                new KeyValuePair<string, Control>("Actions", textBoxAction),
            })
            {
                Controls.Add(new Label { Text = pair.Key, Location = new Point(12, y + 3), AutoSize = true });
                pair.Value.Location = new Point(130, y);
                pair.Value.Width = 415;
                if (pair.Value == dataGridViewFileType)
                    pair.Value.Height = 130;
                Controls.Add(pair.Value);
                y += pair.Value.Height + 8;
            }
            buttonCreate.SetBounds(210, y + 8, 100, 26);
            buttonCreateOpen.SetBounds(320, y + 8, 110, 26);
            buttonClose.SetBounds(440, y + 8, 100, 26);
            Controls.AddRange(new Control[] { buttonCreate, buttonCreateOpen, buttonClose });
            CancelButton = buttonClose;
        }
    }
}
