/*
 * Palette control that scans a folder tree for drawings and reads each drawing's Civil 3D
 * coordinate system code. Browse fills the path box, Run fills dwgFiles and binds it to the grid,
 * and Export writes that same list to an Excel workbook and opens it. Export depends on dwgFiles,
 * which only Run assigns.
 */
using System.IO;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.ApplicationServices;
using OfficeOpenXml;
using OfficeOpenXml.Style;
using System.Diagnostics;

namespace CoordinateSystemReporter
{
    public class UC_CSRMain : UserControl
    {
        /// <summary>
        /// Replaced by each Run and read by Export. It stays null until Run has been clicked.
        /// </summary>
        public List<DWGFile> dwgFiles;

        private System.ComponentModel.IContainer components = null;
        private TextBox textBoxFolderPath;
        private Button buttonBrowse;
        private Button buttonRun;
        private Button buttonExport;
        private DataGridView dataGridViewDrawings;
        private StatusStrip statusStrip1;
        private ToolStripStatusLabel toolStripVersionLabel;

        public UC_CSRMain()
        {
            InitializeComponent();
            toolStripVersionLabel.Text = string.Format("(v{0})", Commands.GetProductVersion());
        }

        private void buttonBrowse_Click(object sender, EventArgs e)
        {
            try
            {
                FolderBrowserDialog folderBrowserDialog = new FolderBrowserDialog();
                // Starts the dialog at the folder named by this environment variable. If the
                // variable is unset, SelectedPath receives null.
                string folderPath = Environment.GetEnvironmentVariable("PELTELIN2023.C3D.PROJECTS");

                folderBrowserDialog.RootFolder = Environment.SpecialFolder.MyComputer;
                folderBrowserDialog.SelectedPath = folderPath;



                if (folderBrowserDialog.ShowDialog() == DialogResult.OK)
                {
                    textBoxFolderPath.Text = folderBrowserDialog.SelectedPath;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Error folder not found: " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        /// <summary>
        /// Reads each drawing without opening it in the editor, so the list can cover many files
        /// without loading them as documents.
        /// </summary>
        private void buttonRun_Click(object sender, EventArgs e)
        {
            try
            {
                string folderPath = textBoxFolderPath.Text;

                // The search covers all subfolders. An empty or missing path throws here, and the
                // outer catch reports it.
                List<string> dwgFilePaths = GetDWGFiles(folderPath);

                // Starts a new list on each Run, so the rebinding below shows only the current
                // scan.
                dwgFiles = new List<DWGFile>();

                foreach (string filePath in dwgFilePaths)
                {
                    DWGFile file = new DWGFile();
                    // A failure on one file shows a message for that file and skips it, and the
                    // scan goes on to the next file.
                    try
                    {
                        file.FilePath = filePath;
                        file.FileName = GetFileName(filePath);

                        // The arguments mean no default drawing contents and no associated
                        // document; the database is only a target for ReadDwgFile.
                        using (Database currentDb = new Database(false, true))
                        {
                            // Opens the file for read while allowing other processes to read it as
                            // well.
                            currentDb.ReadDwgFile(filePath, FileOpenMode.OpenForReadAndReadShare, false, null!);

                            using (Transaction trans = currentDb.TransactionManager.StartTransaction())
                            {
                                CivilDocument civilDoc = CivilDocument.GetCivilDocument(currentDb);

                                string coordinateSystemCode = civilDoc.Settings.DrawingSettings.UnitZoneSettings.CoordinateSystemCode;
                                file.CoordinateSystem = coordinateSystemCode;
                            }
                        }

                        // Reached only after the read succeeds, so a drawing that fails gets no
                        // grid row and no workbook row.
                        dwgFiles.Add(file);
                    }
                    catch (Exception ex)
                    {
                        MessageBox.Show("Error searching for .dwg files: " + file.FilePath + "\n\nError: " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }

                // The grid builds its columns from the DWGFile properties: FilePath, FileName and
                // CoordinateSystem.
                dataGridViewDrawings.DataSource = dwgFiles;
            }
            catch (Exception ex)
            {
                MessageBox.Show("Error searching for .dwg files: " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void buttonExport_Click(object sender, EventArgs e)
        {
            try
            {
                string savePath = GetSaveFilePath();

                // An empty string means the save dialog was cancelled, so nothing is written.
                if (savePath != string.Empty)
                {
                    GenerateExcelFile(savePath);

                    // open the saved file
                    Process.Start(new ProcessStartInfo() { FileName = savePath, UseShellExecute = true });
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Error exporting to excel file: " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private List<string> GetDWGFiles(string path)
        {
            var extension = "*.dwg";
            var filePaths = Directory.GetFiles(path, extension, SearchOption.AllDirectories);

            return new List<string>(filePaths);
        }

        private string GetFileName(string path)
        {
            return Path.GetFileName(path);
        }

        /// <summary>
        /// Proposes the _meta_info subfolder of the chosen folder when it exists, otherwise the
        /// chosen folder itself. Returns an empty string on cancel.
        /// </summary>
        private string GetSaveFilePath()
        {
            string folderPath = textBoxFolderPath.Text;
            string metaInfoPath = folderPath + "\\_meta_info";
            string savePath = "";
            if (!Directory.Exists(metaInfoPath))
            {
                metaInfoPath = folderPath;
            }

            // do save file stuff
            SaveFileDialog saveFileDialog = new SaveFileDialog();
            saveFileDialog.Filter = "xlsx files (*.xlsx)|*.xlsx|All files (*.*)|*.*";
            saveFileDialog.InitialDirectory = metaInfoPath;
            saveFileDialog.FileName = "CoordinateReport.xlsx";

            if (saveFileDialog.ShowDialog() == DialogResult.OK)
            {
                savePath = saveFileDialog.FileName;
            }

            return savePath;
        }

        private void GenerateExcelFile(string savePath)
        {

            using (ExcelPackage package = new ExcelPackage())
            {
                // There is one header row plus one row per drawing. For example, 3 drawings give
                // row 4 and the range A1:C4.
                int row = dwgFiles.Count + 1;

                // add text values
                ExcelWorksheet worksheet1 = package.Workbook.Worksheets.Add("Coordinates");

                // remove borders
                using (ExcelRange range = worksheet1.Cells["A1:C" + row])
                {
                    range.Style.Border.Top.Style = ExcelBorderStyle.None;
                    range.Style.Border.Left.Style = ExcelBorderStyle.None;
                    range.Style.Border.Bottom.Style = ExcelBorderStyle.None;
                    range.Style.Border.Right.Style = ExcelBorderStyle.None;
                    range.Style.Border.BorderAround(ExcelBorderStyle.None);
                }

                worksheet1.Cells["A1"].Value = "Filepath";
                worksheet1.Cells["B1"].Value = "Filename";
                worksheet1.Cells["C1"].Value = "CoordinateSystem";

                // Data rows start below the header row. Each drawing fills columns A to C in list
                // order.
                int currentRow = 2;
                foreach (DWGFile file in dwgFiles)
                {
                    worksheet1.Cells["A" + currentRow].Value = file.FilePath;
                    worksheet1.Cells["B" + currentRow].Value = file.FileName;
                    worksheet1.Cells["C" + currentRow].Value = file.CoordinateSystem;


                    currentRow++;
                }

                // The workbook is built in memory and written in one step. This overwrites any
                // existing file at savePath.
                var excelContent = package.GetAsByteArray();

                File.WriteAllBytes(savePath, excelContent);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Anchors let the grid and path box stretch with the palette while Run stays at the bottom
        /// left and Export at the bottom right.
        /// </summary>
        private void InitializeComponent()
        {
            textBoxFolderPath = new TextBox();
            buttonBrowse = new Button();
            buttonRun = new Button();
            buttonExport = new Button();
            dataGridViewDrawings = new DataGridView();
            statusStrip1 = new StatusStrip();
            toolStripVersionLabel = new ToolStripStatusLabel();
            ((System.ComponentModel.ISupportInitialize)dataGridViewDrawings).BeginInit();
            statusStrip1.SuspendLayout();
            SuspendLayout();

            textBoxFolderPath.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            textBoxFolderPath.Location = new Point(4, 4);
            textBoxFolderPath.Name = "textBoxFolderPath";
            textBoxFolderPath.Size = new Size(599, 20);
            textBoxFolderPath.TabIndex = 0;

            buttonBrowse.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            buttonBrowse.Location = new Point(609, 2);
            buttonBrowse.Name = "buttonBrowse";
            buttonBrowse.Size = new Size(75, 23);
            buttonBrowse.TabIndex = 1;
            buttonBrowse.Text = "Browse...";
            buttonBrowse.UseVisualStyleBackColor = true;
            buttonBrowse.Click += new EventHandler(buttonBrowse_Click);

            buttonRun.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            buttonRun.Location = new Point(4, 463);
            buttonRun.Name = "buttonRun";
            buttonRun.Size = new Size(75, 23);
            buttonRun.TabIndex = 2;
            buttonRun.Text = "Run";
            buttonRun.UseVisualStyleBackColor = true;
            buttonRun.Click += new EventHandler(buttonRun_Click);

            buttonExport.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            buttonExport.Location = new Point(609, 463);
            buttonExport.Name = "buttonExport";
            buttonExport.Size = new Size(75, 23);
            buttonExport.TabIndex = 3;
            buttonExport.Text = "Export";
            buttonExport.UseVisualStyleBackColor = true;
            buttonExport.Click += new EventHandler(buttonExport_Click);

            dataGridViewDrawings.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            dataGridViewDrawings.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dataGridViewDrawings.Location = new Point(4, 31);
            dataGridViewDrawings.Name = "dataGridViewDrawings";
            dataGridViewDrawings.ReadOnly = true;
            dataGridViewDrawings.Size = new Size(680, 424);
            dataGridViewDrawings.TabIndex = 5;

            statusStrip1.Items.AddRange(new ToolStripItem[] { toolStripVersionLabel });
            statusStrip1.Location = new Point(0, 489);
            statusStrip1.Name = "statusStrip1";
            statusStrip1.Size = new Size(687, 22);
            statusStrip1.TabIndex = 6;
            statusStrip1.Text = "statusStrip1";

            toolStripVersionLabel.Name = "toolStripVersionLabel";
            toolStripVersionLabel.Size = new Size(0, 17);

            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            Controls.Add(statusStrip1);
            Controls.Add(dataGridViewDrawings);
            Controls.Add(buttonExport);
            Controls.Add(buttonRun);
            Controls.Add(buttonBrowse);
            Controls.Add(textBoxFolderPath);
            Name = "UC_CSRMain";
            Size = new Size(687, 511);
            ((System.ComponentModel.ISupportInitialize)dataGridViewDrawings).EndInit();
            statusStrip1.ResumeLayout(false);
            statusStrip1.PerformLayout();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
