namespace Bentley.RalmeNo.Objects
{
    using System;
    /// <summary>
    /// DeleteManipulatorBase is class defines hooks for the Model Object deletion lifecycle.
    /// </summary>
    public abstract class DeleteManipulatorBase : IDeleteHandler
    {
        private IObjectSpace m_objectSpace;
        private AgendaOperation m_agendaOperation;
        private AgendaModify m_agendaModify;

        #region implement IDeleteHandler
        /// <summary>
        /// Allows updating (adding to) the deletion plan. This Method make sure that all related dependent objects are deleted with the object which is being deleted.
        /// </summary>
        /// <param name="ecTypedkey"></param>
        /// <param name="cantAcceptReason"></param>
        /// <param name="agenda"></param>
        /// <returns></returns>
        public abstract bool AcceptObject(ObjectKey ecTypedkey, out string cantAcceptReason, IObjectSet agenda);

        /// <summary>
        /// Allows you to specify actions that you want to execute in case Model Object is going to be deleted.
        /// Model Object has a method called DeleteAndPersist to delete Model Object and its children.
        /// You can add this Model Object to the deletion plan in oppose to just deleting it. In that case this
        /// method will not be called for this Model Object unless deletion plan execution is completed.
        /// This method will be called in the context of ISOLATED object space.
        /// </summary>
        /// <param name="ecTypedkey"></param>
        /// <returns></returns>
        public abstract OnDeleteStatus OnDelete(ObjectKey ecTypedkey);
        #endregion

        #region non-public implementation
        /// <summary>
        /// Retrieves ISOLATED IObjectSpace instance used by delete manipulator engine (DME)
        /// to check dependencies and delete objects. It is used as context for this delete manipulator.
        /// </summary>
        protected IObjectSpace ObjectSpace
        {
            get
            {
                return m_objectSpace;
            }
        }
        /// <summary>
        /// Allows access to AgendaOperation structure.
        /// </summary>
        protected AgendaOperation AgendaOperation
        {
            get
            {
                return m_agendaOperation;
            }
        }
        /// <summary>
        /// Allows access to AgendaModify structure.
        /// </summary>
        protected AgendaModify AgendaModify
        {
            get
            {
                return m_agendaModify;
            }
        }
        #endregion

        #region IDeleteHandler overrides
        /// <summary>
        /// Initializes DeleteManipulatorBase instance.
        /// </summary>
        /// <param name="objectSpace">User should make absolutely no changes to the objectSpace</param>
        /// <param name="agendaOperation"></param>
        /// <param name="agendaModify"></param>
        /// <returns>True if the delete manipulator engine should call this Delete manipulator. False otherwise.</returns>
        public virtual bool OnInitialize(IObjectSpace objectSpace, AgendaOperation agendaOperation, AgendaModify agendaModify)
        {
            // These three fields stay null until the engine calls OnInitialize, so the protected
            // properties return null when read before that call.
            m_objectSpace = objectSpace;
            m_agendaOperation = agendaOperation;
            m_agendaModify = agendaModify;
            // Returning true opts this manipulator in. An override that returns false tells the
            // engine not to call it for this operation.
            return true;
        }

        /// <summary>
        /// Allows delete manipulator to specify whether or not default action should be performed.
        /// </summary>
        /// <param name="ecTypedkey">Object that is being pre-deleted</param>
        /// <returns>
        /// PreventDefaultAction - do not execute standard actions (this is to be used with ReplaceAction AgendaModify)
        /// AllowDefaultAction - perform standard deletion for this class type
        /// </returns>
        public virtual OnPreDeleteStatus OnPreDelete(ObjectKey ecTypedkey)
        {
            // The default prevents the standard deletion. A subclass that wants the normal
            // deletion for its class must override this and return AllowDefaultAction.
            return OnPreDeleteStatus.PreventDefaultAction;
        }

        /// <summary>
        /// Allows delete manipulator to cleanup its resources once delete operation completes (reached end state).
        /// This is guaranteed to be called once. 
        /// </summary>
        public abstract void CleanEndOperation();

        #endregion
    }
}
