using System;
using Bentley.MstnPlatformNET;

namespace DrainageCellBuilder
{
    /// <summary>The add-in the host loads (task DrainageCellBuilder); its key-ins open the cell builder.</summary>
    [AddIn(MdlTaskID = "DrainageCellBuilder")]
    internal sealed class DrainageCellBuilderAddIn : AddIn
    {
        private DrainageCellBuilderAddIn(IntPtr mdlDesc) : base(mdlDesc)
        {
        }

        protected override int Run(string[] commandLine)
        {
            return 0;
        }
    }
}
