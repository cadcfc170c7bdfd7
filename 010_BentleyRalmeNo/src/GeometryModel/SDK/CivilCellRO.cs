#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.CivilCell.
    /// </summary>
    internal class CivilCellRO : global::Bentley.RalmeNo.GeometryModel.SDK.CivilCell
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Hands the native civil cell pointer unchanged to the base wrapper. This class holds no
        /// fields, so every read is served by the base type.
        /// </summary>
        protected internal unsafe CivilCellRO(global::Bentley.Cif.GeometryModel.SDK.CivilCell* native) : base(native)
        {
        }

        #endregion
    } // end of CivilCellRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
