/*
 * Starts the program: Main hooks handlers for unhandled and UI-thread exceptions, then runs this
 * small form as the main form of the message loop. Once the loop is pumping, a one-shot timer
 * creates the application session with this form passed in and calls its Startup. Arguments keeps
 * the command-line arguments given to Main.
 */
namespace BRIVABEX {
    using System;
    using System.Drawing;
    using System.Threading;
    using System.Windows.Forms;
    using System.ComponentModel;
    public class ApplicationStartupForm: System.Windows.Forms.Form {
        internal BRIVABEX.Application App;

        internal string[] Arguments;

        private System.Windows.Forms.Timer StartupTimer;

        [System.STAThread]
        static void Main(string[] args) {
            // Handlers are registered before Run so exceptions raised while the form or session is
            // built are also reported.
            System.AppDomain.CurrentDomain.UnhandledException += new UnhandledExceptionEventHandler( new ApplicationUnhandledExceptionHandler().Application_UnhandledException);
            System.Windows.Forms.Application.ThreadException += new System.Threading.ThreadExceptionEventHandler(new ApplicationThreadExceptionHandler().Application_ThreadException);
            System.Windows.Forms.Application.Run(new ApplicationStartupForm(args));
        }

        public ApplicationStartupForm(string[] args) {
            Arguments = args;

            InitializeComponent();

            // Use a timer so that the application finishes loading before
            // we ask it to do something
            StartupTimer = new System.Windows.Forms.Timer();
            // A Windows Forms timer raises Tick on the UI thread only after Run starts processing
            // messages, about 125 ms later.
            StartupTimer.Interval = 125;
            StartupTimer.Tick += new System.EventHandler(StartupTimer_Tick);
            StartupTimer.Start();
        }

        private void StartupTimer_Tick(object sender, System.EventArgs e) {
            // Stopping first makes the tick run once; otherwise another session would be created
            // every 125 ms.
            StartupTimer.Stop();

            // Create the application session.
            App = new BRIVABEX.Application(this);

            // Now tell the application session to continue loading

            App.Startup();
        }

        protected override void Dispose( bool disposing ) {
            if( disposing ) {
                if (components != null) {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// InitializeComponent never assigns this, so it stays null and Dispose skips it.
        /// </summary>
        private System.ComponentModel.Container components;

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ApplicationStartupForm));
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(24, 6);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Location = new System.Drawing.Point(-100, -100);
            this.Name = "ApplicationStartupForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "Sheet Navigator Application";
        }

        #endregion
    }
}
