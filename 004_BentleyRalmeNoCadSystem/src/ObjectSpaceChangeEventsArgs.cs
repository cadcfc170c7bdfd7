using System;

namespace Bentley.RalmeNo.CadSystem
    {
    /// <summary>
    /// ObjectSpace changed event
    /// </summary>
    public class ObjectSpaceChangeEventsArgs : EventArgs
        {
        /// <summary>
        /// type of change
        /// </summary>
        public enum ChangeType
            {
            /// <summary>
            /// Active
            /// </summary>
            Active,
            /// <summary>
            /// BeforeDisconnectModel
            /// </summary>
            BeforeDisconnectModel,
            /// <summary>
            /// BeforeDisconnectFile
            /// </summary>
            BeforeDisconnectFile,
            /// <summary>
            /// BeforeReload
            /// </summary>
            BeforeReload,
            /// <summary>
            /// AfterReload
            /// </summary>
            AfterReload,
            // The changes the terrain filter model manager follows.
            ClientChanged,
            ObjectSpaceClosed,
            ObjectSpaceOpened,
            }

        /// <summary>
        /// Both fields are assigned once in the constructor and only read afterwards. The object
        /// space is stored exactly as given, with no null check.
        /// </summary>
        private Objects.IObjectSpace m_objectSpace;
        /// <summary>
        /// ChangeType values are implicit from 0, so Active is what an unset field holds.
        /// </summary>
        private ChangeType m_changeType;

        /// <summary>
        /// ObjectSpaceChangeEventsArgs constructor
        /// </summary>
        /// <param name="objectSpace"></param>
        /// <param name="changeType"></param>
        public ObjectSpaceChangeEventsArgs (Objects.IObjectSpace objectSpace, ChangeType changeType)
            {
            m_objectSpace = objectSpace;
            m_changeType = changeType;
            }

        /// <summary>
        /// ObjectSpace
        /// </summary>
        public Objects.IObjectSpace ObjectSpace
            {
            get
                {
                return m_objectSpace;
                }
            }

        /// <summary>
        /// type of change
        /// </summary>
        public ChangeType Change
            {
            get
                {
                return m_changeType;
                }
            }
        }
    }
