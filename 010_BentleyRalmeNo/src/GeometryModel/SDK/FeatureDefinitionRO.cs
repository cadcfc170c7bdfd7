#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.FeatureDefinition.
    /// </summary>
    internal class FeatureDefinitionRO : global::Bentley.RalmeNo.GeometryModel.SDK.FeatureDefinition
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Passes the native feature definition pointer straight to the base wrapper. This class
        /// keeps no fields, so every accessor used comes from the base type.
        /// </summary>
        protected internal unsafe FeatureDefinitionRO(global::Bentley.Cif.GeometryModel.SDK.FeatureDefinition* native) : base(native)
        {
        }

        #endregion
    } // end of FeatureDefinitionRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
