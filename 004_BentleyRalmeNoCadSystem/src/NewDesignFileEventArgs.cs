using System;

namespace Bentley.RalmeNo.CadSystem
    {
    /// <summary>
    /// Event arguments raised when a design file is about to close or has been opened.
    /// </summary>
    public class NewDesignFileEventArgs : System.EventArgs
        {
        /// <summary>
        /// Set only by the constructor and never changed, so an instance reports exactly one phase.
        /// </summary>
        private When m_when;
        /// <summary>
        ///  When indicates whether event is from 
        ///  BeforeCBDesignFileClose/AfterCBDesignFileOpen for that cad system.
        ///  For AfterCBDesignFileOpen, dgnfile.GetActiveModel() expose the newly opened file
        ///  For BeforeCBDesignFileClose, dgnfile.GetActiveModel() may still expose the closing file.
        /// </summary>
        public enum When
            {
            /// <summary>
            /// BeforeDesignFileClose is 0, so an unset When reads as the close phase.
            /// </summary>
            BeforeDesignFileClose,
            AfterDesignFileOpen,
            AnticipateChange = BeforeDesignFileClose
            }

        /// <summary>
        /// The phase is fixed here.
        /// </summary>
        public NewDesignFileEventArgs (When when)
            {
            m_when = when;
            }


        /// <summary>
        /// The WhenCode is to detect whether the event is triggered by the
        /// mdlCB_DesignFileClose() or mdlCB_DesignFileOpen(). At mdlCB_DesignFileClose(),
        /// the .net CadSystem DesignFile.Current might be still exposing the closing DesignFile,
        /// which is precisely the point. DesignFile.Current will never expose a closed file.
        /// </summary>
        public When WhenCode
            {
            get
                {
                return m_when;
                }
            }

        }

    }
