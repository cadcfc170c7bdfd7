using Bentley.MstnPlatformNET;
using System;

namespace BoxCulvertBuilder
{
    /// <summary>
    /// This is the class for the MicroStation add-in.
    /// </summary>
    [AddIn(MdlTaskID = taskId)]
    internal sealed class BoxCulvertBuilder : AddIn
    {
        /// <summary>
        /// Attribute arguments must be compile-time constants, so the task ID stays a const.
        /// </summary>
        private const string prefix = "BoxCulvertBuilder";
        private const string taskId = prefix;

#pragma warning disable IDE0044 // Add readonly modifier
        /// <summary>
        /// A static readonly field can only be set in a static constructor, so this stays writable.
        /// </summary>
        private static BoxCulvertBuilder microStationAddin;
#pragma warning restore IDE0044 // Add readonly modifier

        internal static BoxCulvertBuilder MicroStationAddin => microStationAddin;

        /// <summary>
        /// The BoxCulvertBulider class constructor.
        /// </summary>
        /// <param name="mdlDesc"></param>
        private BoxCulvertBuilder(IntPtr mdlDesc) : base(mdlDesc)
        {
            // Null until the host creates the add-in.
            microStationAddin = this;
        }

        protected override int Run(string[] commandLine)
        {
            return 0;
        }
    }
}
