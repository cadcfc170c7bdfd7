// Stand-in for the host's older add-in base class (Bentley.MicroStation.AddIn): created by the host through its IntPtr
// constructor, then Run with the command line.
using System;
using Bentley.Host;

namespace Bentley.MicroStation
{
    public abstract class AddIn : IHostedAddIn
    {
        protected AddIn(IntPtr mdlDesc) { }

        protected abstract int Run(string[] commandLine);

        int IHostedAddIn.Start(string[] commandLine)
        {
            return Run(commandLine);
        }

        void IHostedAddIn.Unload() { }
    }
}
