#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.AnnotationDefinition.
    /// </summary>
    internal class AnnotationDefinitionRO : global::Bentley.RalmeNo.GeometryModel.SDK.AnnotationDefinition
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Hands the native annotation definition pointer unchanged to the base wrapper. This class
        /// stores nothing of its own, so every read goes through the base type.
        /// </summary>
        protected internal unsafe AnnotationDefinitionRO(global::Bentley.Cif.GeometryModel.SDK.AnnotationDefinition* native) : base(native)
        {
        }

        #endregion
    } // end of AnnotationDefinitionRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
