using System;
using Bentley.MstnPlatformNET;

namespace GalveRex
{
    /// <summary>
    /// The add-in the host loads (task GalveRex); its key-ins run the KeyinCommands handlers.
    /// </summary>
    [AddIn(MdlTaskID = "GalveRex")]
    internal sealed class GalveRexAddin : AddIn
    {
        private GalveRexAddin(IntPtr mdlDesc) : base(mdlDesc)
        {
        }

        protected override int Run(string[] commandLine)
        {
            return 0;
        }
    }
}
