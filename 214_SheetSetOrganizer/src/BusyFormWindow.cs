/*
 * Shows a top-most wait window whose label and progress bar mirror state held by a BusyForm owner.
 * A timer, created enabled in InitializeComponent, calls UpdateContent on each tick. The Shown
 * event calls UpdateContent once more, so the first content appears without waiting for a tick.
 * Each call polls the owner's close and update signals and either closes the window or copies
 * text, bar visibility and progress value.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;

namespace SheetSetOrganizer
{
    public class BusyFormWindow : Form
    {
        private System.Windows.Forms.Timer tEventCheck;
        private System.Windows.Forms.Label lblText;
        private System.Windows.Forms.ProgressBar pbProgress;

        private System.ComponentModel.IContainer components = null;

        public BusyFormWindow()
        {
            InitializeComponent();
        }

        public string DisplayText
        {
            get { return lblText.Text; }
            set { lblText.Text = value; }
        }

        /// <summary>
        /// Must be set for anything to update. While it is null, UpdateContent returns at once and
        /// the window never closes itself.
        /// </summary>
        public BusyForm FormOwner { get; set; }

        public bool ShowProgressBar
        {
            get { return pbProgress.Visible; }
            set
            {
                if(pbProgress.Visible != value)
                {
                    // Height changes only when visibility actually flips, so repeated sets cannot
                    // grow or shrink the window twice. With the designer's 26-pixel bar, the step
                    // is 34 pixels.
                    pbProgress.Visible = value;
                    // Adjust the window's height to follow visibility of the progress bar.
                    if(pbProgress.Visible) this.Height += pbProgress.Height + 8;
                    else                   this.Height -= pbProgress.Height + 8;
                }
            }
        }

        private void tEventCheck_Tick(object sender, EventArgs e)
        {
            UpdateContent();
        }

        private void UpdateContent()
        {
            // This only works if the close event has been passed...
            if(FormOwner == null) return;

            // A close signal takes precedence over an update signal in the same tick. WaitOne with
            // a zero timeout tests the handle and returns at once instead of blocking the UI
            // thread.
            if(FormOwner.CloseEvent.WaitOne(0, false))
            {
                Close();
            }
            else if(FormOwner.UpdateEvent.WaitOne(0, false))
            {
                DisplayText = FormOwner.DisplayText;
                ShowProgressBar = FormOwner.ShowProgressBar;
                if(pbProgress.Visible) pbProgress.Value = FormOwner.Progress;
            }
        }

        private void BusyFormWindow_Shown(object sender, EventArgs e)
        {
            UpdateContent();
        }

        private void BusyFormWindow_Load(object sender, EventArgs e)
        {
            DisableCloseButton.Disable(this);
        }

        private void BusyFormWindow_SizeChanged(object sender, EventArgs e)
        {
            // Reapplied after every size change, including the height changes made by
            // ShowProgressBar.
            DisableCloseButton.Disable(this);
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
            this.components = new System.ComponentModel.Container();
            this.pbProgress = new System.Windows.Forms.ProgressBar();
            this.tEventCheck = new System.Windows.Forms.Timer(this.components);
            this.lblText = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // pbProgress
            // 
            this.pbProgress.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.pbProgress.BackColor = System.Drawing.SystemColors.Control;
            this.pbProgress.Cursor = System.Windows.Forms.Cursors.WaitCursor;
            this.pbProgress.ForeColor = System.Drawing.Color.LimeGreen;
            this.pbProgress.Location = new System.Drawing.Point(13, 52);
            this.pbProgress.Margin = new System.Windows.Forms.Padding(4);
            this.pbProgress.Name = "pbProgress";
            this.pbProgress.Size = new System.Drawing.Size(681, 26);
            this.pbProgress.Style = System.Windows.Forms.ProgressBarStyle.Marquee;
            this.pbProgress.TabIndex = 2;
            this.pbProgress.UseWaitCursor = true;
            // 
            // tEventCheck
            // 
            this.tEventCheck.Enabled = true;
            this.tEventCheck.Tick += new System.EventHandler(this.tEventCheck_Tick);
            // 
            // lblText
            // 
            this.lblText.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lblText.BackColor = System.Drawing.SystemColors.Control;
            this.lblText.Font = new System.Drawing.Font("Verdana", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblText.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblText.Location = new System.Drawing.Point(13, 9);
            this.lblText.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblText.Name = "lblText";
            this.lblText.Size = new System.Drawing.Size(681, 39);
            this.lblText.TabIndex = 3;
            this.lblText.Text = "...";
            this.lblText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.lblText.UseWaitCursor = true;
            // 
            // BusyFormWindow
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Control;
            this.ClientSize = new System.Drawing.Size(707, 91);
            this.Controls.Add(this.lblText);
            this.Controls.Add(this.pbProgress);
            this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
            this.ForeColor = System.Drawing.SystemColors.ControlText;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Margin = new System.Windows.Forms.Padding(4);
            this.MaximizeBox = false;
            this.Name = "BusyFormWindow";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Please wait...";
            this.TopMost = true;
            this.TransparencyKey = System.Drawing.Color.Red;
            this.UseWaitCursor = true;
            this.Load += new System.EventHandler(this.BusyFormWindow_Load);
            this.SizeChanged += new System.EventHandler(this.BusyFormWindow_SizeChanged);
            this.Shown += new System.EventHandler(this.BusyFormWindow_Shown);
            this.ResumeLayout(false);

        }
    }
}
