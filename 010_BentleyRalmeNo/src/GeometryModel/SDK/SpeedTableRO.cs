#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.SpeedTable.
    /// </summary>
    internal class SpeedTableRO : global::Bentley.RalmeNo.GeometryModel.SDK.SpeedTable
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Hands the native speed table pointer unchanged to the base wrapper. This subclass stores
        /// nothing itself, so every read goes through the base type.
        /// </summary>
        protected internal unsafe SpeedTableRO(global::Bentley.Cif.GeometryModel.SDK.SpeedTable* native) : base(native)
        {
        }

        #endregion
    } // end of SpeedTableRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
