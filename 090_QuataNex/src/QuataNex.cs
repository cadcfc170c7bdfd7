using System;
using Bentley.MstnPlatformNET;

namespace QuataNex
{
    /// <summary>
    /// The add-in the host loads (task QuataNex); the form attaches to it through Instance().
    /// </summary>
    [AddIn(MdlTaskID = "QuataNex")]
    internal sealed class QuataNex : AddIn
    {
        private static QuataNex s_addin;

        private QuataNex(IntPtr mdlDesc) : base(mdlDesc)
        {
            s_addin = this;
        }

        internal static QuataNex Instance()
        {
            return s_addin;
        }

        protected override int Run(string[] commandLine)
        {
            return 0;
        }
    }
}
