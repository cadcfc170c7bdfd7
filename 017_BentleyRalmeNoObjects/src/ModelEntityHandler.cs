namespace Bentley.RalmeNo.Objects
{
    using System;

    /// <summary>
    /// ModelEntityHandler class contains events and driving logic on Model Objects. This class provides the consumer the ability to:
    /// 1. Handle events raised in Model Objects.
    ///    For example, a user might want to perform some action just as a Model Object is being initialized.
    /// 2. Drive engineering logic on Model Objects.
    ///    For example, a user wants to drive constructibility logic on steel Model Objects depending on their properties.
    ///    This logic is usually referred to as model intelligence. In OpenPlant modeling, we refer to this extended logic
    ///    as MI - Model intelligence.
    /// ModelEntityHandler class methods are executed in ISOLATED model context. Consumers should only make non-persistent (transient) changes
    /// to Model Objects.
    /// For information on ISOLATED model context see OpenPlant modeling ECObjects and their context section.
    /// </summary>
    public class ModelEntityHandler
    {
        /// <summary>
        /// Default Constructor
        /// </summary>
        public ModelEntityHandler()
        {
        }

        /// <summary>
        /// If the handler has a DeleteHandler this gets set with a non-null value else is set to null.
        /// </summary>
        public virtual IDeleteHandler DeleteHandler
        {
            // The base handler has no delete handler. Subclasses override this to supply one.
            get { return null; }
        }    
    }
}
