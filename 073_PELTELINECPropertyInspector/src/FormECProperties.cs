/*
 * Wraps the property grid in a MicroStation WinForms adapter; callers fill its rows and count
 * label. Close shuts it, and Export writes every row to a CSV file that is then opened.
 */
using System;
using System.Windows.Forms;
using System.IO;
using System.Diagnostics;

namespace PELTELIN.ECPropertyInspector
{
    public partial class FormECProperties : Bentley.MstnPlatformNET.WinForms.Adapter
    {
        public FormECProperties()
        {
            /* This call is required by MicroStation’s localization service. Do not modify. */
            InitializeComponent();
        }

        private void buttonClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void buttonExport_Click(object sender, EventArgs e)
        {
            SaveFileDialog dialog = new SaveFileDialog();
            dialog.Filter = "CSV File|*.csv";
            dialog.Title = "Export Properties";
            dialog.FileName = "ECProperties";
            if (dialog.ShowDialog() == DialogResult.OK)
            {
                // The writer targets whatever path the user confirmed in the dialog.
                StreamWriter sw = new StreamWriter(dialog.FileName);
                //srite the dat
                foreach (DataGridViewRow row in dataGridViewECProperties.Rows)
                {
                    string line = "";
                    foreach(DataGridViewCell cell in row.Cells)
                    {
                        // A null cell becomes an empty field through ?., and every cell gets a
                        // trailing comma, so a row "a","b","c" is written as "a,b,c,".
                        line = line + cell.Value?.ToString()+",";
                    }

                    sw.WriteLine(line);
                }

                sw.Close();
                sw.Dispose();

                // Opens the saved file with the program the system associates with .csv files.
                Process.Start(dialog.FileName);

                
            }

        }
    }
}
