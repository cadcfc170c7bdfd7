/*
 * Holds an object together with its ModelRelationshipInfo. A non-generic holder keeps both in
 * plain fields. A generic holder passes both properties through to an inner non-generic holder and
 * casts the object to TObject when it is read.
 */
namespace Bentley.RalmeNo.Objects
{
    using System;

    /// <summary>
    /// Object Holder with Properties Holder
    /// </summary>
    public class ObjectHolderWithProperties : IObjectHolderWithProperties
    {
        /// <summary>
        /// Both fields take any value, including null, with no checks.
        /// </summary>
        private Object m_object;
        private ModelRelationshipInfo m_modelRelationshipInfo;

        #region IWrapperHolderModelObjectWithRelationship Members

        /// <summary>
        /// Object Reference
        /// </summary>
        public Object ObjectReference
        {
            get
            {
                return this.m_object;
            }
            set
            {
                this.m_object = value;
            }
        }

        /// <summary>
        /// ModelRelationshipInfo Class
        /// </summary>
        public ModelRelationshipInfo ModelRelationshipInfo
        {
            get
            {
                return this.m_modelRelationshipInfo;
            }
            set
            {
                this.m_modelRelationshipInfo = value;
            }
        }

        #endregion
    }
        
    /// <summary>
    /// Object Holder with Properties of Type Object
    /// </summary>
    /// <typeparam name="TObject">Type of the object</typeparam>
    public class ObjectHolderWithProperties<TObject> : IObjectHolderWithProperties<TObject>
    {
        /// <summary>
        /// Created in the constructor and never replaced; this class adds only typed access on top
        /// of it.
        /// </summary>
        private IObjectHolderWithProperties m_internalHolder;

        /// <summary>
        /// Constructor
        /// </summary>
        ObjectHolderWithProperties()
        {
            // The constructor has no access modifier, so it is private and instances can only be
            // created from inside this class.
            m_internalHolder = new ObjectHolderWithProperties();
        }

        #region IWrapperHolderModelObjectWithRelationship<TModelObject> Members

        /// <summary>
        /// Object Reference
        /// </summary>
        public TObject ObjectReference
        {
            get
            {
                // The cast throws InvalidCastException if the stored object is not a TObject. For
                // a value-type TObject, a null stored object makes unboxing throw a
                // NullReferenceException.
                return (TObject)this.m_internalHolder.ObjectReference;
            }
            set
            {
                this.m_internalHolder.ObjectReference = value;
            }
        }

        /// <summary>
        /// ModelRelationshipInfo class
        /// </summary>
        public ModelRelationshipInfo ModelRelationshipInfo
        {
            get
            {
                // Passed through unchanged, so this holder and the inner one always agree.
                return this.m_internalHolder.ModelRelationshipInfo;
            }
            set
            {
                this.m_internalHolder.ModelRelationshipInfo = value;
            }
        }
        #endregion
    }
}
