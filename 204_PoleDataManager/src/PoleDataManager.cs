/*
 * Registers the add-in with MicroStation under the task ID PoleDataManager and keeps the loaded
 * instance in a static field. Other code reaches it through the Instance or MyAddin properties,
 * which both return that same field.
 */
using System;
using System.Windows.Forms;

using Bentley.MstnPlatformNET;
using Bentley.Interop.MicroStationDGN;
using Bentley.MstnPlatformNET.InteropServices;
using ECSchemas = Bentley.ECObjects.Schema.ECSchema;
using Bentley.DgnPlatformNET;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects;
using Bentley.ECObjects.XML;
using Bentley.ECObjects.Instance;

using PELTELIN.CADD.Bentley.Connect;

namespace PoleDataManager
{
    [AddIn(MdlTaskID = "PoleDataManager")]
    internal sealed class PoleDataManager : AddIn
    {
        public static PoleDataManager s_addin;

        /// <summary>
        /// Called by the host with the module descriptor. Until then s_addin, Instance and MyAddin
        /// are null.
        /// </summary>
        private PoleDataManager(IntPtr mdlDesc) : base(mdlDesc)
        {
            s_addin = this;
        }

        /// <summary>
        /// Does no work on load and returns 0.
        /// </summary>
        protected override int Run(string[] commandLine)
        {
            return 0;
        }

        internal static PoleDataManager Instance
        {
            get
            {
                return s_addin;
            }
        }

        internal static PoleDataManager MyAddin
        {
            get
            {
                return s_addin;
            }
        }

    }
}
