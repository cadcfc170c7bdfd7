/*
 * Reads a starting sequence number and hands it to App.Renumbering.ApplySequence. The dialog
 * closes only when that call returns true. The constructor takes the navigator data set, the grid
 * and the grid's view from the main form. The Activated and Closed handlers report to App through
 * ChildFormActivated and ChildFormClosed. The remaining event handlers only call RefreshInterface,
 * which has an empty body.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Data;

namespace BRIVABEX.SheetInfo.ChildForms
{
    /// <summary>
    /// Dialog that renumbers the selected sheets in sequence.
    /// </summary>
    internal class SequenceSheets : System.Windows.Forms.Form
    {
        private Application App;
        /// <summary>
        /// Activated fires every time the form gains focus, so this flag makes InitializeForm run
        /// only on the first activation.
        /// </summary>
        bool FormInitialized = false;
        System.Data.DataSet ds;
        System.Data.DataView dv;
        System.Windows.Forms.DataGrid dg;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.TextBox txtInstructions;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.NumericUpDown numUpDnIncrement;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        internal SequenceSheets(Application app)
        {
            App = app;
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            ds = App.NavigatorDataSet;
            // The cast requires the navigator grid's DataSource to be a DataView; any other source
            // makes construction throw InvalidCastException.
            dv = (DataView)App.MainForm.NavigatorView.dataGrid1.DataSource;
            dg = App.MainForm.NavigatorView.dataGrid1;
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if (components != null) 
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(SequenceSheets));
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.numUpDnIncrement = new System.Windows.Forms.NumericUpDown();
            this.label2 = new System.Windows.Forms.Label();
            this.txtInstructions = new System.Windows.Forms.TextBox();
            ((System.ComponentModel.ISupportInitialize)(this.numUpDnIncrement)).BeginInit();
            this.SuspendLayout();
            // 
            // btnOK
            // 
            this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnOK.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.btnOK.Location = new System.Drawing.Point(77, 147);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(86, 27);
            this.btnOK.TabIndex = 0;
            this.btnOK.Text = "&OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.btnCancel.Location = new System.Drawing.Point(177, 147);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(86, 27);
            this.btnCancel.TabIndex = 1;
            this.btnCancel.Text = "&Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // numUpDnIncrement
            // 
            this.numUpDnIncrement.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.numUpDnIncrement.Location = new System.Drawing.Point(200, 104);
            this.numUpDnIncrement.Maximum = new decimal(new int[] {
                                                                      9999,
                                                                      0,
                                                                      0,
                                                                      0});
            this.numUpDnIncrement.Name = "numUpDnIncrement";
            this.numUpDnIncrement.Size = new System.Drawing.Size(86, 21);
            this.numUpDnIncrement.TabIndex = 4;
            this.numUpDnIncrement.Value = new decimal(new int[] {
                                                                    1,
                                                                    0,
                                                                    0,
                                                                    0});
            this.numUpDnIncrement.Enter += new System.EventHandler(this.numUpDnIncrement_Enter);
            // 
            // label2
            // 
            this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.label2.Location = new System.Drawing.Point(24, 108);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(160, 14);
            this.label2.TabIndex = 6;
            this.label2.Text = "Starting Sequence Number:";
            this.label2.TextAlign = System.Drawing.ContentAlignment.BottomRight;
            // 
            // txtInstructions
            // 
            this.txtInstructions.Location = new System.Drawing.Point(13, 14);
            this.txtInstructions.Multiline = true;
            this.txtInstructions.Name = "txtInstructions";
            this.txtInstructions.ReadOnly = true;
            this.txtInstructions.Size = new System.Drawing.Size(300, 66);
            this.txtInstructions.TabIndex = 7;
            this.txtInstructions.Text = "All selected sheets will be renumbered in sequence starting at the specified seque" +
                "nce number.  Sheets will keep their existing prefix.";
            // 
            // SequenceSheets
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(328, 188);
            this.Controls.Add(this.txtInstructions);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.numUpDnIncrement);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Location = new System.Drawing.Point(-1000, -1000);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SequenceSheets";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "Sequence Sheets";
            this.Click += new System.EventHandler(this.InsertSheets_Click);
            this.Load += new System.EventHandler(this.InsertSheets_Load);
            this.Closed += new System.EventHandler(this.InsertSheets_Closed);
            this.Activated += new System.EventHandler(this.InsertSheets_Activated);
            ((System.ComponentModel.ISupportInitialize)(this.numUpDnIncrement)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
        private void LoadForm()
        {
            RefreshInterface();
        }

        private void InitializeForm()
        {
        }

        private void RefreshInterface()
        {
        }

        private void btnOK_Click(object sender, System.EventArgs e)
        {
            // The spinner allows 0 to 9999 and starts at 1, so the int cast always fits.
            int start = (int)numUpDnIncrement.Value;
            // When ApplySequence returns false the dialog stays open, so the user can pick another
            // start number and press OK again.
            bool close = App.Renumbering.ApplySequence(start);
            if(close)
            {
                Close();
            }
        }

        private void InsertSheets_Enter(object sender, System.EventArgs e)
        {
            RefreshInterface();
        }

        private void numUpDnIncrement_Enter(object sender, System.EventArgs e)
        {
            RefreshInterface();
        }

        private void InsertSheets_Click(object sender, System.EventArgs e)
        {
            RefreshInterface();
        }

        private void btnCancel_Click(object sender, System.EventArgs e)
        {
            Close();
        }

        private void InsertSheets_Load(object sender, System.EventArgs e)
        {
            LoadForm();
        }

        private void InsertSheets_Activated(object sender, System.EventArgs e)
        {
            if(FormInitialized == false)
            {
                FormInitialized = true;
                InitializeForm();
            }
            // App.ChildFormActivated is called on every activation, not only on the first one.
            App.ChildFormActivated();
        }

        private void InsertSheets_Closed(System.Object sender, System.EventArgs e)
        {
            App.ChildFormClosed();
        }
    }
}
