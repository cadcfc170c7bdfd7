#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.ApplicationObjectSettings.
    /// </summary>
    internal class ApplicationObjectSettingsRO : global::Bentley.RalmeNo.GeometryModel.SDK.ApplicationObjectSettings
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Hands the native application object settings pointer unchanged to the base wrapper. This
        /// class keeps no state of its own, so all reads use the base accessors.
        /// </summary>
        protected internal unsafe ApplicationObjectSettingsRO(global::Bentley.Cif.GeometryModel.SDK.ApplicationObjectSettings* native) : base(native)
        {
        }

        #endregion
    } // end of ApplicationObjectSettingsRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
