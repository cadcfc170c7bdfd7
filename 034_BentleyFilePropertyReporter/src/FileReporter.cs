using System;
using System.Linq;
using Bentley.MstnPlatformNET;
using Bentley.Interop.MicroStationDGN;
using Bentley.MstnPlatformNET.InteropServices;


using Bentley.Internal.MicroStation.Elements;
using Bentley.MstnPlatformNET.WinForms;


//https://communities.bentley.com/products/microstation/w/microstation_wiki/47355/getting-started-with-back-office-net-programming-in-microstation-2017


namespace BentleyFilePropertyReporter
{
    /// <summary>
    /// The task ID is the name the platform uses to load and address this add-in.
    /// </summary>
    [AddIn(MdlTaskID = "BentleyFilePropertyReporter")]
    internal sealed class FileReporter : AddIn
    {

        // Used to easily find and use this AddIn from anywhere in the code
        public static FileReporter s_addin;

        /// <summary>
        /// The platform creates the add-in through this private constructor, passing its native
        /// descriptor.
        /// </summary>
        private FileReporter(IntPtr mdlDesc) : base(mdlDesc)
        {
            // Storing the instance here makes it reachable statically from key-in handlers that
            // receive no instance.
            s_addin = this;
        }

        /// <summary> 
        /// this method is called when Mdl Desc Run is called.
        /// </summary>
        protected override int Run(string[] commandLine)
        {
            // Returning zero reports a successful load; the work is done by key-in commands, not
            // on load.
            return 0;
        }

        // Accessor method to facilitate easily getting an non static instance.
        // Sometimes you need an instance and not the static method
        // You can also just directly access the static method
        internal static FileReporter Instance
        {
            // Returns null until the platform has constructed the add-in.
            get { return s_addin; }
        }
        internal static FileReporter MyAddin
        {
            get { return s_addin; }
        }
    }
}
