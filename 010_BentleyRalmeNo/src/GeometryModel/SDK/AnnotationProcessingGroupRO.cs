#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.AnnotationProcessingGroup.
    /// </summary>
    internal class AnnotationProcessingGroupRO : global::Bentley.RalmeNo.GeometryModel.SDK.AnnotationProcessingGroup
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Hands the native annotation processing group pointer unchanged to the base wrapper. This
        /// subclass adds no state, so every read goes through the base type's accessors.
        /// </summary>
        protected internal unsafe AnnotationProcessingGroupRO(global::Bentley.Cif.GeometryModel.SDK.AnnotationProcessingGroup* native) : base(native)
        {
        }

        #endregion
    } // end of AnnotationProcessingGroupRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
