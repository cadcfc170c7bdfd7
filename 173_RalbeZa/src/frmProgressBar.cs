/*
 * Defines a small window that stays on top, showing a marquee progress bar over an image, used as
 * a busy indicator while drawings are scanned. WndProc records when a close comes from the system
 * close command. The FormClosing handler then asks for confirmation only for that kind of close.
 */
namespace RalbeZa
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Linq;
    using System.Windows.Forms;


    public class frmProgressBar : Form
    {
        private ProgressBar progressBar1;
        private PictureBox pictureBoxHolder;
        /// <summary>
        /// Message and command codes for the system close command; WndProc compares incoming
        /// messages against them.
        /// </summary>
        private const int WmSysCommand = 0x0112;
        private const int ScClose = 0xF060;
        /// <summary>
        /// Set by WndProc and read once by FormClosing, which then resets it.
        /// </summary>
        private bool userCloseRequest;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        public frmProgressBar()
        {
            this.InitializeComponent();
        }

        private void frmProgressBar_Load(object sender, EventArgs e)
        {
            // Turning off ControlBox hides the title-bar buttons, including the close button.
            this.ControlBox = false;// prevent user from taking action via cancel
        }

        protected override void WndProc(ref Message m)
        {
            // Masking with 0xFFF0 clears the low four bits of the command value before it is
            // compared with ScClose.
            if (m.Msg == WmSysCommand && (m.WParam.ToInt64() & 0xFFF0) == ScClose) this.userCloseRequest = true;
            base.WndProc(ref m);
        }

        
        /// <summary>
        /// A close request made by the user through the window's system close command asks for
        /// confirmation, and answering No keeps the window open.
        /// </summary>
        private void frmProgressBar_FormClosing(object sender, FormClosingEventArgs e)
        {
            bool userClose = this.userCloseRequest;
            // The flag is reset before the tests, so it applies to only one closing attempt.
            this.userCloseRequest = false;
            // A close from code, from the owner or at shutdown passes without a prompt.
            if (!userClose || e.CloseReason != CloseReason.UserClosing) return;
            if (MessageBox.Show("Are you sure you want to close?", "Confirm Close", MessageBoxButtons.YesNo) == DialogResult.Yes)
            {
                // close it
                e.Cancel = false;
            }
            else
            {
                // cancel close
                e.Cancel = true;
            }
        }
        #region Windows Form Designer generated code

        //
        // <summary>
        // Clean up any resources being used.
        // </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        /// <summary>
        /// Lays out a 501 by 182 client area with the bar across the top. The image is placed at a
        /// negative offset, so only part of it shows.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmProgressBar));
            this.progressBar1 = new System.Windows.Forms.ProgressBar();
            this.pictureBoxHolder = new System.Windows.Forms.PictureBox();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxHolder)).BeginInit();
            this.SuspendLayout();
            // 
            // progressBar1
            // 
            this.progressBar1.Location = new System.Drawing.Point(-2, 0);
            this.progressBar1.Name = "progressBar1";
            this.progressBar1.Size = new System.Drawing.Size(587, 34);
            this.progressBar1.Style = System.Windows.Forms.ProgressBarStyle.Marquee;
            this.progressBar1.TabIndex = 0;
            // 
            // pictureBoxHolder
            // 
            this.pictureBoxHolder.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxHolder.Image")));
            this.pictureBoxHolder.Location = new System.Drawing.Point(-161, -221);
            this.pictureBoxHolder.Name = "pictureBoxHolder";
            this.pictureBoxHolder.Size = new System.Drawing.Size(663, 419);
            this.pictureBoxHolder.TabIndex = 1;
            this.pictureBoxHolder.TabStop = false;
            // 
            // frmProgressBar
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(501, 182);
            this.Controls.Add(this.pictureBoxHolder);
            this.Controls.Add(this.progressBar1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmProgressBar";
            this.Opacity = 0.95D;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.TopMost = true;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmProgressBar_FormClosing);
            this.Load += new System.EventHandler(this.frmProgressBar_Load);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxHolder)).EndInit();
            this.ResumeLayout(false);

        }
    }
}
