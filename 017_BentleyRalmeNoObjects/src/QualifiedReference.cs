using System;
using Bentley.RalmeNo.Objects.Engine;

namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// A class which keeps tracks of useful information to a referenced object object at runtime.
    /// </summary>
    public class QualifiedReference
    {
        public IModelRelationshipInfoHolder Holder { get; internal set; }
        public Object ReferencedObject { get; internal set; }
        /// <summary>
        /// Set once at construction; the list marks a reference unresolved when its referenced
        /// object is null.
        /// </summary>
        public bool IsReferenceUnresolved { get; private set; }

        #region Constructors

        /// <summary>
        /// Creates a <see cref="QualifiedReference"/>
        /// with a custom reference object and a reference to concret object holding the model relationship info.
        /// </summary>
        /// <param name="referencedObject">The object being addressed.</param>
        /// <param name="holder">An object containing the model relationship information</param>
        public QualifiedReference
            (
            Object referencedObject,
            IModelRelationshipInfoHolder holder
            )
        {
            Holder = holder;
            ReferencedObject = referencedObject;
            // This form always marks the reference resolved.
            IsReferenceUnresolved = false;
        }

        public QualifiedReference
            (
            Object referencedObject,
            IModelRelationshipInfoHolder holder,
            bool isReferenceUnresolved
            )
        {
            Holder = holder;
            ReferencedObject = referencedObject;
            IsReferenceUnresolved = isReferenceUnresolved;
        }
    }

    #endregion
}
