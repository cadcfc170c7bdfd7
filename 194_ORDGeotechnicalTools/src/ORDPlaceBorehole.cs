/*
 * Registers the add-in with the host under its task ID and keeps the loaded instance in a static
 * field. Instance and MyAddin both return that instance, and Run does nothing beyond returning 0.
 */
using System;
using Bentley.MstnPlatformNET;


namespace ORDGeotechnicalTools
{
    
    /// <summary>
    /// AddIn class implementation
    /// </summary>
    [AddIn(MdlTaskID = "ORDGeotechTools")]
    internal sealed class ORDPlaceBorehole : AddIn
    {
        static public ORDPlaceBorehole s_addin;
        private ORDPlaceBorehole(IntPtr mdlDesc) : base(mdlDesc)
        {
            s_addin = this;
        }

        protected override int Run(string[] commandLine)
        {
            return 0;
        }

        internal static ORDPlaceBorehole Instance
        {
            get
            {
                return s_addin;
            }
        }

        internal static ORDPlaceBorehole MyAddin
        {
            get {
                return s_addin;
            }
        }
    }

}
