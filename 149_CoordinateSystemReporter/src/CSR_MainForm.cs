/*
 * Windows Forms window with a folder path box, a Browse button, a drawings grid and Run, Export
 * and Cancel buttons at fixed positions in an 800 by 450 client area.
 */
namespace CoordinateSystemReporter
{
    public class CSR_MainForm : Form
    {
        private System.ComponentModel.IContainer components = null;
        private TextBox textFolderPath;
        private Button buttonBrowse;
        private DataGridView dataGridViewDrawings;
        private Button buttonRun;
        private Button buttonExport;
        private Button buttonCancel;

        public CSR_MainForm()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            textFolderPath = new TextBox();
            buttonBrowse = new Button();
            dataGridViewDrawings = new DataGridView();
            buttonRun = new Button();
            buttonExport = new Button();
            buttonCancel = new Button();
            ((System.ComponentModel.ISupportInitialize)dataGridViewDrawings).BeginInit();
            SuspendLayout();

            textFolderPath.Location = new Point(13, 13);
            textFolderPath.Name = "textFolderPath";
            textFolderPath.Size = new Size(700, 20);
            textFolderPath.TabIndex = 0;

            buttonBrowse.Location = new Point(719, 11);
            buttonBrowse.Name = "buttonBrowse";
            buttonBrowse.Size = new Size(75, 23);
            buttonBrowse.TabIndex = 1;
            buttonBrowse.Text = "Browse...";
            buttonBrowse.UseVisualStyleBackColor = true;

            dataGridViewDrawings.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dataGridViewDrawings.Location = new Point(12, 40);
            dataGridViewDrawings.Name = "dataGridViewDrawings";
            dataGridViewDrawings.Size = new Size(782, 369);
            dataGridViewDrawings.TabIndex = 2;

            buttonRun.Location = new Point(13, 415);
            buttonRun.Name = "buttonRun";
            buttonRun.Size = new Size(75, 23);
            buttonRun.TabIndex = 3;
            buttonRun.Text = "Run";
            buttonRun.UseVisualStyleBackColor = true;

            buttonExport.Location = new Point(118, 415);
            buttonExport.Name = "buttonExport";
            buttonExport.Size = new Size(75, 23);
            buttonExport.TabIndex = 4;
            buttonExport.Text = "Export";
            buttonExport.UseVisualStyleBackColor = true;

            buttonCancel.Location = new Point(719, 415);
            buttonCancel.Name = "buttonCancel";
            buttonCancel.Size = new Size(75, 23);
            buttonCancel.TabIndex = 5;
            buttonCancel.Text = "Cancel";
            buttonCancel.UseVisualStyleBackColor = true;

            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(800, 450);
            Controls.Add(buttonCancel);
            Controls.Add(buttonExport);
            Controls.Add(buttonRun);
            Controls.Add(dataGridViewDrawings);
            Controls.Add(buttonBrowse);
            Controls.Add(textFolderPath);
            Name = "CSR_MainForm";
            Text = "Coordinate System Reporter";
            ((System.ComponentModel.ISupportInitialize)dataGridViewDrawings).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
