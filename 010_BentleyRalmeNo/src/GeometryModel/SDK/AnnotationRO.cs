#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.Annotation.
    /// </summary>
    internal class AnnotationRO : global::Bentley.RalmeNo.GeometryModel.SDK.Annotation
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Passes the native annotation pointer straight to the base wrapper. Nothing is added
        /// here, so every read comes from the base type.
        /// </summary>
        protected internal unsafe AnnotationRO(global::Bentley.Cif.GeometryModel.SDK.Annotation* native) : base(native)
        {
        }

        #endregion
    } // end of AnnotationRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
