using System;
using System.Windows.Forms;
using Bentley.MstnPlatformNET;

namespace ModelNavigator
{
    [AddIn(MdlTaskID="ModelNavigator")]
    public class Program : AddIn
    {
        public static Program s_addin;
        public event NewDesignFileEventHandler onNewDesignFile;
        public event ModelChangedEventHandler onModelChanged;
        /// <summary>This function is called by Mstn and is normally not called by MDL Applications.</summary>
        /// <param name="mdlDesc">The MDL descriptor.</param>
        private Program(System.IntPtr mdlDesc) : base(mdlDesc)
        {
            // The host constructs the add-in once, and this is the only place the shared instance
            // is set; Instance and MyAddin return null before it runs.
            s_addin = this;
        }

        /// <summary>  This function is called by MicroStation in order to run the addin.  
        /// the strings in commandLine are the space delimited strings in the .ma line of the key-in that loaded the applicaiton</summary>
        /// <param name="commandLine">
        ///     string array of command line args
        /// </param>
        /// <returns>
        ///     int result code.  Return zero for success.
        ///     Neither C# nor .Net have a definitive convention for error code,
        ///     so use any result code you wish (but not zero) to indicate an error.
        /// </returns>
        protected override int Run(String[] commandLine)
        {
            // The delegates are kept in fields so the exact same instances could later be removed
            // from the host events.
            onNewDesignFile = new NewDesignFileEventHandler(FileChanged);

            NewDesignFileEvent += onNewDesignFile;
            onModelChanged = new ModelChangedEventHandler(ModelChanged);
            ModelChangedEvent += onModelChanged;

            // Zero tells the host the add-in loaded successfully; any other value signals an
            // error.
            return 0;
        }

        #region Singleton Implemenation...
        internal static Program Instance
        {
            get { return s_addin; }
        }

        internal static Program MyAddin
        {
            get { return s_addin; }
        }
        #endregion

        /// <summary>
        /// Handles the new design file event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="args"></param>
        public static void FileChanged(object sender, AddIn.NewDesignFileEventArgs args)
        {
            // Only the notification that fires before a design file closes is singled out; all
            // other stages fall through with no action.
            if (args.WhenCode == AddIn.NewDesignFileEventArgs.When.BeforeDesignFileClose)
            {
                int i = 0;
            }
        }
        /// <summary>
        /// Subscribed in Run, but currently takes no action when the active model changes.
        /// </summary>
        public static void ModelChanged(object sender, AddIn.ModelChangedEventArgs args)
        {
        }
    }
}
