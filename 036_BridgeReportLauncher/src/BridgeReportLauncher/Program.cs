/*
 * Add-in class registered under the task ID BridgeReportLauncher. The host constructs it with an
 * MDL descriptor, and the constructor stores the instance in a static field that both Instance and
 * MyAddin return. Run does no work and returns 0.
 */
using System;
using System.Resources;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.MstnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;

namespace BridgeReportLauncher
{
    [AddIn(MdlTaskID = "BridgeReportLauncher")]
    public class Program : AddIn
    {
        public static Program s_addin;
        private Program(IntPtr mdlDesc) : base(mdlDesc)
        {
            s_addin = this;
        }
        protected override int Run(string[] commandLine)
        {
            return 0;
        }
        internal static Program Instance
        {
            get
            {
                return s_addin;
            }
        }
        internal static Program MyAddin
        {
            get
            {
                return s_addin;
            }
        }
    }
}
