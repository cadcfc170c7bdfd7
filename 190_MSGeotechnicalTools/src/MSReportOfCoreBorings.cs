/*
 * Registers the add-in under its task ID and keeps the one constructed instance in a static field,
 * which both static properties return.
 */
using Bentley.MstnPlatformNET;
namespace MSGeotechnicalTools
    {
    [Bentley.MstnPlatformNET.AddIn(MdlTaskID = "MSGeotechnicalTools")]
    internal sealed class MSReportOfCoreBorings : AddIn
        {
        public static MSReportOfCoreBorings s_addin;

        private MSReportOfCoreBorings(System.IntPtr mdlDesc) : base(mdlDesc)
            {
            // Set only here, so Instance and MyAddin return null until the platform constructs the
            // add-in.
            s_addin = this;
            }

        protected override int Run(string[] commandLine)
            {
            // Returns zero without doing anything else.
            return 0;
            }

        internal static MSReportOfCoreBorings Instance
            {
            get { return s_addin; }
            }

        internal static MSReportOfCoreBorings MyAddin
            {
            get { return s_addin; }
            }
        }
    }
