using System;
using Bentley.RalmeNo.Objects.DataAccess;

namespace Bentley.RalmeNo.CadSystem
    {
    /// <summary>
    /// ModelChangedEventArg class
    /// </summary>
    public class ModelChangedEventArg
        {
        /// <summary>
        /// type of model change
        /// </summary>
        public enum ChangeType
            {
            /// <summary>
            /// Active
            /// </summary>
            Active,
            /// <summary>
            /// BeforeActive
            /// </summary>
            BeforeActive,
            /// <summary>
            /// BeforeCopy
            /// </summary>
            BeforeCopy,
            /// <summary>
            /// BeforeCreate
            /// </summary>
            BeforeCreate,
            /// <summary>
            /// BeforeDelete
            /// </summary>
            BeforeDelete,
            /// <summary>
            /// BeforeName
            /// </summary>
            BeforeName,
            /// <summary>
            /// BeforeProperties
            /// </summary>
            BeforeProperties,
            /// <summary>
            /// BeforeSettings
            /// </summary>
            BeforeSettings,
            /// <summary>
            /// BeforeUnCreate
            /// </summary>
            BeforeUnCreate,
            /// <summary>
            /// BeforeUnDelete
            /// </summary>
            BeforeUnDelete,
            /// <summary>
            /// BeforeUndoProperties
            /// </summary>
            BeforeUndoProperties,
            /// <summary>
            /// Copied
            /// </summary>
            Copied,
            /// <summary>
            /// Create
            /// </summary>
            Create,
            /// <summary>
            /// Delete
            /// </summary>
            Delete,
            /// <summary>
            /// Name
            /// </summary>
            Name,
            /// <summary>
            /// PropagateAnnotationScale
            /// </summary>
            PropagateAnnotationScale,
            /// <summary>
            /// Properties
            /// </summary>
            Properties,
            /// <summary>
            /// Settings
            /// </summary>
            Settings,
            /// <summary>
            /// UnCreate
            /// </summary>
            UnCreate,
            /// <summary>
            /// UnDelete
            /// </summary>
            UnDelete,
            /// <summary>
            /// UndoProperties
            /// </summary>
            UndoProperties,
            ModelAdded = Create,
            }

        /// <summary>
        /// Unlike the other change notices here, this class does not derive from EventArgs.
        /// ChangeType values are implicit from 0 in declaration order, so inserting an entry
        /// renumbers everything after it. Each field is set once in the constructor and only read
        /// afterwards, so an instance describes a single notification.
        /// </summary>
        private ChangeType m_changeType;
        /// <summary>
        /// Exposed through the ActiveModel property. It is stored exactly as given, with no null
        /// check.
        /// </summary>
        private ActiveModel m_rootArgs;
        /// <summary>
        /// Captured at construction and never recomputed, even if the model's relationships change
        /// later.
        /// </summary>
        private Boolean m_isFriend;

        /// <summary>
        /// ModelChangedEventArg constructor
        /// </summary>
        /// <param name="changeType"></param>
        /// <param name="rootArgs"></param>
        /// <param name="isFriend"></param>
        public ModelChangedEventArg (ChangeType changeType, ActiveModel rootArgs, Boolean isFriend)
            {
            m_changeType = changeType;
            m_rootArgs = rootArgs;
            m_isFriend = isFriend;
            }

        /// <summary>
        /// change type of  model
        /// </summary>
        public ChangeType Change
            {
            get
                {
                return m_changeType;
                }
            }

        /// <summary>
        /// return affected model
        /// </summary>
        public ActiveModel ActiveModel
            {
            get
                {
                return m_rootArgs;
                }
            }


        /// <summary>
        /// returns true if model base friends in the same DgnFile as ActiveModel is true:
        /// </summary>
        public Boolean IsFriend
            {
            get
                {
                return m_isFriend;
                }
            }
        }
    }
