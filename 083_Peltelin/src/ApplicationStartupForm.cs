using System;
using System.Drawing;
using System.Windows.Forms;

namespace Peltelin
{
    /// <summary>
    /// (Declared nowhere in this part; written from its callers like 063's startup form.)
    /// Tiny borderless form placed off-screen and kept out of the taskbar, so the helper runs
    /// without showing a window. The Application object is created on its first activation.
    /// </summary>
    public class ApplicationStartupForm : Form
    {
        internal Application App;
        internal string[] Arguments;
        private bool FormInitialized = false;
        private System.Windows.Forms.Timer AbortTimer;

        /// <summary>
        /// Used only to test whether the watched window still exists.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint = "GetWindowLong")]
        private static extern IntPtr GetWindowLongPtr(IntPtr hWnd, int nIndex);

        #region DesignerGenerated
        [STAThread]
        private static void Main(string[] args)
        {
            // Without a host window handle the application starts on its own (the hidden main form and the
            // LandXML conversion), so every start goes through the startup form.
            System.Windows.Forms.Application.EnableVisualStyles();
            System.Windows.Forms.Application.DoEvents();
            System.Windows.Forms.Application.Run(new ApplicationStartupForm(args));
        }
        private System.ComponentModel.Container components = null;
        #endregion

        private IntPtr AbortCheckHwnd = IntPtr.Zero;
        private IntPtr IntPtrZero = new IntPtr(0);
        private int GWL_HINSTANCE = -6;  //Get Window Long Handle to Application Instance

        public ApplicationStartupForm(string[] args)
        {
            Arguments = args;

            InitializeComponent();
        }

        #region "Windows Form Designer generated code"

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        //Required by the Windows Form Designer

        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.

        private void InitializeComponent()
        {
            this.SuspendLayout();
            //
            //ApplicationStartupForm
            //
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(32, 32);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Location = new System.Drawing.Point(-1000, -1000);    //placing very far away from origin removes the fleeting animation effect
            this.Name = "ApplicationStartupForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "ApplicationStartupForm";
            this.Activated += new EventHandler(ApplicationStartupForm_Activated);
            this.FormClosed += new FormClosedEventHandler(ApplicationStartupForm_FormClosed);
            this.ResumeLayout(false);

        }

        #endregion

        private void ApplicationStartupForm_Activated(object sender, EventArgs e)
        {
            // Activated fires every time the form regains focus, so this flag keeps it to a single
            // Application instance.
            if (!FormInitialized)
            {
                FormInitialized = true;
                App = new Application(this);
            }
        }

        private void ApplicationStartupForm_FormClosed(object sender, System.Windows.Forms.FormClosedEventArgs e)
        {
            if (AbortTimer != null)
            {
                AbortTimer.Stop();
                AbortTimer = null;
            }
        }

        internal void StartAbortTimer(IntPtr abort_check_hwnd)
        {
            // A zero handle means there is nothing to watch: no timer is started and the form
            // stays open until it is closed some other way.
            if (abort_check_hwnd == IntPtrZero)
                return;

            AbortCheckHwnd = abort_check_hwnd;

            AbortTimer = new Timer();
            // Polls the watched window once a second.
            AbortTimer.Interval = 1000;
            AbortTimer.Tick += new EventHandler(AbortTimer_Tick);
            AbortTimer.Start();
        }

        private void AbortTimer_Tick(object sender, System.EventArgs e)
        {
            IntPtr hInstance = GetWindowLongPtr(AbortCheckHwnd, GWL_HINSTANCE);  //returns NULL or ZERO if window is not valid

            // A zero instance handle means the watched window is gone, so the helper stops polling
            // and closes itself.
            if (hInstance == IntPtrZero)
            {
                AbortTimer.Stop();
                this.Close();
            }
        }
    }
}
