/*
 * Serves as the MicroStation add-in entry point: the constructor stores the loaded instance for
 * Instance(), and placeDrainagePoint starts the outfall placement tool.
 */
using Bentley.MstnPlatformNET;
using System.Windows.Forms;

namespace BrareLor
{
    /// <summary>
    /// Additional assembly info and new install for PlaceDrainageOutfall
    /// </summary>
    [AddIn(MdlTaskID = "BrareLor")]
    public class Program : AddIn
    {
        #region Properties

        /// <summary>
        /// Set by the constructor and returned by Instance.
        /// </summary>
        public static Program s_addin;

        #endregion

        #region Constructors

        private Program(System.IntPtr mdlDesc)
          : base(mdlDesc)
        {
            s_addin = this;
        }

        #endregion

        #region Overridden Methods

        protected override int Run(string[] commandLine)
        {
            // Loading does nothing more; placement starts only through placeDrainagePoint.
            return 0;
        }

        #endregion

        #region Internal Methods

        internal static Program Instance()
        {
            return s_addin;
        }

        internal void placeDrainagePoint()
        {
            PlaceDrainageOutfall.InstallNewInstance();
        }

        #endregion
    }
}
