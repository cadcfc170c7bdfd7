using System;
using Bentley.MicroStation.WinForms;
using Bentley.Interop.MicroStationDGN;
using Bentley.MstnPlatformNET;
using Bentley.DgnPlatformNET;
using MDLAddinKeyin;

namespace DeleteShortElements
{
    [Bentley.MstnPlatformNET.AddIn(MdlTaskID = "DeleteShortElements")]
    internal sealed class DeleteShortElements : Bentley.MstnPlatformNET.AddIn
    {
        /// <summary>
        /// Set once by the constructor when the platform loads the add-in; null until then.
        /// </summary>
        public static DeleteShortElements s_addin = null;

        /// <summary>
        /// Instance and MyAddin both return the same single add-in object.
        /// </summary>
        static internal DeleteShortElements Instance
        {
            get
            {
                return s_addin;
            }
        }

        static internal DeleteShortElements MyAddin
        {
            get
            {
                return s_addin;
            }
        }

        /// <summary>
        /// MDL class constructor for DeleteShortElements AddIn.
        /// </summary>
        /// <param name="mdlDesc">MDL descriptor</param>
        private DeleteShortElements (IntPtr mdlDesc) : base (mdlDesc)
        {
            s_addin = this;
        }

        /// <summary>
        /// Main method for AddIn functionality. Here the AddIn starts its execution.
        /// </summary>
        /// <param name="commandLine">Commands in list, similar to args in Main method</param>
        protected override int Run (string[] commandLine)
        {
            // Nothing runs at load time; the work starts from the key-in command.
            return 0;
        }

    }

}
