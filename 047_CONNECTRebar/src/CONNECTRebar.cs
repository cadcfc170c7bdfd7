using System;
using Bentley.MstnPlatformNET;

namespace CONNECTRebar
{
    /// <summary>
    /// The add-in the host loads (mdl load CONNECTRebar); its key-in table (commands.xml) opens
    /// SelectFileToConvertForm.
    /// </summary>
    [AddIn(MdlTaskID = "CONNECTRebar")]
    internal sealed class CONNECTRebar : AddIn
    {
        internal static CONNECTRebar Instance { get; private set; }

        private CONNECTRebar(IntPtr mdlDesc) : base(mdlDesc)
        {
            Instance = this;
        }

        protected override int Run(string[] commandLine)
        {
            return 0;
        }
    }
}
