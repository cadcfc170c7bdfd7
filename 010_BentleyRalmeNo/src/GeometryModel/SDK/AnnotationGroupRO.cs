#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.AnnotationGroup.
    /// </summary>
    internal class AnnotationGroupRO : global::Bentley.RalmeNo.GeometryModel.SDK.AnnotationGroup
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Passes the native annotation group pointer straight to the base wrapper. No state is
        /// added here, so the base type serves every accessor.
        /// </summary>
        protected internal unsafe AnnotationGroupRO(global::Bentley.Cif.GeometryModel.SDK.AnnotationGroup* native) : base(native)
        {
        }

        #endregion
    } // end of AnnotationGroupRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
