#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.AnnotationGroupReference.
    /// </summary>
    internal class AnnotationGroupReferenceRO : global::Bentley.RalmeNo.GeometryModel.SDK.AnnotationGroupReference
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Hands the native annotation group reference pointer unchanged to the base wrapper. This
        /// subclass holds no fields, so reads rely entirely on the base type's accessors.
        /// </summary>
        protected internal unsafe AnnotationGroupReferenceRO(global::Bentley.Cif.GeometryModel.SDK.AnnotationGroupReference* native) : base(native)
        {
        }

        #endregion
    } // end of AnnotationGroupReferenceRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
